Imports System.Text
Imports System.Xml

Module MOD_XML

    ''' <summary>
    ''' Writes ver.xml in JC_RUNFOLDER as APPINFO/PGVER holding JC_PGVER, and ReadOldVerXML reads
    ''' the same element back into oldPgVer.
    ''' </summary>
    Public Sub CreateXmlVer()
        ' Succeeds without change when the folder already exists.
        MOD_DOWNLOAD.MakeFolderRPT(JC_RUNFOLDER)

        Dim writer As New XmlTextWriter(JC_RUNFOLDER & "\ver.xml", Encoding.UTF8)
        writer.WriteStartDocument()
        writer.WriteStartElement("APPINFO")

        writer.WriteStartElement("PGVER")
        writer.WriteValue(JC_PGVER)
        writer.WriteEndElement()

        writer.WriteEndElement()
        writer.Close()
    End Sub

    ''' <summary>
    ''' Pt only changes where 1stinfo.xml is written. The folder created is still JC_RUNFOLDER, and
    ''' Read1stInfoXML reads only from JC_RUNFOLDER.
    ''' </summary>
    Public Sub CreateXml1stInfo(Optional Pt As String = "")
        MOD_DOWNLOAD.MakeFolderRPT(JC_RUNFOLDER)
        Dim JOIN_PATH As String

        If Pt = "" Then
            JOIN_PATH = JC_RUNFOLDER & "\1stinfo.xml"
        Else
            JOIN_PATH = Pt & "\1stinfo.xml"
        End If

        If System.IO.File.Exists(JOIN_PATH) Then
            System.IO.File.Delete(JOIN_PATH)
        End If

        Dim writer As New XmlTextWriter(JOIN_PATH, Encoding.UTF8)
        writer.WriteStartDocument()
        writer.WriteStartElement("APPINFO")

        writer.WriteStartElement("CONTYPE")
        writer.WriteValue(x1stCONTYPE)
        writer.WriteEndElement()

        writer.WriteStartElement("COMPANYID")
        writer.WriteValue(x1stCompanyID)
        writer.WriteEndElement()

        writer.WriteStartElement("SEL")
        ' SEL falls back to empty text when x1stSEL is Nothing, so the element is still written.
        writer.WriteValue(If(x1stSEL, ""))
        writer.WriteEndElement()

        writer.WriteStartElement("FIRSTSERVER")
        writer.WriteValue(x1stServer)
        writer.WriteEndElement()
        writer.WriteStartElement("FIRSTDB")
        writer.WriteValue(x1stDB)
        writer.WriteEndElement()
        writer.WriteStartElement("FIRSTDBPORT")
        writer.WriteValue(x1stDBPORT)
        writer.WriteEndElement()
        writer.WriteStartElement("FIRSTID")
        ' The ID and password are stored encrypted. Read1stInfoXML decrypts them with MakeDEC
        ' under the same passphrase and gets an empty string for any value that fails to decrypt.
        writer.WriteValue(MOD_3DES.MakeENC(x1stID))
        writer.WriteEndElement()
        writer.WriteStartElement("FIRSTPW")
        writer.WriteValue(MOD_3DES.MakeENC(x1stPW))
        writer.WriteEndElement()

        writer.WriteEndElement()
        writer.Close()
    End Sub

    ''' <summary>
    ''' Returns True after loading PGVER into oldPgVer, or False with oldPgVer cleared when ver.xml
    ''' does not exist.
    ''' </summary>
    Public Function ReadOldVerXML() As Boolean
        Dim xmldoc As XmlDocument
        xmldoc = New XmlDocument

        If System.IO.File.Exists(JC_RUNFOLDER & "\ver.xml") Then
            xmldoc.Load(JC_RUNFOLDER & "\ver.xml")

            ' Only the first APPINFO element is read, and a file missing APPINFO or PGVER raises
            ' an exception instead of returning False.
            oldPgVer = xmldoc.GetElementsByTagName("APPINFO").Item(0)("PGVER").InnerText

        Else
            oldPgVer = ""
            xmldoc = Nothing
            Return False
        End If

        xmldoc = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Loads the x1st connection fields from 1stinfo.xml so GetConSrt can build its string, and
    ''' returns False when the file is absent.
    ''' </summary>
    Public Function Read1stInfoXML() As Boolean
        Dim xmldoc As XmlDocument
        xmldoc = New XmlDocument

        If System.IO.File.Exists(JC_RUNFOLDER & "\1stinfo.xml") Then
            xmldoc.Load(JC_RUNFOLDER & "\1stinfo.xml")
            Dim elme As XmlNodeList

            elme = xmldoc.GetElementsByTagName("APPINFO")

            x1stCONTYPE = elme(0)("CONTYPE").InnerText
            x1stCompanyID = elme(0)("COMPANYID").InnerText
            x1stSEL = elme(0)("SEL").InnerText
            x1stServerOLD = elme(0)("FIRSTSERVER").InnerText
            x1stServer = elme(0)("FIRSTSERVER").InnerText
            x1stDB = elme(0)("FIRSTDB").InnerText
            x1stDBPORT = elme(0)("FIRSTDBPORT").InnerText
            x1stID = MOD_3DES.MakeDEC(elme(0)("FIRSTID").InnerText)
            x1stPW = MOD_3DES.MakeDEC(elme(0)("FIRSTPW").InnerText)
        Else
            ' Only a message is shown here. Nothing exits, so the caller must act on the False
            ' result.
            MessageBox.Show("시스템정보가 없습니다. (종료합니다. 관리자에게 문의하세요!)", "AppERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return False
        End If

        xmldoc = Nothing
        Return True
    End Function

End Module
