Imports System.IO
Public NotInheritable Class Crypt
    ''' <summary>
    ''' Key and IV are set once in the constructor, so text only decrypts with an instance built
    ''' from the same key string.
    ''' </summary>
    Friend TripleDes As New Security.Cryptography.TripleDESCryptoServiceProvider

    ''' <summary>
    ''' Five characters give 10 UTF-16 bytes, block padding raises them to two 8-byte blocks of 16
    ''' bytes, and Base64 turns those 16 bytes into 24 characters.
    ''' </summary>
    Public Function Verschlüsseln(ByVal Daten As String) As String
        Dim btData As Byte() = Text.Encoding.Unicode.GetBytes(Daten)
        Dim MS As MemoryStream = New MemoryStream()
        Dim CS As Security.Cryptography.CryptoStream = New Security.Cryptography.CryptoStream(MS, TripleDes.CreateEncryptor(), Security.Cryptography.CryptoStreamMode.Write)
        CS.Write(btData, 0, btData.Length)
        CS.FlushFinalBlock()
        Return Convert.ToBase64String(MS.ToArray)
    End Function

    Public Function Entschlüsseln(ByVal Daten As String) As String
        ' Text that is not Base64 makes FromBase64String throw FormatException.
        Dim btData As Byte() = Convert.FromBase64String(Daten)
        Dim MS As MemoryStream = New MemoryStream()
        Dim CS As Security.Cryptography.CryptoStream = New Security.Cryptography.CryptoStream(MS, TripleDes.CreateDecryptor(), Security.Cryptography.CryptoStreamMode.Write)
        CS.Write(btData, 0, btData.Length)
        CS.FlushFinalBlock()
        Return Text.Encoding.Unicode.GetString(MS.ToArray)
    End Function

    Public Sub New(ByVal Schlüssel As String)
        ' The default 192-bit key needs 24 bytes, so the 20-byte SHA-1 digest gets four zero bytes
        ' appended by ReDim Preserve.
        TripleDes.Key = BerechneHash(Schlüssel, TripleDes.KeySize \ 8)
        ' The 64-bit block keeps the first 8 digest bytes, and the IV never depends on the key
        ' string.
        TripleDes.IV = BerechneHash("", TripleDes.BlockSize \ 8)
    End Sub

    Private Function BerechneHash(ByVal Schlüssel As String, ByVal Länge As Integer) As Byte()
        Dim SHA As New Security.Cryptography.SHA1CryptoServiceProvider
        Dim btKey As Byte() = Text.Encoding.Unicode.GetBytes(Schlüssel)
        Dim btHash As Byte() = SHA.ComputeHash(btKey)
        ReDim Preserve btHash(Länge - 1)
        Return btHash
    End Function
End Class
