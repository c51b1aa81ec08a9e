' Stand-in for Microsoft SQL Server, so that ZalveVel runs and is tested where no SQL Server can be had.
' It listens on 127.0.0.1 at the port on its command line and speaks the part of TDS that
' System.Data.SqlClient uses for MOD_DB's calls: pre-login (no encryption), login (the database named
' in it) and SQL batches. It hands the SQL text to SQLite and sends back the columns and rows that
' SQLite computed, each value as NVARCHAR text, or SQLite's error as an error token.
' Each database is the schema file loaded into SQLite, then the rows of <data folder>/<database>.sql.
' Usage: mono SqlServerStandIn.exe <port> <schema.sql> <data folder>
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Public Module SqlServerStandIn
    Private ReadOnly Databases As New Dictionary(Of String, SqliteConnection)(StringComparer.OrdinalIgnoreCase)

    Public Sub Main(args As String())
        For Each dataFile As String In Directory.GetFiles(args(2), "*.sql")
            Dim db As New SqliteConnection("Data Source=:memory:")
            db.Open()
            Using cmd As New SqliteCommand(File.ReadAllText(args(1)) & File.ReadAllText(dataFile), db)
                cmd.ExecuteNonQuery()
            End Using
            Databases(Path.GetFileNameWithoutExtension(dataFile)) = db
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim db As SqliteConnection = Nothing
            Dim type As Byte
            Dim message As Byte() = ReadMessage(stream, type)
            While message IsNot Nothing
                Select Case type
                    Case &H12 ' pre-login: VERSION 15.0, ENCRYPTION not supported
                        Send(stream, New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                    Case &H10 ' login: the database named at offset 68
                        Dim name As String = Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, 68), BitConverter.ToUInt16(message, 70) * 2)
                        If Databases.TryGetValue(name, db) Then
                            Send(stream, LoginAck())
                        Else
                            Send(stream, ErrorReply(4060, "Cannot open database """ & name & """ requested by the login."))
                            Exit While
                        End If
                    Case &H1 ' SQL batch: the text follows ALL_HEADERS
                        Dim headers As Integer = BitConverter.ToInt32(message, 0)
                        Send(stream, RunBatch(db, Encoding.Unicode.GetString(message, headers, message.Length - headers)))
                End Select
                message = ReadMessage(stream, type)
            End While
        End Using
    End Sub

    Private Function LoginAck() As Byte()
        Dim out As New MemoryStream
        Dim w As New BinaryWriter(out)
        Dim progName As String = "SqlServerStandIn"
        w.Write(CByte(&HAD))
        w.Write(CUShort(10 + progName.Length * 2))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) ' SQL_TSQL, TDS 7.4
        WriteBVarChar(w, progName)
        w.Write(New Byte() {15, 0, 0, 0})
        WriteDone(w, 0, 0)
        Return out.ToArray()
    End Function

    Private Function RunBatch(db As SqliteConnection, sql As String) As Byte()
        Dim out As New MemoryStream
        Dim w As New BinaryWriter(out)
        Try
            SyncLock db
                Using cmd As New SqliteCommand(sql, db), reader As SqliteDataReader = cmd.ExecuteReader()
                    Dim rows As Long = 0
                    If reader.FieldCount > 0 Then
                        w.Write(CByte(&H81))
                        w.Write(CUShort(reader.FieldCount))
                        For i As Integer = 0 To reader.FieldCount - 1
                            ' user type, flags (nullable), NVARCHAR(4000), collation
                            w.Write(0UI)
                            w.Write(CUShort(1))
                            w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                            WriteBVarChar(w, reader.GetName(i))
                        Next
                        While reader.Read()
                            w.Write(CByte(&HD1))
                            For i As Integer = 0 To reader.FieldCount - 1
                                If reader.IsDBNull(i) Then
                                    w.Write(&HFFFFUS)
                                Else
                                    Dim value As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                                    w.Write(CUShort(value.Length))
                                    w.Write(value)
                                End If
                            Next
                            rows += 1
                        End While
                    Else
                        rows = reader.RecordsAffected
                    End If
                    WriteDone(w, &H10, rows)
                End Using
            End SyncLock
        Catch ex As SqliteException
            Return ErrorReply(50000, ex.Message)
        End Try
        Return out.ToArray()
    End Function

    Private Function ErrorReply(number As Integer, text As String) As Byte()
        Dim out As New MemoryStream
        Dim w As New BinaryWriter(out)
        w.Write(CByte(&HAA))
        w.Write(CUShort(14 + text.Length * 2))
        w.Write(number)
        w.Write(New Byte() {1, 16}) ' state, class
        w.Write(CUShort(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
        w.Write(New Byte() {0, 0}) ' server and procedure names
        w.Write(1) ' line
        WriteDone(w, 2, 0)
        Return out.ToArray()
    End Function

    Private Sub WriteBVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Sub WriteDone(w As BinaryWriter, status As UShort, rows As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(rows)
    End Sub

    ' A message is one or more packets: type, status (1: last), length (big-endian, with the 8-byte header), SPID, packet ID, window.
    Private Function ReadMessage(stream As NetworkStream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadExactly(stream, header) Then Return Nothing
            type = header(0)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadExactly(stream, body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadExactly(stream As NetworkStream, buffer As Byte()) As Boolean
        Dim done As Integer = 0
        While done < buffer.Length
            Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    Private Sub Send(stream As NetworkStream, payload As Byte())
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, payload.Length - offset)
            Dim last As Boolean = offset + size = payload.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = packetId
            Array.Copy(payload, offset, packet, 8, size)
            stream.Write(packet, 0, packet.Length)
            offset += size
            packetId = CByte((packetId + 1) Mod 256)
            If last Then Exit Do
        Loop
    End Sub

End Module
