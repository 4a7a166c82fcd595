''' <summary>
''' The config program's jobs through frmConfig: open, rules, settings, test event, history.
''' </summary>
<Collection("frmConfig")>
Public Class ConfigTests

    ''' <summary>
    ''' xUnit builds a new instance of this class for every Fact, so FormHarness.Reset runs ahead of
    ''' each test. The Collection attribute puts the class in the "frmConfig" collection, and xUnit
    ''' does not run tests of one collection in parallel with each other.
    ''' </summary>
    Public Sub New()
        FormHarness.Reset()
    End Sub

    ''' <summary>
    ''' Reads rules.xml into a fresh EvtConfig instead of using the form's own data, so a test
    ''' checks what the save actually wrote to disk. It is called after WithForm has returned.
    ''' </summary>
    Private Shared Function ReadRules() As FenteRixConfig.EvtConfig
        Dim rules As New FenteRixConfig.EvtConfig
        rules.ReadXml(Path.Combine(FormHarness.Folder, "rules.xml"))
        Return rules
    End Function

    <Fact>
    Public Sub OpensOnTheShippedFiles()
        FormHarness.WithForm(Sub(f)
                                 Assert.Equal(0, f.EvtConfig1.Log.Rows.Count)
                                 Assert.Equal(9, f.chkListItems.Items.Count)
                                 Assert.Equal("", f.txtPassword.Text)
                                 Assert.Equal(1D, f.numMaxSMS.Value)
                                 Assert.True(f.radRapidSMS.Checked)
                                 Assert.False(f.radEES.Enabled)
                                 Dim logs = f.cboLog.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("LogType"))).ToList
                                 Assert.Contains("Application", logs)
                                 Assert.Contains("System", logs)
                                 Assert.NotEqual("", f.lblService.Text)
                             End Sub)
        ' An empty Boxes list shows that opening on the shipped files raised no message at all.
        Assert.Empty(FormHarness.Boxes)
    End Sub

    <Fact>
    Public Sub MissingRulesFileIsReportedAndTheWindowStillOpens()
        ' The file is deleted before WithForm, so the form opens without it; the test expects an
        ' empty Log table and a first box titled "Data source is missing".
        File.Delete(Path.Combine(FormHarness.Folder, "rules.xml"))
        FormHarness.WithForm(Sub(f) Assert.Equal(0, f.EvtConfig1.Log.Rows.Count))
        Assert.Equal("Data source is missing", FormHarness.Boxes(0).Split("|"c)(0))
    End Sub

    <Fact>
    Public Sub RuleAddedInTheGridIsSavedAndReadBack()
        FormHarness.WithForm(Sub(f)
                                 ' Focus plus CurrentCell (0, 1) puts the grid on column 1 of the
                                 ' empty first row. DoEvents lets the grid process that move
                                 ' before the hosted DataGridComboBox is looked up. Single expects
                                 ' exactly one such combo among the grid's controls.
                                 f.DataGrid1.Focus()
                                 f.DataGrid1.CurrentCell = New DataGridCell(0, 1)
                                 Application.DoEvents()
                                 Dim combo = f.DataGrid1.Controls.OfType(Of FenteRixConfig.DataGridComboBox).Single
                                 Assert.True(combo.Visible)
                                 combo.SelectedIndex = combo.FindStringExact("Application")
                                 ' Leaving the combo's cell and calling EndCurrentEdit on the
                                 ' DataView1 binding commits the chosen "Application" into a row.
                                 ' Only then can the next lines fetch EvtConfig1.Log row 0 and set
                                 ' T_Error and Mobile on it.
                                 f.DataGrid1.CurrentCell = New DataGridCell(0, 2)
                                 f.BindingContext(f.DataView1).EndCurrentEdit()
                                 Application.DoEvents()
                                 Dim row As DataRow = f.EvtConfig1.Log.Rows(0)
                                 row("T_Error") = True
                                 row("Mobile") = "91234567"
                                 Assert.Equal(1, f.EvtConfig1.Log.Rows.Count)
                                 f.btnSave.PerformClick()
                             End Sub)
        ' The form is closed by now; the fields the test never set (ID, T_Warning, Source,
        ' EventID, Repeated) are expected to hold the values asserted below in the saved file.
        Dim saved As DataRow = ReadRules().Log.Rows(0)
        Assert.Equal("Application", saved("LogType"))
        Assert.Equal(1, saved("ID"))
        Assert.True(CBool(saved("T_Error")))
        Assert.False(CBool(saved("T_Warning")))
        Assert.Equal("*", saved("Source"))
        Assert.Equal("*", saved("EventID"))
        Assert.Equal(1, saved("Repeated"))
        Assert.Equal("91234567", saved("Mobile"))
    End Sub

    <Fact>
    Public Sub QuitAsksToSaveWhenSomethingChanged()
        FormHarness.WithForm(Sub(f)
                                 ' Changing the mobile number counts as an unsaved change. The Yes
                                 ' queued before btnQuit answers the "Save settings" question, and
                                 ' the test then finds the number written into ev.xml.
                                 f.txtMobile.Text = "91234567"
                                 FormHarness.Answers.Enqueue(DialogResult.Yes)
                                 f.btnQuit.PerformClick()
                             End Sub)
        Assert.Equal("Save settings|Do you wish to save the settings?", FormHarness.Boxes(0))
        Assert.Contains("<Recipient_Mobile>91234567</Recipient_Mobile>", File.ReadAllText(Path.Combine(FormHarness.Folder, "ev.xml")))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedWithEncryptedPasswordsAndReadBack()
        FormHarness.WithForm(Sub(f)
                                 f.txtUserName.Text = "demo1"
                                 f.txtPassword.Text = "secret1"
                                 f.txtPassword2.Text = "secret1"
                                 f.chkProxy.Checked = True
                                 f.txtProxy.Text = "127.0.0.1"
                                 f.txtPort.Text = "3128"
                                 f.txtProxyPassword.Text = "proxypw"
                                 f.txtEmail.Text = "ops@example.org"
                                 f.numMaxSMS.Value = 3
                                 f.chkListItems.SetItemChecked(f.chkListItems.Items.IndexOf("Source"), True)
                                 f.btnSave.PerformClick()
                             End Sub)
        Assert.Equal("Settings saved", FormHarness.Boxes(0).Split("|"c)(0))
        Dim xml As String = File.ReadAllText(Path.Combine(FormHarness.Folder, "ev.xml"))
        Assert.DoesNotContain("secret1", xml)
        Assert.DoesNotContain("proxypw", xml)
        Assert.Contains("<SendMsg_Source>true</SendMsg_Source>", xml)
        ' A second WithForm opens a new form on the saved ev.xml. The passwords must come back as
        ' typed, so the stored form has to read back to the original text.
        FormHarness.WithForm(Sub(f)
                                 Assert.Equal("demo1", f.txtUserName.Text)
                                 Assert.Equal("secret1", f.txtPassword.Text)
                                 Assert.Equal("proxypw", f.txtProxyPassword.Text)
                                 Assert.Equal("3128", f.txtPort.Text)
                                 Assert.True(f.chkProxy.Checked)
                                 Assert.Equal("ops@example.org", f.txtEmail.Text)
                                 Assert.Equal(3D, f.numMaxSMS.Value)
                                 Assert.True(f.chkListItems.GetItemChecked(f.chkListItems.Items.IndexOf("Source")))
                                 ' "Type" stays unchecked, so saving changed only the item that
                                 ' was set.
                                 Assert.False(f.chkListItems.GetItemChecked(f.chkListItems.Items.IndexOf("Type")))
                             End Sub)
    End Sub

    <Fact>
    Public Sub EesStaysDisabledWithoutAValidLicenceKey()
        Dim xml As String = File.ReadAllText(Path.Combine(FormHarness.Folder, "ev.xml"))
        ' ev.xml is rewritten before the form opens, so the key is loaded at start-up. The test
        ' expects the key shown in txtLicense and radEES still disabled.
        File.WriteAllText(Path.Combine(FormHarness.Folder, "ev.xml"), xml.Replace("<licenseKey />", "<licenseKey>8/gX+CZw5i0=</licenseKey>"))
        FormHarness.WithForm(Sub(f)
                                 Assert.Equal("8/gX+CZw5i0=", f.txtLicense.Text)
                                 Assert.False(f.radEES.Enabled)
                             End Sub)
    End Sub

    <Fact>
    Public Sub TestEventLandsInTheChosenLog()
        Dim source As String = "FenteRixTest" & DateTime.Now.Ticks
        FormHarness.WithForm(Sub(f)
                                 f.TabControl1.SelectedTab = f.tabService
                                 ' cboLog's items are DataRowViews with a LogType column, and the
                                 ' test selects by value "System" rather than by position.
                                 f.cboLog.SelectedValue = "System"
                                 f.cboType.SelectedIndex = 1
                                 f.txtSource.Text = source
                                 f.txtEventID.Text = "4321"
                                 f.txtDescription.Text = "Disk almost full"
                                 ' The click asks one question, which gets this No. The last box
                                 ' must still report "Event created".
                                 FormHarness.Answers.Enqueue(DialogResult.No)
                                 f.btnCreateEvent.PerformClick()
                             End Sub)
        Assert.Equal("Event created", FormHarness.Boxes.Last.Split("|"c)(0))
        ' Reads the real Windows System log through EventLog. Last with a predicate throws if no
        ' entry has this run's source, which fails the test.
        Dim entry As EventLogEntry = New EventLog("System").Entries.Cast(Of EventLogEntry).Last(Function(x) x.Source = source)
        Assert.Equal(EventLogEntryType.Warning, entry.EntryType)
        Assert.Equal(4321, entry.EventID)
        Assert.Equal("Disk almost full", entry.Message)
    End Sub

    <Fact>
    Public Sub TestEventNeedsEveryField()
        FormHarness.WithForm(Sub(f)
                                 f.TabControl1.SelectedTab = f.tabService
                                 ' With no log selected and every other field left empty, one box
                                 ' must list all five problems, each followed by vbCr, the last
                                 ' one included.
                                 f.cboLog.SelectedIndex = -1
                                 f.btnCreateEvent.PerformClick()
                             End Sub)
        Assert.Equal("Unable to create event|Log file is not selected." & vbCr & "Event type is not selected." & vbCr &
                     "Source is empty." & vbCr & "EventID is empty." & vbCr & "Description is empty." & vbCr, FormHarness.Boxes.Last)
    End Sub

    <Fact>
    Public Sub HistoryListsShowsAndDeletesSentFiles()
        ' The table name "Application" becomes the element name in the written XML. The history
        ' grid is expected to show it as a DataSet table of that name, with the row's Status "OK".
        Dim sent As New DataTable("Application")
        sent.Columns.Add("Mobile", GetType(String))
        sent.Columns.Add("Status", GetType(String))
        sent.Rows.Add("6591234567", "OK")
        ' The file goes into the "sent" folder before the form opens, so the history list holds
        ' exactly this one file.
        Dim file1 As String = Path.Combine(FormHarness.Folder, "sent", "Application_1.xml")
        sent.WriteXml(file1)
        FormHarness.WithForm(Sub(f)
                                 f.TabControl1.SelectedTab = f.tabHistory
                                 Assert.Equal(1, f.cboSent.Items.Count)
                                 f.cboSent.SelectedIndex = 0
                                 Dim shown As DataSet = CType(f.DataGrid2.DataSource, DataSet)
                                 Assert.Equal("OK", shown.Tables("Application").Rows(0)("Status"))
                                 ' The first delete gets No and must leave the file. The second
                                 ' gets Yes and must remove both the file and its entry in
                                 ' cboSent.
                                 FormHarness.Answers.Enqueue(DialogResult.No)
                                 f.btnDelete.PerformClick()
                                 Assert.True(File.Exists(file1))
                                 FormHarness.Answers.Enqueue(DialogResult.Yes)
                                 f.btnDelete.PerformClick()
                                 Assert.False(File.Exists(file1))
                                 Assert.Equal(0, f.cboSent.Items.Count)
                             End Sub)
    End Sub

End Class
