' Queues one SMS through the DB library, as the FenteRix service does, and shows what the
' library made of it: the stored number (with the country code), the parts, the port.
' Usage: mono bin/Example.exe [mobile] [text]   (connection string from EES_CS)
Module Example
    Sub Main(args As String())
        Dim cs = If(Environment.GetEnvironmentVariable("EES_CS"), "Data Source=127.0.0.1,1433;Initial Catalog=EES;User ID=sa;Password=sa;")
        Dim mobile = If(args.Length > 0, args(0), "9123 4567")
        Dim text = If(args.Length > 1, args(1), "Event 7036 on SERVER01: The Print Spooler service terminated unexpectedly. " &
            "It has done this 3 time(s). The following corrective action will be taken in 60000 milliseconds: Restart the service.")

        ' The library adds this country code to local numbers; it keeps it in tblConfig.
        Dim cfg As New DB.Config(cs)
        If cfg.GetValue("EES", "CountryCode") Is Nothing Then cfg.NewValue("EES", "CountryCode", "65", "Country code of local numbers")
        Console.WriteLine("Country code: " & cfg.CountryCode)
        cfg.Dispose()

        ' The default modem takes the numbers that no route in tblRoute covers; add one on port 3.
        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim cmd As New SqlCommand("SELECT COUNT(*) FROM tblDevices WHERE DefaultPort=@Yes", cn)
            cmd.Parameters.AddWithValue("@Yes", "Y")
            If CInt(cmd.ExecuteScalar()) = 0 Then
                cmd.CommandText = "INSERT INTO tblDevices (COMPort,Direction,Pause,Status,DefaultPort,VirtualPort) VALUES (@Port,@Both,@No,@Ready,@Yes,@No)"
                cmd.Parameters.AddWithValue("@Port", 3)
                cmd.Parameters.AddWithValue("@Both", "B")
                cmd.Parameters.AddWithValue("@No", "N")
                cmd.Parameters.AddWithValue("@Ready", "Ready")
                cmd.ExecuteNonQuery()
            End If
        End Using

        ' The FenteRix service's call: recipients, text, at most 2 parts of 160 characters.
        Dim db As New DB.MSSQL(cs)
        db.InsertSMSNow(New String() {mobile}, text, 2)
        Dim parts = db.LocalSMSCount + db.GlobalSMSCount
        Console.WriteLine("Queued for {0}: {1} local, {2} overseas part(s)", mobile, db.LocalSMSCount, db.GlobalSMSCount)
        Dim rows = db.GetTable("SELECT TOP " & parts & " OutLogID, MSISDN, COMPort, Status, SMSText FROM tblOutLog ORDER BY OutLogID DESC").Rows
        For i = rows.Count - 1 To 0 Step -1
            Console.WriteLine("  #{0} to {1}, port {2}, status {3}: {4}", rows(i)("OutLogID"), rows(i)("MSISDN"), rows(i)("COMPort"), rows(i)("Status"), rows(i)("SMSText"))
        Next
        db.Dispose()
    End Sub
End Module
