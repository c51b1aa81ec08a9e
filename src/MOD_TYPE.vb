''' <summary>
''' Global connection and program settings shared across modules. Read1stInfoXML fills the x1st
''' fields, CreateXml1stInfo writes them, and GetConSrt builds a connection string from them.
''' JC_RUNFOLDER and JC_PGVER give the location and version for the XML files.
''' </summary>
Module MOD_TYPE
    Public oldPgVer As String

    '올인원서버 FTP
    Public xSiteServer As String
    Public xSiteDB As String
    Public xSiteDBPORT As String
    Public xSiteID As String
    Public xSitePW As String

    '최초접속
    Public x1stCONTYPE As String
    Public x1stCompanyID As String
    Public x1stSEL As String
    Public x1stServer As String
    Public x1stDB As String
    Public x1stDBPORT As String
    Public x1stID As String
    Public x1stPW As String
    Public x1stCompanyPW As String
    Public x1stUSERID As String
    ''' <summary>
    ''' Keeps the server value as loaded from 1stinfo.xml, even if x1stServer is changed later.
    ''' </summary>
    Public x1stServerOLD As String

    Public JC_DBSERVER As String
    Public JC_DBNAME As String
    Public JC_DBID As String
    Public JC_DBPW As String
    Public JC_RUNPG As String
    Public JC_RUNFOLDER As String
    Public JC_PGVER As String
    Public JC_LOGINEXE As String

    Public JC_DBPORT As String

    Public JC_FTP_PORT As String
    Public JC_FTP_ID As String
    Public JC_FTP_PW As String
    Public JC_FTP_FOLDER As String

    Public JC_HTTP_PORT As String
    Public JC_HTTP_FOLDER As String

End Module
