' Stand-in for SQL Server, for this project's tests and runs: listens on 127.0.0.1, accepts any
' login, and answers SQL batches and sp_executesql calls from the SQLite store (Store.vb).
' Usage: SqlServerStandIn.exe [--port 1433] [--db FILE] [--schema 001_DB/sql/EES.sql]

Module Program
    Function Main(args As String()) As Integer
        Dim port = 1433
        Dim dbFile = "ees.db"
        Dim schema = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "001_DB", "sql", "EES.sql")
        For i = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : port = CInt(args(i + 1))
                Case "--db" : dbFile = args(i + 1)
                Case "--schema" : schema = args(i + 1)
            End Select
        Next
        Dim store As New Store(dbFile, schema)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port & ", data in " & Path.GetFullPath(dbFile))
        Do
            Dim session As New Session(listener.AcceptTcpClient(), store)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module

''' <summary>One client connection: pre-login, login, then batches and RPC calls.</summary>
Class Session
    Private ReadOnly client As TcpClient
    Private ReadOnly store As Store
    Private ReadOnly tds As TdsChannel

    Sub New(c As TcpClient, s As Store)
        client = c : store = s
        client.NoDelay = True
        tds = New TdsChannel(c.GetStream())
    End Sub

    Sub Run()
        Try
            Dim type As Byte
            Do
                Dim msg = tds.ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Dim w As New TdsWriter
                Select Case type
                    Case &H12 : tds.Send(PreLoginReply())
                        Continue Do
                    Case &H10 ' LOGIN7: any login is accepted
                        ' This stub always reports a switch to EES, whatever database the login
                        ' asks for, while SQL Server switches to the database named in the login
                        ' or the login's default.
                        w.EnvChange(1, "EES", "master")
                        w.CollationChange()
                        w.LoginAck()
                        w.Done(&HFD, 0, 0)
                    Case &H1 ' SQL batch: ALL_HEADERS, then the text
                        Dim skip = BitConverter.ToInt32(msg, 0)
                        Execute(w, Encoding.Unicode.GetString(msg, skip, msg.Length - skip), New Dictionary(Of String, Object), False)
                    Case &H3 ' RPC
                        Dim proc As String = Nothing
                        Dim params = TdsRpc.ReadRpc(msg, proc)
                        ' Only sp_executesql is run. Any other procedure gets error 2812, which
                        ' SQL Server gives only for a procedure that does not exist.
                        If proc.ToLowerInvariant() <> "sp_executesql" Or params.Count < 1 Then
                            w.SqlError(2812, "Could not find stored procedure '" & proc & "'.")
                            w.Done(&HFE, 2, 0)
                        Else
                            Dim values As New Dictionary(Of String, Object)
                            For i = 2 To params.Count - 1
                                values(params(i).Key) = params(i).Value
                            Next
                            Execute(w, CStr(params(0).Value), values, True)
                        End If
                    Case &H6 ' attention: the client cancels
                        w.Done(&HFD, &H20, 0)
                    Case Else
                        w.Done(&HFD, 0, 0)
                End Select
                tds.Send(w.ToArray())
            Loop
        Catch ex As IOException
        Finally
            client.Close()
        End Try
    End Sub

    ''' <summary>Runs the statements; one result (rows or count) per statement, errors as SQL errors.</summary>
    Private Sub Execute(w As TdsWriter, sql As String, params As Dictionary(Of String, Object), rpc As Boolean)
        Dim doneType As Byte = If(rpc, &HFF, &HFD)
        Try
            Dim results = store.Run(sql, params)
            For i = 0 To results.Count - 1
                If results(i).Columns IsNot Nothing Then w.ResultSet(results(i))
                w.Done(doneType, &H10 Or If(rpc Or i < results.Count - 1, 1, 0), results(i).Count)
            Next
            If results.Count = 0 And Not rpc Then w.Done(&HFD, 0, 0)
            If rpc Then
                w.Write(CByte(&H79)) : w.Write(0) ' return status
                w.Done(&HFE, 0, 0)
            End If
        Catch ex As Exception When Not TypeOf ex Is IOException
            Console.WriteLine("error: " & ex.Message & " in: " & sql)
            ' Every failure is reported as error 50000 with the store's message, not with SQL
            ' Server's own number for that error.
            w.SqlError(50000, ex.Message)
            w.Done(If(rpc, &HFE, &HFD), 2, 0)
        End Try
    End Sub

    ''' <summary>PRELOGIN answer: version, no encryption (ENCRYPT_NOT_SUP), no instance, no MARS.</summary>
    Private Shared Function PreLoginReply() As Byte()
        Dim w As New TdsWriter
        Dim data As Byte()() = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset = data.Length * 5 + 1
        For i = 0 To data.Length - 1
            w.Write(New Byte() {CByte(i), CByte(offset \ 256), CByte(offset Mod 256), 0, CByte(data(i).Length)})
            offset += data(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each d In data
            w.Write(d)
        Next
        Return w.ToArray()
    End Function
End Class
