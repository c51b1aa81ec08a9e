Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts or decrypts text, using the 3DES encryption algorithm.
''' </summary>
Public NotInheritable Class Class_3DES

    ' encryption algorithm to use
    Private TripleDes As New TripleDESCryptoServiceProvider

    ''' <summary>
    ''' Method to truncate a hash
    ''' </summary>
    ''' <param name="key">the text to be hashed</param>
    ''' <param name="length">the bit-length of the hash</param>
    ''' <returns>byte array with the hash</returns>
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()

        Dim sha1 As New SHA1CryptoServiceProvider

        ' Hash the key 
        Dim keyBytes() As Byte =
            System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash 
        ReDim Preserve hash(length - 1)
        Return hash

    End Function

    ''' <summary>
    ''' Initialization
    ''' </summary>
    ''' <param name="key">An arbitrary string</param>
    ''' <remarks>
    ''' The key won't be stored in the object.
    ''' It is used to generate a hash, which is used as the key.
    ''' </remarks>
    Sub New(ByVal key As String)

        ' Initialize the crypto provider.
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)

    End Sub

    ''' <summary>
    ''' Encrypt some text and return a string suitable for passing in a URL.
    ''' </summary>
    ''' <param name="plaintext">the text to be encrypted</param>
    ''' <returns>Base64 encoded string of the ciphertext of the text</returns>
    ''' <remarks>
    ''' ciphertext of "" is ""
    ''' </remarks>
    Public Function EncryptData(ByVal plaintext As String) As String

        ' Convert the plaintext string to a byte array. 
        Dim plaintextBytes() As Byte =
            System.Text.Encoding.Unicode.GetBytes(plaintext)

        ' Create the stream.
        Dim ms As New System.IO.MemoryStream
        Dim EncStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write)

        ' Write the encrypted text to the stream.
        EncStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        EncStream.FlushFinalBlock()

        ' Convert from byte array to Base64 string so it can be used in URLs, etc.
        Return Convert.ToBase64String(ms.ToArray)

    End Function

    ''' <summary>
    ''' Decrypt some text
    ''' </summary>
    ''' <param name="encryptedtext">A Base64 string, returned by EncryptData</param>
    ''' <returns>The decrypted text</returns>
    ''' <remarks>
    ''' Invalid input could crash the program.
    ''' </remarks>
    Public Function DecryptData(ByVal encryptedtext As String) As String

        ' Convert the ciphertext string from Base64 to a byte array.
        Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedtext)

        ' Create the stream.
        Dim ms As New System.IO.MemoryStream
        Dim DecStream As _
            New CryptoStream(ms, TripleDes.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Write)

        ' Write the decrypted data to the stream.
        DecStream.Write(encryptedBytes, 0, encryptedBytes.Length)
        DecStream.FlushFinalBlock()

        ' Convert from byte array to string.
        Return System.Text.Encoding.Unicode.GetString(ms.ToArray)

    End Function
End Class
