Option Strict On
Option Explicit On

Imports System.Text

Namespace FDT.Runtime

    ''' <summary>
    ''' String conversions of the run-time.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public NotInheritable Class CRTConvStr

        Private Sub New()
        End Sub

        Public Shared Function NothingToEmptyString(ByVal astrText As String) As String
            If astrText Is Nothing Then Return String.Empty
            Return astrText
        End Function

        ''' <summary>
        ''' Hex text, two digits a byte, blanks allowed between bytes, to bytes; abReverse gives
        ''' them in reverse order. Text that is no hex throws.
        ''' </summary>
        Public Shared Function HexStrToByteArray(ByVal astrHex As String, ByVal abReverse As Boolean) As Byte()
            Dim strHex As String = NothingToEmptyString(astrHex).Replace(" ", "")
            If strHex.Length Mod 2 <> 0 Then Throw New FormatException("Odd number of hex digits in '" & astrHex & "'.")
            Dim bytes(strHex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = Convert.ToByte(strHex.Substring(2 * i, 2), 16)
            Next
            If abReverse Then Array.Reverse(bytes)
            Return bytes
        End Function

        ''' <summary>Bytes to hex text, two upper case digits a byte, no blanks.</summary>
        Public Shared Function ByteArrayToHexStr(ByVal aBytes As Byte()) As String
            Dim text As New StringBuilder()
            If aBytes IsNot Nothing Then
                For Each b As Byte In aBytes
                    text.Append(b.ToString("X2"))
                Next
            End If
            Return text.ToString()
        End Function

    End Class

End Namespace
