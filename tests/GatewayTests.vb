Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

''' <summary>
''' The hosted gateway and licence server through the programs, against the gateway stand-in
''' (stubs/gateway, which tests/run.sh starts): balance check and registration through frmConfig,
''' SendEvt through clsEvt's sent row. Each test adds an account of its own to the stand-in's
''' accounts file (stubs/gateway/state/accounts.txt) and reads its outbox beside it.
''' </summary>
<Collection("frmConfig")>
Public Class GatewayTests

    ''' <summary>
    ''' The gateway folder sits two levels above the test output folder. GetFullPath makes it
    ''' absolute, so the accounts, outbox and gateway.log paths built from it are absolute too.
    ''' </summary>
    Private Shared ReadOnly GatewayDir As String = Path.GetFullPath(Path.Combine(FormHarness.Folder, "..", "..", "stubs", "gateway"))
    Private Shared ReadOnly Accounts As String = Path.Combine(GatewayDir, "state", "accounts.txt")
    Private Shared ReadOnly Outbox As String = Path.Combine(GatewayDir, "state", "outbox.txt")

    Public Sub New()
        ' xUnit builds a new instance of this class for each test. Resetting here gives every test
        ' the shipped ev.xml and rules.xml, an empty sent folder, and empty Boxes and Answers
        ' lists.
        FormHarness.Reset()
    End Sub

    ''' <summary>Adds an account with this credit; returns its user name (password "secret1").</summary>
    Private Shared Function NewAccount(ByVal credit As Integer) As String
        ' The first eight hex digits of a new GUID give a user name that earlier runs, which also
        ' only append to the file, are very unlikely to have used. Credit's Single would throw on
        ' a duplicate.
        Dim user As String = "gwt" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The leading vbLf keeps the new row off the end of a last line that has no newline. The
        ' row reads user,password,credit, for example "gwt1a2b3c4d,secret1,42".
        File.AppendAllText(Accounts, vbLf & user & ",secret1," & credit & vbLf)
        Return user
    End Function

    Private Shared Function Credit(ByVal user As String) As Integer
        ' The trailing comma in the prefix stops a user name from matching a longer one that
        ' starts the same way. The credit is the third field, so "gwt1a2b3c4d,secret1,42" gives
        ' 42.
        Return CInt(File.ReadAllLines(Accounts).Single(Function(l) l.StartsWith(user & ",")).Split(","c)(2))
    End Function

    Private Shared Function OutboxOf(ByVal user As String) As List(Of String())
        If Not File.Exists(Outbox) Then Return New List(Of String())
        ' Outbox rows are split on tabs. Field 2 holds the account, field 1 the kind, field 3 the
        ' recipient, field 4 the part number and field 5 the body, as the send test below reads
        ' them.
        Return File.ReadAllLines(Outbox).Select(Function(l) l.Split(vbTab(0))).Where(Function(f) f(2) = user).ToList
    End Function

    ''' <summary>The message boxes shown, but the one on closing the changed form.</summary>
    Private Shared Function Shown() As String()
        ' A body that changes the form makes the close in WithForm raise the save prompt, which is
        ' answered No. That prompt is dropped here, so tests compare only the boxes the body
        ' caused.
        Return FormHarness.Boxes.Where(Function(x) Not x.StartsWith("Save settings|")).ToArray
    End Function

    Private Shared Sub CheckBalance(ByVal f As FenteRixConfig.frmConfig, ByVal user As String, ByVal pwd As String, ByVal pwd2 As String)
        ' The tab is selected first because WinForms' PerformClick does nothing for a button that
        ' cannot be selected, and a button on a hidden tab page cannot be.
        f.TabControl1.SelectedTab = f.tabAccount
        f.txtUserName.Text = user
        f.txtPassword.Text = pwd
        f.txtPassword2.Text = pwd2
        f.btnBalance.PerformClick()
    End Sub

    <Fact>
    Public Sub BalanceShowsTheAccountsCredit()
        Dim user As String = NewAccount(42)
        FormHarness.WithForm(Sub(f)
                                 CheckBalance(f, user, "secret1", "secret1")
                                 ' Success writes the credit into the label in blue. Nothing is
                                 ' shown in a message box.
                                 Assert.Equal("42", f.lblBalance.Text)
                                 Assert.Equal(Drawing.Color.Blue, f.lblBalance.ForeColor)
                             End Sub)
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub BalanceWithAWrongPasswordIsRejected()
        Dim user As String = NewAccount(42)
        FormHarness.WithForm(Sub(f)
                                 CheckBalance(f, user, "secret2", "secret2")
                                 ' A wrong password is reported in the label, in red, and no box
                                 ' is raised.
                                 Assert.Equal("Invalid user name/password", f.lblBalance.Text)
                                 Assert.Equal(Drawing.Color.Red, f.lblBalance.ForeColor)
                             End Sub)
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub BalanceNeedsLongEnoughMatchingCredentials()
        FormHarness.WithForm(Sub(f)
                                 Dim before As String = f.lblBalance.Text
                                 ' All three checks fail here, so all three lines appear in one
                                 ' box, each ending in vbCr. The label keeps its old text because
                                 ' the balance is never asked for.
                                 CheckBalance(f, "abc", "xy", "xz")
                                 Assert.Equal(before, f.lblBalance.Text)
                                 ' The name and both passwords are long enough, so only the
                                 ' mismatch line is shown.
                                 CheckBalance(f, "abcde", "secret1", "secret2")
                             End Sub)
        Assert.Equal({"Validation error|User name is too short!" & vbCr & "Password is too short!" & vbCr & "Password does not match!" & vbCr,
                      "Validation error|Password does not match!" & vbCr}, Shown)
    End Sub

    <Fact>
    Public Sub RegisterSendsTheProcessorIdAndIsRefused()
        ' A random first name lets the gateway.log line for this registration be told apart from
        ' the lines of other runs.
        Dim first As String = "Reg" & Guid.NewGuid.ToString("N").Substring(0, 8)
        FormHarness.WithForm(Sub(f)
                                 f.TabControl1.SelectedTab = f.tabRegister
                                 f.txtFirstName.Text = first
                                 f.txtLastName.Text = "Tan"
                                 f.txtCompany.Text = "Example Pte Ltd"
                                 f.txtRegistrantEmail.Text = "it@example.org"
                                 f.txtRegistrantMobile.Text = "6591234567"
                                 f.txtRegistrationKey.Text = "ABCD-1234"
                                 f.btnRegister.PerformClick()
                                 ' The gateway refuses the registration, so no licence is filled
                                 ' in.
                                 Assert.Equal("", f.txtLicense.Text)
                             End Sub)
        Assert.Equal({"Registration error|Unable to register. Contact support@vendor.example"}, Shown)
        ' The space after the name stops a longer name that starts the same way from matching.
        ' Last picks the newest such line.
        Dim logLine As String = File.ReadAllLines(Path.Combine(GatewayDir, "state", "gateway.log")).Last(Function(l) l.Contains("RSW2 from " & first & " "))
        Dim pid As String = Regex.Match(logLine, "PID (\S+): refused$").Groups(1).Value
        ' The PID the form sends is 16 upper-case hex digits, and it must equal the WMI
        ' ProcessorID of the machine's only Win32_Processor entry. Single fails on a machine with
        ' several.
        Assert.Matches("^[0-9A-F]{16}$", pid)
        Dim processor As New System.Management.ManagementObjectSearcher("Select ProcessorID from Win32_Processor")
        Assert.Equal(CStr(processor.Get.Single.GetPropertyValue("ProcessorID")), pid)
    End Sub

    <Fact>
    Public Sub RegisterNeedsEveryField()
        FormHarness.WithForm(Sub(f)
                                 f.TabControl1.SelectedTab = f.tabRegister
                                 f.txtLastName.Text = "Tan"
                                 f.txtRegistrantMobile.Text = "6591234567"
                                 f.btnRegister.PerformClick()
                             End Sub)
        Dim nl As String = Environment.NewLine
        ' Only the last name and mobile are filled, so the box lists the other four fields in form
        ' order. Each line ends in Environment.NewLine, unlike the vbCr lines of the balance
        ' check.
        Assert.Equal({"Missing values|First name is missing" & nl & "Company is missing" & nl & "Email is missing" & nl & "Product key is missing" & nl}, Shown)
    End Sub

    ''' <summary>
    ''' Saves the gateway account through frmConfig, reads ev.xml as the service does, watches the
    ''' Application log with clsEvt under one rule, writes a matching entry and returns the sent row.
    ''' </summary>
    Private Shared Function SendThroughClsEvt(ByVal user As String, ByVal pwd As String, ByVal mobiles As String, ByVal description As String) As DataRow
        FormHarness.WithForm(Sub(f)
                                 f.txtUserName.Text = user
                                 f.txtPassword.Text = pwd
                                 f.txtPassword2.Text = pwd
                                 ' MaxSMS 2 lets a long alert be split into two SMS parts. Ticking
                                 ' Description puts the entry's text into the alert, which the
                                 ' send test looks for.
                                 f.numMaxSMS.Value = 2
                                 f.chkListItems.SetItemChecked(f.chkListItems.Items.IndexOf("Description"), True)
                                 f.btnSave.PerformClick()
                             End Sub)
        Dim settings As FenteRix.EvtSettings
        Using fs As New FileStream(Path.Combine(FormHarness.Folder, "ev.xml"), FileMode.Open)
            ' ev.xml is read only after WithForm returns, when the save has been written and the
            ' form has been closed with No.
            settings = CType(New XmlSerializer(GetType(FenteRix.EvtSettings)).Deserialize(fs), FenteRix.EvtSettings)
        End Using
        ' A random event ID from 1000 to 59999, within the event log's 0–65535 range, makes the
        ' rule match only the entry this call writes.
        Dim eventId As Integer = New Random().Next(1000, 60000)
        Dim rules As New FenteRix.EvtConfig
        ' The values are positional, in the Log table's column order. The source "GatewayTest" and
        ' the event ID are the ones the entry below carries, and mobiles is a semicolon list.
        rules.Log.Rows.Add(1, "Application", True, False, False, False, False, "GatewayTest", CStr(eventId), mobiles, "ops@example.org", 1, 0, "gateway test")
        Dim monitor As New FenteRix.clsEvt("Application", rules.Log, settings)
        Try
            ' Registering an event source needs administrative rights the first time. Later runs
            ' find it already there.
            If Not EventLog.SourceExists("GatewayTest") Then EventLog.CreateEventSource("GatewayTest", "Application")
            EventLog.WriteEntry("GatewayTest", description, EventLogEntryType.Error, eventId)
            Dim waited As Stopwatch = Stopwatch.StartNew
            ' The sent row appears some time after the entry is written. The loop polls every 100
            ' ms for at most 20 seconds.
            While monitor.SentItemDT.Rows.Count = 0 AndAlso waited.Elapsed.TotalSeconds < 20
                Threading.Thread.Sleep(100)
            End While
        Finally
            ' Disposing in Finally stops this monitor from picking up entries written by later
            ' tests, even when writing the entry throws.
            monitor.Dispose()
        End Try
        ' Single fails the test if the wait ended without a row, or if more than one alert was
        ' sent.
        Return monitor.SentItemDT.Rows.Cast(Of DataRow).Single
    End Function

    <Fact>
    Public Sub SendEvtQueuesTheAlertAndTakesTheCredit()
        Dim user As String = NewAccount(10)
        ' The text is over 160 characters: two parts (MaxSMSCount 2) for each of two recipients.
        Dim row As DataRow = SendThroughClsEvt(user, "secret1", "6591234567;6598765432", "Disk almost full " & New String("x"c, 160))
        Assert.Equal("OK", row("Status"))
        Assert.NotEqual("", CStr(row("SentOn")))
        Assert.Equal("6591234567;6598765432", row("Mobile"))
        ' Two parts for each of two numbers make four SMS at one credit each, so 10 becomes 6. The
        ' email does not lower the credit.
        Assert.Equal(6, Credit(user))
        Dim sent As List(Of String()) = OutboxOf(user)
        ' Each number's parts go out in order, then the email, whose part field is empty.
        Assert.Equal({"SMS 6591234567 1/2", "SMS 6591234567 2/2", "SMS 6598765432 1/2", "SMS 6598765432 2/2", "EMAIL ops@example.org "},
                     sent.Select(Function(x) x(1) & " " & x(3) & " " & x(4)).ToArray)
        Assert.Contains("Disk almost full", sent(0)(5))
        Assert.Contains("Disk almost full", sent(4)(5))
    End Sub

    <Fact>
    Public Sub SendEvtWithoutEnoughCreditSendsNothing()
        Dim user As String = NewAccount(1)
        Dim row As DataRow = SendThroughClsEvt(user, "secret1", "6591234567;6598765432", "Disk almost full")
        ' One credit cannot cover the two SMS, so the whole send is refused. SentOn stays DBNull,
        ' the credit stays at 1, and not even the email reaches the outbox.
        Assert.Equal("Insufficient credit", row("Status"))
        Assert.True(IsDBNull(row("SentOn")))
        Assert.Equal(1, Credit(user))
        Assert.Empty(OutboxOf(user))
    End Sub

    <Fact>
    Public Sub SendEvtWithAWrongPasswordIsNotAuthorised()
        Dim user As String = NewAccount(10)
        Dim row As DataRow = SendThroughClsEvt(user, "secret9", "6591234567", "Disk almost full")
        ' The gateway rejects the login before sending, so the credit and the outbox are
        ' untouched.
        Assert.Equal("Invalid username/ password", row("Status"))
        Assert.Equal(10, Credit(user))
        Assert.Empty(OutboxOf(user))
    End Sub

End Class
