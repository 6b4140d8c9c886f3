' Base for device classes that send and receive bytes through either a HID device or an RS232
' port, with m_usb choosing which for every call. findTheHid sets m_usb from the HID search, so it
' decides the transport for the calls that follow; open always goes to the RS232 object.
Namespace LanreLix
Public Class kiDevice
    Protected Sub New()
        ' pEvents is Shared, so each construction of a derived device replaces the instance seen
        ' by all of them.
        pEvents = New kits.CEvents
        pRS232 = New KIRS232.RS232
        pHID = New KIRS232.HID
        m_usb = False
    End Sub

    Protected Overridable Sub close()
        If m_usb Then
            pHID.Close()
            ' Closing the HID switches later calls back to the RS232 object.
            m_usb = False
        Else
            pRS232.Close()
        End If
    End Sub

    Protected Function write(ByVal txbuf() As Byte, ByVal numBytes As Integer) As Boolean
        If m_usb Then
            Return pHID.Write(txbuf, numBytes)
        Else
            Return pRS232.Write(txbuf, numBytes)
        End If
    End Function

    Protected Function read(ByRef rxbuf() As Byte, ByVal numBytes As Integer) As Integer
        Try
            If m_usb Then
                Return pHID.Read(rxbuf, numBytes)
            Else
                Return pRS232.Read(rxbuf, numBytes)
            End If
        Catch ex As Exception
            ' After the message the function ends without a Return, so read yields 0.
            MsgBox("Error in read, buffer is: " & If(rxbuf Is Nothing, "", BitConverter.ToString(rxbuf)))
        End Try
    End Function

    Protected Overridable Function opened() As Boolean
        If m_usb Then
            Return pHID.Opened
        Else
            Return pRS232.Opened
        End If
    End Function

    Protected Sub purgeComm()
        If m_usb Then
            pHID.PurgeComm()
        Else
            pRS232.PurgeComm()
        End If
    End Sub

    Protected Sub setWaitTime(ByVal mSec As Integer)
        If m_usb Then
            pHID.SetWaitTime(mSec)
        Else
            pRS232.SetWaitTime(mSec)
        End If
    End Sub

    Protected Function getTimeout() As Integer
        If m_usb Then
            Return pHID.getTimeout()
        Else
            Return pRS232.getTimeout()
        End If
    End Function

    Protected Function findTheHid() As Boolean
        ' The search result is kept as the transport choice, so a failed search leaves all later
        ' calls on RS232.
        m_usb = pHID.FindTheHid

        Return m_usb
    End Function

    Protected Function open(ByVal port As Byte, ByVal baud As Integer) As Byte
        Return CByte(pRS232.Open(port, baud))
    End Function

    Public Shared pEvents As kits.CEvents

    Protected m_usb As Boolean
    Private pRS232 As KIRS232.RS232
    Private pHID As KIRS232.HID
End Class
End Namespace
