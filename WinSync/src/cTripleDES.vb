Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Class cTripleDES


    Private m_des As TripleDESCryptoServiceProvider        'The triple DES object

    '===============
    '=== Methods ===
    '===============

    'Constructor when a key is specified.  Otherwise, a hard-coded key is used
    Public Sub New(ByVal key As String)
        '    'Initialize the triple des class
        m_des = New TripleDESCryptoServiceProvider
        '    'Set the secret key for the triple des algorithm
        m_des.Key = TruncateHash(key, m_des.KeySize \ 8)
        '    'Set the initialization vector for the triple des algorithm
        m_des.IV = TruncateHash("", m_des.BlockSize \ 8)
    End Sub

    'Constructor when a key is not specified
    Public Sub New()
        '    'Initialize the triple des class
        m_des = New TripleDESCryptoServiceProvider
        '    'Set the secret key for the triple des algorithm
        m_des.Key = Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_24_BYTES")
        '    'Set the initialization vector for the triple des algorithm
        m_des.IV = Encoding.ASCII.GetBytes("IV_PLCHD")
    End Sub

    'Encrypt some text and return it as a Base64 string
    Public Function Encrypt(ByVal plaintext As String) As String
        '    'Translate the string into a byte array
        Dim buff() As Byte = UTF8Encoding.UTF8.GetBytes(plaintext)
        '    'Encrypt the string to an array of bytes
        Dim ms As New MemoryStream
        Dim crypto As New CryptoStream(ms, m_des.CreateEncryptor, CryptoStreamMode.Write)
        crypto.Write(buff, 0, buff.Length)
        crypto.FlushFinalBlock()
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    'Decrypt a string into a string of plaintext
    Public Function Decrypt(ByVal encryptedtext As String) As String
        '    'Translate the string into a byte array
        If encryptedtext.Length = 0 Then Return ""
        Dim buff() As Byte = Convert.FromBase64String(encryptedtext)
        '    'Decrypt the array of bytes
        Dim ms As New MemoryStream
        Dim crypto As New CryptoStream(ms, m_des.CreateDecryptor, CryptoStreamMode.Write)
        crypto.Write(buff, 0, buff.Length)
        crypto.FlushFinalBlock()
        Return UTF8Encoding.UTF8.GetString(ms.ToArray)
    End Function

    'Truncate the hash to the desired length
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider
        '    'Hash the key
        Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        '    'Truncate or pad the hash 
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    Private Function BytesToString(ByVal Input As Byte()) As String
        Dim Output As New Text.StringBuilder(Input.Length * 2)
        For Each B As Byte In Input
            Dim sH As String = Hex(B)
            If sH.Length = 1 Then sH = "0" + sH
            Output.Append(sH)
        Next B
        BytesToString = Output.ToString
    End Function

End Class
