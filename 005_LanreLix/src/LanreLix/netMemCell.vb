Namespace LanreLix

#Region "MemCell Class"
    ''' <summary>
    ''' This module implements a new way of extracting values stored to the EEPROM in accordance
    ''' with the EEPROM memory definition documents 264-510 and 129-770 (K2 Expansion EEPROM)
    ''' </summary>
    Public Class netMemCell
        ' Command handler
        Private m_pWelraVio As WELRAVIO.welraVio
        ''' <summary>
        ''' Raw bytes of a cell read by TransferMemCell. Index 0 is the header byte, and later
        ''' offsets follow the per-type layouts the getters index into. The largest layout, a
        ''' four-wavelength two-way cell, needs 97 bytes and fits within these 100.
        ''' </summary>
        Private Spaces(99) As Byte
        ''' <summary>
        ''' Unpacked fields of a cell read by TransferMem2000Cell. The getters consult this
        ''' structure instead of Spaces when the firmware version is 2000 or more.
        ''' </summary>
        Private memoryCell As K2MemoryCell

        ''' <summary>
        ''' Holds one of the USERMEM codes from DefineConstants. The older path takes it from bits
        ''' 5-7 of the header byte; the 2000 path sets it to 2 or 5.
        ''' </summary>
        Private MemType As Integer ' extract the memory type out from the first byte
        Private MemSize As Integer ' how many bytes long is the memory?
        Private MemMapped As Boolean
        ''' <summary>
        ''' Set only for two-way cells, from bit 4 of the header. It selects which value of each
        ''' 2-byte pair in a wavelength record is local and which is remote.
        ''' </summary>
        Private BiMaster As Boolean ' Is the 2way memory set as Master 1 or Master 2
        ''' <summary>
        ''' The getters return a default value of 0 or an empty string while this is False.
        ''' </summary>
        Private MemTransferred As Boolean ' Has the memory cell been transferred
        ''' <summary>
        ''' Number of wavelengths in the cell, from 1 to 4. Getters reject any wavelengthId above
        ''' LambdaCount - 1.
        ''' </summary>
        Private LambdaCount As Integer


        ''' <summary>
        ''' Implementation of the constructor for this class, set the variables that require intial values
        ''' to be well defined.
        ''' </summary>
        Public Sub New()
            ' The device object starts as Nothing, so both transfer functions return False until
            ' Init is called.
            m_pWelraVio = Nothing
            MemTransferred = False
            MemType = 0
            BiMaster = False
            LambdaCount = 0
        End Sub

        ''' <summary>
        ''' Initializes the RPC object used to transfer the memory cell.
        ''' </summary>
        ''' <param name="pWelraVio">The RPC object used to read in the memory cell</param>
        Public Sub Init(ByVal pWelraVio As WELRAVIO.welraVio)
            ' The transfer functions use this reference. So do the getters that query the firmware
            ' version, and they call it without checking for Nothing, so Init must come first.
            m_pWelraVio = pWelraVio
        End Sub

        ''' <summary>
        ''' Transfers in a memory cell from the K2 EEPROM.
        ''' </summary>
        ''' <param name="index">The index into the K2 memory cell buffer starting at 0</param>
        ''' <returns>Returns a boolean if the retrieval of the memory cell was successful</returns>
        Public Function TransferMem2000Cell(ByVal index As UInteger) As Boolean
            ' Cleared first so that every early return leaves the getters reporting defaults;
            ' LambdaCount is also left at 1 on those paths.
            MemTransferred = False
            LambdaCount = 1 ' this will be set either by the read below or left by default by this.

            ' check to see if we have a pointer to the RPC object
            If (m_pWelraVio Is Nothing) Then Return False
            ' The packed layout decoded below applies only to firmware 2000 and up; older units go
            ' through TransferMemCell.
            If (m_pWelraVio.GetFirmwareVersion() < 2000) Then Return False

            ' 50 bytes covers the highest offset read below, buffer(44).
            Dim buffer(49) As Byte

            ' A failed read of the cell at this slot index returns False with MemTransferred still
            ' False.
            If Not m_pWelraVio.UM_GetMemBuffer(index, buffer) Then
                Return (False)
            End If

            ' memcode corresponds to first byte
            If (buffer(0) <> &HF) Then
                ' A first byte other than &HF means the slot does not hold a cell in this format.
                Return (False)
            End If

            ' identify memtype and break out if an unacceptable value is found.
            If ((buffer(2) And &H10) > 0) Then
                ' A set bit 4 in byte 2 ends the read with True before anything is decoded, so
                ' MemTransferred stays False and the getters return defaults.
                Return (True)
            ElseIf ((buffer(2) And &HF) = 0) Then
                ' A zero low nibble marks a meter cell (USERMEM_METERDATA); the same zero bits
                ' give it a LambdaCount of 1 below.
                MemType = 2
            ElseIf ((buffer(2) And &H80) = 0) Then
                ' Otherwise, with bit 7 clear, the cell is a multi-wavelength one-way test
                ' (USERMEM_1WAYAUTOTEST). For example, buffer(2) = &H03 gives MemType 5 and
                ' LambdaCount 4, while &H83 is rejected.
                MemType = 5
            Else
                Return (False)
            End If

            ' grab how many lambdas are available in this memcell
            LambdaCount = (buffer(2) And &H3) + 1

            ' extract all elements from the dataframe
            memoryCell.mth = (buffer(4) And &HF0) >> 4
            ' Year is 6 bits: bits 6-7 of byte 3 are its low two bits and the low nibble of byte 4
            ' its upper four, while the high nibble of byte 4 is the month. Byte 3 = &HC0 and byte
            ' 4 = &H25 give month 2 and year 3 Or (5 << 2) = 23.
            memoryCell.year = CUShort((((buffer(3) And &HC0) >> 6) Or ((buffer(4) And &HF) << 2)))
            memoryCell.day = CUShort((buffer(5) And &H1F))
            ' Hour joins the top three bits of byte 5 with the low two bits of byte 6. Minute is
            ' the remaining six bits of byte 6, and day is the low five bits of byte 5.
            memoryCell.hour = CUShort(((buffer(5) And &HE0) >> 5) Or ((buffer(6) And &H3) << 3))
            memoryCell.min = CByte(((buffer(6) And &HFC) >> 2))
            ' The four tag characters are 6-bit ids packed back to back, running from bit 6 of
            ' byte 7 to bit 5 of byte 10. GetTag turns each id into a character with idtoA.
            memoryCell.fID_0 = CUInt(((buffer(7) And &HC0) >> 6) Or ((buffer(8) And &HF) << 2))
            memoryCell.fID_1 = CUInt(((buffer(8) And &HF0) >> 4) Or ((buffer(9) And &H3) << 4))
            memoryCell.fID_2 = (CUInt(buffer(9)) And &HFC) >> 2
            memoryCell.fID_3 = CByte(buffer(10) And &H3F)
            ' The tag number takes byte 11 together with the top two bits of byte 10, and GetTag
            ' appends it as a decimal number.
            memoryCell.fID_N = CUInt((buffer(11) << 2) Or ((buffer(10) And &HC0) >> 6))
            ' First wavelength: byte 12 plus the low three bits of byte 13 as bits 8-10, stored
            ' directly in nm. For example, &H1E and &H05 give &H51E = 1310.
            memoryCell.wl_1 = CUInt(buffer(12) Or (CInt(buffer(13) And &H7) << 8))
            ' Power, reference and nominal values are little-endian signed 16-bit hundredths,
            ' which the getters divide by 100. Bytes &HCE and &HFF give -50, read as -0.50.
            memoryCell.pwr_1 = CShort(buffer(15) Or (CShort(buffer(16)) << 8))
            memoryCell.ref_1 = CShort(buffer(17) Or (CShort(buffer(18)) << 8))

            ' Only MemType 5 fills the serial number and wavelengths 2-4. For a meter cell these
            ' structure fields keep whatever they held before.
            If (MemType = 5) Then ' if this is a source test memory cell grab then extend some contents into a nom for each lambda
                memoryCell.snum = CUShort(buffer(21) Or ((CInt(buffer(22)) << 8)))
                memoryCell.nom_1 = CShort(buffer(19) Or (CShort(buffer(20)) << 8))
                ' The second wavelength uses the five upper bits of byte 13, left over from wl_1,
                ' as its low bits and the low six bits of byte 14 as its high bits.
                memoryCell.wl_2 = CUShort(((buffer(14) And &H3F) << 5) Or ((buffer(13) And &HF8) >> 3))
                memoryCell.pwr_2 = CShort(buffer(25) Or (CShort(buffer(26)) << 8))
                memoryCell.nom_2 = CShort(buffer(23) Or (CShort(buffer(24)) << 8))
                memoryCell.ref_2 = CShort(buffer(27) Or (CShort(buffer(28)) << 8))
                ' Wavelengths 3 and 4 are plain little-endian 16-bit values. Each heads an 8-byte
                ' block of wavelength, nominal, power and reference, starting at bytes 29 and 37.
                memoryCell.wl_3 = CUShort(buffer(29) Or (CInt(buffer(30)) << 8))
                memoryCell.pwr_3 = CShort(buffer(33) Or (CShort(buffer(34)) << 8))
                memoryCell.nom_3 = CShort(buffer(31) Or (CShort(buffer(32)) << 8))
                memoryCell.ref_3 = CShort(buffer(35) Or (CShort(buffer(36)) << 8))
                memoryCell.wl_4 = CUShort(buffer(37) Or (CInt(buffer(38)) << 8))
                memoryCell.pwr_4 = CShort(buffer(41) Or (CShort(buffer(42)) << 8))
                memoryCell.nom_4 = CShort(buffer(39) Or (CShort(buffer(40)) << 8))
                memoryCell.ref_4 = CShort(buffer(43) Or (CShort(buffer(44)) << 8))
            End If

            ' Set last, only after decoding is complete.
            Me.MemTransferred = True
            Return (True)

        End Function

        ''' <summary>
        ''' Transfers in a memory cell from the K2 EEPROM.
        ''' </summary>
        ''' <param name="EEaddr">Address of start of cell within EEPROM</param>
        ''' <returns>Returns if retrieval was successful</returns>
        Public Function TransferMemCell(ByVal EEaddr As UInteger) As Boolean
            ' Reset before the device check, so a failed or empty read leaves the getters at their
            ' defaults.
            MemTransferred = False
            MemSize = 0
            LambdaCount = 0

            ' check to see if we have a pointer to the RPC object
            If (m_pWelraVio Is Nothing) Then Return (False)

            ' Header byte layout: bit 2 marks an occupied cell, bits 5-7 hold the type, bit 4 the
            ' two-way master flag, and bits 0-1 the wavelength count minus one.
            Spaces(0) = m_pWelraVio.ReadEEPromByte(EEaddr)

            If ((Spaces(0) And 4) = 0) Then
                ' An empty cell counts as a successful read, but MemTransferred stays False.
                ' MemType is not updated on this path and keeps its previous value.
                Return (True)
            End If

            MemType = CInt(((Spaces(0) >> 5) And 7))

            ' Firmware 500 and up stores the wavelength count in the header; older firmware is
            ' taken to hold two wavelengths.
            If (m_pWelraVio.GetFirmwareVersion() >= 500) Then
                LambdaCount = ((Spaces(0) And &H3) + 1)
            Else
                LambdaCount = 2
            End If

            ' determine size of memory cell
            Select Case MemType
                ' Sizes include the header byte. Single-wavelength types fix LambdaCount at 1,
                ' overriding the header bits.
                Case DefineConstants.USERMEM_SOURCEDATA
                    MemSize = 6
                    LambdaCount = 1
                Case DefineConstants.USERMEM_METERDATA
                    MemSize = 8
                    LambdaCount = 1
                Case DefineConstants.USERMEM_RLMDATA
                    MemSize = 10
                    LambdaCount = 1
                Case DefineConstants.USERMEM_1WAYAUTOTEST_1WL
                    MemSize = 12
                    LambdaCount = 1
                Case DefineConstants.USERMEM_1WAYAUTOTEST
                    ' Five fixed bytes, then 7 per wavelength. Header &HA7 (type 5, count 4) gives
                    ' 5 + 28 = 33 bytes.
                    MemSize = (2 + 2 + 1 + (7 * (LambdaCount)))
                Case DefineConstants.USERMEM_2WAYAUTOTEST
                    ' Five fixed bytes, then 23 per wavelength. Header &HD7 (type 6, master bit
                    ' set, count 4) gives 5 + 92 = 97 bytes.
                    MemSize = (2 + 2 + 1 + (23 * (LambdaCount)))
                    BiMaster = (Spaces(0) And &H10) > 0
                Case Else
                    ' Type codes 0 and 7 have no layout here, so the read fails.
                    Return (False)
            End Select

            ' try some speedup by always trying to get data in a somewhat optimal mode.
            ' the ioctl is pretty sure which register it reads, so just always get
            ' data in units of 3 bytes, up to 24 byte at a time
            Dim lenBytes As Byte
            ' Count of 3-byte units, rounded up: 33 bytes gives (33 + 2) \ 3 = 11, and 97 gives
            ' 33.
            lenBytes = CType(((MemSize + 2) \ 3), Byte)
            ' When the block read fails, bytes 1 to MemSize - 1 are fetched one at a time from the
            ' addresses after EEaddr, keeping the header already in Spaces(0).
            If Not m_pWelraVio.ReadEEPromData(Spaces, lenBytes) Then
                Dim j As Integer
                For j = 1 To (MemSize - 1)
                    Spaces(j) = m_pWelraVio.ReadEEPromByte(CUInt(EEaddr + j))
                Next j
                ' Spaces(1) and Spaces(2) hold the nm add-ons that GetWavelength reads. Zeroing
                ' them on these units makes each wavelength an exact multiple of 5 nm above 600.
                If m_pWelraVio.GetFirmwareVersion <= 411 Then  ' hack to overcome bug in read out
                    Spaces(1) = 0
                    Spaces(2) = 0
                End If
            End If
            Me.MemTransferred = True
            Return (True)

        End Function

        ''' <summary>
        ''' Returns the stored type code even when no cell has been transferred, unlike the other
        ''' getters.
        ''' </summary>
        Public Function GetMemType() As Byte
            Return (CByte(Me.MemType))
        End Function

        ''' <summary>
        ''' Maps MemType to a readable name. For a cell read by TransferMem2000Cell, only the meter
        ''' and multi-wavelength one-way names can occur.
        ''' </summary>
        Public Function GetTypeString() As String
            If Not MemTransferred Then Return (False)
            Dim Description As String

            Select Case Me.MemType
                Case DefineConstants.USERMEM_METERDATA
                    Description = "Meter Data"
                Case DefineConstants.USERMEM_SOURCEDATA
                    Description = "Source Data"
                Case DefineConstants.USERMEM_RLMDATA
                    Description = "Return Loss Data"
                Case DefineConstants.USERMEM_1WAYAUTOTEST_1WL
                    Description = "1 Wavelength Source > Meter Auto Test"
                Case DefineConstants.USERMEM_1WAYAUTOTEST
                    Description = "Multi Wavelength Source > Meter Auto Test"
                Case DefineConstants.USERMEM_2WAYAUTOTEST
                    Description = "Multi Wavelength Bi-Dir Auto Test"
                Case Else
                    Description = "Unknown Memory Type"
            End Select

            Return (Description)

        End Function

        ''' <summary>
        ''' Valid after either transfer. When a transfer ends before the count is known,
        ''' TransferMem2000Cell leaves it at 1 and TransferMemCell at 0.
        ''' </summary>
        Public Function GetCount() As Byte
            Return (CByte(Me.LambdaCount))
        End Function

        Public Function GetRemoteSerialNo() As UInteger
            Dim SerialNo As UInteger

            If Not MemTransferred Then Return (CUInt(False))

            SerialNo = 0
            ' Firmware 2000 and up returns the decoded serial whatever the cell type. Older cells
            ' hold it big-endian in Spaces(3) (high byte) and Spaces(4) (low byte), and only the
            ' auto-test types have one; other types give 0.
            If (m_pWelraVio.GetFirmwareVersion() >= 2000) Then
                Return (Me.memoryCell.snum)
            End If

            Select Case MemType
                Case DefineConstants.USERMEM_1WAYAUTOTEST_1WL, DefineConstants.USERMEM_1WAYAUTOTEST, DefineConstants.USERMEM_2WAYAUTOTEST
                    SerialNo = Spaces(4) Or CUInt(CInt(Spaces(3)) << 8)
            End Select

            Return (SerialNo)
        End Function

        Public Function GetWavelength(ByVal wavelengthId As Byte) As Double
            ' Returns the wavelength in nm for the given index. It returns 0 when nothing was
            ' transferred, when the index is past LambdaCount - 1, or when the type has no
            ' wavelength.
            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            ' Packed cells already store nm values, so no code-byte conversion is needed.
            If (m_pWelraVio.GetFirmwareVersion() >= 2000) Then
                Select Case (wavelengthId)
                    Case 0
                        Return (Me.memoryCell.wl_1)
                    Case 1
                        Return (Me.memoryCell.wl_2)
                    Case 2
                        Return (Me.memoryCell.wl_3)
                    Case 3
                        Return (Me.memoryCell.wl_4)
                End Select
            End If

            Select Case (MemType)
                ' Single-wavelength types keep the code byte at offset 3 (source, meter, return
                ' loss) or offset 5 (single one-way test). The nm add-on is in the low three bits
                ' of Spaces(1).
                Case DefineConstants.USERMEM_SOURCEDATA, DefineConstants.USERMEM_METERDATA, DefineConstants.USERMEM_RLMDATA
                    Return (Stdafx.Codebyte2Wavelength(Spaces(3), Spaces(1)))
                Case DefineConstants.USERMEM_1WAYAUTOTEST_1WL
                    Return (Stdafx.Codebyte2Wavelength(Spaces(5), Spaces(1)))
                Case DefineConstants.USERMEM_1WAYAUTOTEST

                    ' Code bytes start each 7-byte wavelength record, at 5, 12, 19 and 26. The
                    ' add-ons are nibbles of Spaces(1) for wavelengths 0 and 1 and of Spaces(2)
                    ' for 2 and 3, and Codebyte2Wavelength keeps only their low three bits.
                    ' Spaces(12) = 142 with Spaces(1) = &H20 gives 600 + 710 + 2 = 1312 nm.
                    Select Case (wavelengthId)
                        Case 0
                            Return (Stdafx.Codebyte2Wavelength(Spaces(5), Spaces(1) And &H7))
                        Case 1
                            Return (Stdafx.Codebyte2Wavelength(Spaces(12), Spaces(1) >> 4))
                        Case 2
                            Return (Stdafx.Codebyte2Wavelength(Spaces(19), Spaces(2) And &H7))
                        Case 3
                            Return (Stdafx.Codebyte2Wavelength(Spaces(26), Spaces(2) >> 4))
                        Case Else
                    End Select
                Case DefineConstants.USERMEM_2WAYAUTOTEST
                    ' Same scheme with 23-byte records, so the code bytes are at 5, 28, 51 and 74.
                    Select Case (wavelengthId)
                        Case 0
                            Return (Stdafx.Codebyte2Wavelength(Spaces(5), Spaces(1) And &H7))
                        Case 1
                            Return (Stdafx.Codebyte2Wavelength(Spaces(28), Spaces(1) >> 4))
                        Case 2
                            Return (Stdafx.Codebyte2Wavelength(Spaces(51), Spaces(2) And &H7))
                        Case 3
                            Return (Stdafx.Codebyte2Wavelength(Spaces(74), Spaces(2) >> 4))
                        Case Else
                    End Select
            End Select

            Return (CDbl(0))
        End Function

        Public Function GetModulation() As Boolean
            If Not MemTransferred Then Return (False)

            ' Only source cells report modulation, taken from bit 7 of Spaces(4), the high byte of
            ' the stored power. ConvertModFix ignores that bit when decoding the power.
            Return ((MemType = DefineConstants.USERMEM_SOURCEDATA) AndAlso Not (0 = (Spaces(4) And (1 << 7))))

        End Function

        Public Function GetRemoteSourcePower(ByVal wavelengthId As Byte) As Double
            ' The power getters share one pattern. They return 0 when nothing was transferred or
            ' the index is past LambdaCount - 1. On firmware 2000 and up they return hundredths
            ' from the packed structure; otherwise they decode a 2-byte value at an offset chosen
            ' by MemType.
            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            ' On firmware 2000 and up, the nominal values serve as the remote source power.
            If (m_pWelraVio.GetFirmwareVersion() >= 2000) Then
                Select Case (wavelengthId)
                    Case 0
                        Return (CDbl(Me.memoryCell.nom_1) / 100)
                    Case 1
                        Return (CDbl(Me.memoryCell.nom_2) / 100)
                    Case 2
                        Return (CDbl(Me.memoryCell.nom_3) / 100)
                    Case 3
                        Return (CDbl(Me.memoryCell.nom_4) / 100)
                End Select
            End If

            Dim index As UInteger
            Select Case (MemType)
                Case DefineConstants.USERMEM_METERDATA
                    ' no source power in a meter memory cell
                Case DefineConstants.USERMEM_SOURCEDATA
                    ' Source cells store power in Spaces(4) and Spaces(5) in the ConvertModFix
                    ' format, the one that carries the modulation flag.
                    Return (Stdafx.ConvertModFix(Spaces(4), Spaces(5)))
                Case DefineConstants.USERMEM_RLMDATA
                    ' no local loutput power in an rl memory cell
                Case DefineConstants.USERMEM_1WAYAUTOTEST_1WL
                    Return (Stdafx.SpecialSigned2Double(Spaces(6), Spaces(7)))
                Case DefineConstants.USERMEM_1WAYAUTOTEST
                    ' Offset 6 in each 7-byte record; wavelength 2 reads Spaces(20) and
                    ' Spaces(21).
                    index = 6 + (7 * wavelengthId)
                    Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))
                Case DefineConstants.USERMEM_2WAYAUTOTEST
                    ' In each 23-byte record, remote and local values alternate in 2-byte pairs:
                    ' 6/8 source power, 10/12 reference, 14/16 power reading, 18/20 return loss,
                    ' 22/24 RL offset. BiMaster picks which value of a pair is remote. Wavelength
                    ' 1 with BiMaster False reads Spaces(29).
                    index = 6 + (23 * wavelengthId)
                    If (BiMaster) Then index = index + 2
                    Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))
                Case Else
            End Select

            Return (CDbl(False))

        End Function

        Public Function GetLocalReference(ByVal wavelengthId As Byte) As Double
            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            If (m_pWelraVio.GetFirmwareVersion() >= 2000) Then
                Select Case (wavelengthId)
                    Case 0
                        Return (CDbl(Me.memoryCell.ref_1) / 100)
                    Case 1
                        Return (CDbl(Me.memoryCell.ref_2) / 100)
                    Case 2
                        Return (CDbl(Me.memoryCell.ref_3) / 100)
                    Case 3
                        Return (CDbl(Me.memoryCell.ref_4) / 100)
                End Select
            End If

            Dim index As UInteger
            Select Case (MemType)
                Case DefineConstants.USERMEM_SOURCEDATA
                    ' Source and return loss cells store no reference, so 0 is returned.
                    Return (CDbl(0))
                Case DefineConstants.USERMEM_METERDATA
                    ' Meter cells hold the reference right after the power, at Spaces(6) and
                    ' Spaces(7).
                    Return (Stdafx.SpecialSigned2Double(Spaces(6), Spaces(7)))
                Case DefineConstants.USERMEM_RLMDATA
                    Return (CDbl(0))
                Case DefineConstants.USERMEM_1WAYAUTOTEST_1WL
                    Return (Stdafx.SpecialSigned2Double(Spaces(10), Spaces(11)))
                Case DefineConstants.USERMEM_1WAYAUTOTEST
                    index = 10 + (7 * wavelengthId)
                    Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))
                Case DefineConstants.USERMEM_2WAYAUTOTEST
                    ' Mirror of the remote getters: the local value is the second of the pair when
                    ' BiMaster is False. So wavelength 0 reads Spaces(12) when BiMaster is False
                    ' and Spaces(10) when it is True.
                    index = 10 + (23 * wavelengthId)
                    If Not (BiMaster) Then index = index + 2
                    Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))
                Case Else
            End Select

            Return (CDbl(False))

        End Function

        Public Function GetRemoteReference(ByVal wavelengthId As Byte) As Double
            Dim index As UInteger

            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            ' Only two-way cells store a far-end reference. This getter has no packed-structure
            ' branch, so cells read on firmware 2000 (types 2 and 5) give 0.
            If (MemType <> DefineConstants.USERMEM_2WAYAUTOTEST) Then Return (CDbl(0))

            index = 10 + (23 * wavelengthId)
            If (BiMaster) Then index = index + 2
            Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))

        End Function

        Public Function GetLocalPowerReading(ByVal wavelengthId As Byte) As Double
            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            If (m_pWelraVio.GetFirmwareVersion() >= 2000) Then
                Select Case (wavelengthId)
                    Case 0
                        Return (CDbl(Me.memoryCell.pwr_1) / 100)
                    Case 1
                        Return (CDbl(Me.memoryCell.pwr_2) / 100)
                    Case 2
                        Return (CDbl(Me.memoryCell.pwr_3) / 100)
                    Case 3
                        Return (CDbl(Me.memoryCell.pwr_4) / 100)
                End Select
            End If

            Dim index As UInteger
            Select Case (MemType)
                Case DefineConstants.USERMEM_METERDATA
                    ' Meter cells use the ConvertModFix format for the measured power, while the
                    ' reference after it uses SpecialSigned2Double.
                    Return (Stdafx.ConvertModFix(Spaces(4), Spaces(5)))
                Case DefineConstants.USERMEM_SOURCEDATA
                    Return (CDbl(0))
                Case DefineConstants.USERMEM_RLMDATA
                    Return (CDbl(0))
                Case DefineConstants.USERMEM_1WAYAUTOTEST_1WL, DefineConstants.USERMEM_1WAYAUTOTEST
                    ' Both one-way types read offset 8 of each 7-byte record with ConvertModFix,
                    ' whereas the two-way branch below uses SpecialSigned2Double.
                    index = 8 + (7 * wavelengthId)
                    Return (Stdafx.ConvertModFix(Spaces(index), Spaces(index + 1)))
                Case DefineConstants.USERMEM_2WAYAUTOTEST
                    ' Wavelength 0 reads Spaces(16) when BiMaster is False and Spaces(14) when it
                    ' is True.
                    index = 14 + (23 * wavelengthId)
                    If Not (BiMaster) Then index = index + 2
                    Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))
                Case Else
            End Select

            Return (CDbl(False))

        End Function

        Public Function GetRemotePowerReading(ByVal wavelengthId As Byte) As Double
            Dim index As UInteger

            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            If (MemType <> DefineConstants.USERMEM_2WAYAUTOTEST) Then Return (CDbl(0))

            index = 14 + (23 * wavelengthId)
            ' Takes the 16 side of the 14/16 pair when BiMaster is True, the opposite choice from
            ' GetLocalPowerReading.
            If (BiMaster) Then index = index + 2
            Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))

        End Function

        Public Function GetLocalReturnLoss(ByVal wavelengthId As Byte) As Double
            Dim index As UInteger

            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            ' Return loss exists only in return loss cells, decoded from Spaces(4)-(5) with
            ' ConvertModFix, and in two-way cells; every other type returns 0. Return loss cells
            ' have a LambdaCount of 1, so only index 0 reaches that branch.
            Select Case (MemType)
                Case DefineConstants.USERMEM_RLMDATA
                    Return (Stdafx.ConvertModFix(Spaces(4), Spaces(5)))
                Case DefineConstants.USERMEM_2WAYAUTOTEST
                    index = 18 + (23 * wavelengthId)
                    If Not (BiMaster) Then index = index + 2
                    Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))
            End Select

            Return (CDbl(0))

        End Function

        Public Function GetRemoteReturnLoss(ByVal wavelengthId As Byte) As Double
            Dim index As UInteger

            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            If (MemType <> DefineConstants.USERMEM_2WAYAUTOTEST) Then Return (CDbl(0))

            ' Wavelength 3 with BiMaster True reads Spaces(18 + 69 + 2) = Spaces(89) and
            ' Spaces(90).
            index = 18 + (23 * wavelengthId)
            If (BiMaster) Then index = index + 2
            Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))

        End Function

        Public Function GetLocalRLOffset(ByVal wavelengthId As Byte) As Double
            Dim index As UInteger

            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            Select Case (MemType)
                Case DefineConstants.USERMEM_RLMDATA
                    ' Return loss cells keep the offset right after the return loss, at
                    ' Spaces(6)-(7).
                    Return (Stdafx.SpecialSigned2Double(Spaces(6), Spaces(7)))
                Case DefineConstants.USERMEM_2WAYAUTOTEST
                    index = 22 + (23 * wavelengthId)
                    If Not (BiMaster) Then index = index + 2
                    Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))
            End Select

            Return (CDbl(0))

        End Function

        Public Function GetRemoteRLOffset(ByVal wavelengthId As Byte) As Double
            Dim index As UInteger

            If Not MemTransferred Then Return (CDbl(False))

            If (wavelengthId > (LambdaCount - 1)) Then Return (CDbl(False))

            If (MemType <> DefineConstants.USERMEM_2WAYAUTOTEST) Then Return (CDbl(0))

            ' Offset 22 is the last pair in each 23-byte record. The highest index reached is 93,
            ' for wavelength 3 with the +2 shift; plus one, it stays inside MemSize 97 and the
            ' 100-byte Spaces.
            index = 22 + (23 * wavelengthId)
            If (BiMaster) Then index = index + 2
            Return (Stdafx.SpecialSigned2Double(Spaces(index), Spaces(index + 1)))

        End Function

        Public Function GetTime() As String
            Dim timeStr As String
            Dim d As String

            d = ""
            If Not MemTransferred Then Return (d)

            ' Only the packed format records a time, so older cells give an empty string.
            If (Me.m_pWelraVio.GetFirmwareVersion() < 2000) Then Return (d)

            timeStr = New [String](New Char(5) {})
            ' No zero padding is applied: hour 9 and minute 5 give "9:5".
            timeStr = CUInt(Me.memoryCell.hour) & ":" & Me.memoryCell.min.ToString()
            d = timeStr

            Return (d)
        End Function

        Public Function GetTag() As String
            Dim tagStr As String
            Dim d As String

            d = ""
            If Not MemTransferred Then Return (d)

            If (Me.m_pWelraVio.GetFirmwareVersion() < 2000) Then Return (d)

            tagStr = New [String](New Char(7) {})
            ' Each 6-bit id becomes a character through idtoA, and the tag number follows in
            ' decimal. Ids 1, 10, 35 and 36 with number 7 give "1AZ 7".
            tagStr = Stdafx.idtoA(CByte(Me.memoryCell.fID_0)) & Stdafx.idtoA(CByte(Me.memoryCell.fID_1)) & Stdafx.idtoA(CByte(Me.memoryCell.fID_2)) & Stdafx.idtoA(Me.memoryCell.fID_3) & Me.memoryCell.fID_N
            d = tagStr

            Return (d)
        End Function

        Public Function GetDate() As String
            Dim dateStr As String
            Dim d As String

            d = ""
            If Not MemTransferred Then Return (d)

            If (Me.m_pWelraVio.GetFirmwareVersion() < 2000) Then Return (d)

            dateStr = New [String](New Char(8) {})
            ' Day, month and year are joined without separators or padding, so day 3, month 11 and
            ' year 23 give "31123".
            dateStr = CUInt(Me.memoryCell.day) & Me.memoryCell.mth.ToString() & CUInt(Me.memoryCell.year)
            d = dateStr

            Return (d)

        End Function

    End Class
#End Region

    ''' <summary> Helpers dot net functions. </summary>
    Module Stdafx
        Friend NotInheritable Class DefineConstants
            Public Const VI_GROUP_NONE As Integer = 0
            Public Const VI_GROUP_QUERY As Integer = 6
            Public Const VI_GROUP_METER As Integer = 7
            Public Const VI_GROUP_SOURCE As Integer = 8
            Public Const VI_GROUP_MEMORY As Integer = 9
            Public Const VI_GROUP_RETURN As Integer = 10

            Public Const KI_VI_TYPE_UNKNOWN = 0
            Public Const KI_VI_TYPE_METER = 1
            Public Const KI_VI_TYPE_SOURCE = 2
            Public Const KI_VI_TYPE_ATTENUATOR = 3
            Public Const KI_VI_TYPE_LOSS_TESTER = 4

            Public Const LCD_OLD = 0
            Public Const LCD_NEW = 1

            ''' <summary>
            ''' Codes 0-6 are the values of the 3-bit type field in bits 5-7 of a cell's header
            ''' byte, and netMemCell compares MemType against them.
            ''' </summary>
            Public Const USERMEM_UNUSED = 0
            Public Const USERMEM_SOURCEDATA = 1
            Public Const USERMEM_METERDATA = 2
            Public Const USERMEM_RLMDATA = 3
            Public Const USERMEM_1WAYAUTOTEST_1WL = 4
            Public Const USERMEM_1WAYAUTOTEST = 5
            Public Const USERMEM_2WAYAUTOTEST = 6

            Public Const IDTagIndexMax = 20
        End Class

        ''' <summary>
        ''' Target of TransferMem2000Cell's bit unpacking. The trailing comments give the packed bit
        ''' widths, while the field types here are wider.
        ''' </summary>
        Structure K2MemoryCell
            Public memCode As UShort '    : 4; // XXXX is the memory code stored as an even number between 0 and 14
            '    : 4; // unused
            Public year As UShort '     : 7; // unsigned: 0 - 99  (well, up to 127 anyways)
            Public mth As Byte '    : 4; // unsigned: 1 - 12
            Public day As UShort '     : 5; // unsigned: 1 - 31
            Public hour As UShort '    : 6; // unsigned: 0 - 23
            Public min As Byte  ' : 6; // unsigned: 0 - 59
            Public sec As UInteger '    : 6; // unsigned: 0 - 59
            Public fID_0 As UInteger ' : 6;
            Public fID_1 As UInteger ' : 6;
            Public fID_2 As UInteger ' : 6;
            Public fID_3 As Byte ' : 6;
            Public fID_N As UInteger ': 8;
            Public wl_1 As UInteger
            Public wl_2 As UShort
            Public pwr_1 As Short
            Public ref_1 As Short
            Public nom_1 As Short
            Public snum As UShort
            Public nom_2 As Short
            Public pwr_2 As Short
            Public ref_2 As Short
            Public wl_3 As UShort
            Public nom_3 As Short
            Public pwr_3 As Short
            Public ref_3 As Short
            Public wl_4 As UShort
            Public nom_4 As Short
            Public pwr_4 As Short
            Public ref_4 As Short
        End Structure


        ''' <summary>
        ''' Highest character id. idtoA shows it as '-', and AtoID returns it for any character it
        ''' does not recognise.
        ''' </summary>
        Private Const MAXALPHA As Integer = 37


        '    #define MAKEuint(lo, hi ) ((lo)+(hi*256))
        Public Function MAKEuint(ByVal lo As Object, ByVal hi As Object) As UInteger
            ' The arguments are Object, so the arithmetic is late bound; lo = &H34 and hi = &H12
            ' give &H1234 = 4660.
            Return CType((lo + hi * 256), UInteger)
        End Function
        '    #define MAKEshort(lo, hi ) ((lo)+(hi*256))
        Public Function MAKEshort(ByVal lo As Object, ByVal hi As Object) As Short
            ' Same sum as MAKEuint, returned as Short.
            Return CType((lo + hi * 256), Short)
        End Function
        '    #define TOPWR(x) ((double)(x)/100.0)
        Public Function ToPWR(ByVal x As Object) As Double
            ' Converts hundredths to units: 250 gives 2.5.
            Return CType((x / 100), Double)
        End Function
        '    #define LOBYTE( u )  (u % 256)
        Public Function LOByte(ByVal u As Object) As Byte
            ' For 4660, this gives 4660 Mod 256 = 52 (&H34).
            Return CType((u Mod 256), Byte)
        End Function
        '    #define HIBYTE( u )  ((u \ 256) % 256)
        Public Function HIByte(ByVal u As Object) As Byte
            ' For 4660, this gives 4660 \ 256 = 18 (&H12).
            Return CType(((u \ 256) Mod 256), Byte)
        End Function


        '/*****************************************************************************
        '*
        '*                                    Codebyte2Wavelength()
        '*
        '*  Description:
        '*
        '*      Converts from special code byte notation to wavelength:
        '*
        '*      lambda = 600 + 5 * code + code_add   (0 if code_add > 4)
        '*
        '* Parameters:
        '*
        '*      code : unsigned wavelength value in steps of 5 nm
        '*
        '*      code_add : additional nm, only the lower 3 bits are used
        '*
        '*****************************************************************************/
        Public Function Codebyte2Wavelength(ByVal code As Byte, ByVal codeAdd As Byte) As Double
            Dim Lambda As Double
            ' Masking here lets callers pass a whole nibble. code 142 with codeAdd 2 gives 600 +
            ' 710 + 2 = 1312.
            codeAdd = CType((codeAdd And &H7), Byte)
            If codeAdd > 4 Then
                Lambda = 0
            Else
                Lambda = 600 + 5 * code + codeAdd
            End If
            Return (Lambda)
        End Function

        Public Function SpecialSigned2Double(ByVal hiByte As Byte, ByVal loByte As Byte) As Double
            Dim dbm As Double
            Dim minus As Boolean
            ' Bit 7 of hiByte is the sign, its low seven bits are whole units, and loByte is
            ' decimal hundredths, with the magnitude capped at 99.99. &H85 with 50 gives -5.50.
            minus = ((hiByte And (1 << 7)) > 0)
            dbm = CType((hiByte And &H7F), Double)
            dbm = dbm + (CType(loByte, Double) / 100)
            If (dbm > 99.99) Then
                dbm = 99.99
            End If
            If (minus) Then
                dbm = -dbm
            End If

            Return (dbm)

        End Function

        Public Function ConvertModFix(ByVal hi As Byte, ByVal lo As Byte) As Double
            Dim u As UInteger
            ' A 14-bit magnitude in hundredths, with bit 14 as the sign and bit 15 ignored. hi
            ' &H41 and lo &H2C give u = &H412C, magnitude &H12C = 300, result -3.00.
            u = (lo Or (CUInt(hi) << 8))
            Dim retVal As Double
            retVal = CType((u And &H3FFFI), Double)
            retVal = retVal / 100
            If (u And &H4000I) Then
                retVal = -retVal
            End If
            Return (retVal)
        End Function

        Public Function Double2SpecialSigned(ByVal dbm As Double) As UInteger
            Dim minus As Boolean
            Dim u As UInteger
            Dim hi As UInteger
            Dim lo As UInteger
            ' Inverse of SpecialSigned2Double. -5.5 gives 100 * 5.505 = 550.5, truncated to 550,
            ' split into hi 5 and lo 50; the sign sets hi bit 7, giving &H8532 with the high byte
            ' in bits 8-15.
            minus = (dbm < 0)
            If minus Then dbm = -dbm

            '  can only handle 99.99dbm
            If dbm > 99.99 Then
                Return (&H0I)
            End If

            u = CUInt(Fix(100 * (dbm + 0.005)))

            hi = u \ 100
            lo = u Mod 100
            If minus Then hi = hi Or &H80I
            Return (lo Or (hi << 8))

        End Function

        '/*****************************************************************************
        '*
        '*                                    Wavelength2Codebyte ()
        '*
        '*  Description:
        '*
        '*      Converts from wavelength to code byte notation:
        '*
        '*      code = (lambda - 600) / 5, rounded; 0 if out of range
        '*
        '* Parameters:
        '*
        '*      Lambda : the wavelength (in nm) to be converted.
        '*
        '*****************************************************************************/
        Public Function Wavelength2Codebyte(ByVal Lambda As Double) As Byte
            Dim code As UInteger
            If (Lambda < 600) Then
                Return 0
            End If
            ' CType to UInteger rounds to nearest, ties to even. So 1312 nm gives 142.4 → 142,
            ' 1313 gives 142.6 → 143, and 1880 gives 256, which is past 255 and returns 0.
            code = CType(((Lambda - 600) / 5), UInteger)
            If (code > 255) Then
                Return 0
            End If
            Return CType(code, Byte)
        End Function
        '    #define idtoA( x ) ((x)<=9?(x)+'0':((x)==36?' ':((x)==37?'-':((x)-10+'A'))))
        Public Function idtoA(ByVal x As Byte) As Char
            ' The range checks run before the digit and letter formulas, so 36, 37 and larger ids
            ' never reach them. Ids 0-9 become digits and 10-35 become 'A'-'Z'; for example, 12
            ' gives 'C'.
            If x > MAXALPHA Then Return "_"c
            If x = 36 Then Return " "c
            If x = MAXALPHA Then Return "-"c
            If x <= 9 Then Return ChrW(x + &H30)

            Return ChrW(x - 10 + &H41)

        End Function
        Public Function AtoID(ByVal x As Char) As Byte
            ' Inverse of idtoA for digits, upper-case letters and space. Lower-case letters and
            ' any other character map to 37, which idtoA shows as '-'.
            If (x >= "0"c AndAlso x <= "9"c) Then Return CByte(Asc(x) - &H30)
            If (x >= "A"c AndAlso x <= "Z"c) Then Return CByte(Asc(x) - &H41 + 10)
            If (x = " "c) Then Return CByte(36)
            Return CByte(MAXALPHA)
        End Function

    End Module

End Namespace
