' Converts text to and from Base64, using Encoding.Default for the bytes in both directions, so
' decoding must run with the same default encoding.
Imports System.Text

Public Class Class_base64

    Public Shared Function ToBase64(ByVal sText As String) As String
        Return Convert.ToBase64String(Encoding.Default.GetBytes(sText))
    End Function

    Public Shared Function FromBase64(ByVal sText As String) As String
        Dim b As Byte() = Convert.FromBase64String(sText)
        Return Encoding.Default.GetString(b)
    End Function

End Class
