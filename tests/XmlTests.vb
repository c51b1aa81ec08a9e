Imports System.IO
Imports Xunit

Public Class XmlTests

    <Fact>
    Public Sub FirstInfoWrittenByCreateXml1stInfoReadsBack()
        ' A new random folder that is not created here, so nothing from other tests is read back.
        JC_RUNFOLDER = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        x1stCONTYPE = "REMOTE" : x1stCompanyID = "C01" : x1stSEL = "ERP"
        x1stServer = "127.0.0.1" : x1stDB = "company" : x1stDBPORT = "14330"
        x1stID = "user1" : x1stPW = "pw'1"
        CreateXml1stInfo()
        ' The globals are cleared so the asserts see only what Read1stInfoXML loads; the quote in
        ' the password checks that it survives the round trip.
        x1stCONTYPE = "" : x1stCompanyID = "" : x1stSEL = "" : x1stServer = ""
        x1stDB = "" : x1stDBPORT = "" : x1stID = "" : x1stPW = ""

        Assert.True(Read1stInfoXML())
        Assert.Equal({"REMOTE", "C01", "ERP", "127.0.0.1", "company", "14330", "user1", "pw'1"},
                     {x1stCONTYPE, x1stCompanyID, x1stSEL, x1stServer, x1stDB, x1stDBPORT, x1stID, x1stPW})
        ' The user ID must not appear as plain text in the written file.
        Assert.DoesNotContain("user1", File.ReadAllText(Path.Combine(JC_RUNFOLDER, "1stinfo.xml")))
    End Sub

    <Fact>
    Public Sub ReadOldVerXMLGivesTheVersionThatCreateXmlVerWrote()
        JC_RUNFOLDER = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' Before CreateXmlVer runs there is no version file, so the read fails and oldPgVer stays
        ' empty.
        Assert.False(ReadOldVerXML())
        Assert.Equal("", oldPgVer)
        JC_PGVER = "2024.05.1"
        CreateXmlVer()
        Assert.True(ReadOldVerXML())
        Assert.Equal("2024.05.1", oldPgVer)
    End Sub

    <Fact>
    Public Sub MakeDecOfAnotherCipherGivesEmpty()
        ' Sixteen zero bytes in Base64 are expected to give an empty string rather than an
        ' exception.
        Assert.Equal("", MakeDEC(Convert.ToBase64String(New Byte(15) {})))
    End Sub

End Class
