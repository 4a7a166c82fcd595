Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabConfig As System.Windows.Forms.TabPage
    Friend WithEvents tabAccount As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents DataGridComboBox1 As DataGridComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPassword2 As System.Windows.Forms.TextBox
    Friend WithEvents btnBalance As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblBalance As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtMobile As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents tabService As System.Windows.Forms.TabPage
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblService As System.Windows.Forms.Label
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cboLog As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtEventID As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents btnCreateEvent As System.Windows.Forms.Button
    Friend WithEvents numMaxSMS As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkListItems As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkProxy As System.Windows.Forms.CheckBox
    Friend WithEvents grpProxy As System.Windows.Forms.GroupBox
    Friend WithEvents txtProxyPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtProxyUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tabRecipients As System.Windows.Forms.TabPage
    Friend WithEvents tabHistory As System.Windows.Forms.TabPage
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents DataGrid2 As System.Windows.Forms.DataGrid
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents cboSent As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridTextBoxColumn1 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn2 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn3 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnRefreshService As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents DataView1 As System.Data.DataView
    Friend WithEvents btnRestart As System.Windows.Forms.Button
    Friend WithEvents grpRapidSMS As System.Windows.Forms.GroupBox
    Friend WithEvents grpEES As System.Windows.Forms.GroupBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtEEScs As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtSMTP As System.Windows.Forms.TextBox
    Friend WithEvents radRapidSMS As System.Windows.Forms.RadioButton
    Friend WithEvents radEES As System.Windows.Forms.RadioButton
    Friend WithEvents EvtConfig1 As EvtConfig
    Friend WithEvents tabRegister As System.Windows.Forms.TabPage
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents txtLicense As System.Windows.Forms.TextBox
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents chkRegisterProxy As System.Windows.Forms.CheckBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtRegistrantEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtRegistrantMobile As System.Windows.Forms.TextBox
    Friend WithEvents txtRegistrationKey As System.Windows.Forms.TextBox
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtCompany As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmConfig))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabConfig = New System.Windows.Forms.TabPage
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.DataView1 = New System.Data.DataView
        Me.EvtConfig1 = New EvtConfig
        Me.Label22 = New System.Windows.Forms.Label
        Me.tabAccount = New System.Windows.Forms.TabPage
        Me.radEES = New System.Windows.Forms.RadioButton
        Me.radRapidSMS = New System.Windows.Forms.RadioButton
        Me.grpEES = New System.Windows.Forms.GroupBox
        Me.txtSMTP = New System.Windows.Forms.TextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtEEScs = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.grpRapidSMS = New System.Windows.Forms.GroupBox
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPassword2 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkProxy = New System.Windows.Forms.CheckBox
        Me.grpProxy = New System.Windows.Forms.GroupBox
        Me.txtProxyPassword = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtProxyUsername = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtProxy = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblBalance = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnBalance = New System.Windows.Forms.Button
        Me.tabService = New System.Windows.Forms.TabPage
        Me.btnRestart = New System.Windows.Forms.Button
        Me.btnRefreshService = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.btnCreateEvent = New System.Windows.Forms.Button
        Me.txtEventID = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtSource = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.cboType = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.cboLog = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnRun = New System.Windows.Forms.Button
        Me.lblService = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.tabRecipients = New System.Windows.Forms.TabPage
        Me.numMaxSMS = New System.Windows.Forms.NumericUpDown
        Me.Label14 = New System.Windows.Forms.Label
        Me.chkListItems = New System.Windows.Forms.CheckedListBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtMobile = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.tabHistory = New System.Windows.Forms.TabPage
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.DataGrid2 = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.DataGridTextBoxColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn2 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn3 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.cboSent = New System.Windows.Forms.ComboBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.tabRegister = New System.Windows.Forms.TabPage
        Me.txtCompany = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.txtFirstName = New System.Windows.Forms.TextBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.txtRegistrantMobile = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.txtRegistrantEmail = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtLastName = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.chkRegisterProxy = New System.Windows.Forms.CheckBox
        Me.btnRegister = New System.Windows.Forms.Button
        Me.txtLicense = New System.Windows.Forms.TextBox
        Me.txtRegistrationKey = New System.Windows.Forms.TextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnQuit = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.DataGridComboBox1 = New DataGridComboBox
        Me.TabControl1.SuspendLayout()
        Me.tabConfig.SuspendLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EvtConfig1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabAccount.SuspendLayout()
        Me.grpEES.SuspendLayout()
        Me.grpRapidSMS.SuspendLayout()
        Me.grpProxy.SuspendLayout()
        Me.tabService.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tabRecipients.SuspendLayout()
        CType(Me.numMaxSMS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHistory.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.tabRegister.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabConfig)
        Me.TabControl1.Controls.Add(Me.tabRecipients)
        Me.TabControl1.Controls.Add(Me.tabAccount)
        Me.TabControl1.Controls.Add(Me.tabService)
        Me.TabControl1.Controls.Add(Me.tabHistory)
        Me.TabControl1.Controls.Add(Me.tabRegister)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1028, 430)
        Me.TabControl1.TabIndex = 0
        '
        'tabConfig
        '
        Me.tabConfig.Controls.Add(Me.DataGrid1)
        Me.tabConfig.Controls.Add(Me.Label22)
        Me.tabConfig.Location = New System.Drawing.Point(4, 22)
        Me.tabConfig.Name = "tabConfig"
        Me.tabConfig.Size = New System.Drawing.Size(1020, 404)
        Me.tabConfig.TabIndex = 0
        Me.tabConfig.Text = "Rules"
        '
        'DataGrid1
        '
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.DataSource = Me.DataView1
        Me.DataGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Location = New System.Drawing.Point(0, 0)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.Size = New System.Drawing.Size(1020, 381)
        Me.DataGrid1.TabIndex = 1
        '
        'DataView1
        '
        Me.DataView1.ApplyDefaultSort = True
        Me.DataView1.Sort = "ID"
        Me.DataView1.Table = Me.EvtConfig1.Log
        '
        'EvtConfig1
        '
        Me.EvtConfig1.DataSetName = "EvtConfig"
        Me.EvtConfig1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'Label22
        '
        Me.Label22.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label22.Location = New System.Drawing.Point(0, 381)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(1020, 23)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "Source && Event ID: * implies all possible combinations"
        '
        'tabAccount
        '
        Me.tabAccount.Controls.Add(Me.radEES)
        Me.tabAccount.Controls.Add(Me.radRapidSMS)
        Me.tabAccount.Controls.Add(Me.grpEES)
        Me.tabAccount.Controls.Add(Me.grpRapidSMS)
        Me.tabAccount.Location = New System.Drawing.Point(4, 22)
        Me.tabAccount.Name = "tabAccount"
        Me.tabAccount.Size = New System.Drawing.Size(1020, 404)
        Me.tabAccount.TabIndex = 1
        Me.tabAccount.Text = "Outbound Delivery"
        '
        'radEES
        '
        Me.radEES.Enabled = False
        Me.radEES.Location = New System.Drawing.Point(144, 16)
        Me.radEES.Name = "radEES"
        Me.radEES.Size = New System.Drawing.Size(200, 24)
        Me.radEES.TabIndex = 17
        Me.radEES.Text = "via NorvavanSMS Enterprise Server"
        '
        'radRapidSMS
        '
        Me.radRapidSMS.Checked = True
        Me.radRapidSMS.Location = New System.Drawing.Point(24, 16)
        Me.radRapidSMS.Name = "radRapidSMS"
        Me.radRapidSMS.TabIndex = 16
        Me.radRapidSMS.TabStop = True
        Me.radRapidSMS.Text = "via RapidSMS"
        '
        'grpEES
        '
        Me.grpEES.Controls.Add(Me.txtSMTP)
        Me.grpEES.Controls.Add(Me.Label24)
        Me.grpEES.Controls.Add(Me.txtEEScs)
        Me.grpEES.Controls.Add(Me.Label23)
        Me.grpEES.Enabled = False
        Me.grpEES.Location = New System.Drawing.Point(16, 296)
        Me.grpEES.Name = "grpEES"
        Me.grpEES.Size = New System.Drawing.Size(504, 96)
        Me.grpEES.TabIndex = 15
        Me.grpEES.TabStop = False
        Me.grpEES.Text = "NorvavanSMS Enterprise Server Settings"
        '
        'txtSMTP
        '
        Me.txtSMTP.Location = New System.Drawing.Point(120, 64)
        Me.txtSMTP.Name = "txtSMTP"
        Me.txtSMTP.Size = New System.Drawing.Size(328, 20)
        Me.txtSMTP.TabIndex = 3
        Me.txtSMTP.Text = ""
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(16, 64)
        Me.Label24.Name = "Label24"
        Me.Label24.TabIndex = 2
        Me.Label24.Text = "SMTP"
        '
        'txtEEScs
        '
        Me.txtEEScs.Location = New System.Drawing.Point(120, 16)
        Me.txtEEScs.Multiline = True
        Me.txtEEScs.Name = "txtEEScs"
        Me.txtEEScs.Size = New System.Drawing.Size(328, 40)
        Me.txtEEScs.TabIndex = 1
        Me.txtEEScs.Text = "Server=(local);DataBase=EES2;user id=sa;password=<password>"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(16, 16)
        Me.Label23.Name = "Label23"
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Connection string"
        '
        'grpRapidSMS
        '
        Me.grpRapidSMS.Controls.Add(Me.LinkLabel1)
        Me.grpRapidSMS.Controls.Add(Me.txtPassword)
        Me.grpRapidSMS.Controls.Add(Me.Label2)
        Me.grpRapidSMS.Controls.Add(Me.txtUserName)
        Me.grpRapidSMS.Controls.Add(Me.Label1)
        Me.grpRapidSMS.Controls.Add(Me.txtPassword2)
        Me.grpRapidSMS.Controls.Add(Me.Label3)
        Me.grpRapidSMS.Controls.Add(Me.chkProxy)
        Me.grpRapidSMS.Controls.Add(Me.grpProxy)
        Me.grpRapidSMS.Controls.Add(Me.lblBalance)
        Me.grpRapidSMS.Controls.Add(Me.Label8)
        Me.grpRapidSMS.Controls.Add(Me.btnBalance)
        Me.grpRapidSMS.Location = New System.Drawing.Point(16, 56)
        Me.grpRapidSMS.Name = "grpRapidSMS"
        Me.grpRapidSMS.Size = New System.Drawing.Size(504, 232)
        Me.grpRapidSMS.TabIndex = 11
        Me.grpRapidSMS.TabStop = False
        Me.grpRapidSMS.Text = "RapidSMS Settings"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(128, 88)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(240, 23)
        Me.LinkLabel1.TabIndex = 7
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "I don't have an account. Click here to get one."
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(128, 40)
        Me.txtPassword.MaxLength = 20
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(288, 20)
        Me.txtPassword.TabIndex = 3
        Me.txtPassword.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Password"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(128, 16)
        Me.txtUserName.MaxLength = 20
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(288, 20)
        Me.txtUserName.TabIndex = 1
        Me.txtUserName.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "User Name"
        '
        'txtPassword2
        '
        Me.txtPassword2.Location = New System.Drawing.Point(128, 64)
        Me.txtPassword2.MaxLength = 20
        Me.txtPassword2.Name = "txtPassword2"
        Me.txtPassword2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword2.Size = New System.Drawing.Size(288, 20)
        Me.txtPassword2.TabIndex = 6
        Me.txtPassword2.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Repeat Password"
        '
        'chkProxy
        '
        Me.chkProxy.Location = New System.Drawing.Point(32, 98)
        Me.chkProxy.Name = "chkProxy"
        Me.chkProxy.TabIndex = 12
        Me.chkProxy.Text = "Requires proxy"
        '
        'grpProxy
        '
        Me.grpProxy.Controls.Add(Me.txtProxyPassword)
        Me.grpProxy.Controls.Add(Me.Label7)
        Me.grpProxy.Controls.Add(Me.txtProxyUsername)
        Me.grpProxy.Controls.Add(Me.Label6)
        Me.grpProxy.Controls.Add(Me.txtPort)
        Me.grpProxy.Controls.Add(Me.Label5)
        Me.grpProxy.Controls.Add(Me.txtProxy)
        Me.grpProxy.Controls.Add(Me.Label4)
        Me.grpProxy.Enabled = False
        Me.grpProxy.Location = New System.Drawing.Point(8, 112)
        Me.grpProxy.Name = "grpProxy"
        Me.grpProxy.Size = New System.Drawing.Size(480, 72)
        Me.grpProxy.TabIndex = 13
        Me.grpProxy.TabStop = False
        '
        'txtProxyPassword
        '
        Me.txtProxyPassword.Location = New System.Drawing.Point(320, 40)
        Me.txtProxyPassword.MaxLength = 20
        Me.txtProxyPassword.Name = "txtProxyPassword"
        Me.txtProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPassword.Size = New System.Drawing.Size(152, 20)
        Me.txtProxyPassword.TabIndex = 7
        Me.txtProxyPassword.Text = ""
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(248, 40)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 23)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Password"
        '
        'txtProxyUsername
        '
        Me.txtProxyUsername.Location = New System.Drawing.Point(88, 40)
        Me.txtProxyUsername.MaxLength = 30
        Me.txtProxyUsername.Name = "txtProxyUsername"
        Me.txtProxyUsername.Size = New System.Drawing.Size(152, 20)
        Me.txtProxyUsername.TabIndex = 5
        Me.txtProxyUsername.Text = ""
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 23)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "User name"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(320, 16)
        Me.txtPort.MaxLength = 6
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(152, 20)
        Me.txtPort.TabIndex = 3
        Me.txtPort.Text = "8080"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(248, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 23)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Proxy port"
        '
        'txtProxy
        '
        Me.txtProxy.Location = New System.Drawing.Point(88, 16)
        Me.txtProxy.MaxLength = 255
        Me.txtProxy.Name = "txtProxy"
        Me.txtProxy.Size = New System.Drawing.Size(152, 20)
        Me.txtProxy.TabIndex = 1
        Me.txtProxy.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 23)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Proxy server"
        '
        'lblBalance
        '
        Me.lblBalance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblBalance.Location = New System.Drawing.Point(128, 192)
        Me.lblBalance.Name = "lblBalance"
        Me.lblBalance.Size = New System.Drawing.Size(256, 32)
        Me.lblBalance.TabIndex = 10
        Me.lblBalance.Text = "0"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 192)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(120, 23)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Your current balance:"
        '
        'btnBalance
        '
        Me.btnBalance.Location = New System.Drawing.Point(408, 192)
        Me.btnBalance.Name = "btnBalance"
        Me.btnBalance.TabIndex = 14
        Me.btnBalance.Text = "Get Balance"
        '
        'tabService
        '
        Me.tabService.Controls.Add(Me.btnRestart)
        Me.tabService.Controls.Add(Me.btnRefreshService)
        Me.tabService.Controls.Add(Me.GroupBox2)
        Me.tabService.Controls.Add(Me.btnStop)
        Me.tabService.Controls.Add(Me.btnRun)
        Me.tabService.Controls.Add(Me.lblService)
        Me.tabService.Controls.Add(Me.Label15)
        Me.tabService.Location = New System.Drawing.Point(4, 22)
        Me.tabService.Name = "tabService"
        Me.tabService.Size = New System.Drawing.Size(1020, 404)
        Me.tabService.TabIndex = 4
        Me.tabService.Text = "Service && Test"
        '
        'btnRestart
        '
        Me.btnRestart.Location = New System.Drawing.Point(216, 56)
        Me.btnRestart.Name = "btnRestart"
        Me.btnRestart.TabIndex = 4
        Me.btnRestart.Text = "Restart"
        '
        'btnRefreshService
        '
        Me.btnRefreshService.Location = New System.Drawing.Point(304, 56)
        Me.btnRefreshService.Name = "btnRefreshService"
        Me.btnRefreshService.TabIndex = 5
        Me.btnRefreshService.Text = "Refresh"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtDescription)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.btnCreateEvent)
        Me.GroupBox2.Controls.Add(Me.txtEventID)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.txtSource)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.cboType)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.cboLog)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Location = New System.Drawing.Point(24, 104)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(528, 272)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Test your rules by creating test events"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(144, 152)
        Me.txtDescription.MaxLength = 150
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(368, 64)
        Me.txtDescription.TabIndex = 5
        Me.txtDescription.Text = ""
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(24, 152)
        Me.Label20.Name = "Label20"
        Me.Label20.TabIndex = 13
        Me.Label20.Text = "Description"
        '
        'btnCreateEvent
        '
        Me.btnCreateEvent.Location = New System.Drawing.Point(424, 232)
        Me.btnCreateEvent.Name = "btnCreateEvent"
        Me.btnCreateEvent.Size = New System.Drawing.Size(88, 24)
        Me.btnCreateEvent.TabIndex = 6
        Me.btnCreateEvent.Text = "Create Event"
        '
        'txtEventID
        '
        Me.txtEventID.Location = New System.Drawing.Point(144, 120)
        Me.txtEventID.MaxLength = 6
        Me.txtEventID.Name = "txtEventID"
        Me.txtEventID.Size = New System.Drawing.Size(120, 20)
        Me.txtEventID.TabIndex = 4
        Me.txtEventID.Text = ""
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(24, 120)
        Me.Label19.Name = "Label19"
        Me.Label19.TabIndex = 10
        Me.Label19.Text = "Event ID"
        '
        'txtSource
        '
        Me.txtSource.Location = New System.Drawing.Point(144, 88)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(120, 20)
        Me.txtSource.TabIndex = 3
        Me.txtSource.Text = ""
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(24, 88)
        Me.Label18.Name = "Label18"
        Me.Label18.TabIndex = 8
        Me.Label18.Text = "Source"
        '
        'cboType
        '
        Me.cboType.Items.AddRange(New Object() {"Error", "Warning", "Information", "Success Audit", "Failure Audit"})
        Me.cboType.Location = New System.Drawing.Point(144, 56)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(121, 21)
        Me.cboType.TabIndex = 2
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(24, 56)
        Me.Label17.Name = "Label17"
        Me.Label17.TabIndex = 6
        Me.Label17.Text = "Event Type"
        '
        'cboLog
        '
        Me.cboLog.Location = New System.Drawing.Point(144, 24)
        Me.cboLog.Name = "cboLog"
        Me.cboLog.Size = New System.Drawing.Size(121, 21)
        Me.cboLog.TabIndex = 1
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(24, 24)
        Me.Label16.Name = "Label16"
        Me.Label16.TabIndex = 4
        Me.Label16.Text = "Event Log"
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(120, 56)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(80, 23)
        Me.btnStop.TabIndex = 3
        Me.btnStop.Text = "Stop Service"
        '
        'btnRun
        '
        Me.btnRun.Location = New System.Drawing.Point(24, 56)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(80, 23)
        Me.btnRun.TabIndex = 2
        Me.btnRun.Text = "Run Service"
        '
        'lblService
        '
        Me.lblService.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblService.Location = New System.Drawing.Point(176, 24)
        Me.lblService.Name = "lblService"
        Me.lblService.TabIndex = 1
        Me.lblService.Text = "Unavailable"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(24, 24)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(152, 23)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "FenteRix service status"
        '
        'tabRecipients
        '
        Me.tabRecipients.Controls.Add(Me.numMaxSMS)
        Me.tabRecipients.Controls.Add(Me.Label14)
        Me.tabRecipients.Controls.Add(Me.chkListItems)
        Me.tabRecipients.Controls.Add(Me.Label13)
        Me.tabRecipients.Controls.Add(Me.Label12)
        Me.tabRecipients.Controls.Add(Me.txtEmail)
        Me.tabRecipients.Controls.Add(Me.Label11)
        Me.tabRecipients.Controls.Add(Me.Label10)
        Me.tabRecipients.Controls.Add(Me.txtMobile)
        Me.tabRecipients.Controls.Add(Me.Label9)
        Me.tabRecipients.Location = New System.Drawing.Point(4, 22)
        Me.tabRecipients.Name = "tabRecipients"
        Me.tabRecipients.Size = New System.Drawing.Size(1020, 404)
        Me.tabRecipients.TabIndex = 3
        Me.tabRecipients.Text = "Recipients"
        '
        'numMaxSMS
        '
        Me.numMaxSMS.Location = New System.Drawing.Point(144, 336)
        Me.numMaxSMS.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.numMaxSMS.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numMaxSMS.Name = "numMaxSMS"
        Me.numMaxSMS.Size = New System.Drawing.Size(56, 20)
        Me.numMaxSMS.TabIndex = 10
        Me.numMaxSMS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numMaxSMS.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(16, 336)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 40)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "Max number of SMS per event"
        '
        'chkListItems
        '
        Me.chkListItems.Location = New System.Drawing.Point(144, 200)
        Me.chkListItems.Name = "chkListItems"
        Me.chkListItems.Size = New System.Drawing.Size(256, 124)
        Me.chkListItems.TabIndex = 7
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(16, 208)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(112, 23)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "Select items to send"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(152, 176)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(232, 16)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Use ; to separate multiple email addresses"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(144, 104)
        Me.txtEmail.Multiline = True
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(256, 64)
        Me.txtEmail.TabIndex = 4
        Me.txtEmail.Text = ""
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(16, 112)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(100, 40)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Default Email Addresses"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(152, 80)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(232, 16)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Use ; to separate multiple numbers"
        '
        'txtMobile
        '
        Me.txtMobile.Location = New System.Drawing.Point(144, 24)
        Me.txtMobile.Multiline = True
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.Size = New System.Drawing.Size(256, 48)
        Me.txtMobile.TabIndex = 1
        Me.txtMobile.Text = ""
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(112, 23)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Default Mobile nos."
        '
        'tabHistory
        '
        Me.tabHistory.Controls.Add(Me.Panel3)
        Me.tabHistory.Controls.Add(Me.Panel2)
        Me.tabHistory.Location = New System.Drawing.Point(4, 22)
        Me.tabHistory.Name = "tabHistory"
        Me.tabHistory.Size = New System.Drawing.Size(1020, 404)
        Me.tabHistory.TabIndex = 2
        Me.tabHistory.Text = "History"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.DataGrid2)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 40)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1020, 364)
        Me.Panel3.TabIndex = 2
        '
        'DataGrid2
        '
        Me.DataGrid2.DataMember = ""
        Me.DataGrid2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid2.Location = New System.Drawing.Point(0, 0)
        Me.DataGrid2.Name = "DataGrid2"
        Me.DataGrid2.PreferredColumnWidth = 120
        Me.DataGrid2.Size = New System.Drawing.Size(1020, 364)
        Me.DataGrid2.TabIndex = 0
        Me.DataGrid2.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.DataGrid2
        Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.DataGridTextBoxColumn1, Me.DataGridTextBoxColumn2, Me.DataGridTextBoxColumn3})
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = "Sent Events"
        '
        'DataGridTextBoxColumn1
        '
        Me.DataGridTextBoxColumn1.Format = "dd-MMM-yyyy HH:mm:ss"
        Me.DataGridTextBoxColumn1.FormatInfo = Nothing
        Me.DataGridTextBoxColumn1.HeaderText = "Created On"
        Me.DataGridTextBoxColumn1.MappingName = "CreatedOn"
        Me.DataGridTextBoxColumn1.Width = 75
        '
        'DataGridTextBoxColumn2
        '
        Me.DataGridTextBoxColumn2.Format = ""
        Me.DataGridTextBoxColumn2.FormatInfo = Nothing
        Me.DataGridTextBoxColumn2.HeaderText = "Mobile"
        Me.DataGridTextBoxColumn2.MappingName = "Mobile"
        Me.DataGridTextBoxColumn2.Width = 75
        '
        'DataGridTextBoxColumn3
        '
        Me.DataGridTextBoxColumn3.Format = ""
        Me.DataGridTextBoxColumn3.FormatInfo = Nothing
        Me.DataGridTextBoxColumn3.HeaderText = "SMS Text"
        Me.DataGridTextBoxColumn3.MappingName = "SMSText"
        Me.DataGridTextBoxColumn3.Width = 250
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnDelete)
        Me.Panel2.Controls.Add(Me.btnRefresh)
        Me.Panel2.Controls.Add(Me.cboSent)
        Me.Panel2.Controls.Add(Me.Label21)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1020, 40)
        Me.Panel2.TabIndex = 1
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(688, 9)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.TabIndex = 3
        Me.btnDelete.Text = "&Delete"
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(600, 9)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.TabIndex = 2
        Me.btnRefresh.Text = "&Refresh"
        '
        'cboSent
        '
        Me.cboSent.Location = New System.Drawing.Point(120, 12)
        Me.cboSent.Name = "cboSent"
        Me.cboSent.Size = New System.Drawing.Size(472, 21)
        Me.cboSent.TabIndex = 1
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(16, 16)
        Me.Label21.Name = "Label21"
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Select one"
        '
        'tabRegister
        '
        Me.tabRegister.Controls.Add(Me.txtCompany)
        Me.tabRegister.Controls.Add(Me.Label30)
        Me.tabRegister.Controls.Add(Me.txtFirstName)
        Me.tabRegister.Controls.Add(Me.Label29)
        Me.tabRegister.Controls.Add(Me.txtRegistrantMobile)
        Me.tabRegister.Controls.Add(Me.Label28)
        Me.tabRegister.Controls.Add(Me.txtRegistrantEmail)
        Me.tabRegister.Controls.Add(Me.Label27)
        Me.tabRegister.Controls.Add(Me.txtLastName)
        Me.tabRegister.Controls.Add(Me.Label26)
        Me.tabRegister.Controls.Add(Me.chkRegisterProxy)
        Me.tabRegister.Controls.Add(Me.btnRegister)
        Me.tabRegister.Controls.Add(Me.txtLicense)
        Me.tabRegister.Controls.Add(Me.txtRegistrationKey)
        Me.tabRegister.Controls.Add(Me.Label25)
        Me.tabRegister.Location = New System.Drawing.Point(4, 22)
        Me.tabRegister.Name = "tabRegister"
        Me.tabRegister.Size = New System.Drawing.Size(1020, 404)
        Me.tabRegister.TabIndex = 5
        Me.tabRegister.Text = "Registration"
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(128, 88)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(240, 20)
        Me.txtCompany.TabIndex = 5
        Me.txtCompany.Text = ""
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(24, 88)
        Me.Label30.Name = "Label30"
        Me.Label30.TabIndex = 12
        Me.Label30.Text = "Company"
        '
        'txtFirstName
        '
        Me.txtFirstName.Location = New System.Drawing.Point(128, 24)
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Size = New System.Drawing.Size(240, 20)
        Me.txtFirstName.TabIndex = 1
        Me.txtFirstName.Text = ""
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(24, 24)
        Me.Label29.Name = "Label29"
        Me.Label29.TabIndex = 11
        Me.Label29.Text = "First Name"
        '
        'txtRegistrantMobile
        '
        Me.txtRegistrantMobile.Location = New System.Drawing.Point(128, 152)
        Me.txtRegistrantMobile.Name = "txtRegistrantMobile"
        Me.txtRegistrantMobile.Size = New System.Drawing.Size(240, 20)
        Me.txtRegistrantMobile.TabIndex = 9
        Me.txtRegistrantMobile.Text = ""
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(24, 152)
        Me.Label28.Name = "Label28"
        Me.Label28.TabIndex = 9
        Me.Label28.Text = "Mobile"
        '
        'txtRegistrantEmail
        '
        Me.txtRegistrantEmail.Location = New System.Drawing.Point(128, 120)
        Me.txtRegistrantEmail.Name = "txtRegistrantEmail"
        Me.txtRegistrantEmail.Size = New System.Drawing.Size(240, 20)
        Me.txtRegistrantEmail.TabIndex = 7
        Me.txtRegistrantEmail.Text = ""
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(24, 120)
        Me.Label27.Name = "Label27"
        Me.Label27.TabIndex = 7
        Me.Label27.Text = "Email"
        '
        'txtLastName
        '
        Me.txtLastName.Location = New System.Drawing.Point(128, 56)
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.Size = New System.Drawing.Size(240, 20)
        Me.txtLastName.TabIndex = 3
        Me.txtLastName.Text = ""
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(24, 56)
        Me.Label26.Name = "Label26"
        Me.Label26.TabIndex = 5
        Me.Label26.Text = "Last Name"
        '
        'chkRegisterProxy
        '
        Me.chkRegisterProxy.Location = New System.Drawing.Point(32, 216)
        Me.chkRegisterProxy.Name = "chkRegisterProxy"
        Me.chkRegisterProxy.Size = New System.Drawing.Size(256, 24)
        Me.chkRegisterProxy.TabIndex = 13
        Me.chkRegisterProxy.Text = "Use proxy settings in the Outbound Delivery"
        '
        'btnRegister
        '
        Me.btnRegister.Location = New System.Drawing.Point(288, 216)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.TabIndex = 15
        Me.btnRegister.Text = "Register"
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(40, 248)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.TabIndex = 2
        Me.txtLicense.Text = ""
        Me.txtLicense.Visible = False
        '
        'txtRegistrationKey
        '
        Me.txtRegistrationKey.Location = New System.Drawing.Point(128, 184)
        Me.txtRegistrationKey.Name = "txtRegistrationKey"
        Me.txtRegistrationKey.Size = New System.Drawing.Size(240, 20)
        Me.txtRegistrationKey.TabIndex = 11
        Me.txtRegistrationKey.Text = ""
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(24, 184)
        Me.Label25.Name = "Label25"
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "Registration Key"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnQuit)
        Me.Panel1.Controls.Add(Me.btnSave)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 430)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1028, 40)
        Me.Panel1.TabIndex = 0
        '
        'btnQuit
        '
        Me.btnQuit.Location = New System.Drawing.Point(696, 8)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.TabIndex = 1
        Me.btnQuit.Text = "&Quit"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(608, 8)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "&Save"
        '
        'DataGridComboBox1
        '
        Me.DataGridComboBox1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridComboBox1.Name = "DataGridComboBox1"
        Me.DataGridComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.DataGridComboBox1.TabIndex = 0
        '
        'frmConfig
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1028, 470)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmConfig"
        Me.Text = "Configuring FenteRix"
        Me.TabControl1.ResumeLayout(False)
        Me.tabConfig.ResumeLayout(False)
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EvtConfig1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabAccount.ResumeLayout(False)
        Me.grpEES.ResumeLayout(False)
        Me.grpRapidSMS.ResumeLayout(False)
        Me.grpProxy.ResumeLayout(False)
        Me.tabService.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.tabRecipients.ResumeLayout(False)
        CType(Me.numMaxSMS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHistory.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.tabRegister.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
