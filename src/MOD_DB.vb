Imports System.Data.SqlClient

Module MOD_DB
    Public SQL As String

    Public DT00 As New DataTable

    ''' <summary>
    ''' Runs tQuery against the join server and returns the rows. On any failure it shows the
    ''' message in a box and returns the table as filled so far, often empty.
    ''' </summary>
    Function CustomSelectQueryJoinServer(tQuery As String) As DataTable
        Dim DT As New DataTable("CostomSelectQuery")
        Try
            Dim Con As New SqlConnection
            Dim sqlCMD As New SqlCommand
            Dim strCon As String

            ' The host comes from the ZALVEVEL_JOIN_SERVER environment variable, or "db.example"
            ' when it is unset. The login comes from the JoinUID and JoinPWD app settings.
            strCon = "Server=" & If(Environment.GetEnvironmentVariable("ZALVEVEL_JOIN_SERVER"), "db.example") & ";"
            strCon = strCon & "Database=appdb;"
            strCon = strCon & "UID=" & Configuration.ConfigurationManager.AppSettings("JoinUID") & ";"
            strCon = strCon & "PWD=" & Configuration.ConfigurationManager.AppSettings("JoinPWD") & ";"

            Con.ConnectionString = strCon
            Con.Open()
            ' 600 seconds, or ten minutes, before a long query times out.
            sqlCMD.CommandTimeout = 600
            sqlCMD.Connection = Con
            sqlCMD.CommandText = tQuery
            ' CloseConnection ties the connection to the reader, so closing the reader also closes
            ' the connection.
            DT.Load(sqlCMD.ExecuteReader(CommandBehavior.CloseConnection))

            If Con.State = ConnectionState.Open Then Con.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AppERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand)

        End Try

        Return DT

    End Function

    ''' <summary>
    ''' Same flow as the join-server query, but it connects through GetConSrt, so the x1st fields
    ''' must be loaded first, for example by Read1stInfoXML.
    ''' </summary>
    Function CustomSelectQuery(tQuery As String) As DataTable
        Dim DT As New DataTable("CostomSelectQuery")
        Try
            Dim Con As New SqlConnection
            Dim sqlCMD As New SqlCommand

            Con.ConnectionString = GetConSrt()
            Con.Open()
            sqlCMD.CommandTimeout = 600
            sqlCMD.Connection = Con
            sqlCMD.CommandText = tQuery
            DT.Load(sqlCMD.ExecuteReader(CommandBehavior.CloseConnection))

            If Con.State = ConnectionState.Open Then Con.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AppERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand)

        End Try

        Return DT

    End Function

    Function GetConSrt() As String

        Dim strCon As String

        strCon = "Server=" & MOD_TYPE.x1stServer & "," & MOD_TYPE.x1stDBPORT & ";"
        strCon = strCon & "Database=" & MOD_TYPE.x1stDB & ";"
        strCon = strCon & "UID=" & MOD_TYPE.x1stID & ";"
        strCon = strCon & "PWD=" & MOD_TYPE.x1stPW & ";"

        GetConSrt = strCon
    End Function

End Module
