' Tests of the DB library (what it offers, then the rules it rests on), through DB.MSSQL
' and DB.Config against the SQL Server stand-in (stubs/sqlserver/start.sh). EES_CS names another server.
' Each test seeds the rows it needs on ports and numbers of its own, so the order does not matter.
Imports System.Data.SqlClient

Public Class DbTests
    Friend Shared ReadOnly Cs As String = If(Environment.GetEnvironmentVariable("EES_CS"),
        "Data Source=127.0.0.1,1433;Initial Catalog=EES;User ID=sa;Password=sa;")
    ''' <summary>
    ''' Each test gets its own DB.MSSQL, created in New after the seeding below, so it sees country
    ''' code 65 and modem port 1.
    ''' </summary>
    ReadOnly gw As DB.MSSQL

    ' Every test: country code 65 and one default modem, port 1.
    Sub New()
        Dim cfg As New DB.Config(Cs)
        ' Inserts CountryCode when it is missing and updates it otherwise, so the value is 65
        ' however the database was left. The tests expect numbers such as "8160 0016" to become
        ' "6581600016".
        If cfg.GetValue("EES", "CountryCode") Is Nothing Then cfg.NewValue("EES", "CountryCode", "65", "") Else cfg.UpdateValue("EES", "CountryCode", "65", "")
        cfg.Dispose()
        ' Removes every default device as well as any device on port 1, then adds port 1 as the
        ' only default.
        Exec("DELETE FROM tblDevices WHERE DefaultPort=@p0 OR COMPort=@p1", "Y", 1)
        AddDevice(1, "B", "N", "Ready", "Y", "N")
        gw = New DB.MSSQL(Cs)
    End Sub

    ''' <summary>Runs test SQL with its values as parameters @p0, @p1, ...; returns the rows.</summary>
    Shared Function Exec(sql As String, ParamArray values() As Object) As DataRowCollection
        Using cn As New SqlConnection(Cs), cmd As New SqlCommand(sql, cn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim dt As New DataTable
            cn.Open()
            ' The connection is already open, so Fill leaves it open and Using closes it. The
            ' returned rows stay usable after that. A statement that returns no rows yields an
            ' empty collection.
            Call New SqlDataAdapter(cmd).Fill(dt)
            Return dt.Rows
        End Using
    End Function

    Shared Function OutRows(port As Integer) As DataRowCollection
        ' Ordering by OutLogID gives the rows in the order they were inserted. The split-text
        ' tests rely on this to compare parts in sequence.
        Return Exec("SELECT * FROM tblOutLog WHERE COMPort=@p0 ORDER BY OutLogID", port)
    End Function

    Shared Sub AddDevice(port As Integer, direction As String, pause As String, status As String, defaultPort As String, virtualPort As String, Optional user As String = Nothing)
        ' Deleting the port first lets a test add the same port again on every run without
        ' duplicate rows.
        Exec("DELETE FROM tblDevices WHERE COMPort=@p0", port)
        Exec("INSERT INTO tblDevices (COMPort,Direction,Pause,Status,DefaultPort,VirtualPort,VGSMUser,VGSMPassword) VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7)",
             port, direction, pause, status, defaultPort, virtualPort, If(user, DBNull.Value), If(user Is Nothing, DBNull.Value, user & "-pw"))
    End Sub

    ''' <summary>Queued rows of a port (or of port 0, or with a number) are removed.</summary>
    Shared Sub ClearOut(port As Integer, Optional msisdn As String = "")
        ' With msisdn left at "", the second condition matches only rows whose MSISDN is an empty
        ' string.
        Exec("DELETE FROM tblOutLog WHERE COMPort=@p0 OR MSISDN=@p1", port, msisdn)
    End Sub

    ''' <summary>A text of n characters without repeats: "w000 w001 ..." (mark "α" makes it Unicode).</summary>
    Shared Function Text(n As Integer, Optional mark As String = "w") As String
        Dim sb As New System.Text.StringBuilder
        While sb.Length < n
            ' Each block is the mark, a three-digit count and a space: five characters with "w" or
            ' "α". For example, Text(12) is "w000 w001 w0" and Text(400) ends in block w079.
            ' Counts up to 999 never repeat, so a part taken from the wrong place shows up.
            sb.Append(mark & (sb.Length \ 5).ToString("000") & " ")
        End While
        Return sb.ToString(0, n)
    End Function

    ' ---- What the library offers ----

    <Fact> Sub QueueOutgoingSms()
        ClearOut(16)
        ' The spaced local number should be stored as 6581600016, and the message should count as
        ' one local and no global SMS.
        gw.InsertSMS2("ALERTS", "8160 0016", "Disk full", 16, Now.AddMinutes(-1), 3, 1)
        Dim r = OutRows(16)
        Assert.Equal(1, r.Count)
        Assert.Equal({"ALERTS", "6581600016", "Disk full", "P", "3", "1", "16"},
                     {"TPoA", "MSISDN", "SMSText", "Status", "Priority", "Retry", "COMPort"}.Select(Function(c) CStr(r(0)(c))))
        Assert.Equal({1, 0}, {gw.LocalSMSCount, gw.GlobalSMSCount})
    End Sub

    <Fact> Sub AutoRouteQueuedSmsWithoutPort()
        ClearOut(17, "6591700017")
        Exec("DELETE FROM tblRoute WHERE COMPort=@p0", 17)
        Exec("INSERT INTO tblRoute (MobileBegins,MobileEnds,COMPort) VALUES (@p0,@p1,@p2)", 6591700000L, 6591709999L, 17)
        ' Port 0 queues the message without a port. AutoRoute must then move it to port 17, whose
        ' tblRoute range 6591700000 to 6591709999 covers the number.
        gw.InsertSMS("91700017", "no port yet", 0, Now.AddMinutes(-1), 2, 2)
        Assert.Equal(1, OutRows(0).Cast(Of DataRow).Count(Function(x) CStr(x("MSISDN")) = "6591700017"))
        gw.AutoRoute()
        Assert.Equal("6591700017", OutRows(17)(0)("MSISDN"))
        Assert.Equal(0, OutRows(0).Count)
    End Sub

    <Fact> Sub FetchPendingSmsOfAPort()
        ClearOut(18)
        ' Four messages are queued on port 18. "later" is not yet due and "given up" has Retry -1,
        ' so neither is expected back. The two due ones come highest priority first: "high" (3)
        ' before "low" (1).
        gw.InsertSMS("81800001", "low", 18, Now.AddMinutes(-2), 1, 2)
        gw.InsertSMS("81800002", "high", 18, Now.AddMinutes(-1), 3, 2)
        gw.InsertSMS("81800003", "later", 18, Now.AddHours(1), 3, 2)
        gw.InsertSMS("81800004", "given up", 18, Now.AddMinutes(-1), 3, -1)
        Dim t = gw.GetPendingSMS(18)
        Assert.Equal({"high", "low"}, t.Rows.Cast(Of DataRow).Select(Function(x) CStr(x("SMSText"))).ToArray())
        ' Checks the column types callers get: the OutLogID key as Long and Schedule as DateTime.
        Assert.IsType(Of Long)(t.Rows(0)("OutLogID"))
        Assert.IsType(Of DateTime)(t.Rows(0)("Schedule"))
        ' The second argument limits the result; with two due rows it returns one.
        Assert.Equal(1, gw.GetPendingSMS(18, 1).Rows.Count)
    End Sub

    <Fact> Sub OutgoingStatus()
        ClearOut(19)
        gw.InsertSMS("81900019", "status", 19, Now.AddMinutes(-1), 2, 2)
        Dim id = CLng(OutRows(19)(0)("OutLogID"))
        ' This overload sets Retry to 1 and moves Schedule more than 30 seconds past now.
        gw.SetOutLogStatus(id, "P", 1)
        Assert.Equal(1, OutRows(19)(0)("Retry"))
        Assert.True(CDate(OutRows(19)(0)("Schedule")) > Now.AddSeconds(30))
        gw.SetOutLogStatus(id, 77, "S")
        Dim r = OutRows(19)(0)
        Assert.Equal({"S", "77"}, {CStr(r("Status")), CStr(r("MsgReference"))})
        Assert.False(IsDBNull(r("DeliverAt")))
        Dim reported = New DateTime(2024, 5, 6, 7, 8, 9)
        gw.SetReportStatus(77, 19, 0, reported)
        Assert.Equal("R", OutRows(19)(0)("Status"))
        Assert.Equal(reported, OutRows(19)(0)("ReportTime"))
    End Sub

    <Fact> Sub IncomingSms()
        Exec("DELETE FROM tblKeyword")
        Exec("INSERT INTO tblKeyword (Keyword,Port,ProcessID,ProcessName,IAction,Path,MapParameter) VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6)",
             "BAL", 0, 4, "balance", "run", "/opt/bal", "msisdn")
        Dim sms As New DB.MSSQL.NewSMSBlock With {.smstext = "BAL 1234", .msisdn = "6582000020", .smsc = "6590000000", .smsctimestamp = Now, .port = 20}
        ' The new InLogID must be positive, and its row starts with status "new".
        Dim id = gw.NewIncomingSMS(sms)
        Assert.True(id > 0)
        Assert.Equal({"BAL 1234", "new"}, Exec("SELECT SMSText, Status FROM tblInLog WHERE InLogID=@p0", id)(0).ItemArray.Select(Function(v) CStr(v)))
        ' Keyword "BAL" with Port 0 matches "BAL 1234" arriving on port 20. CheckKeyword fills the
        ' block's process fields from that tblKeyword row.
        Assert.True(gw.CheckKeyword(sms))
        Assert.Equal({"4", "balance", "run", "/opt/bal", "msisdn"}, {CStr(sms.processID), sms.processName, sms.IAction, sms.Path, sms.Map})
        gw.SetInLogStatus(id, "done")
        Assert.Equal("done", Exec("SELECT Status FROM tblInLog WHERE InLogID=@p0", id)(0)(0))
    End Sub

    <Fact> Sub Modems()
        AddDevice(21, "O", "N", "Ready", "N", "N")
        AddDevice(121, "I", "Y", "Pause", "N", "N")
        ' With no virtual device left, GetVPort must return False.
        Exec("DELETE FROM tblDevices WHERE VirtualPort=@p0", "Y")
        Dim user As String = Nothing, pw As String = Nothing
        Assert.False(gw.GetVPort(user, pw)) ' no virtual port: its reader is closed all the same
        AddDevice(221, "B", "N", "Ready", "N", "Y", "vuser")
        Dim ports = gw.GetDevices().Rows.Cast(Of DataRow).Select(Function(x) CInt(x("COMPort"))).ToList()
        ' GetDevices lists the ready port 21 but leaves out the paused port 121 and the virtual
        ' port 221.
        Assert.Contains(21, ports) : Assert.DoesNotContain(121, ports) : Assert.DoesNotContain(221, ports)
        Assert.Equal({"O", "I"}, {gw.GetMode(21), gw.GetMode(121)})
        Assert.Equal({False, True}, {gw.IsModemPause(21), gw.IsModemPause(121)})
        gw.SetModemStatus(21, "Busy")
        Assert.Equal("Busy", gw.GetTable("SELECT Status FROM tblDevices WHERE COMPort=21").Rows(0)(0))
        ' After SetModemLastUpdate, the "Busy" set just before is expected back as "Ready", with
        ' LastUpdate within a minute of now.
        gw.SetModemLastUpdate(21)
        Dim r = gw.GetTable("SELECT Status, LastUpdate FROM tblDevices WHERE COMPort=21").Rows(0)
        Assert.Equal("Ready", r(0))
        Assert.InRange(CDate(r(1)), Now.AddMinutes(-1), Now.AddMinutes(1))
        ' Now the virtual device exists, and GetVPort returns its user and the "-pw" password that
        ' AddDevice stored.
        Assert.True(gw.GetVPort(user, pw))
        Assert.Equal({"vuser", "vuser-pw"}, {user, pw})
    End Sub

    <Fact> Sub UsageRecords()
        Exec("DELETE FROM tblUsages WHERE COMPort=@p0", 22)
        ' The arguments are direction, credits and port; the row must hold "O" and 3.
        gw.InsertUsage("O", 3, 22)
        Assert.Equal({"O", "3"}, Exec("SELECT Direction, Credits FROM tblUsages WHERE COMPort=@p0", 22)(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
    End Sub

    <Fact> Sub ConfigStore()
        Exec("DELETE FROM tblConfig WHERE ModuleName=@p0", "Test23")
        Dim cfg As New DB.Config(Cs)
        ' A missing entry gives the fallback when one is passed, and Nothing when it is not.
        Assert.Equal("fallback", cfg.GetValue("Test23", "Retries", "fallback"))
        Assert.Null(cfg.GetValue("Test23", "Retries"))
        Assert.True(cfg.NewValue("Test23", "Retries", "3", "retries"))
        Assert.True(cfg.UpdateValue("Test23", "Retries", "4", "retries"))
        Assert.Equal("4", cfg.GetValue("Test23", "Retries", "fallback"))
        Dim id = CLng(Exec("SELECT ConfigID FROM tblConfig WHERE ModuleName=@p0", "Test23")(0)(0))
        ' Updating by ConfigID can rename the section: the value is then found under "Tries".
        Assert.True(cfg.UpdateValue(id, "Test23", "Tries", "5", "renamed"))
        Assert.Equal("5", cfg.GetValue("Test23", "Tries"))
        ' An entry added with "N" as the fourth argument is expected to keep its value "1" even
        ' after UpdateValue by ConfigID asks for "2".
        Assert.True(cfg.NewValue("Test23", "Fixed", "1", "N", "locked"))
        cfg.UpdateValue(CLng(Exec("SELECT ConfigID FROM tblConfig WHERE SectionName=@p0", "Fixed")(0)(0)), "Test23", "Fixed", "2", "")
        Assert.Equal("1", cfg.GetValue("Test23", "Fixed"))
        ' CountryCode reads the 65 seeded in New.
        Assert.Equal("65", cfg.CountryCode)
        cfg.Dispose()
    End Sub

    <Fact> Sub LicenceCountsAreZeroWithoutAValidKey()
        Dim cfg As New DB.Config(Cs)
        ' The licence key is not set up by these tests, and both counts are expected to be 0.
        Assert.Equal(0, cfg.GetLicenseCount("EES"))
        Assert.Equal(0, cfg.EESDevices)
        cfg.Dispose()
    End Sub

    ' ---- Rules ----

    <Fact> Sub Rule_NumbersGetTheCountryCode()
        ClearOut(30)
        ' Expected results: "9123 4567" gets 65 in front; "091234568" loses its leading 0; "+44
        ' 7700 900123" keeps 44 and counts as global; "0065 9123 4569" loses its 00; "12" is
        ' dropped and makes no row. That gives three local numbers and one global.
        gw.InsertSMSNow({"9123 4567", "091234568", "+44 7700 900123", "0065 9123 4569", "12"}, "hello", 1, 30)
        Assert.Equal({"6591234567", "6591234568", "447700900123", "6591234569"}, OutRows(30).Cast(Of DataRow).Select(Function(x) CStr(x("MSISDN"))).ToArray())
        Assert.Equal({3, 1}, {gw.LocalSMSCount, gw.GlobalSMSCount})
    End Sub

    <Fact> Sub Rule_LongTextIsSplitInto160CharacterParts()
        ClearOut(31)
        Dim s = Text(400)
        ' 400 characters make parts of 160, 160 and 80.
        gw.InsertSMS2("ALERTS", "83100031", s, 31, Now.AddMinutes(-1), 2, 2, 5, 3)
        Assert.Equal({s.Substring(0, 160), s.Substring(160, 160), s.Substring(320)}, OutRows(31).Cast(Of DataRow).Select(Function(x) CStr(x("SMSText"))).ToArray())
        ClearOut(31, "6583100031")
        ' At exactly 320 characters the text splits into two full parts.
        gw.InsertSMSNow("83100031", s.Substring(0, 320), 3, 31L) ' an exact multiple: no empty third part
        Assert.Equal({s.Substring(0, 160), s.Substring(160, 160)}, Exec("SELECT SMSText FROM tblOutLog WHERE MSISDN=@p0 ORDER BY OutLogID", "6583100031").Cast(Of DataRow).Select(Function(x) CStr(x(0))).ToArray())
    End Sub

    <Fact> Sub Rule_UnicodeTextIsSplitInto70CharacterParts()
        ClearOut(32)
        Dim s = Text(100, "α")
        ' 100 Unicode characters make parts of 70 and 30. The fifth argument is stored as
        ' ExtLinkID and read back as a Long.
        gw.InsertSMS({"83200032"}, s, 32, Now.AddMinutes(-1), 9, 2)
        Dim r = OutRows(32)
        Assert.Equal({s.Substring(0, 70), s.Substring(70)}, r.Cast(Of DataRow).Select(Function(x) CStr(x("SMSText"))).ToArray())
        Assert.Equal(9L, r(0)("ExtLinkID"))
        ClearOut(32)
        gw.InsertSMS({"83200032"}, s.Substring(0, 70), 32, Now.AddMinutes(-1), 9, 2) ' an exact multiple: one part
        Assert.Equal(1, OutRows(32).Count)
    End Sub

    <Fact> Sub Rule_RouteTakesTheLeastLoadedPortOfTheNumbersRange()
        ClearOut(33, "6593300033") : ClearOut(34)
        Exec("DELETE FROM tblRoute WHERE COMPort IN (@p0, @p1)", 33, 34)
        For Each port In {33, 34}
            Exec("INSERT INTO tblRoute (MobileBegins,MobileEnds,COMPort) VALUES (@p0,@p1,@p2)", 6593300000L, 6593399999L, port)
        Next
        ' Both ports 33 and 34 cover the number's range. Port 33 already holds one pending
        ' message, so the new one should go to port 34.
        gw.InsertSMS("83300001", "busy", 33, Now.AddMinutes(-1), 2, 2)
        gw.InsertSMSNow({"93300033"}, "routed", 1)
        Assert.Equal("6593300033", OutRows(34)(0)("MSISDN"))
    End Sub

    <Fact> Sub Rule_NumberWithoutRouteGoesToTheDefaultPort()
        ClearOut(1, "6593500035")
        ' No tblRoute row covers this number, so it should go to port 1, the default set up in
        ' New, with ExtLinkID 35.
        gw.InsertSMSNow("93500035", "default", 1, 35L)
        Dim r = OutRows(1)
        Assert.Equal({"6593500035", "35"}, {CStr(r(0)("MSISDN")), CStr(r(0)("ExtLinkID"))})
    End Sub

    <Fact> Sub Rule_DeliveryReportStatusLetters()
        ClearOut(36) : ClearOut(136)
        For Each port In {36, 36, 136}
            gw.InsertSMS("83600036", "report", port, Now.AddMinutes(-1), 2, 2)
        Next
        Dim ids = Exec("SELECT OutLogID FROM tblOutLog WHERE COMPort IN (@p0, @p1) ORDER BY OutLogID", 36, 136).Cast(Of DataRow).Select(Function(x) CLng(x(0))).ToArray()
        ' References 5, 6 and 5 are set, the last one on port 136. The reports below name port 36
        ' only, so the third row must stay "S".
        gw.SetOutLogStatus(ids(0), 5, "S") : gw.SetOutLogStatus(ids(1), 6, "S") : gw.SetOutLogStatus(ids(2), 5, "S")
        gw.SetReportStatus(5, 36, 3, Now) ' 3: queued again at the SMSC
        gw.SetReportStatus(6, 36, 70, Now) ' anything else but 0: undelivered
        Assert.Equal({"Q", "U", "S"}, Exec("SELECT Status FROM tblOutLog WHERE COMPort IN (@p0, @p1) ORDER BY OutLogID", 36, 136).Cast(Of DataRow).Select(Function(x) CStr(x(0))).ToArray())
    End Sub

    <Fact> Sub Rule_KeywordIsAPrefixAnyCaseAndStarTakesTheRestOfItsPort()
        Exec("DELETE FROM tblKeyword")
        For Each k In {New Object() {"STOP", 0, 2}, New Object() {"STOP", 5, 3}, New Object() {"*", 5, 9}}
            Exec("INSERT INTO tblKeyword (Keyword,Port,ProcessID,ProcessName) VALUES (@p0,@p1,@p2,@p3)", k(0), k(1), k(2), "p" & k(2))
        Next
        ' The two port 5 rows do not apply to a message on port 7. "Stop please" still matches the
        ' Port 0 row for "STOP", regardless of case, and gets p2.
        Dim sms As New DB.MSSQL.NewSMSBlock With {.smstext = "Stop please", .port = 7}
        Assert.True(gw.CheckKeyword(sms)) : Assert.Equal("p2", sms.processName) ' port 5's row first, then the one for every port
        sms = New DB.MSSQL.NewSMSBlock With {.smstext = "hello", .port = 5}
        ' On port 5, "*" takes text that no keyword matches. On port 7 there is no such row, so
        ' "hello" finds nothing.
        Assert.True(gw.CheckKeyword(sms)) : Assert.Equal("p9", sms.processName)
        Assert.False(gw.CheckKeyword(New DB.MSSQL.NewSMSBlock With {.smstext = "hello", .port = 7}))
    End Sub
End Class
