Imports WelsaNix.General
Namespace TaltaDor
Public Class SecureData

    Const ModNum As Integer = 70

    Public bSecureTag As Boolean
    Public bSecureData As Boolean
    Public bDataIsSecure As Boolean

    Public dSecureValue As Double

    Public Sub InitSecureStatus(ByVal bStatus As Boolean)
        bSecureData = bStatus 'temporary, until we can generate a file variable and
        'make readbacks possible
        If bSecureData Then
            bDataIsSecure = True 'To indicate potential corrupt data (manual file changes)
        Else
            bDataIsSecure = False 'always False if not SecureData
        End If
    End Sub

    Public Function FileAuthenticate(ByVal fname As String) As Integer
        Dim fo As IO.StreamReader
        Dim currFileData As String
        Dim crcStartAddress As Integer
        Dim compCrcStr As String = ""
        Dim retVal As Integer = 0 ' default = Invalid
        ' Validate for empty file name to prevent unhandled file exceptions
        If fname = "" Then
            Exit Function
        End If
        Try
            fo = New IO.StreamReader(fname)
            currFileData = fo.ReadToEnd
            fo.Close()
            ' Find incorrect file end - take the real file data only.
            crcStartAddress = InStr(20, currFileData, "xcheck: ")

            If crcStartAddress <> 0 Then
                crcStartAddress = crcStartAddress + 8
                compCrcStr = Mid(currFileData, crcStartAddress, 10)
            End If
            retVal = DataAuthenticate(Mid$(currFileData, 1, crcStartAddress + 5), compCrcStr)
        Catch e As Exception
            GerrorMessenger(ModNum, 4, e.Message)
        End Try
        Return retVal
    End Function

    Public Function DataAuthenticate(ByVal Buffer As String, ByVal crcStr As String) As Integer
        Dim expCheckValue As Byte
        Dim expCrcHi As Byte
        Dim expCrcLo As Byte
        Dim expCrcVal As UShort
        Dim retVal As Integer = 0 ' default = Invalid
        ' Must verify the Length before handling full data
        Try
            If Len(crcStr) = 10 Then
                expCrcHi = Convert.ToByte(Mid(crcStr, 3, 2), 16)
                expCrcLo = Convert.ToByte(Mid(crcStr, 5, 2), 16)
                expCheckValue = CByte(Convert.ToByte(Mid(crcStr, 1, 2), 16) xor expCrcLo)
                If expCheckValue <> &HA1 Then 'corrupt data
                    retVal = 2
                    Return retVal
                End If
                expCrcVal = Convert.ToUInt16(Mid(crcStr, 7, 4), 16)
                Buffer = Chr(expCrcHi) & Chr(expCrcLo) & Buffer & vbCrLf
                'CRC calculations for prvious rev had the following error: it excluded the
                'terminating CrLf at the end of the file. It also excluded the CrLf at the beginning of the 
                '{xcheck: dd dd dddd} line. The file will not pass authentication if these chars have been altered/lost.
                If CRC16KI(Buffer) = expCrcVal Then 'Good file
                    retVal = 1
                Else
                    retVal = 3
                End If
            Else
                retVal = 4 'wrong CRC length
            End If
        Catch e As Exception
            GerrorMessenger(ModNum, 4, e.Message)
        End Try
        Return retVal
    End Function

    Public Sub SaveAuthenticFile(ByVal fname As String)
        Try
            Dim chkSumVal As Byte
            Dim CrcValue As UShort
            Dim crcHighByte As Byte
            Dim crcLowByte As Byte
            Dim randByte1 As Byte
            Dim randByte2 As Byte
            Dim currFileData As String
            Dim concatData As String
            Dim fileIntegrityString As String
            Dim fo As IO.StreamReader = New IO.StreamReader(fname)
            currFileData = fo.ReadToEnd
            fo.Close()

            Randomize()
            randByte1 = CByte(Int(128 * Rnd()) + 128) 'Modification (10/30/09)
            randByte2 = CByte(Int(128 * Rnd()) + 128) 'Modification (10/30/09)
            chkSumVal = randByte2 Xor &HA1
            fileIntegrityString = " {xcheck: " & ConvertHex(chkSumVal) & ConvertHex(randByte1) & ConvertHex(randByte2)
            concatData = currFileData & vbCrLf & fileIntegrityString
            CrcValue = CRC16KI(Chr(randByte1) & Chr(randByte2) & concatData & vbCrLf)
            crcHighByte = CrcValue \ 256 'MSByte Value
            crcLowByte = CrcValue Mod 256 'LSByte Value

            Dim myw As IO.StreamWriter = New IO.StreamWriter(fname)
            myw.Write(concatData & ConvertHex(crcHighByte) & ConvertHex(crcLowByte) & "}" & vbCrLf)
            myw.Close()
        Catch e As Exception
            GerrorMessenger(ModNum, 5, e.Message)
        End Try
    End Sub

    ' GenerateChecksum builds the scrambled {xcheck:..ddd} string, converted to hex
    Public Function GenerateChecksum(ByVal sBuffer As String) As String
        Dim chkSumVal As Byte
        Dim CrcValue As UShort
        Dim crcHighByte As Byte
        Dim crcLowByte As Byte
        Dim myStr As String = ""
        Dim sRnd1, sRnd2 As Byte
        Try
            Randomize()
            sRnd1 = CByte(Int(128 * Rnd()) + 128)
            sRnd2 = CByte(Int(128 * Rnd()) + 128)
            chkSumVal = sRnd2 Xor &HA1
            crcValue = CRC16KI(Chr(sRnd1) & Chr(sRnd2) & sBuffer & vbCrLf)
            crcHighByte = CrcValue \ 256 'MSByte Value
            crcLowByte = CrcValue Mod 256 'LSByte Value
            myStr = ConvertHex(chkSumVal) & ConvertHex(sRnd1) & ConvertHex(sRnd2) & ConvertHex(crcHighByte) & ConvertHex(crcLowByte)
        Catch e As Exception
            GerrorMessenger(ModNum, 5, e.Message)
        End Try
        Return MyStr
    End Function

    Public Function ConvertHex(ByVal ByteNum As Byte) As String
        Dim myStr As String
        Dim Tens As Integer
        Dim Units As Integer
        Tens = ByteNum \ 16
        Units = ByteNum - Tens * 16
        Tens = CInt(IIf(Tens > 9, 87, 48)) + Tens
        Units = CInt(IIf(Units > 9, 87, 48)) + Units
        myStr = Chr(Tens) + Chr(Units)
        Return myStr
    End Function

    ' Calculate the CRC16
    Public Function CRC16KI(ByVal Buffer As String) As UShort
        Dim ptr As Integer
        Dim idx As Integer
        Dim CRC16 As UShort
        Dim UintVal As UShort
        For ptr = 0 To Buffer.Length - 1
            UintVal = CUShort(Asc(Buffer.Chars(ptr)) << 8)
            CRC16 = CRC16 Xor UintVal
            For idx = 0 To 7
                If CRC16 And &H8000 Then
                    CRC16 = ((CRC16 << 1) Xor &H1201) And &HFFFF
                Else
                    CRC16 = (CRC16 << 1) And &HFFFF
                End If
            Next
        Next
        CRC16 = CRC16 Xor &H510
        Return CRC16
    End Function

    Sub New()
        bSecureData = False
        bDataIsSecure = False
        Try
            If bIsNewKITS Then
                bSecureTag = IIf(InStr(GetKITSEnvTag("KITS Secure Data"), "FALSE") > 0, False, True)
            Else
                If bIsLoadKITS Then
                    'temporary until we can generate a file variable and secure these
                    If IIf(m_hidden.GetVariable("Secure Data") = "TRUE", True, False) Then bSecureData = True
                    ' end temporary
                    'secure data status read from file
                    If IIf(m_hidden.GetVariable("Data Is Secure") = "TRUE", True, False) Then bDataIsSecure = True
                End If
            End If
        Catch e As Exception
            GerrorMessenger(ModNum, 1, e.Message)
        End Try
    End Sub
End Class
End Namespace
