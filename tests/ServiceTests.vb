Imports System.Reflection

''' <summary>
''' The FenteRix service's jobs: start, match, compose, deliver through the gateway stand-in (which
''' tests/run.sh starts), stop and history; then the matching rules of clsEvt and the Service tab.
''' </summary>
<Collection("frmConfig")>
Public Class ServiceTests

    ''' <summary>
    ''' This is the same accounts file that GatewayTests appends to.
    ''' </summary>
    Private Shared ReadOnly Accounts As String = Path.Combine(FormHarness.Folder, "..", "..", "stubs", "gateway", "state", "accounts.txt")

    Public Sub New()
        FormHarness.Reset()
        ' The accounts file is rewritten with two fixed accounts. Both classes share the xUnit
        ' collection "frmConfig", so they never run in parallel and cannot undo each other's file
        ' mid-test.
        File.WriteAllText(Accounts, "demouser,demopass,1000" & vbLf & "pooruser,poorpass,0" & vbLf)
    End Sub

    Private Shared Function Settings(ByVal user As String, ByVal password As String) As FenteRix.EvtSettings
        Dim e64 As New DB.Encryption64
        ' Passwords are stored encrypted with Encryption64, in the same form clsEvt reads from
        ' ev.xml. SMSMax 1 keeps each alert to a single part.
        Return New FenteRix.EvtSettings With {.SendVia = FenteRix.EvtSettings.DeliveryOption.RapidSMS, .SMSMax = 1,
            .vGSM_Username = user, .vGSM_Password = e64.EncryptToBase64String(password, "<encryption-key>"),
            .Proxy_Password = e64.EncryptToBase64String("", "<encryption-key>"), .Recipient_Mobile = "91234567", .Recipient_Email = "ops@example.org"}
    End Function

    ''' <summary>Adds a rule for the Application log: ticked types, source, event ID, repeat count.</summary>
    Private Shared Sub AddRule(ByVal rules As DataTable, ByVal id As Integer, ByVal types As EventLogEntryType(), ByVal source As String, ByVal eventID As String, Optional ByVal repeated As Integer = 1)
        ' NewRow fills unset columns with their defaults, so the type flags left unticked stay as
        ' the table defines them.
        Dim r As DataRow = rules.NewRow
        r("ID") = id
        r("LogType") = "Application"
        r("Source") = source
        r("EventID") = eventID
        r("Repeated") = repeated
        ' The repeat test treats this interval as minutes: it moves LastOccured 11 minutes back to
        ' step past it.
        r("TimeInterval") = 10
        For Each t As EventLogEntryType In types
            ' Type columns are "T_" plus the enum name, for example T_Error or T_Information.
            r("T_" & t.ToString) = True
        Next
        rules.Rows.Add(r)
    End Sub

    Private Shared Sub Write(ByVal source As String, ByVal type As EventLogEntryType, ByVal id As Integer)
        ' As in GatewayTests, registering a new source needs administrative rights.
        If Not EventLog.SourceExists(source) Then EventLog.CreateEventSource(source, "Application")
        EventLog.WriteEntry(source, "Test entry from " & source, type, id)
    End Sub

    ''' <summary>Waits until the table holds count rows, and a little more for rows that should not come.</summary>
    Private Shared Function WaitRows(ByVal sent As DataTable, ByVal count As Integer) As DataRow()
        Dim until As DateTime = DateTime.Now.AddSeconds(20)
        Do While sent.Rows.Count < count AndAlso DateTime.Now < until
            Threading.Thread.Sleep(100)
        Loop
        ' The extra 300 ms leaves time for rows that should not have come, so exact-count asserts
        ' still catch them.
        Threading.Thread.Sleep(300)
        ' Select() returns the rows as an array, so the result does not change if later rows are
        ' added.
        Return sent.Select()
    End Function

    Private Shared Function RuleIDs(ByVal rows As DataRow()) As String
        ' An alert's first line is "RuleID: n". "RuleID: 3" followed by CR LF gives "3", and the
        ' IDs are joined in table order, for example "1,2,3,3".
        Return String.Join(",", rows.Select(Function(r) CStr(r("SMSText")).Split(CChar(vbCr), CChar(vbLf))(0).Replace("RuleID: ", "")))
    End Function

    <Fact>
    Public Sub ServiceAlertsThroughTheGatewayAndWritesTheHistory()
        FormHarness.WithForm(Sub(f)
                                 f.txtUserName.Text = "demouser"
                                 f.txtPassword.Text = "demopass"
                                 f.txtPassword2.Text = "demopass"
                                 f.txtMobile.Text = "91234567"
                                 f.txtEmail.Text = "ops@example.org"
                                 f.chkListItems.SetItemChecked(f.chkListItems.Items.IndexOf("Source"), True)
                                 ' The rule goes into the form's own EvtConfig1, so btnSave writes
                                 ' it to rules.xml along with the settings.
                                 AddRule(f.EvtConfig1.Log, 1, {EventLogEntryType.Error}, "*", "*")
                                 f.btnSave.PerformClick()
                             End Sub)
        Dim service As New FenteRix.FenteRixService
        ' OnStart is protected, so it is called by reflection with the empty argument array a
        ' normal start passes.
        FormHarness.CallPrivate(service, "OnStart", New Object() {New String() {}})
        Write("FenteRixSvc", EventLogEntryType.Error, 11)
        ' Single expects one monitor, for the single Application rule saved above.
        Dim monitor = CType(service.GetType.GetField("monitors", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(service), List(Of FenteRix.clsEvt)).Single
        WaitRows(monitor.SentItemDT, 1)
        FormHarness.CallPrivate(service, "OnStop")
        ' OnStop writes the history as Application_*.xml in the sent folder, and Single expects
        ' exactly one such file. The table inside is named after the log.
        Dim history As String = Directory.GetFiles(Path.Combine(FormHarness.Folder, "sent"), "Application_*.xml").Single
        Dim ds As New DataSet
        ds.ReadXml(history)
        Dim row As DataRow = ds.Tables("Application").Rows(0)
        Assert.Equal("OK", row("Status"))
        Assert.Equal("91234567", row("Mobile"))
        Assert.Equal("ops@example.org", row("Email"))
        Assert.Contains("FenteRixSvc", CStr(row("SMSText")))
    End Sub

    <Fact>
    Public Sub TypeSourceAndEventIDRulesPickTheLowestMatchingRule()
        Dim rules As DataTable = New FenteRix.EvtConfig().Log
        AddRule(rules, 1, {EventLogEntryType.Warning}, "appX", "*")
        AddRule(rules, 2, {EventLogEntryType.Error}, "*", "7")
        AddRule(rules, 3, {EventLogEntryType.Information, EventLogEntryType.Error}, "*", "*")
        Dim monitor As New FenteRix.clsEvt("Application", rules, Settings("demouser", "demopass"))
        Write("APPX", EventLogEntryType.Warning, 1)       ' rule 1: source ignores case
        Write("other", EventLogEntryType.Error, 7)        ' rules 2 and 3 match: 2 wins
        Write("other", EventLogEntryType.Error, 8)        ' rule 2's event ID differs: rule 3
        Write("other", EventLogEntryType.Warning, 1)      ' rule 1's source differs, rule 3 lacks the type: none
        Write("other", EventLogEntryType.Information, 5)  ' rule 3
        ' Four rows are expected for five entries. The Warning entry from "other" matches no rule.
        Assert.Equal("1,2,3,3", RuleIDs(WaitRows(monitor.SentItemDT, 4)))
        monitor.Dispose()
    End Sub

    <Fact>
    Public Sub RepeatRuleAlertsNeverAlwaysOrOnTheNthMatchInsideTheInterval()
        Dim rules As DataTable = New FenteRix.EvtConfig().Log
        AddRule(rules, 1, {EventLogEntryType.Error}, "*", "*", 0)
        AddRule(rules, 2, {EventLogEntryType.Error}, "*", "*", 3)
        AddRule(rules, 3, {EventLogEntryType.Error}, "*", "*", 1)
        Dim monitor As New FenteRix.clsEvt("Application", rules, Settings("demouser", "demopass"))
        For i As Integer = 1 To 3
            Write("repeat", EventLogEntryType.Error, i)
            ' Waiting after each write keeps the entries in order, so each rule's count has moved
            ' on before the next entry arrives.
            WaitRows(monitor.SentItemDT, i)
        Next
        ' The interval has passed: the count starts again, so rule 3 alerts.
        rules.Rows(1)("LastOccured") = DateTime.Now.AddMinutes(-11)
        ' Rule 2 had counted three matches and alerted on the third. Even with Occured set back to
        ' 2, the entry below goes to rule 3, because the interval has passed and the count starts
        ' again.
        rules.Rows(1)("Occured") = 2
        Write("repeat", EventLogEntryType.Error, 4)
        ' Entries 1 and 2 fall through rule 1 (never) and rule 2 (count 1, then 2) to rule 3.
        ' Entry 3 is rule 2's third match. Entry 4 goes to rule 3 again.
        Assert.Equal("3,3,2,3", RuleIDs(WaitRows(monitor.SentItemDT, 4)))
        monitor.Dispose()
    End Sub

    <Fact>
    Public Sub EesQueuesTheSmsInTheGatewayDatabaseAndMailsTheAlert()
        Dim cfg As New DB.Config(DbTests.Cs)
        ' With country code 65, the recipient 97770001 is queued under MSISDN 6597770001, the
        ' number ClearOut empties and the queries below read.
        If cfg.GetValue("EES", "CountryCode") Is Nothing Then cfg.NewValue("EES", "CountryCode", "65", "")
        cfg.Dispose()
        DbTests.ClearOut(-1, "6597770001")
        Dim ees As FenteRix.EvtSettings = Settings("demouser", "demopass")
        ees.SendVia = FenteRix.EvtSettings.DeliveryOption.EES
        ees.EES_Connectionstring = DbTests.Cs
        ees.EES_SMTP = "127.0.0.1"
        ees.SendMsg_Source = True
        ees.Recipient_Mobile = "97770001"
        Dim rules As DataTable = New FenteRix.EvtConfig().Log
        AddRule(rules, 1, {EventLogEntryType.Error}, "eesalert", "*")
        Dim monitor As New FenteRix.clsEvt("Application", rules, ees)
        ' The SMTP log is found through EES_RUN_DIR when it is set, and /tmp/ees-standin
        ' otherwise.
        Dim smtpLog As String = Path.Combine(If(Environment.GetEnvironmentVariable("EES_RUN_DIR"), "/tmp/ees-standin"), "smtp.log")
        Write("eesalert", EventLogEntryType.Error, 5)
        Dim until As DateTime = DateTime.Now.AddSeconds(20)
        ' The loop waits up to 20 seconds for both the queued SMS row and the mail.
        Do While (DbTests.Exec("SELECT SMSText FROM tblOutLog WHERE MSISDN=@p0", "6597770001").Count = 0 OrElse
                  Not File.ReadAllText(smtpLog).Contains("eesalert")) AndAlso DateTime.Now < until
            Threading.Thread.Sleep(200)
        Loop
        Assert.StartsWith("RuleID: 1", CStr(DbTests.Exec("SELECT SMSText FROM tblOutLog WHERE MSISDN=@p0", "6597770001")(0)("SMSText")))
        Dim mail As String = File.ReadAllText(smtpLog)
        Assert.Contains("ops@example.org", mail)
        Assert.Contains("Windows event alert", mail)
        Assert.Contains("eesalert", mail)
        ' A successful EES delivery adds no row to SentItemDT.
        Assert.Equal(0, monitor.SentItemDT.Rows.Count)
        ' The gateway database cannot be reached: the failure is recorded and the email still goes.
        ees.EES_Connectionstring = "Data Source=127.0.0.1,1;Initial Catalog=EES;User ID=sa;Password=sa;Connect Timeout=2;"
        ' Only the mail text logged after this point is checked.
        Dim before As Integer = File.ReadAllText(smtpLog).Length
        Write("eesalert", EventLogEntryType.Error, 6)
        ' The failed queue leaves one sent row with the recipient and a non-empty status.
        Assert.Equal("97770001", WaitRows(monitor.SentItemDT, 1).Single()("Mobile"))
        Assert.NotEmpty(CStr(monitor.SentItemDT.Rows(0)("Status")))
        until = DateTime.Now.AddSeconds(20)
        Do While Not File.ReadAllText(smtpLog).Substring(before).Contains("eesalert") AndAlso DateTime.Now < until
            Threading.Thread.Sleep(200)
        Loop
        ' The monitor is disposed before the last assert, so a failure there still leaves no
        ' monitor running.
        monitor.Dispose()
        Assert.Contains("eesalert", File.ReadAllText(smtpLog).Substring(before))
    End Sub

    <Fact>
    Public Sub ServiceTabRunsRestartsAndStopsTheService()
        Dim rules As New FenteRix.EvtConfig
        AddRule(rules.Log, 1, {EventLogEntryType.Error}, "*", "*")
        ' rules.xml is written before the form opens, so the form loads a single Error rule.
        rules.WriteXml(Path.Combine(FormHarness.Folder, "rules.xml"))
        FormHarness.WithForm(Sub(f)
                                 f.TabControl1.SelectedTab = f.tabService
                                 Assert.Equal("Stopped", f.lblService.Text)
                                 f.btnRun.PerformClick()
                                 Assert.Equal("Running", f.lblService.Text)
                                 Assert.False(f.btnRun.Enabled)
                                 f.btnRestart.PerformClick()
                                 Assert.Equal("Running", f.lblService.Text)
                                 f.btnStop.PerformClick()
                                 Assert.Equal("Stopped", f.lblService.Text)
                                 ' Run is enabled only while the service is stopped.
                                 Assert.True(f.btnRun.Enabled)
                             End Sub)
        ' This checks every box, not only those Shown keeps. The body changes no setting, so not
        ' even the save prompt appears.
        Assert.Empty(FormHarness.Boxes)
        ' Stopping from the tab leaves at least one file in the sent folder.
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(FormHarness.Folder, "sent")))
    End Sub

End Class
