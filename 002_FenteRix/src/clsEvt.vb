' Watches one Windows event log and checks each new entry against that log's rule rows in ID
' order. The first rule whose type flags, source and event ID match, and whose repeat count is
' reached, sends an alert. The alert builds a short SMS text and a longer email body, with fields
' chosen by the settings. It is delivered either through a web service or through a database SMS
' queue plus SMTP email. Repeat counters live in the rule rows themselves, so the caller's rule
' table is changed as entries arrive, and delivery results collect in dtSent.
Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports System.ServiceProcess


Public Class clsEvt
    ''' <summary>
    ''' WithEvents connects EventLog1_EntryWritten. Events flow only after the constructor sets
    ''' EnableRaisingEvents.
    ''' </summary>
    Friend WithEvents EventLog1 As EventLog
    ''' <summary>
    ''' Rule rows, held by reference. Besides matching columns, the handler writes Occured and
    ''' LastOccured back into these rows.
    ''' </summary>
    Private dtRules As DataTable
    Private evSettings As EvtSettings
    Private logMonitor As String
    ''' <summary>
    ''' Delivery log exposed through SentItemDT. Error paths add rows by position, so they depend on
    ''' the column order set in the constructor.
    ''' </summary>
    Private dtSent As DataTable

    Public ReadOnly Property SentItemDT() As DataTable
        Get
            Return dtSent
        End Get
    End Property

    ''' <summary>
    ''' An entry matches a rule when any enabled T_ flag equals its type and Source and EventID
    ''' match or are "*". For example, a rule with T_Error True, Source "*" and EventID "1000"
    ''' matches an Error entry with ID 1000 from any source. At most one alert is sent per entry,
    ''' because the loop exits after the first send.
    ''' </summary>
    Private Sub EventLog1_EntryWritten(ByVal sender As Object, ByVal e As System.Diagnostics.EntryWrittenEventArgs) Handles EventLog1.EntryWritten
        Dim b_Check As Boolean = True
        Dim b_LogTypeMatch As Boolean = False
        Dim r As DataRow

        ' Sorting by ID means lower-ID rules are tried first and can stop the later ones.
        For Each r In dtRules.Select("LogType='" & logMonitor & "'", "ID")

            ' Each flag check runs only while no type has matched yet, so one enabled flag that
            ' fits is enough.
            If b_LogTypeMatch = False And CBool(r("T_Error")) = True Then
                If e.Entry.EntryType = EventLogEntryType.Error Then
                    b_LogTypeMatch = True
                End If
            End If
            If b_LogTypeMatch = False And CBool(r("T_Warning")) = True Then
                If e.Entry.EntryType = EventLogEntryType.Warning Then
                    b_LogTypeMatch = True
                End If
            End If
            If b_LogTypeMatch = False And CBool(r("T_FailureAudit")) = True Then
                If e.Entry.EntryType = EventLogEntryType.FailureAudit Then
                    b_LogTypeMatch = True
                End If
            End If
            If b_LogTypeMatch = False And CBool(r("T_Information")) = True Then
                If e.Entry.EntryType = EventLogEntryType.Information Then
                    b_LogTypeMatch = True
                End If
            End If
            If b_LogTypeMatch = False And CBool(r("T_SuccessAudit")) = True Then
                If e.Entry.EntryType = EventLogEntryType.SuccessAudit Then
                    b_LogTypeMatch = True
                End If
            End If

            If b_LogTypeMatch = True Then

                ' Source is compared case-insensitively; "*" accepts any source.
                If Not CStr(r("Source")).Equals("*") Then
                    If Not e.Entry.Source.ToLower.Equals(CStr(r("Source")).ToLower) Then b_Check = False
                End If
                ' EventID is read as text so "*" can be tested before CInt converts it.
                If Not CStr(r("EventID")).Equals("*") Then
                    If e.Entry.EventID <> CInt(r("EventID")) Then b_Check = False
                End If

                ' MeetRepeatedRule may update a rule's counters even when it returns False. The
                ' flags are reset so the next rule starts fresh.
                If b_Check Then
                    If MeetRepeatedRule(r) Then SendAlert(r, e) : Exit For
                    'reset
                    b_LogTypeMatch = False
                    b_Check = True
                Else
                    'reset
                    b_LogTypeMatch = False
                    b_Check = True
                End If
            Else
                'reset
                b_LogTypeMatch = False
                b_Check = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Repeated 0 never alerts and 1 always alerts. For N of 2 or more, N matches must fall within
    ''' TimeInterval minutes of the window start in LastOccured. Example with Repeated 3 and
    ''' interval 10: the first match sets Occured 1 and starts the window, and the second sets 2.
    ''' The third sees 2+1 = 3, alerts, and resets Occured to 0 with a new start. A match after the
    ''' window expires restarts the count at 1.
    ''' </summary>
    Private Function MeetRepeatedRule(ByVal r As DataRow) As Boolean

        Select Case CInt(r("Repeated"))
            Case 0 'ignore 
                Return False
            Case 1
                Return True 'just flag it. Always send alert.
            Case Else
                Try
                    If Convert.IsDBNull(r("LastOccured")) Then
                        r("Occured") = 1
                        r("LastOccured") = DateTime.Now
                        Return False 'dont send alert
                    ElseIf CDate(r("LastOccured")).AddMinutes(CInt(r("TimeInterval"))) > DateTime.Now Then
                        ' Occured and Repeated are Object values here, compared late-bound because
                        ' Option Strict is Off.
                        If (r("Occured") + 1) = r("Repeated") Then
                            r("Occured") = 0
                            r("LastOccured") = DateTime.Now
                            Return True 'send alert
                        Else
                            r("Occured") += 1
                            Return False 'dont send alert
                        End If
                    Else
                        r("LastOccured") = DateTime.Now
                        r("Occured") = 1
                        Return False 'dont send alert
                    End If
                Catch ex As Exception
                    ' After logging, the function ends without a Return, so it yields the Boolean
                    ' default False and no alert is sent.
                    EventLog.WriteEntry("FenteRix", ex.Message, EventLogEntryType.Error)
                End Try

        End Select


    End Function

    ''' <summary>
    ''' Recipients come from the rule's Mobile and Email columns and fall back to the settings
    ''' defaults when these are empty. The Catch also covers DBNull, since CStr on DBNull throws.
    ''' </summary>
    Private Sub SendAlert(ByVal r As DataRow, ByVal e As EntryWrittenEventArgs)

        Dim mobile, emailaddr, sms, emailbody As String


        Try
            If CStr(r("Mobile")).Equals(String.Empty) Then
                mobile = evSettings.Recipient_Mobile
            Else
                mobile = r("Mobile").ToString
            End If
        Catch ex As Exception
            mobile = evSettings.Recipient_Mobile
        End Try
      

        Try
            If CStr(r("Email")).Equals(String.Empty) Then
                emailaddr = evSettings.Recipient_Email
            Else
                emailaddr = r("Email").ToString
            End If
        Catch ex As Exception
            emailaddr = evSettings.Recipient_Email
        End Try

        ' Each field is added only when its setting is on. Both texts always begin with the rule
        ' ID. The SMS uses short labels and the email long ones.
        With evSettings
            ' sms and emailbody start as Nothing, which &= treats as an empty string.
            sms &= "RuleID: " & CStr(r("ID")) & System.Environment.NewLine
            emailbody &= "RuleID: " & CStr(r("ID")) & System.Environment.NewLine

            If .SendMsg_Type Then
                sms &= "Type:" & LookUpShortEntryType(e.Entry.EntryType) & System.Environment.NewLine
                emailbody &= "Entry type: " & LookUpFullEntryType(e.Entry.EntryType) & System.Environment.NewLine
            End If

            If .SendMsg_Date Then
                sms &= "Date:" & e.Entry.TimeGenerated.ToShortDateString() & System.Environment.NewLine
                emailbody &= "Date: " & e.Entry.TimeGenerated.ToShortDateString() & System.Environment.NewLine
            End If

            If .SendMsg_Time Then
                sms &= "Time:" & e.Entry.TimeGenerated.ToShortTimeString() & System.Environment.NewLine
                emailbody &= "Time: " & e.Entry.TimeGenerated.ToShortTimeString() & System.Environment.NewLine
            End If

            If .SendMsg_Source Then
                sms &= "Src:" & e.Entry.Source & System.Environment.NewLine
                emailbody &= "Source: " & e.Entry.Source & System.Environment.NewLine
            End If

            If .SendMsg_Category Then
                sms &= "Cat:" & e.Entry.Category & System.Environment.NewLine
                emailbody &= "Category: " & e.Entry.Category & System.Environment.NewLine
            End If

            If .SendMsg_EventID Then
                sms &= "Evt:" & e.Entry.EventID.ToString() & System.Environment.NewLine
                emailbody &= "Event ID: " & e.Entry.EventID.ToString() & System.Environment.NewLine
            End If

            If .SendMsg_User Then
                sms &= "User:" & e.Entry.UserName & System.Environment.NewLine
                emailbody &= "User: " & e.Entry.UserName & System.Environment.NewLine
            End If

            If .SendMsg_Computer Then
                sms &= "Computer:" & e.Entry.MachineName & System.Environment.NewLine
                emailbody &= "Computer: " & e.Entry.MachineName & System.Environment.NewLine
            End If

            If .SendMsg_Description Then
                sms &= "Description:" & e.Entry.Message & System.Environment.NewLine
                emailbody &= "Description: " & e.Entry.Message & System.Environment.NewLine
            End If

            ' The entry's TimeGenerated is passed on as the CreatedOn value for the delivery log.
            SendAlert(mobile, sms, emailaddr, emailbody, e.Entry.TimeGenerated)
        End With

    End Sub

    ''' <summary>
    ''' Gives full type names for the email body. Any type not listed returns Nothing, which adds
    ''' nothing to the text.
    ''' </summary>
    Private Function LookUpFullEntryType(ByVal et As EventLogEntryType) As String

        Select Case et
            Case EventLogEntryType.Error
                Return "Error"
            Case EventLogEntryType.FailureAudit
                Return "Failure Audit"
            Case EventLogEntryType.Information
                Return "Information"
            Case EventLogEntryType.SuccessAudit
                Return "Success Audit"
            Case EventLogEntryType.Warning
                Return "Warning"
        End Select

    End Function

    ''' <summary>
    ''' Gives short type names for the SMS text. Any type not listed returns Nothing.
    ''' </summary>
    Private Function LookUpShortEntryType(ByVal et As EventLogEntryType) As String

        Select Case et
            Case EventLogEntryType.Error
                Return "Err"
            Case EventLogEntryType.FailureAudit
                Return "F_Audit"
            Case EventLogEntryType.Information
                Return "Info"
            Case EventLogEntryType.SuccessAudit
                Return "S_Audit"
            Case EventLogEntryType.Warning
                Return "Warn"
        End Select

    End Function

    ''' <summary>
    ''' logname selects both the log to watch and the rule rows, via LogType.
    ''' </summary>
    Public Sub New(ByVal logname As String, ByVal dt As DataTable, ByVal evt As EvtSettings)

        EventLog1 = New EventLog
        EventLog1.Log = logname
        EventLog1.EnableRaisingEvents = True
        dtRules = dt
        evSettings = evt
        logMonitor = logname

        ' The table is named after the log, and every column holds strings.
        dtSent = New DataTable(logname)

        dtSent.Columns.Add("Type", GetType(String))
        dtSent.Columns.Add("CreatedOn", GetType(String))
        dtSent.Columns.Add("Mobile", GetType(String))
        dtSent.Columns.Add("Email", GetType(String))
        dtSent.Columns.Add("SMSText", GetType(String))
        dtSent.Columns.Add("SentOn", GetType(String))
        dtSent.Columns.Add("Status", GetType(String))

    End Sub

    Public Sub Dispose()
        EventLog1.Dispose()
    End Sub

    ''' <summary>
    ''' RapidSMS sends through the hosted gateway and records a row in dtSent. The other path queues
    ''' the SMS in the local database and sends the email over SMTP, and it records a row in dtSent
    ''' only when one of them fails, with the error as its status.
    ''' </summary>
    Private Sub SendAlert(ByVal mobile As String, ByVal sms As String, ByVal emailaddr As String, ByVal emailbody As String, ByVal EvtCreatedOn As DateTime)

        ' Settings decide the delivery path once per alert.
        With evSettings
            If .SendVia = EvtSettings.DeliveryOption.RapidSMS Then

                Dim ws As VGsm.vgsm
                Dim e64 As Encryption64
                Dim vGSMpwd, ProxyPwd As String
                Dim dr As DataRow

                Try
                    ws = New VGsm.vgsm
                    e64 = New Encryption64
                    ' Both passwords are kept encrypted in the settings and decrypted on each
                    ' alert.
                    vGSMpwd = e64.DecryptFromBase64String(.vGSM_Password, "<encryption-key>")
                    ProxyPwd = e64.DecryptFromBase64String(.Proxy_Password, "<encryption-key>")

                    ' A proxy is used only when required. Credentials are attached only if both
                    ' the username and the decrypted password are non-empty.
                    If .Proxy_Required Then
                        Dim prox As System.Net.WebProxy
                        prox = New System.Net.WebProxy(.Proxy_Server, CInt(.Proxy_Port))
                        If Not .Proxy_Username.Equals(String.Empty) And Not ProxyPwd.Equals(String.Empty) Then
                            prox.Credentials = New System.Net.NetworkCredential(.Proxy_Username, ProxyPwd)
                        End If
                        ws.Proxy = prox
                    End If

                    ' The row is filled before sending. Type is never set on this path.
                    dr = dtSent.NewRow

                    dr("Mobile") = mobile
                    dr("SMSText") = sms
                    dr("Email") = emailaddr
                    dr("CreatedOn") = EvtCreatedOn
                    ' Several mobile numbers may be given, separated by semicolons. SentOn is set
                    ' only when the result is AllQueue. A result not listed here leaves Status
                    ' empty but still adds the row.
                    Select Case ws.SendEvt(.vGSM_Username, vGSMpwd, mobile.Split(New [Char]() {";"c}), sms, .SMSMax, emailaddr, emailbody)
                       
                        Case VGsm.QStatus.AllQueue
                            dr("Status") = "OK"
                            dr("SentOn") = DateTime.Now
                        Case VGsm.QStatus.InsufficientCredit
                            dr("Status") = "Insufficient credit"
                        Case VGsm.QStatus.NonAuthorise
                            dr("Status") = "Invalid username/ password"
                        Case VGsm.QStatus.OtherErrors
                            dr("Status") = "Other error"
                    End Select

                    dtSent.Rows.Add(dr)

                Catch ex As Exception
                    ' Values follow column order: Type, CreatedOn, Mobile, Email, SMSText, SentOn,
                    ' Status. The exception message becomes the Status.
                    dtSent.Rows.Add(Nothing, EvtCreatedOn, mobile, emailaddr, sms, Nothing, ex.Message)
                Finally
                    ws.Dispose()
                End Try

            Else

                ' The outer Try discards any exception the inner handlers don't catch, so nothing
                ' is recorded for it.
                Try
                    Dim mssqldb As DB.MSSQL
                    Try
                        mssqldb = New DB.MSSQL(.EES_Connectionstring)
                        ' A successful queue adds no row; only failures are recorded on this path.
                        mssqldb.InsertSMSNow(mobile.Split(New [Char]() {";"c}), sms, .SMSMax)
                    Catch ex As Exception
                        dtSent.Rows.Add(Nothing, EvtCreatedOn, mobile, emailaddr, sms, Nothing, ex.Message)
                    Finally
                        ' mssqldb stays Nothing if its constructor threw, hence the check before
                        ' Dispose.
                        If Not mssqldb Is Nothing Then mssqldb.Dispose()
                    End Try

                    ' Email is skipped when no address is set, but the SMS is still queued.
                    If Not emailaddr.Equals(String.Empty) Then
                        Try
                            ' SmtpServer is a shared setting, so it is set before each send.
                            System.Web.Mail.SmtpMail.SmtpServer = .EES_SMTP
                            ' Sends with a fixed sender and subject; a failure is recorded like a
                            ' queue failure.
                            System.Web.Mail.SmtpMail.Send("noreply@alerts.example", emailaddr, "Windows event alert", emailbody)
                        Catch ex As Exception
                            dtSent.Rows.Add(Nothing, EvtCreatedOn, mobile, emailaddr, sms, Nothing, ex.Message)
                        End Try
                    End If

                Catch ex As Exception

                End Try
               
            End If
        End With

    End Sub

End Class
