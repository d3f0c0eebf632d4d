' Shared conversions for the module's memory: hex text to bytes and the one-byte check code.
Public Class CommonLogic
    ''' <summary>
    ''' Turns hex text, two digits a byte, into its bytes: "556E6C6B" gives 55 6E 6C 6B.
    ''' </summary>
    Public Shared Function HexStringToByteArray(ByVal hex As String) As Byte()
        Dim bytes(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
        Next
        Return bytes
    End Function

    ''' <summary>
    ''' The low eight bits of the sum of the page's bytes from index first up to, not including,
    ''' index last (both in hex), as two uppercase hex digits.
    ''' </summary>
    Public Shared Function GetChecksum(ByVal hexPage As String, ByVal first As String, ByVal last As String) As String
        Dim bytes As Byte() = HexStringToByteArray(hexPage)
        Dim sum As Integer = 0
        For i As Integer = Convert.ToInt32(first, 16) To Convert.ToInt32(last, 16) - 1
            sum += bytes(i)
        Next
        Return (sum And &HFF).ToString("X2")
    End Function
End Class
