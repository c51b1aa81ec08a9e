Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports ZalveVel.MOD_DOWNLOAD
Imports ZalveVel.MOD_XML

''' <summary>
''' Runs as an updater form: when shown, it loads startup settings and, for remote connections,
''' replaces the database server and credentials with values from a company lookup. It then loads
''' program, FTP and HTTP settings from a_1st_info and kills running copies of the target program.
''' If the locally stored version equals the server's, it launches the program and ends. Otherwise
''' DownStart awaits FileDownLoad, which downloads each listed file over HTTP into an UPDATE staging
''' folder and copies it into the run folder, then writes the version file and launches the program.
''' The methods share module-level variables (x1st*, JC_*, DT00), which are filled and read in that
''' order.
''' </summary>
Public Class A_ReportDownload

    Private Sub A_ReportDownload_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        '기본 시스템파일 호출 및 실행시간 비교 로직 수행
        Read1stInfoXML()
        ' Only the two remote connection types take the server, database, port and credentials
        ' from the company view; other types keep the values Read1stInfoXML loaded.
        If x1stCONTYPE = "외부연결" Or x1stCONTYPE = "REMOTE" Then
            'FTP 서버 DB 접속 후 해당 업체에 대한 접속환경 확인
            '-------------------------------------------------------
            DT00 = CustomSelectQueryJoinServer("SELECT * FROM View_CompanyInfo WHERE CID = '" & Replace(x1stCompanyID, "'", "''") & "' AND CIDPGNAME = '" & Replace(x1stSEL, "'", "''") & "' ")
            ' With no matching company row, End terminates the whole application, not only this
            ' form.
            If DT00.Rows.Count = 0 Then
                MessageBox.Show("해당 업체코드 혹은 확인코드가 다릅니다.", "", MessageBoxButtons.OK)
                DT00.Dispose()
                DT00 = Nothing
                End
            Else
                If x1stCONTYPE = "외부연결" Or x1stCONTYPE = "REMOTE" Then
                    x1stServer = DT00.Rows(0).Item("remoteip").ToString
                Else
                    x1stServer = DT00.Rows(0).Item("localip").ToString
                End If
                x1stDB = DT00.Rows(0).Item("dbname").ToString
                x1stDBPORT = DT00.Rows(0).Item("dbport").ToString
                x1stID = DT00.Rows(0).Item("dbid").ToString
                x1stPW = DT00.Rows(0).Item("dbpw").ToString
            End If
        End If

        '기본 시스템파일 호출 및 실행시간 비교 로직 수행
        If Readinfo() = False Then
            ' Readinfo has already shown its own message; this second one comes just before the
            ' application ends, because no program settings were loaded.
            MessageBox.Show("Code not found. program exit.", "", MessageBoxButtons.OK)
            End
        End If

        ' 실행중인 파일 종료
        For Each proc As Process In Process.GetProcessesByName(JC_RUNPG.ToUpper.Replace(".EXE", ""))
            ' Running copies are killed before any download so that files about to be overwritten
            ' in the run folder are not held open. For example, "app.exe" becomes the process name
            ' "APP".
            proc.Kill()
        Next

        ' 버전을 확인하여 다운로드 여부 수행
        ReadOldVerXML()
        ' This is a plain string comparison, so any difference between the two versions, in either
        ' direction, triggers a full download.
        If oldPgVer = JC_PGVER Then
            labTOTAL.Text = "Updated Version."
            '-----------------------------------
            ' PROGRAM SCRIPT 실행
            Dim ProcessStartInfo As New ProcessStartInfo(JC_RUNFOLDER & "\" & JC_RUNPG) With {.UseShellExecute = True, .Verb = "open"}
            ' UseShellExecute with "open" starts the file through its registered handler, so
            ' JC_RUNPG is not limited to an executable.
            Process.Start(ProcessStartInfo)
            '------------------------------------------------------
            Me.Close()
            End
        End If

        '업데이트후 PROGRAM 업데이트
        DownStart()
    End Sub

    Private Sub FileCopyToMain(tDownDesFile As String, tDownDesFile2 As String)
        ' Overwrite is True, so files from an earlier install in the run folder are replaced.
        File.Copy(tDownDesFile, tDownDesFile2, True)
    End Sub


    ''' <summary>
    ''' Fills the JC_* settings from the first row matching SITEID and SEL, ignoring any further
    ''' rows. On no match it disposes DT00 and returns False.
    ''' </summary>
    Private Function Readinfo() As Boolean
        DT00 = CustomSelectQuery("SELECT * FROM a_1st_info WHERE SITEID = '" & Replace(x1stCompanyID, "'", "''") & "' AND SEL = '" & Replace(x1stSEL, "'", "''") & "' ")
        If DT00.Rows.Count = 0 Then
            MessageBox.Show("해당 코드가 없습니다. 등록후 사용하세요. ", "", MessageBoxButtons.OK)
            DT00.Dispose()
            DT00 = Nothing
            Return False
        Else
            JC_DBSERVER = DT00.Rows(0).Item("dbSERVER").ToString
            JC_DBNAME = DT00.Rows(0).Item("dbNAME").ToString
            JC_DBID = DT00.Rows(0).Item("dbID").ToString
            JC_DBPW = DT00.Rows(0).Item("dbPW").ToString
            JC_RUNPG = DT00.Rows(0).Item("RUNPG").ToString
            JC_RUNFOLDER = DT00.Rows(0).Item("RUNFOLDER").ToString
            JC_PGVER = DT00.Rows(0).Item("PGVER").ToString
            JC_LOGINEXE = DT00.Rows(0).Item("LOGINEXE").ToString
            JC_DBPORT = DT00.Rows(0).Item("DBPORT").ToString
            JC_FTP_PORT = DT00.Rows(0).Item("FTP_PORT").ToString
            JC_FTP_ID = DT00.Rows(0).Item("FTP_ID").ToString
            JC_FTP_PW = DT00.Rows(0).Item("FTP_PW").ToString
            JC_FTP_FOLDER = DT00.Rows(0).Item("FTP_FOLDER").ToString
            JC_HTTP_PORT = DT00.Rows(0).Item("HTTP_PORT").ToString
            JC_HTTP_FOLDER = DT00.Rows(0).Item("HTTP_FOLDER").ToString
            Return True
        End If
    End Function

    ''' <summary>
    ''' Each WebClient created in DownloadFile raises this handler, which drives the per-file bar.
    ''' TotalBytesToReceive is -1 when the server sends no length.
    ''' </summary>
    Private Sub DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)

        ' 진행률
        pgrFile.Value = e.ProgressPercentage

        'label에 퍼센테이지, 받은 바이트, 전체 바이트 표시
        labSingle.Text = e.ProgressPercentage & "% |" & e.BytesReceived & " bytes out of " & e.TotalBytesToReceive & " bytes retrieven."

    End Sub

    ''' <summary>
    ''' This handler only reports the outcome and resets the per-file display. Errors reach
    ''' FileDownLoad through the task awaited in DownloadFile.
    ''' </summary>
    Private Sub DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs)
        If e.Cancelled Then
            MessageBox.Show("The download has been cancelled")
        ElseIf e.Error IsNot Nothing Then
            MessageBox.Show("An error ocurred while trying to download file")
        Else
            '진행바 초기화
            pgrFile.Value = 0
            '라벨 초기화
            labSingle.Text = ""


        End If
    End Sub

    ''' <summary>
    ''' As an Async Sub it lets the Shown handler return at once. Each await resumes on the UI
    ''' thread, so the progress controls can be updated directly.
    ''' </summary>
    Private Async Sub DownStart()

        Dim vDone As Boolean = False
        Try
            vDone = Await FileDownLoad()
        Catch ex As WebException
            vDone = False
        End Try
        ' Writing the version file after success makes the next start match JC_PGVER and skip the
        ' download.
        If vDone = True Then
            ' VER 파일 생성
            CreateXmlVer()
            '-----------------------------------
            ' PROGRAM SCRIPT 실행
            Dim ProcessStartInfo As New ProcessStartInfo(JC_RUNFOLDER & "\" & JC_RUNPG) With {.UseShellExecute = True, .Verb = "open"}
            Process.Start(ProcessStartInfo)
            '------------------------------------------------------
            Me.Close()
            End
        Else
            MessageBox.Show("업데이트가 정상적으로 완료되지 않았습니다.", "", MessageBoxButtons.OK)
            Me.Close()
            End
        End If
    End Sub

    ''' <summary>
    ''' For remote connections it resolves the server again, so the download host comes from
    ''' REMOTEIP. It returns False when either lookup finds no rows.
    ''' </summary>
    Public Async Function FileDownLoad() As Task(Of Boolean)
        '---------------------------------------------------------------------------------------------
        If x1stCONTYPE = "외부연결" Or x1stCONTYPE = "REMOTE" Then
            ' DB 접속 정보 확인.
            DT00 = CustomSelectQueryJoinServer("select * from view_CompanyInfo where cid = '" & Replace(x1stCompanyID, "'", "''") & "' and cidpgname = '" & Replace(x1stSEL, "'", "''") & "' ")
            If DT00.Rows.Count = 0 Then
                MessageBox.Show("해당 업체코드가 확인되지 않았습니다. ", "", MessageBoxButtons.OK)
                DT00.Dispose()
                DT00 = Nothing
                Return False
            Else
                x1stServer = DT00.Rows(0).Item("REMOTEIP").ToString
                x1stDB = DT00.Rows(0).Item("dbname").ToString
                x1stDBPORT = DT00.Rows(0).Item("dbport").ToString
                x1stID = DT00.Rows(0).Item("dbid").ToString
                x1stPW = DT00.Rows(0).Item("dbpw").ToString
            End If
        End If
        '------------------------------------------------------------
        DT00 = CustomSelectQuery("SELECT * FROM A_1st_UpdateList where ExtFrom = '" & Replace(JC_PGVER, "'", "''") & "' AND site = '" & Replace(x1stCompanyID, "'", "''") & "' and SEL = '" & Replace(x1stSEL, "'", "''") & "' ")
        ' Update rows are keyed by ExtFrom, which is matched against the server version JC_PGVER
        ' read by Readinfo.
        If DT00.Rows.Count = 0 Then
            MessageBox.Show("해당 코드가 없습니다. 등록후 사용하세요. ", "", MessageBoxButtons.OK)
            DT00.Dispose()
            DT00 = Nothing
            Return False
        End If
        '------------------------------------------------------------
        Dim vDBMAX As Short
        ' vDBMAX is the last row index, while the overall bar's maximum is the row count.
        vDBMAX = DT00.Rows.Count - 1
        pgrTotal.Maximum = DT00.Rows.Count
        '------------------------------------------------------------------------
        DeleteFileDES(JC_RUNFOLDER & "\UPDATE")
        MakeFolderRPT(JC_RUNFOLDER & "\UPDATE")
        '-------------------------------------------------------------------------------------------
        Dim downOriFile, downDesFile, downDesFile2 As String
        Dim vC As Short
        For vC = 0 To vDBMAX
            Dim tUPFILENAME As String = DT00.Rows(vC).Item("UPFILENAME").ToString.ToUpper
            Dim SourceURL As String = "http://" & x1stServer & ":" & JC_HTTP_PORT & "/" & JC_HTTP_FOLDER
            Dim upFOLDER As String = DT00.Rows(vC).Item("upfolder").ToString.ToUpper
            Dim downFOLDER As String = DT00.Rows(vC).Item("downfolder").ToString.ToUpper
            If upFOLDER.Trim = "" Then
                downOriFile = SourceURL & "/" & tUPFILENAME & ".ZIP"
            Else
                downOriFile = SourceURL & "/" & upFOLDER & "/" & tUPFILENAME & ".ZIP"
            End If
            If downFOLDER.Trim = "" Then
                downDesFile = JC_RUNFOLDER & "\UPDATE\" & tUPFILENAME
                downDesFile2 = JC_RUNFOLDER & "\" & tUPFILENAME
            Else
                downDesFile = JC_RUNFOLDER & "\UPDATE\" & downFOLDER & "\" & tUPFILENAME
                downDesFile2 = JC_RUNFOLDER & "\" & downFOLDER & "\" & tUPFILENAME
                ' Both target folders are created first, because WebClient does not create missing
                ' directories for the destination file.
                MakeFolderRPT(JC_RUNFOLDER & "\" & downFOLDER)
                MakeFolderRPT(JC_RUNFOLDER & "\UPDATE\" & downFOLDER)
            End If
            ' Files are downloaded one at a time, and each is copied into place before the next
            ' starts.
            Await DownloadFile(downOriFile, downDesFile)
            FileCopyToMain(downDesFile, downDesFile2)
            '-----------------------------------------------------------------
            Dim vPct As Short
            ' For example, with 3 rows, after the second file vC = 1 gives 2/3*100 = 66.67, which
            ' rounds to 67%.
            vPct = Math.Round(((vC + 1) / (vDBMAX + 1)) * 100)
            labTOTAL.Text = "파일점검 전체 진행율 : " & vC + 1 & "/" & vDBMAX + 1 & " ( " & vPct & "% )"
            pgrTotal.Value = vC + 1
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each file gets its own WebClient, disposed after the awaited download. Removing the handlers
    ''' before adding them keeps exactly one subscription of each.
    ''' </summary>
    Private Async Function DownloadFile(tORI_URL As String, tDES_FILENAME As String) As Task
        Using WebClient As New Net.WebClient
            RemoveHandler WebClient.DownloadFileCompleted, AddressOf DownloadFileCompleted
            RemoveHandler WebClient.DownloadProgressChanged, AddressOf DownloadProgressChanged
            AddHandler WebClient.DownloadFileCompleted, AddressOf DownloadFileCompleted
            AddHandler WebClient.DownloadProgressChanged, AddressOf DownloadProgressChanged

            Await WebClient.DownloadFileTaskAsync(tORI_URL, tDES_FILENAME)
        End Using
    End Function

End Class
