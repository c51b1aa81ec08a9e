''' <summary>
''' Wraps Class_3DES with the fixed passphrase Pass3DES: MakeENC encrypts text, and MakeDEC decrypts
''' it, returning an empty string when decryption raises a CryptographicException.
''' </summary>
Module MOD_3DES
    Public Const Pass3DES As String = "<3DES_PASSPHRASE>"

    Function MakeENC(tTEXT As String) As String
        Dim tdes As New Class_3DES(Pass3DES)

        Return tdes.EncryptData(tTEXT)
    End Function

    Function MakeDEC(tTEXT As String) As String
        Dim retData As String = ""
        Dim tdes As New Class_3DES(Pass3DES)
        Try
            retData = tdes.DecryptData(tTEXT)
        Catch ex As System.Security.Cryptography.CryptographicException
            retData = ""
        End Try
        Return retData
    End Function

End Module
