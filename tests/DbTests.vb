Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The SQL Server stand-in of stubs/ on a free port, with a join database (appdb) and a company database,
' and an HTTP server on 127.0.0.1 that serves the update files of HttpFolder.
Public Class ServersFixture
    Public ReadOnly DbPort As Integer = FreePort()
    Public ReadOnly HttpPort As Integer = FreePort()
    Public ReadOnly HttpFolder As String = NewFolder()

    Public Sub New()
        Dim data As String = NewFolder()
        File.WriteAllText(Path.Combine(data, "appdb.sql"),
            "INSERT INTO View_CompanyInfo (CID, CIDPGNAME, remoteip, dbname, dbport, dbid, dbpw) VALUES ('C01', 'ERP', '127.0.0.1', 'company', '" & DbPort & "', 'erp', 'pw');")
        ' Two programs share site C01: the ERP rows and one HR row, so the download test can check
        ' that only ERP's files arrive; upfolder and downfolder give one file a served subfolder
        ' and another a target subfolder.
        File.WriteAllText(Path.Combine(data, "company.sql"),
            "INSERT INTO a_1st_info (SITEID, SEL, RUNPG, PGVER) VALUES ('C01', 'ERP', 'APP.EXE', '2'), ('C01', 'HR', 'HR.EXE', '9');" &
            "INSERT INTO A_1st_UpdateList (site, SEL, ExtFrom, UPFILENAME, upfolder, downfolder) VALUES " &
            "('C01', 'ERP', '2', 'app.exe', '', ''), ('C01', 'ERP', '2', 'a.dll', 'lib', ''), ('C01', 'ERP', '2', 'b.dll', '', 'plugins'), ('C01', 'HR', '2', 'hr.exe', '', '');")
        Dim schema As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")
        ' Main loops forever accepting clients, so it runs on a background thread that ends with
        ' the test process.
        Dim db As New Thread(Sub() SqlServerStandIn.Main({DbPort.ToString(), schema, data})) With {.IsBackground = True}
        db.Start()

        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & HttpPort & "/")
        listener.Start()
        Dim http As New Thread(
            Sub()
                Do
                    Dim context As HttpListenerContext = listener.GetContext()
                    ' A request path maps onto HttpFolder, e.g. /erp/LIB/A.DLL.ZIP reads
                    ' HttpFolder/erp/LIB/A.DLL.ZIP; any path with no file gets 404 and an empty
                    ' body.
                    Dim served As String = Path.Combine(HttpFolder, context.Request.Url.AbsolutePath.TrimStart("/"c))
                    If File.Exists(served) Then
                        Dim body As Byte() = File.ReadAllBytes(served)
                        context.Response.ContentLength64 = body.Length
                        context.Response.OutputStream.Write(body, 0, body.Length)
                    Else
                        context.Response.StatusCode = 404
                    End If
                    context.Response.Close()
                Loop
            End Sub) With {.IsBackground = True}
        http.Start()

        For tries As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", DbPort)
                End Using
                Exit For
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free port; the probe is stopped at once so the real server
        ' can bind it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Public Shared Function NewFolder() As String
        NewFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(NewFolder)
    End Function
End Class

''' <summary>
''' One ServersFixture is shared by every test of this class; test parallelization is off because
''' the tests set shared globals.
''' </summary>
Public Class DbTests
    Implements IClassFixture(Of ServersFixture)

    Private ReadOnly Servers As ServersFixture

    Public Sub New(servers As ServersFixture)
        Me.Servers = servers
        x1stCONTYPE = "LOCAL" : x1stCompanyID = "C01" : x1stSEL = "ERP"
        x1stServer = "127.0.0.1" : x1stDBPORT = servers.DbPort.ToString() : x1stDB = "company"
        x1stID = "erp" : x1stPW = "pw"
    End Sub

    <Fact>
    Public Sub CustomSelectQueryReadsTheCompanyDatabaseOfGetConSrt()
        Dim found As DataTable = CustomSelectQuery("SELECT * FROM a_1st_info WHERE SITEID = 'C01' AND SEL = 'HR'")
        Assert.Equal(1, found.Rows.Count)
        Assert.Equal("HR.EXE", found.Rows(0).Item("RUNPG").ToString)
    End Sub

    <Fact>
    Public Sub CustomSelectQueryJoinServerFindsTheCompanyOnTheSetServer()
        ' The join server is given as "host,port" through the environment.
        Environment.SetEnvironmentVariable("ZALVEVEL_JOIN_SERVER", "127.0.0.1," & Servers.DbPort)
        Dim found As DataTable = CustomSelectQueryJoinServer("SELECT * FROM View_CompanyInfo WHERE CID = 'C01' AND CIDPGNAME = 'ERP' ")
        Assert.Equal(1, found.Rows.Count)
        Assert.Equal({"127.0.0.1", "company", Servers.DbPort.ToString()},
                     {found.Rows(0).Item("remoteip").ToString, found.Rows(0).Item("dbname").ToString, found.Rows(0).Item("dbport").ToString})
    End Sub

    <Fact>
    Public Async Function FileDownLoadPutsEachUpdateFileInTheRunFolder() As Task
        ' Files are served under erp/ with .ZIP appended; the lib upfolder is served from LIB.
        Directory.CreateDirectory(Path.Combine(Servers.HttpFolder, "erp", "LIB"))
        For Each served As String In {"APP.EXE", "LIB/A.DLL", "B.DLL", "HR.EXE"}
            File.WriteAllText(Path.Combine(Servers.HttpFolder, "erp", served & ".ZIP"), "content of " & served)
        Next
        ' A fresh run folder, so the checks below see only this download's files.
        JC_RUNFOLDER = ServersFixture.NewFolder()
        JC_PGVER = "2" : JC_HTTP_PORT = Servers.HttpPort.ToString() : JC_HTTP_FOLDER = "erp"

        ' no message loop here: the awaits go on without the form's context
        WindowsFormsSynchronizationContext.AutoInstall = False
        Using form As New A_ReportDownload
            ' a failed download stops on a message box: give it up after a while
            Dim download As Task(Of Boolean) = form.FileDownLoad()
            ' WhenAny returns whichever finishes first, so the test fails if the 30 second delay
            ' wins.
            Assert.Same(download, Await Task.WhenAny(download, Task.Delay(30000)))
            Assert.True(download.Result)
        End Using
        Assert.Equal("content of APP.EXE", File.ReadAllText(Path.Combine(JC_RUNFOLDER, "APP.EXE")))
        ' The test expects a file taken from a served subfolder to land directly in the run
        ' folder, and downfolder to become a subfolder there.
        Assert.Equal("content of LIB/A.DLL", File.ReadAllText(Path.Combine(JC_RUNFOLDER, "A.DLL")))
        Assert.Equal("content of B.DLL", File.ReadAllText(Path.Combine(JC_RUNFOLDER, "PLUGINS", "B.DLL")))
        ' hr.exe belongs to the HR program, not ERP, so it must not be downloaded.
        Assert.False(File.Exists(Path.Combine(JC_RUNFOLDER, "HR.EXE")))
    End Function

End Class
