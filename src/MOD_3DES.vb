Module MOD_3DES
    Public Const Pass3DES As String = "<3DES_PASSPHRASE>"

    Function MakeENC(tTEXT As String) As String
        Dim retData As String = ""
        Dim strPASS As String = Pass3DES
        Dim tdes As New Class_3DES(strPASS)

        retData = tdes.EncryptData(tTEXT)
        Return retData
    End Function

    Function MakeDEC(tTEXT As String) As String
        Dim retData As String = ""
        Dim strTEXT As String = tTEXT
        Dim strPASS As String = Pass3DES
        Dim tdes As New Class_3DES(strPASS)
        Try
            retData = tdes.DecryptData(strTEXT)
        Catch ex As System.Security.Cryptography.CryptographicException
            retData = ""
        End Try
        Return retData
    End Function

End Module
