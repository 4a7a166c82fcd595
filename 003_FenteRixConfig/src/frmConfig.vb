' Provides the settings window for a Windows service that raises notifications from event log
' entries. LoadSettings fills the rules grid from rules.xml and the delivery options from ev.xml,
' and SaveSettings writes both files back. The IsDirty flag is shared across the form: change
' handlers set it, load and save clear it, and closing or creating a test event checks it.
' GetServiceStatus writes the service state into lblService, and RunService and StopService act
' only when that label reads "Stopped" or "Running". The form also checks the account balance,
' writes test events, browses sent-history files and registers the product.
Imports System.ServiceProcess
Imports System.Xml.Serialization
Imports System.IO

Partial Class frmConfig
    ''' <summary>
    ''' True once a watched control or the rules view changes. It is cleared at the end of loading
    ''' and after each save, and it decides whether closing or creating a test event offers to save
    ''' first.
    ''' </summary>
    Dim IsDirty As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Event Handlers "

    ' Save the settings
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' SaveSettings writes ev.xml and rules.xml and clears IsDirty. The running service is
        ' neither stopped nor restarted here.
        Me.SaveSettings()
        MessageBox.Show("You need to restart the service to take effect of new settings.", "Settings saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' DesignDataGrid runs before LoadSettings, so the "Log" table style and the cboLog data source
    ''' exist before the rules data is read. IsDirty is reset last because filling the controls
    ''' fires their TextChanged handlers, which set it to True.
    ''' </summary>
    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.WindowState = FormWindowState.Maximized
        Me.DesignDataGrid()
        Me.LoadSettings()
        Me.LoadSentItems()
        Me.GetServiceStatus()
        Me.IsDirty = False
    End Sub
    Private Sub btnBalance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBalance.Click
        ' The wait cursor is set and the form repainted before CheckBalance, because the balance
        ' request blocks the UI thread until it returns or fails.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        Me.CheckBalance()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' The user is prompted only when there are unsaved changes. Yes saves and then closes, No
    ''' closes and discards the edits, and Cancel sets e.Cancel to keep the form open.
    ''' </summary>
    Private Sub frmConfig_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Me.IsDirty Then
            Dim response As DialogResult
            response = MessageBox.Show("Do you wish to save the settings?", "Save settings", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If response = DialogResult.Yes Then
                Me.SaveSettings()
            ElseIf response = DialogResult.Cancel Then
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Only a Yes answer saves and restarts the service, so it runs on the saved files. No and
    ''' Cancel both skip saving.
    ''' </summary>
    Private Sub btnCreateEvent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateEvent.Click
        If Me.IsDirty Then
            If MessageBox.Show("Do you wish to save the changes and restart the service?", "Save settings, restart service?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                Me.SaveSettings()
                StopService()
                RunService()
            End If
        End If
        ' The test event is written whatever the answer to the prompt above.
        Me.CreateEvent()
    End Sub
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://www.text-gateway.example")
    End Sub
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        RunService()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        StopService()
    End Sub
    Private Sub btnRefreshService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshService.Click
        Me.GetServiceStatus()
    End Sub
    ''' <summary>
    ''' StopService refreshes lblService after the service reaches Stopped, which lets RunService's
    ''' "Stopped" check pass. If the stop fails, the label keeps "Running" and RunService does
    ''' nothing.
    ''' </summary>
    Private Sub btnRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestart.Click
        StopService()
        RunService()
    End Sub
#End Region

#Region " Methods "

    Private Sub LoadSentItems()
        ' Load the list of sent items
        cboSent.Items.Clear()
        ' The combo holds full paths of the *.xml files in the "sent" folder under the program
        ' folder. cboSent_SelectedIndexChanged reads those paths and btnDelete_Click deletes them.
        cboSent.Items.AddRange(System.IO.Directory.GetFiles(Application.StartupPath + "\sent", "*.xml"))
    End Sub
    Private Sub CheckBalance()
        ' Check the balance in the account
        Dim i_Balance As Integer
        Dim msg As String = String.Empty
        ' All validation failures are collected into one message separated by vbCr. The remote
        ' call is made only when no rule fails: user name and password each need at least 5
        ' characters, and the password must equal the confirmation.
        If txtUserName.Text.Length < 5 Then
            msg += "User name is too short!" + vbCr
        End If
        If txtPassword.Text.Length < 5 Then
            msg += "Password is too short!" + vbCr
        End If
        If Not txtPassword.Text.Equals(txtPassword2.Text) Then
            msg += "Password does not match!" + vbCr
        End If
        If msg.Equals(String.Empty) Then
            Dim objGSM As Vgsm.vgsm
            Try
                objGSM = New Vgsm.vgsm
                ' The proxy is used only when chkProxy is checked, and the port is converted with
                ' CInt. Credentials are attached only when both the proxy user name and password
                ' are non-empty.
                If Me.chkProxy.Checked Then
                    Dim myProxy As New System.Net.WebProxy(Me.txtProxy.Text, CInt(Me.txtPort.Text))
                    If Not Me.txtProxyUsername.Text.Equals(String.Empty) And Not Me.txtProxyPassword.Text.Equals(String.Empty) Then
                        myProxy.Credentials = New System.Net.NetworkCredential(Me.txtProxyUsername.Text, Me.txtProxyPassword.Text)
                    End If
                    objGSM.Proxy = myProxy
                End If
                i_Balance = objGSM.GetCreditBalance(Me.txtUserName.Text, Me.txtPassword.Text)
                ' The code shows the invalid-login text only for the value -101. Any other
                ' returned number, including other negatives, is shown as the balance in blue.
                If i_Balance = -101 Then
                    lblBalance.ForeColor = Color.Red
                    lblBalance.Text = "Invalid user name/password"
                Else
                    lblBalance.ForeColor = Color.Blue
                    lblBalance.Text = i_Balance.ToString
                End If
            Catch ex As Exception
                ' Any exception here lands in this branch, including a network failure or a port
                ' that CInt cannot convert.
                lblBalance.ForeColor = Color.Red
                lblBalance.Text = "Error. Check your internet/proxy settings."
            Finally
                objGSM.Dispose()
            End Try
        Else
            MessageBox.Show(msg, "Validation error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    Private Sub CreateEvent()
        ' Create an event in the EventLog
        Dim msg As String = String.Empty
        ' As in CheckBalance, every missing input is gathered into one warning, and nothing is
        ' written unless all five checks pass.
        If Me.cboLog.SelectedIndex < 0 Then
            msg += "Log file is not selected." + vbCr
        End If
        If Me.cboType.SelectedIndex < 0 Then
            msg += "Event type is not selected." + vbCr
        End If
        If Me.txtSource.Text.Equals(String.Empty) Then
            msg += "Source is empty." + vbCr
        End If
        If Me.txtEventID.Text.Equals(String.Empty) Then
            msg += "EventID is empty." + vbCr
        End If
        If Me.txtDescription.Text.Equals(String.Empty) Then
            msg += "Description is empty." + vbCr
        End If
        If msg.Equals(String.Empty) Then
            Try
                ' A new source is registered under the log chosen in cboLog. If the source already
                ' exists, it keeps the log it was registered with, and WriteEntry writes to that
                ' log. Registering a source needs sufficient rights; a failure ends in the catch
                ' below.
                If Not System.Diagnostics.EventLog.SourceExists(Me.txtSource.Text) Then
                    System.Diagnostics.EventLog.CreateEventSource(Me.txtSource.Text, Me.cboLog.SelectedValue.ToString)
                End If
                ' The combo position maps to the entry type: 0 Error, 1 Warning, 2 Information, 3
                ' SuccessAudit, 4 FailureAudit. The items in cboType must stay in that order. CInt
                ' fails on a value too large for Integer, and WriteEntry rejects IDs outside its
                ' accepted range; both cases reach the catch.
                Select Case Me.cboType.SelectedIndex
                    Case 0
                        System.Diagnostics.EventLog.WriteEntry(Me.txtSource.Text, Me.txtDescription.Text, EventLogEntryType.Error, CInt(Me.txtEventID.Text))
                    Case 1
                        System.Diagnostics.EventLog.WriteEntry(Me.txtSource.Text, Me.txtDescription.Text, EventLogEntryType.Warning, CInt(Me.txtEventID.Text))
                    Case 2
                        System.Diagnostics.EventLog.WriteEntry(Me.txtSource.Text, Me.txtDescription.Text, EventLogEntryType.Information, CInt(Me.txtEventID.Text))
                    Case 3
                        System.Diagnostics.EventLog.WriteEntry(Me.txtSource.Text, Me.txtDescription.Text, EventLogEntryType.SuccessAudit, CInt(Me.txtEventID.Text))
                    Case 4
                        System.Diagnostics.EventLog.WriteEntry(Me.txtSource.Text, Me.txtDescription.Text, EventLogEntryType.FailureAudit, CInt(Me.txtEventID.Text))
                End Select
                MessageBox.Show("Event is created, please check!", "Event created", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error writing to event log", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            MessageBox.Show(msg, "Unable to create event", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
#End Region

#Region " DataGrid Events "
    Private Sub DesignDataGrid()
        ' Prepare the DataGrid
        ' 1. Dropdown box for ComboBox
        ' 2. Checkbox for Boolean columns
        ' 3. Hide the columns not in use
        ' 4. Style the table
        Dim ts As DataGridBoolColumn
        Dim tableDG As New DataGridTableStyle
        Dim iColWidth As Integer
        Dim tsIn As New DataGridTextBoxColumn
        ts = New DataGridBoolColumn
        ' This estimates an average character width by measuring the 26 capital letters and
        ' dividing by 26. For example, a measured width of 182 pixels gives 7, so the ID column
        ' becomes 35 pixels and the Email column 105.
        iColWidth = CInt(System.Drawing.Graphics.FromHwnd(Me.Handle).MeasureString("ABCDEFGHIJKLMNOPQRSTUVWXYZ", Me.Font).Width / 26)
        With tableDG
            ' The style applies only to a bound table whose name is "Log", and each column
            ' MappingName must match a column of that table.
            .MappingName = "Log"
            With .GridColumnStyles
                With tsIn
                    .MappingName = "ID"
                    .HeaderText = "ID"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 5
                    .ReadOnly = False
                End With
                .Add(tsIn)
                tsIn.Dispose()
                ' The combo column is the second style added, which is why the block below reaches
                ' it as Item(1) to set its mapping and width. Its list comes from LoadLogType.
                .Add(New DataGridComboBoxColumnStyle(LoadLogType, 0, 0))
                With .Item(1)
                    .MappingName = "LogType"
                    .HeaderText = "Log type"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 12
                    .NullText = String.Empty
                End With
                ' Each Boolean column gets its own DataGridBoolColumn instance. AllowNull False
                ' limits the check box to checked and unchecked, with no third null state.
                With ts
                    .MappingName = "T_Error"
                    .HeaderText = "Error"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 5
                    .AllowNull = False
                End With
                .Add(ts)
                ts.Dispose()
                ts = New DataGridBoolColumn
                With ts
                    .MappingName = "T_Warning"
                    .HeaderText = "Warning"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 6
                    .AllowNull = False
                End With
                .Add(ts)
                ts.Dispose()
                ts = New DataGridBoolColumn
                With ts
                    .MappingName = "T_FailureAudit"
                    .HeaderText = "Failure Audit"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 9
                    .AllowNull = False
                End With
                .Add(ts)
                ts.Dispose()
                ts = New DataGridBoolColumn
                With ts
                    .MappingName = "T_Information"
                    .HeaderText = "Information"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 8
                    .AllowNull = False
                End With
                .Add(ts)
                ts.Dispose()
                ts = New DataGridBoolColumn
                With ts
                    .MappingName = "T_SuccessAudit"
                    .HeaderText = "Success Audit"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 10
                    .AllowNull = False
                End With
                .Add(ts)
                ts.Dispose()
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "Source"
                    .HeaderText = "Source"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 6
                    .ReadOnly = False
                End With
                .Add(tsIn)
                tsIn.Dispose()
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "EventID"
                    .HeaderText = "Event ID"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 6
                    .ReadOnly = False
                End With
                .Add(tsIn)
                tsIn.Dispose()
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "Mobile"
                    .HeaderText = "Mobile"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 10
                    .ReadOnly = False
                    .NullText = String.Empty
                End With
                .Add(tsIn)
                tsIn.Dispose()
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "Email"
                    .HeaderText = "Email"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 15
                    .ReadOnly = False
                    .NullText = String.Empty
                End With
                .Add(tsIn)
                tsIn.Dispose()
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "Repeated"
                    .HeaderText = "Repeated"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 8
                    .ReadOnly = False
                    .NullText = String.Empty
                End With
                .Add(tsIn)
                tsIn.Dispose()
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "TimeInterval"
                    .HeaderText = "Interval (mins)"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 10
                    .ReadOnly = False
                    .NullText = String.Empty
                End With
                .Add(tsIn)
                tsIn.Dispose()
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "Description"
                    .HeaderText = "Description"
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 15
                    .ReadOnly = False
                    .NullText = String.Empty
                End With
                .Add(tsIn)
                tsIn.Dispose()
                'Hide the columns not in use
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "Occured"
                    .HeaderText = String.Empty
                    .Alignment = HorizontalAlignment.Left
                    ' Occured and LastOccured stay mapped but have zero width and are read-only,
                    ' so their data stays in the table without being shown or edited.
                    .Width = 0
                    .ReadOnly = True
                    .NullText = String.Empty
                End With
                .Add(tsIn)
                tsIn.Dispose()
                tsIn = New DataGridTextBoxColumn
                With tsIn
                    .MappingName = "LastOccured"
                    .HeaderText = String.Empty
                    .Alignment = HorizontalAlignment.Left
                    .Width = iColWidth * 0
                    .ReadOnly = True
                    .NullText = String.Empty
                End With
                .Add(tsIn)
                tsIn.Dispose()
            End With
        End With
        With Me.DataGrid1
            .CaptionText = String.Empty
            .TableStyles.Add(tableDG)
        End With
        ' cboLog gets its own freshly built table from a second LoadLogType call. Its display and
        ' value members are both the log name, so SelectedValue in CreateEvent yields that name.
        Me.cboLog.DataSource = Me.LoadLogType
        Me.cboLog.DisplayMember = "LogType"
        Me.cboLog.ValueMember = "LogType"
    End Sub

    Private Sub GetServiceStatus()
        ' Check the status of the FenteRix service
        Try
            ' The label shows the name of the ServiceControllerStatus value, and the Run and Stop
            ' buttons are toggled from it. If the service is missing or cannot be queried, the
            ' label reads "Unavailable" and the buttons keep their previous state. That text
            ' matches neither check in RunService or StopService.
            Dim myService As New ServiceController
            With myService
                .ServiceName = "FenteRix"
                Me.lblService.Text = .Status.ToString
                If Me.lblService.Text.Equals("Running") Then
                    Me.btnRun.Enabled = False
                    Me.btnStop.Enabled = True
                Else
                    Me.btnRun.Enabled = True
                    Me.btnStop.Enabled = False
                End If
            End With
        Catch ex As Exception
            Me.lblService.Text = "Unavailable"
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-column table with a row for each event log that GetEventLogs returns on the
    ''' local machine. Each call enumerates the logs again.
    ''' </summary>
    Private Function LoadLogType() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("LogType", System.Type.GetType("System.String"))
        Dim el As System.Diagnostics.EventLog
        Dim ar As System.Diagnostics.EventLog() = System.Diagnostics.EventLog.GetEventLogs()
        Dim dr As DataRow
        For Each el In ar
            dr = dt.NewRow
            dr.Item("LogType") = el.Log
            dt.Rows.Add(dr)
        Next
        Return dt
    End Function
    Private Sub RunService()
        ' Run the service
        If Me.lblService.Text.Equals("Stopped") Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Try
                Dim myService As New ServiceController
                With myService
                    .ServiceName = "FenteRix"
                    .Start()
                    ' WaitForStatus has no timeout here, so the UI stays blocked until the service
                    ' reports Running. GetServiceStatus then refreshes the label and buttons.
                    .WaitForStatus(ServiceControllerStatus.Running)
                    Me.GetServiceStatus()
                End With
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Unable to start service!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub
    Private Sub StopService()
        ' Stop the service
        If Me.lblService.Text.Equals("Running") Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Try
                Dim myService As New ServiceController
                With myService
                    .ServiceName = "FenteRix"
                    .Stop()
                    .WaitForStatus(ServiceControllerStatus.Stopped)
                    Me.GetServiceStatus()
                End With
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Unable to stop service!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub
    Private Sub LoadSettings()
        Try
            ' A failure to read rules.xml is reported, and loading continues with the settings
            ' file.
            Me.EvtConfig1.ReadXml(Application.StartupPath + "\rules.xml")
        Catch ex As Exception
            MessageBox.Show("Unable to locate data source. Please contact support@text-gateway.example", "Data source is missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Load up the settings 
        Dim settings As New EvtSettings
        Dim serializer As New XmlSerializer(GetType(EvtSettings))
        Dim fs As New FileStream(Application.StartupPath + "\ev.xml", FileMode.Open)
        ' XmlSerializer rebuilds an EvtSettings object from ev.xml, and the stream is closed
        ' before the fields are copied into the controls.
        settings = CType(serializer.Deserialize(fs), EvtSettings)
        fs.Close()
        Dim enc As Encryption64
        With settings
            Me.txtUserName.Text = .vGSM_Username
            Me.chkProxy.Checked = .Proxy_Required
            Me.txtProxy.Text = .Proxy_Server
            Me.txtPort.Text = .Proxy_Port.ToString
            Me.txtProxyUsername.Text = .Proxy_Username
            enc = New Encryption64
            ' Both passwords are stored as Base64 text from Encryption64 and are decrypted with
            ' the same key string that SaveSettings uses to encrypt them. The confirmation box
            ' gets the same text, so the match check in CheckBalance passes after loading.
            Me.txtPassword.Text = enc.DecryptFromBase64String(.vGSM_Password, "<encryption-key>")
            Me.txtPassword2.Text = Me.txtPassword.Text
            Me.txtProxyPassword.Text = enc.DecryptFromBase64String(.Proxy_Password, "<encryption-key>")
            ' The stored delivery option decides which settings group is editable: EES enables
            ' grpEES, and any other value enables grpRapidSMS.
            If .SendVia = EvtSettings.DeliveryOption.EES Then
                Me.radEES.Checked = True
                Me.grpEES.Enabled = True
                Me.grpRapidSMS.Enabled = False
            Else
                Me.radEES.Checked = False
                Me.grpEES.Enabled = False
                Me.grpRapidSMS.Enabled = True
            End If
            Me.txtEEScs.Text = .EES_Connectionstring
            Me.txtSMTP.Text = .EES_SMTP
            Me.txtEmail.Text = .Recipient_Email
            Me.txtMobile.Text = .Recipient_Mobile
            Me.numMaxSMS.Value = .SMSMax
            ' Set the checkedlistbox
            Me.chkListItems.Items.Clear()
            ' The item labels must match the Select Case strings in SaveSettings, because saving
            ' maps each checked item back to its flag by its text.
            Me.chkListItems.Items.Add("Type", .SendMsg_Type)
            Me.chkListItems.Items.Add("Date", .SendMsg_Date)
            Me.chkListItems.Items.Add("Time", .SendMsg_Time)
            Me.chkListItems.Items.Add("Source", .SendMsg_Source)
            Me.chkListItems.Items.Add("Category", .SendMsg_Category)
            Me.chkListItems.Items.Add("Event ID", .SendMsg_EventID)
            Me.chkListItems.Items.Add("User", .SendMsg_User)
            Me.chkListItems.Items.Add("Computer", .SendMsg_Computer)
            Me.chkListItems.Items.Add("Description", .SendMsg_Description)
            If .licenseKey.Length > 0 Then
                Try
                    Me.txtLicense.Text = .licenseKey
                    ' radEES is enabled only when GetLicenseKeyByProcessorID returns "EV" for the
                    ' stored key. An exception is ignored and leaves radEES in its current state.
                    Me.radEES.Enabled = (enc.GetLicenseKeyByProcessorID(.licenseKey).Equals("EV"))
                Catch ex As Exception
                End Try
            End If
            enc = Nothing
        End With
    End Sub

    Private Sub SaveSettings()
        ' A fresh EvtSettings is filled from the controls. The loop below sets a SendMsg flag only
        ' for checked items, so unchecked ones keep whatever a new EvtSettings holds.
        Dim settings As New EvtSettings
        Dim serializer As New XmlSerializer(GetType(EvtSettings))
        With settings
            .vGSM_Username = Me.txtUserName.Text
            .Proxy_Required = Me.chkProxy.Checked
            .Proxy_Server = Me.txtProxy.Text
            .Proxy_Port = Me.txtPort.Text
            .Proxy_Username = Me.txtProxyUsername.Text
            Dim enc As New Encryption64
            ' Passwords are encrypted with the same key string LoadSettings uses to decrypt them.
            ' Changing one without the other makes the stored passwords unreadable.
            .vGSM_Password = enc.EncryptToBase64String(Me.txtPassword.Text, "<encryption-key>")
            .Proxy_Password = enc.EncryptToBase64String(Me.txtProxyPassword.Text, "<encryption-key>")
            enc = Nothing
            If Me.radEES.Checked = True Then
                .SendVia = EvtSettings.DeliveryOption.EES
            Else
                .SendVia = EvtSettings.DeliveryOption.RapidSMS
            End If
            .EES_Connectionstring = Me.txtEEScs.Text
            .EES_SMTP = Me.txtSMTP.Text
            .Recipient_Email = Me.txtEmail.Text
            .Recipient_Mobile = Me.txtMobile.Text
            .SMSMax = Me.numMaxSMS.Value
            Dim objItem As Object
            ' CheckedItems holds only the ticked entries, and each label sets exactly one flag.
            For Each objItem In Me.chkListItems.CheckedItems
                Select Case objItem.ToString
                    Case "Type"
                        .SendMsg_Type = True
                    Case "Time"
                        .SendMsg_Time = True
                    Case "Date"
                        .SendMsg_Date = True
                    Case "Source"
                        .SendMsg_Source = True
                    Case "Category"
                        .SendMsg_Category = True
                    Case "Event ID"
                        .SendMsg_EventID = True
                    Case "User"
                        .SendMsg_User = True
                    Case "Computer"
                        .SendMsg_Computer = True
                    Case "Description"
                        .SendMsg_Description = True
                End Select
            Next
            .licenseKey = Me.txtLicense.Text
        End With
        ' StreamWriter replaces the whole ev.xml file with the serialized settings.
        Dim sw As New StreamWriter(Application.StartupPath + "\ev.xml")
        serializer.Serialize(sw, settings)
        sw.Close()
        sw = Nothing
        serializer = Nothing
        settings = Nothing
        Try
            ' The rules grid's dataset is written back to rules.xml. A failure is only reported.
            EvtConfig1.WriteXml(Application.StartupPath + "\rules.xml")
        Catch ex As Exception
            MessageBox.Show("Unable to save back the data source. Please contact support@text-gateway.example", "Unable to save", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Clearing the flag after the writes stops the close prompt from asking again for changes
        ' that were just saved.
        Me.IsDirty = False
    End Sub

#End Region

    Private Sub txtEventID_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEventID.KeyPress
        Dim ch As Char = e.KeyChar
        ' Digits and control characters such as Backspace are let through; setting Handled drops
        ' any other key. Pasted text does not pass through this check.
        If Not Char.IsDigit(ch) And Not Char.IsControl(ch) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim ch As Char = e.KeyChar
        ' Only digit characters are accepted here; control characters are suppressed as well.
        If Not Char.IsDigit(ch) Then
            e.Handled = True
        End If
    End Sub

#Region " IsDirty "

    Private Sub txtMobile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMobile.TextChanged
        Me.IsDirty = True
    End Sub

    Private Sub txtEmail_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.TextChanged
        Me.IsDirty = True
    End Sub

    ''' <summary>
    ''' Both selecting an item and toggling its check mark flag the settings as changed.
    ''' </summary>
    Private Sub chkListItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkListItems.SelectedIndexChanged, chkListItems.ItemCheck
        Me.IsDirty = True
    End Sub

    Private Sub numMaxSMS_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numMaxSMS.ValueChanged
        Me.IsDirty = True
    End Sub

    Private Sub txtUserName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserName.TextChanged
        Me.IsDirty = True
    End Sub
    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        Me.IsDirty = True
    End Sub

    Private Sub txtPassword2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword2.TextChanged
        Me.IsDirty = True
    End Sub

    Private Sub txtProxy_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.IsDirty = True
    End Sub

    Private Sub txtPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.IsDirty = True
    End Sub

    Private Sub txtProxyUsername_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.IsDirty = True
    End Sub

    Private Sub txtProxyPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.IsDirty = True
    End Sub

    Private Sub chkProxy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkProxy.CheckedChanged
        ' The proxy fields are editable only while the proxy check box is ticked.
        Me.grpProxy.Enabled = chkProxy.Checked
        Me.IsDirty = True
    End Sub
    Private Sub DataView1_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles DataView1.ListChanged
        ' Any add, edit or delete in the rules view marks the form dirty. Changes made during
        ' loading are cleared when frmConfig_Load resets IsDirty.
        Me.IsDirty = True
    End Sub
#End Region

    Private Sub cboSent_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSent.SelectedIndexChanged
        Dim ds As New DataSet
        ' The combo item is the full file path from LoadSentItems. The file is read into a new
        ' DataSet, which is bound to DataGrid2 for viewing.
        ds.ReadXml(Me.cboSent.Items(Me.cboSent.SelectedIndex).ToString)
        Me.DataGrid2.DataSource = ds
        ds.Dispose()
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Me.LoadSentItems()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' Deletion needs a selected file and an explicit Yes. The default button is the second
        ' one, so pressing Enter does not delete.
        If Me.cboSent.SelectedIndex >= 0 Then
            If MessageBox.Show("Do you wish to delete this history?", "Confirm?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Try
                    ' After the file is removed, the grid is unbound and the list is rebuilt, so
                    ' the deleted path cannot be picked again.
                    File.Delete(Me.cboSent.Items(Me.cboSent.SelectedIndex).ToString)
                    Me.DataGrid2.DataSource = Nothing
                    Me.LoadSentItems()
                    Me.cboSent.SelectedIndex = -1
                Catch ex As Exception
                    MessageBox.Show("Unable to delete file, file maybe in used by another application", "Delete error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If
    End Sub

#Region " Radio Buttongroup "
    Private Sub radEES_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles radEES.Click
        ' The two options are kept mutually exclusive here by setting each one opposite to the
        ' other, and only the group for the chosen option is enabled.
        Me.radRapidSMS.Checked = Not Me.radEES.Checked
        Me.grpEES.Enabled = Me.radEES.Checked
        Me.grpRapidSMS.Enabled = Not Me.radEES.Checked
    End Sub

    Private Sub radRapidSMS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles radRapidSMS.Click
        Me.radEES.Checked = Not Me.radRapidSMS.Checked
        Me.grpRapidSMS.Enabled = Me.radRapidSMS.Checked
        Me.grpEES.Enabled = Not Me.radRapidSMS.Checked
    End Sub
#End Region

    Private Sub btnRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        ' Register your product to get free updates
        Dim msg As String = String.Empty
        ' Every registration field is required, and all missing ones are listed together, each on
        ' its own line.
        If Me.txtFirstName.Text.Length = 0 Then
            msg += "First name is missing" + Environment.NewLine
        End If
        If Me.txtLastName.Text.Length = 0 Then
            msg += "Last name is missing" + Environment.NewLine
        End If
        If Me.txtCompany.Text.Length = 0 Then
            msg += "Company is missing" + Environment.NewLine
        End If
        If Me.txtRegistrantEmail.Text.Length = 0 Then
            msg += "Email is missing" + Environment.NewLine
        End If
        If Me.txtRegistrantMobile.Text.Length = 0 Then
            msg += "Mobile is missing" + Environment.NewLine
        End If
        If Me.txtRegistrationKey.Text.Length = 0 Then
            msg += "Product key is missing" + Environment.NewLine
        End If
        Dim objReg As FenteRixConfig.RegSW.EBReg
        If msg.Length > 0 Then
            MessageBox.Show(msg, "Missing values", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            Try
                objReg = New FenteRixConfig.RegSW.EBReg
                ' The registration request uses the proxy server, port and credentials from the
                ' proxy settings, but only when chkRegisterProxy is checked; chkProxy has no
                ' effect here.
                If Me.chkRegisterProxy.Checked Then
                    Dim myProxy As New System.Net.WebProxy(Me.txtProxy.Text, CInt(Me.txtPort.Text))
                    If Not Me.txtProxyUsername.Text.Equals(String.Empty) And Not Me.txtProxyPassword.Text.Equals(String.Empty) Then
                        myProxy.Credentials = New System.Net.NetworkCredential(Me.txtProxyUsername.Text, Me.txtProxyPassword.Text)
                    End If
                    objReg.Proxy = myProxy
                End If
                Dim enc As New Encryption64
                Dim strA, strB, strC As String
                ' When RSW2 returns True, the value it places in strA becomes the license text.
                ' SaveSettings then writes it to ev.xml as licenseKey, together with all other
                ' current settings.
                If objReg.RSW2(Me.txtFirstName.Text, Me.txtLastName.Text, Me.txtRegistrantEmail.Text, Me.txtRegistrantMobile.Text, Me.txtCompany.Text, enc.GetPID, "", Me.txtRegistrationKey.Text, strC, strA, strB) Then
                    MessageBox.Show("Thank you for registering NorvavanEvent.", "Registration successful", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.txtLicense.Text = strA
                    Me.SaveSettings()
                Else
                    MessageBox.Show("Unable to register. Contact support@vendor.example", "Registration error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                enc = Nothing
            Catch ex As Exception
                ' Any exception during registration, including a port that CInt cannot convert,
                ' shows this generic message.
                MessageBox.Show("Error has occured.", "Registration error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                objReg.Dispose()
            End Try
        End If
    End Sub

    Private Sub txtRegistrantEmail_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegistrantEmail.TextChanged

    End Sub
End Class
