' Stand-in for the Tvmaid recorder server (replaces Tvmaid, which can't be had here). It keeps the
' tables reserve and auto_record in a SQLite database (Mono.Data.Sqlite) built from a seed SQL file
' and answers the web API TVReserveList calls:
'   /webapi/GetTable?sql=SELECT ...          runs the SELECT, answers [0,[[col,...],...]] (JSON)
'   /webapi/SetReserveStatus?id=N&status=S   sets reserve.status of id N, answers [0,"OK"]
'   /epg.html, /auto-record-edit.html?id=N   plain pages
' Errors answer [1,"message"] with status 404 or 500.
' reserve.status is a bit set: 1 = enabled; the other bits (2 = follows the event, ...) are kept.
' Start: mono StandIns.exe tvmaid PORT SEEDFILE [DBFILE]   (stubs/tvmaid/seed.sql)
Public Class TvmaidServer
    Inherits HttpStandIn

    Private ReadOnly dbPath As String
    Private ReadOnly tempDb As Boolean
    Private ReadOnly db As Mono.Data.Sqlite.SqliteConnection
    Private ReadOnly json As New System.Web.Script.Serialization.JavaScriptSerializer()

    ' Builds a fresh database from the seed file, in dbFile or in a temporary file.
    Public Sub New(ByVal port As Integer, ByVal seedSqlFile As String, Optional ByVal dbFile As String = Nothing)
        MyBase.New(port)
        tempDb = dbFile Is Nothing
        dbPath = If(tempDb, Path.GetTempFileName(), dbFile)
        If File.Exists(dbPath) Then File.Delete(dbPath)
        db = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & dbPath & ";Version=3")
        db.Open()
        Using cmd = db.CreateCommand()
            cmd.CommandText = File.ReadAllText(seedSqlFile, Encoding.UTF8)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function FromArgs(ByVal args As String()) As IDisposable
        Return New TvmaidServer(CInt(args(0)), args(1), If(args.Length > 2, args(2), Nothing))
    End Function

    ' reserve.status of reservation id, as the database holds it now.
    Public Function ReserveStatus(ByVal id As Integer) As Long
        SyncLock Me
            Using cmd = db.CreateCommand()
                cmd.CommandText = "SELECT status FROM reserve WHERE id=@id"
                cmd.Parameters.AddWithValue("@id", id)
                Return CLng(cmd.ExecuteScalar())
            End Using
        End SyncLock
    End Function

    Protected Overrides Function Answer(ByVal request As HttpListenerRequest, ByVal response As HttpListenerResponse) As Byte()
        Try
            Select Case request.Url.AbsolutePath
                Case "/webapi/GetTable"
                    response.ContentType = "application/json; charset=utf-8"
                    Dim rows As New List(Of Object)
                    Using cmd = db.CreateCommand()
                        cmd.CommandText = request.QueryString("sql")
                        Using rd = cmd.ExecuteReader()
                            Do While rd.Read()
                                Dim row(rd.FieldCount - 1) As Object
                                For i As Integer = 0 To rd.FieldCount - 1
                                    row(i) = If(rd.IsDBNull(i), Nothing, rd.GetValue(i))
                                Next
                                rows.Add(row)
                            Loop
                        End Using
                    End Using
                    Return Reply(New Object() {0, rows})
                Case "/webapi/SetReserveStatus"
                    response.ContentType = "application/json; charset=utf-8"
                    Using cmd = db.CreateCommand()
                        cmd.CommandText = "UPDATE reserve SET status=@status WHERE id=@id"
                        cmd.Parameters.AddWithValue("@status", CLng(request.QueryString("status")))
                        cmd.Parameters.AddWithValue("@id", CLng(request.QueryString("id")))
                        If cmd.ExecuteNonQuery() = 0 Then
                            response.StatusCode = 404
                            Return Reply(New Object() {1, "no reservation " & request.QueryString("id")})
                        End If
                    End Using
                    Return Reply(New Object() {0, "OK"})
                Case "/epg.html"
                    Return Encoding.UTF8.GetBytes("<html><body><h1>Tvmaid stand-in</h1><p>番組表</p></body></html>")
                Case "/auto-record-edit.html"
                    Return Encoding.UTF8.GetBytes("<html><body><h1>Tvmaid stand-in</h1><p>自動録画 id=" & WebUtility.HtmlEncode(request.QueryString("id")) & "</p></body></html>")
                Case Else
                    response.StatusCode = 404
                    Return Encoding.UTF8.GetBytes("not found")
            End Select
        Catch ex As Exception
            response.StatusCode = 500
            response.ContentType = "application/json; charset=utf-8"
            Return Reply(New Object() {1, ex.Message})
        End Try
    End Function

    Private Function Reply(ByVal o As Object) As Byte()
        Return Encoding.UTF8.GetBytes(json.Serialize(o))
    End Function

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        SyncLock Me
            db.Close()
        End SyncLock
        If tempDb Then File.Delete(dbPath)
    End Sub

End Class
