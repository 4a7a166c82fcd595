#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
#End Region

''' <summary>
''' Database Library Module for MSSQL Database
''' </summary>
Public Class MSSQL

    ''' <summary>
    ''' The one connection that every method here runs its commands on. The constructor opens it and
    ''' it stays open until Dispose, so no method opens or closes it.
    ''' </summary>
    Private cnSQL As SqlConnection
    ''' <summary>
    ''' Kept so that Config objects can be built over the same database whenever the country code is
    ''' needed.
    ''' </summary>
    Private cs As String
    ''' <summary>
    ''' Holds the country code for CheckMobile. It starts empty and is filled from Config on the
    ''' first call. While Config keeps returning an empty value, it is read again on every call.
    ''' </summary>
    Private CountryCode As String = String.Empty
    ''' <summary>
    ''' IncrementSMSCount raises these two counters after each successful outgoing insert. Most
    ''' insert methods zero them first, so after such a call they describe only the messages that
    ''' call stored.
    ''' </summary>
    Private intGlobalCount As Integer
    Private intLocalCount As Integer

    ''' <summary>
    ''' Varible to store count of SMS when inserting new SMS
    ''' </summary>
    ''' <value>Returns SMS Count of local (same country code) SMS</value>
    Public ReadOnly Property LocalSMSCount() As Integer
        Get
            ' A number counts as local when it began with the configured country code or with "0".
            ' Numbers counted while no country code was configured are in neither total.
            Return intLocalCount
        End Get
    End Property

    ''' <summary>
    ''' Variable to store count of SMS when inserting new SMS
    ''' </summary>
    ''' <value>Returns SMS Count of overseas SMS</value>
    Public ReadOnly Property GlobalSMSCount() As Integer
        Get
            Return intGlobalCount
        End Get
    End Property

#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of DB.MSSQL where a String is passed
    ''' as the connection string
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        cs = ConnectionString
        cnSQL = New SqlConnection(ConnectionString)
        ' Opening the connection here means a bad connection string or an unreachable server
        ' throws from the constructor. Every later command assumes the connection is already open.
        cnSQL.Open()
    End Sub
#End Region

    ''' <summary>
    ''' Dispose an instance of DB.MSSQL from the memory
    ''' </summary>
    Public Sub Dispose()
        ' Disposing the connection closes it, so any command issued through this instance
        ' afterwards has no open connection to run on.
        cnSQL.Dispose()
    End Sub

    ''' <summary>
    ''' Set the resultant status in tblInLog
    ''' </summary>
    Public Sub SetInLogStatus(ByVal InLogID As Long, ByVal status As String)
        ' Failures are written to the application event log as warnings and not thrown, so the
        ' caller gets no signal that the row was left unchanged. An InLogID that matches no row
        ' simply updates nothing.
        Dim sql As String = "UPDATE tblInLog SET Status=@Status WHERE InLogID=@InLogID"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@Status", status))
        cmdSQL.Parameters.Add(New SqlParameter("@InLogID", InLogID))
        Try
            cmdSQL.ExecuteNonQuery()
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 104, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Set the report status in tblOutLog
    ''' </summary>
    ''' <remarks>
    ''' NOTE: There is a possibility that two records could have the same MsgReference,
    ''' located at different ports. Always remember to specify the COMPort as well.
    ''' </remarks>
    Public Sub SetReportStatus(ByVal MsgRef As Integer, ByVal port As Integer, ByVal ReportStatus As Integer, ByVal ReportTime As DateTime)
        ' Only a row still marked S or Q can take a report. Among several rows with the same
        ' reference and port, the highest OutLogID, which is the newest, is chosen.
        Dim sql As String = "SELECT TOP 1 OutLogID FROM tblOutLog WHERE MsgReference=@MsgRef AND COMPort=@Port AND (Status='S' OR Status='Q') ORDER BY OutLogID DESC"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@MsgRef", MsgRef))
        cmdSQL.Parameters.Add(New SqlParameter("@Port", port))
        Try
            ' When nothing matches, ExecuteScalar yields Nothing, which converts to 0 here, so the
            ' update below targets OutLogID 0.
            Dim OutLogID As Long = cmdSQL.ExecuteScalar()
            ' The same command object is reused, so @MsgRef and @Port stay attached as unused
            ' parameters while the UPDATE runs.
            sql = "UPDATE tblOutLog SET Status=@Status, ReportTime=@ReportTime WHERE OutLogID=@OutLogID"
            cmdSQL.CommandText = sql
            ' Report code 0 becomes R, 3 becomes Q and any other code becomes U. For example, code
            ' 3 keeps the row at Q, so it still matches the SELECT above and a later report with
            ' the same reference and port can update it again.
            Select Case ReportStatus
                Case 0
                    cmdSQL.Parameters.Add(New SqlParameter("@Status", "R"))
                Case 3
                    cmdSQL.Parameters.Add(New SqlParameter("@Status", "Q"))
                Case Else
                    cmdSQL.Parameters.Add(New SqlParameter("@Status", "U"))
            End Select
            cmdSQL.Parameters.Add(New SqlParameter("@OutLogID", OutLogID))
            cmdSQL.Parameters.Add(New SqlParameter("@ReportTime", ReportTime))
            cmdSQL.ExecuteNonQuery()
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 102, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Insert Usage into tblUsages
    ''' </summary>
    Public Sub InsertUsage(ByVal direction As String, ByVal credits As Integer, ByVal port As Integer)
        ' The row is appended and nothing is read back. A failed insert is only logged.
        Dim sql As String = "INSERT INTO tblUsages (Direction,Credits,COMPort) VALUES (@Direction,@Credits,@Port)"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@Direction", direction))
        cmdSQL.Parameters.Add(New SqlParameter("@Credits", credits))
        cmdSQL.Parameters.Add(New SqlParameter("@Port", port))
        Try
            cmdSQL.ExecuteNonQuery()
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 116, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Update the processing status and MsgRef (after Sent) of the message
    ''' </summary>
    ''' <remarks>
    ''' This procedure will update the DeliverAt of the entry too.
    ''' </remarks>
    Public Sub SetOutLogStatus(ByVal OutLogID As Long, ByVal MsgRef As Integer, ByVal status As String)
        ' DeliverAt is stamped with this machine's clock at the time of the call, not the server's
        ' GETDATE(). MsgReference is stored so that SetReportStatus can find the row by reference
        ' and port later.
        Dim sql As String = "UPDATE tblOutLog SET Status=@Status,DeliverAt=@DeliverAt,MsgReference=@MsgReference WHERE OutLogID=@OutLogID"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@Status", status))
        cmdSQL.Parameters.Add(New SqlParameter("@OutLogID", OutLogID))
        cmdSQL.Parameters.Add(New SqlParameter("@DeliverAt", DateTime.Now))
        cmdSQL.Parameters.Add(New SqlParameter("@MsgReference", MsgRef))
        Try
            cmdSQL.ExecuteNonQuery()
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 103, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Update status of the message
    ''' </summary>
    ''' <remarks>
    ''' Use only when processing by another process for this message failed. A mark-down condition
    ''' for the modem.
    ''' </remarks>
    Public Sub SetOutLogStatus(ByVal OutLogID As Long, ByVal status As String, ByVal retry As Integer)
        ' Schedule is moved 60 seconds past now. If the row stays at status P, GetPendingSMS skips
        ' it until that time, because it only returns rows whose Schedule is at or before
        ' GETDATE(). A negative retry keeps the row out of GetPendingSMS entirely, since that
        ' query requires Retry >= 0.
        Dim sql As String = "UPDATE tblOutLog SET Status=@Status,Retry=@Retry,Schedule=@Schedule WHERE OutLogID=@OutLogID"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@Status", status))
        cmdSQL.Parameters.Add(New SqlParameter("@OutLogID", OutLogID))
        cmdSQL.Parameters.Add(New SqlParameter("@Retry", retry))
        cmdSQL.Parameters.Add(New SqlParameter("@Schedule", DateTime.Now.AddSeconds(60)))
        Try
            cmdSQL.ExecuteNonQuery()
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 104, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Gets the Pending SMS from tblOutLog
    ''' </summary>
    ''' <remarks>
    ''' This fetches 5 at one time.
    ''' </remarks>
    Public Function GetPendingSMS(ByVal port As Integer) As DataTable
        ' Returns at most five rows ready to send for one port: status P, Retry not negative and
        ' Schedule already due. They are ordered by highest Priority, then earliest Schedule, then
        ' lowest OutLogID. If the query fails, the error is logged and the function ends without a
        ' Return, so the caller receives Nothing, not an empty table.
        Try
            ' The port is concatenated into the SQL text. Because it is an Integer, only digits
            ' and a minus sign can appear there.
            Dim sql As String = "SELECT TOP 5 tblOutLog.* FROM tblOutLog " & _
            "WHERE (tblOutLog.Status = 'P') AND (tblOutLog.Retry >= 0) AND (tblOutLog.Schedule <= GETDATE()) AND tblOutLog.COMPort=" & port.ToString() & " ORDER BY tblOutLog.Priority DESC, tblOutLog.Schedule, tblOutLog.OutLogID"
            Return GetTable(sql)
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 105, 3)
        End Try
    End Function

    ''' <summary>
    ''' Same selection as the five-row overload, with the TOP count supplied by the caller. A
    ''' maxrecords of 0 gives TOP 0 and an empty table, and on failure the caller again receives
    ''' Nothing.
    ''' </summary>
    Public Function GetPendingSMS(ByVal port As Integer, ByVal maxrecords As Integer) As DataTable

        Try
            Dim sql As String = "SELECT TOP " & maxrecords.ToString & " tblOutLog.* FROM tblOutLog " & _
            "WHERE (tblOutLog.Status = 'P') AND (tblOutLog.Retry >= 0) AND (tblOutLog.Schedule <= GETDATE()) AND tblOutLog.COMPort=" & port.ToString() & " ORDER BY tblOutLog.Priority DESC, tblOutLog.Schedule, tblOutLog.OutLogID"
            Return GetTable(sql)
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 105, 3)
        End Try
    End Function

    ''' <summary>
    ''' Retrieves GSM Virtual Port information
    ''' </summary>
    ''' <returns>Username and Password stored by reference</returns>
    Public Function GetVPort(ByRef username As String, ByRef userpassword As String) As Boolean
        ' Only the first row read is used. With several virtual-port devices, which one comes
        ' first is left to the server, as the query has no ORDER BY.
        Dim sql As String = "SELECT VGSMUser,VGSMPassword FROM tblDevices WHERE VirtualPort='Y'"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        Dim dReader As SqlDataReader

        Try
            dReader = cmdSQL.ExecuteReader()
            ' If no row matches, the function returns False and leaves both ByRef arguments
            ' unchanged. A NULL in either column makes CStr throw, which also ends in False, with
            ' no event log entry.
            If dReader.Read Then
                username = CStr(dReader("VGSMUser"))
                userpassword = CStr(dReader("VGSMPassword"))
                Return True
            Else
                Return False
            End If
        Catch e As Exception
            Return False
        Finally
            ' The reader is closed here because a SqlConnection cannot run another command while a
            ' reader is open on it, unless multiple active result sets are enabled.
            If Not dReader Is Nothing Then dReader.Close()
            cmdSQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists physical modems only. Devices whose Status is Pause, virtual ports and ports above 255
    ''' are left out. Errors are not caught here and reach the caller.
    ''' </summary>
    Public Function GetDevices() As DataTable
        Dim sql As String = "SELECT * FROM tblDevices WHERE Status<>'Pause' AND VirtualPort='N' AND COMPort<=255"
        Dim da As New SqlDataAdapter(sql, cnSQL)
        Dim dt As New DataTable
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' Do auto routing for messages where COMPort = 0 and insert the results
    ''' </summary>
    ''' <remarks>
    ''' This method will fetch 50 records where COMPort = 0
    ''' </remarks>
    Public Sub AutoRoute()
        ' Picks up unrouted messages, marked by COMPort 0, that are pending and already due. It
        ' takes at most 50 per call, so a larger backlog needs several calls.
        Dim sql As String = "SELECT TOP 50 OutLogID,MSISDN,COMPort FROM tblOutLog WHERE COMPort=0 AND Status='P' AND Schedule<=getDate()"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        Dim tblResult As New DataTable
        Dim da As New SqlDataAdapter(cmdSQL)

        Try

            Dim port As Integer
            ' The adapter reads the whole result before the loop starts, which leaves the command
            ' free to be reused below for one UPDATE per row.
            da.Fill(tblResult)
            For Each row As DataRow In tblResult.Rows
                ' When routing fails, GetCOMPort returns -999 and that value is written as the
                ' row's port. The row then no longer has COMPort 0, so later AutoRoute calls do
                ' not pick it again.
                port = GetCOMPort(CStr(row("MSISDN")))
                ' The previous row's parameters are cleared first; otherwise the second pass would
                ' add @Port and @OutLogID a second time.
                cmdSQL.Parameters.Clear()
                sql = "UPDATE tblOutLog SET COMPort=@Port WHERE OutLogID=@OutLogID"
                cmdSQL.CommandText = sql
                cmdSQL.Parameters.Add(New SqlParameter("@Port", port))
                cmdSQL.Parameters.Add(New SqlParameter("@OutLogID", row("OutLogID")))
                ' Each row's update has its own handler, so a failing row is logged and the loop
                ' goes on to the next one.
                Try
                    cmdSQL.ExecuteNonQuery()
                Catch e As Exception
                    EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 106, 3)
                End Try
            Next

        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 107, 3)
        Finally
            cmdSQL.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Get the direction of the modem. Returns "B" for both, "I" for incoming, and "O" for outgoing
    ''' </summary>
    Public Function GetMode(ByVal port As Integer) As String
        Dim sql As String = "SELECT Direction FROM tblDevices WHERE COMPort=@Port"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@Port", port))
        Try
            ' Any exception from the query falls back to "B", so a database error leaves the modem
            ' treated as handling both directions.
            Return CStr(cmdSQL.ExecuteScalar())
        Catch e As Exception
            Return "B"
        Finally
            cmdSQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Check if a modem is on pause
    ''' </summary>
    Public Function IsModemPause(ByVal port As Integer) As Boolean
        ' Reads the Pause column, which is separate from the Status column that GetDevices filters
        ' on.
        Dim sql As String = "SELECT Pause FROM tblDevices WHERE COMPort=@Port"

        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@Port", port))
        Try
            ' Only the exact text "Y" means paused. When the port has no device row, ExecuteScalar
            ' returns Nothing and ToString throws, so the catch reports the modem as paused; any
            ' other query failure does the same. A NULL value becomes an empty string and means
            ' not paused.
            Return cmdSQL.ExecuteScalar().ToString.Equals("Y")
        Catch e As Exception
            Return True
        Finally
            cmdSQL.Dispose()
        End Try
    End Function

    Public Sub SetModemLastUpdate(ByVal port As Integer)
        ' Works as a heartbeat. Besides stamping LastUpdate with the server clock, it forces
        ' Status back to Ready, overwriting whatever status was set before.
        Dim sql As String = "UPDATE tblDevices SET Status='Ready',LastUpdate=GetDate() WHERE COMPort=@Port"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@Port", port))
        Try
            cmdSQL.ExecuteNonQuery()
        Catch e As Exception
            EventLog.WriteEntry("EES", "Failure to update device LastUpdate status", EventLogEntryType.Warning, 108, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    Public Sub SetModemStatus(ByVal port As Integer, ByVal status As String)
        ' LastUpdate comes from the database server's clock here. The methods that pass
        ' DateTime.Now as a parameter use this machine's clock instead.
        Dim sql As String = "UPDATE tblDevices SET Status=@Status,LastUpdate=GetDate() WHERE COMPort=@Port"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        cmdSQL.Parameters.Add(New SqlParameter("@Status", status))
        cmdSQL.Parameters.Add(New SqlParameter("@Port", port))
        Try
            cmdSQL.ExecuteNonQuery()
        Catch e As Exception
            EventLog.WriteEntry("EES", "Failure to device LastUpdate status", EventLogEntryType.Warning, 109, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the given SELECT text as-is on the shared connection and returns the rows. Errors are
    ''' not caught here; the GetPendingSMS overloads wrap their calls in a handler.
    ''' </summary>
    Public Function GetTable(ByVal sql As String) As DataTable
        Dim da As New SqlDataAdapter(sql, cnSQL)
        Dim dt As New DataTable
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' Get the suitable COMPort for a SMS
    ''' </summary>
    ''' <remarks>
    ''' This function only works for inserting outgoing SMS. Not incoming SMS.
    ''' It uses the routing table and the current workload of ports to
    ''' get the suitable port. Here lies the Auto Routing of SMS.
    ''' </remarks>
    Private Function GetCOMPort(ByVal msisdn As String) As Integer
        Dim sql As String
        ' Every tblRoute row whose MobileBegins to MobileEnds range contains the number is joined
        ' to the tblOutLog rows on its port. Grouping by route and log status gives one row per
        ' route and status, ordered by how many log rows fall in that group. A route whose port
        ' has no log rows still appears once through the right outer join.
        sql = "SELECT tblRoute.COMPort, tblOutLog.Status " & _
              "FROM tblOutLog RIGHT OUTER JOIN tblRoute ON tblOutLog.COMPort = tblRoute.COMPort " & _
              "GROUP BY tblRoute.MobileBegins, tblRoute.MobileEnds, tblRoute.COMPort, tblOutLog.Status " & _
              "HAVING (tblRoute.MobileBegins <= @MSISDN) AND (tblRoute.MobileEnds >= @MSISDN) " & _
              "ORDER BY COUNT(tblOutLog.OutLogID)"

        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        Try
            ' The number is bound as a Long, so the range test is numeric. Text that CLng cannot
            ' convert throws, and the function returns -999.
            cmdSQL.Parameters.Add(New SqlParameter("@MSISDN", CLng(msisdn)))
            Dim ds As New DataSet
            Dim da As New SqlDataAdapter(cmdSQL)
            da.Fill(ds)
            Dim row As DataRow
            Dim port, tPort, SMSCount As Integer

            ' This counts rows, not ports. A single route whose port has log rows in two statuses
            ' yields two rows and goes to the multi-row branch, which still settles on that port.
            If ds.Tables(0).Rows.Count = 1 Then
                row = ds.Tables(0).Rows(0)
                port = CInt(row("COMPort"))
            ElseIf ds.Tables(0).Rows.Count = 0 Then
                ' No route covers the number, so the device marked DefaultPort decides.
                ' GetDefaultPort borrows this command, and the Finally below still disposes it.
                port = GetDefaultPort(cmdSQL)
            Else
                ' The starting minimum equals GetPendingSMSCount's error value, so a port whose
                ' count fails can never win the strict less-than test below.
                SMSCount = 1000000
                For Each row In ds.Tables(0).Rows
                    ' Chooses the port with the fewest pending rows, keeping the earlier row on
                    ' ties and stopping at the first idle port. Example: rows for ports 3, 5 and 7
                    ' with pending counts 4, 0 and 2. Port 3 is taken with SMSCount 4, then port 5
                    ' with 0 is lower and idle, so the loop exits and returns 5 without querying
                    ' port 7.
                    tPort = GetPendingSMSCount(CInt(row("COMPort")))
                    If tPort < SMSCount Then
                        port = CInt(row("COMPort"))
                        If tPort = 0 Then Exit For
                        SMSCount = tPort
                    End If
                Next
            End If
            ' If every count lookup failed in the multi-row branch, port was never assigned and 0
            ' is returned. AutoRoute treats 0 as still unrouted.
            Return port
        Catch e As Exception
            Return -999
        Finally
            cmdSQL.Dispose()
        End Try
    End Function

    Private Function GetPendingSMSCount(ByVal port As Integer) As Integer
        ' Only status P rows are counted, so messages already sent or queued at the modem add
        ' nothing to a port's load.
        Dim sql As String = "SELECT Count(OutLogID) FROM tblOutlog WHERE COMPort=@Port AND Status='P'"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        Try
            cmdSQL.Parameters.Add(New SqlParameter("@Port", port))
            Return CInt(cmdSQL.ExecuteScalar())
        Catch e As Exception
            ' This error value matches the starting minimum in GetCOMPort, which keeps a port
            ' whose count failed from being chosen.
            Return 1000000
        Finally
            cmdSQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Get the default port for a SMS
    ''' </summary>
    ''' <remarks>
    ''' This method is a part of the GetCOMPort method
    ''' </remarks>
    Private Function GetDefaultPort(ByRef cmdSQL As SqlCommand) As Integer
        ' The borrowed command still carries the @MSISDN parameter from the route query, so its
        ' parameters are cleared before the text is replaced.
        Const sql As String = "SELECT COMPort FROM tblDevices WHERE DefaultPort='Y'"
        cmdSQL.Parameters.Clear()
        cmdSQL.CommandText = sql
        Try
            ' With no default device, ExecuteScalar returns Nothing and CInt turns it into 0. So
            ' "no default" and "default at port 0" both come back as -999. A NULL port makes CInt
            ' throw, which also gives -999.
            Dim port As Integer = CInt(cmdSQL.ExecuteScalar())
            If port = 0 Then
                Return -999
            Else
                Return port
            End If
        Catch e As Exception
            Return -999
        End Try
    End Function

    ''' <summary>
    ''' Stores information of a newly received SMS
    ''' </summary>
    Public Structure NewSMSBlock
        ''' <summary>
        ''' The receiver fills the text, number, SMSC, timestamp and port. CheckKeyword fills the
        ''' process and action fields from the matching keyword row, and NewIncomingSMS then stores
        ''' the block.
        ''' </summary>
        Dim smstext As String
        Dim msisdn, smsc As String
        Dim smsctimestamp As Date
        Dim port As Integer
        Dim processName As String
        Dim processID As Integer
        Dim IAction As String
        Dim Path As String
        Dim Map As String
    End Structure

    ''' <summary>
    ''' Inserts a new incoming SMS
    ''' </summary>
    ''' <returns>InLogID</returns>
    Public Function NewIncomingSMS(ByRef newSMS As NewSMSBlock) As Long
        Dim sql As String

        ' Two statements run in one batch. The first inserts the row with the process name placed
        ' in the Status column. The second selects the newest InLogID with the same number and
        ' status, and ExecuteScalar returns that id.
        sql = "INSERT INTO tblInLog " & _
            "(SMSText,MSISDN,SMSC,SMSCTimestamp,COMPort,Status,ProcessID) " & _
              "VALUES (@smstext,@msisdn,@smsc,@smsctimestamp,@port,@ProcessName,@ProcessID);" & _
              "SELECT TOP 1 InLogID FROM tblInLog WHERE MSISDN=@msisdn AND Status=@ProcessName ORDER BY InLogID DESC"

        Dim cmdSQL As New SqlCommand(sql, cnSQL)
        Try
            With cmdSQL
                .Parameters.Add(New SqlParameter("@msisdn", newSMS.msisdn))
                .Parameters.Add(New SqlParameter("@smstext", newSMS.smstext))
                .Parameters.Add(New SqlParameter("@smsctimestamp", newSMS.smsctimestamp))
                .Parameters.Add(New SqlParameter("@smsc", newSMS.smsc))
                .Parameters.Add(New SqlParameter("@port", newSMS.port))
                ' A block that never matched a keyword has no process name, so "new" is stored as
                ' its status.
                If newSMS.processName Is Nothing Then
                    .Parameters.Add(New SqlParameter("@ProcessName", "new"))
                Else
                    .Parameters.Add(New SqlParameter("@ProcessName", newSMS.processName))
                End If
                .Parameters.Add(New SqlParameter("@ProcessID", newSMS.processID))
            End With
            ' The id of the newest matching row is returned on success, and -1 after a logged
            ' failure.
            Return CLng(cmdSQL.ExecuteScalar())
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 110, 3)
            Return -1
        Finally
            cmdSQL.Dispose()
        End Try
    End Function

    Public Function CheckKeyword(ByRef newSMS As NewSMSBlock) As Boolean
        Dim dt As New DataTable
        ' Keywords come in descending order, so when one keyword extends another, for example
        ' "abc" and "ab", the longer one is tried first. For the same keyword, rows for a positive
        ' port come before a Port 0 row.
        Dim sql As String = "SELECT * FROM tblKeyword ORDER BY Keyword DESC,Port DESC"
        Dim da As New SqlDataAdapter(sql, cnSQL)
        Try

            da.Fill(dt)

            For Each row As DataRow In dt.Rows
                ' The match is a case-insensitive prefix test: "Balance now" matches the keyword
                ' "bal". An empty keyword gives IndexOf 0 and matches any text. A Port of 0 in the
                ' row accepts messages from every port.
                If newSMS.smstext.ToLower.IndexOf(CStr(row("Keyword")).ToLower) = 0 Then
                    If newSMS.port = CInt(row("Port")) Or CInt(row("Port")) = 0 Then
                        newSMS.processID = CInt(row("ProcessID"))
                        newSMS.processName = row("ProcessName").ToString()
                        newSMS.IAction = row("IAction").ToString
                        newSMS.Path = row("Path").ToString()
                        newSMS.Map = row("MapParameter").ToString()
                        Return True
                    End If
                ElseIf row("Keyword").ToString.Equals("*") Then
                    If newSMS.port = CInt(row("Port")) Or CInt(row("Port")) = 0 Then
                        newSMS.processID = CInt(row("ProcessID"))
                        newSMS.processName = row("ProcessName").ToString()
                        newSMS.IAction = row("IAction").ToString
                        newSMS.Path = row("Path").ToString()
                        newSMS.Map = row("MapParameter").ToString()
                        Return True
                    End If
                End If
            Next

            ' False means no row matched and newSMS is unchanged. An exception, such as a NULL
            ' text or column, is logged and the function ends without a Return, which also yields
            ' False.
            Return False

        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 111, 3)
        Finally
            dt.Dispose()
            da.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The local CountryCode shadows the field, so each call reads Config again instead of using
    ''' the value CheckMobile holds. With an empty country code neither counter moves. Example with
    ''' country code "60": "60123" and "0123" count as local, while "65123" counts as global.
    ''' </summary>
    Private Sub IncrementSMSCount(ByVal mobile As String)
        Dim cm As Config
        Dim CountryCode As String
        cm = New Config(cs)
        CountryCode = cm.CountryCode
        cm.Dispose()
        If Not CountryCode.Equals(String.Empty) Then
            If mobile.StartsWith(CountryCode) Or mobile.StartsWith("0") Then
                intLocalCount = intLocalCount + 1
            Else
                intGlobalCount = intGlobalCount + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the count
    ''' </summary>
    ''' <remarks>
    ''' To be run only during starting of apps
    ''' </remarks>
    Public Sub ResetCounter()
        ' Every public insert path that calls this zeroes both counters first, so LocalSMSCount
        ' and GlobalSMSCount refer to that call only.
        intLocalCount = 0
        intGlobalCount = 0
    End Sub

    Public Sub InsertSMSNow(ByVal msisdn As String, ByVal smstext As String, _
    ByVal maxsmscount As Integer, ByVal ExtLinkID As Long)
        ' The text is split through an exception. Each pass cuts 160 characters; once fewer
        ' remain, Substring throws and the catch inserts the leftover if it is not blank. Example:
        ' 350 characters with maxsmscount 5 gives parts of 160, 160 and 30. Exactly 320 with
        ' maxsmscount 2 gives two parts and no exception. 500 characters with maxsmscount 2 stores
        ' 320 and leaves 180 unstored.
        ResetCounter()
        ' CheckMobile takes msisdn ByRef and may rewrite it, so the parts are stored under the
        ' value it leaves.
        If CheckMobile(msisdn) = False Then Exit Sub
        Dim i As Integer
        Dim sText As String
        Dim smsPart As String
        Try
            sText = smstext
            For i = 0 To maxsmscount - 1
                smsPart = sText.Substring(0, 160)
                sText = sText.Substring(smsPart.Length)
                ' The fourth argument is a Long, so this call goes to the private overload with
                ' the external link id, which auto-routes each part. This path keeps 160-character
                ' parts whatever characters the text holds.
                InsertSMSNow(msisdn, smsPart, ExtLinkID)
            Next
        Catch e As Exception
            smsPart = sText
            If smsPart.Trim.Equals(String.Empty) = False Then InsertSMSNow(msisdn, smsPart, ExtLinkID)
        End Try
    End Sub

    ''' <summary>
    ''' Each recipient restarts from the full text. A recipient rejected by CheckMobile is skipped
    ''' without a log entry, and the counters cover every recipient of this call.
    ''' </summary>
    Public Sub InsertSMSNow(ByVal recipients() As String, ByVal smstext As String, _
    ByVal maxsmscount As Integer, ByVal ExtLinkID As Long)
        ResetCounter()
        Dim i As Integer
        Dim msisdn As String
        Dim sText As String
        Dim smsPart As String
        For Each msisdn In recipients
            If CheckMobile(msisdn) = False Then Continue For
            Try
                ' sText is reset for each recipient, so a leftover from one recipient's catch
                ' never carries over to the next.
                sText = smstext
                For i = 0 To maxsmscount - 1
                    smsPart = sText.Substring(0, 160)
                    sText = sText.Substring(smsPart.Length)
                    InsertSMSNow(msisdn, smsPart, ExtLinkID)
                Next
            Catch e As Exception
                smsPart = sText
                If smsPart.Trim.Equals(String.Empty) = False Then InsertSMSNow(msisdn, smsPart, ExtLinkID)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same splitting with no external link id. Each part goes to the two-argument private
    ''' overload, which always auto-routes.
    ''' </summary>
    Public Sub InsertSMSNow(ByVal recipients() As String, ByVal smstext As String, _
    ByVal maxsmscount As Integer)
        ResetCounter()
        Dim i As Integer
        Dim msisdn As String
        Dim sText As String
        Dim smsPart As String
        For Each msisdn In recipients
            If CheckMobile(msisdn) = False Then Continue For
            Try
                sText = smstext
                For i = 0 To maxsmscount - 1
                    smsPart = sText.Substring(0, 160)
                    sText = sText.Substring(smsPart.Length)
                    InsertSMSNow(msisdn, smsPart)
                Next
            Catch e As Exception
                smsPart = sText
                If smsPart.Trim.Equals(String.Empty) = False Then InsertSMSNow(msisdn, smsPart)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' This overload differs from the link-id one only in taking an Integer, so the declared type
    ''' of the caller's fourth argument decides which runs. Here each part goes to the public
    ''' InsertSMSNow(msisdn, text, port), which runs CheckMobile again and routes only when port is
    ''' 0.
    ''' </summary>
    Public Sub InsertSMSNow(ByVal recipients() As String, ByVal smstext As String, _
    ByVal maxsmscount As Integer, ByVal port As Integer)
        ResetCounter()
        Dim i As Integer
        Dim msisdn, sText, smsPart As String
        For Each msisdn In recipients
            If CheckMobile(msisdn) = False Then Continue For
            Try
                sText = smstext
                For i = 0 To maxsmscount - 1
                    smsPart = sText.Substring(0, 160)
                    sText = sText.Substring(smsPart.Length)
                    InsertSMSNow(msisdn, smsPart, port)
                Next
            Catch e As Exception
                smsPart = sText
                If smsPart.Trim.Equals(String.Empty) = False Then InsertSMSNow(msisdn, smsPart, port)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Always routes through GetCOMPort and schedules the message for now with priority 2 and retry
    ''' 2. A -999 from routing is stored as the port. The counters rise only after a successful
    ''' insert.
    ''' </summary>
    Private Sub InsertSMSNow(ByVal MSISDN As String, ByVal SMSText As String)
        Dim cmdSQL As New SqlCommand
        cmdSQL.Connection = cnSQL
        Dim port As Integer = GetCOMPort(MSISDN)
        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry) " & _
                "VALUES (@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry)"

        With cmdSQL
            .CommandText = sql
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", DateTime.Now))
            .Parameters.Add(New SqlParameter("@Priority", 2))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", port))
            .Parameters.Add(New SqlParameter("@Retry", 2))
        End With
        Try
            ' The insert returns no rows, so the result of ExecuteScalar is discarded; only an
            ' exception matters.
            cmdSQL.ExecuteScalar()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 112, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same as the two-argument overload, but the external link id is stored with the row.
    ''' </summary>
    Private Sub InsertSMSNow(ByVal MSISDN As String, ByVal SMSText As String, ByVal ExtLinkID As Long)
        Dim cmdSQL As New SqlCommand
        cmdSQL.Connection = cnSQL
        Dim port As Integer = GetCOMPort(MSISDN)
        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry,ExtLinkID) " & _
                "VALUES (@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry,@ExtLinkID)"

        With cmdSQL
            .CommandText = sql
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", DateTime.Now))
            .Parameters.Add(New SqlParameter("@Priority", 2))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", port))
            .Parameters.Add(New SqlParameter("@Retry", 2))
            .Parameters.Add(New SqlParameter("@ExtLinkID", ExtLinkID))
        End With

        Try
            cmdSQL.ExecuteScalar()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 112, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    Public Sub InsertSMS(ByVal MSISDN() As String, ByVal SMSText As String, ByVal Port As Integer, _
                         ByVal Schedule As DateTime, ByVal ExtLinkID As Integer, _
                         ByVal MaxSMSCount As Integer)
        ResetCounter()
        Dim mtsms, sText, smsPart As String
        Dim i, smslen As Integer
        For Each mtsms In MSISDN
            If CheckMobile(mtsms) = False Then Continue For
            Try
                sText = SMSText
                If CheckUnicodeString(SMSText) Then
                    smslen = 70
                Else
                    smslen = 160
                End If
                For i = 0 To MaxSMSCount - 1
                    smsPart = sText.Substring(0, smslen)
                    sText = sText.Substring(smsPart.Length)
                    If smsPart.Trim.Equals(String.Empty) = False Then
                        InsertSMS(mtsms, smsPart, Port, Schedule, ExtLinkID)
                    End If
                Next
            Catch e As Exception
                smsPart = sText
                If smsPart.Trim.Equals(String.Empty) = False Then InsertSMS(mtsms, smsPart, Port, Schedule, ExtLinkID)
            End Try
        Next
    End Sub

    Private Sub InsertSMS(ByVal MSISDN As String, ByVal SMSText As String, ByVal Port As Integer, _
                         ByVal Schedule As DateTime, ByVal ExtLinkID As Integer)
        Dim cmdSQL As New SqlCommand
        cmdSQL.Connection = cnSQL
        ' Only messages for port 0 that are already due are routed here. A future message keeps
        ' port 0, and AutoRoute assigns a port once its Schedule has passed.
        If Port = 0 And Schedule <= DateTime.Now Then Port = GetCOMPort(MSISDN)

        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry,ExtLinkID) " & _
                "VALUES (@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry,@ExtLinkID)"

        With cmdSQL
            .CommandText = sql
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", Schedule))
            .Parameters.Add(New SqlParameter("@Priority", 2))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", Port))
            .Parameters.Add(New SqlParameter("@Retry", 2))
            .Parameters.Add(New SqlParameter("@ExtLinkID", ExtLinkID))
        End With
        Try
            cmdSQL.ExecuteNonQuery()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 114, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The text is cut, not split: 70 characters when any character is above code 255, otherwise
    ''' 160. Anything beyond that is not stored. A Port of 0 is replaced by an auto-routed port.
    ''' </summary>
    Public Sub InsertSMSNow(ByVal MSISDN As String, ByVal SMSText As String, ByVal Port As Integer)
        If CheckMobile(MSISDN) = False Then Exit Sub
        Dim cmdSQL As New SqlCommand

        cmdSQL.Connection = cnSQL
        If Port = 0 Then Port = GetCOMPort(MSISDN)

        If CheckUnicodeString(SMSText) Then
            If SMSText.Length > 70 Then SMSText = SMSText.Substring(0, 70)
        Else
            If SMSText.Length > 160 Then SMSText = SMSText.Substring(0, 160)
        End If

        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry) " & _
                "VALUES (@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry)"

        With cmdSQL
            .CommandText = sql
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", DateTime.Now))
            .Parameters.Add(New SqlParameter("@Priority", 2))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", Port))
            .Parameters.Add(New SqlParameter("@Retry", 2))
        End With
        Try
            cmdSQL.ExecuteScalar()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 113, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Stores exactly what it is given: no mobile check, no truncation and no routing. A Port of 0
    ''' here leaves the row for AutoRoute.
    ''' </summary>
    Private Sub InsertSMS(ByVal MSISDN As String, ByVal SMSText As String, _
                          ByVal Port As Integer, ByVal Schedule As DateTime)
        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry) " & _
                "VALUES (@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry)"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)

        With cmdSQL
            .CommandText = sql
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", Schedule))
            .Parameters.Add(New SqlParameter("@Priority", 2))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", Port))
            .Parameters.Add(New SqlParameter("@Retry", 2))
        End With

        Try
            cmdSQL.ExecuteNonQuery()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 114, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The caller sets priority and retry. The text is cut to 160 characters whatever its
    ''' characters, and the counters are not touched.
    ''' </summary>
    Public Sub InsertSMS(ByVal MSISDN As String, ByVal SMSText As String, ByVal Port As Integer, _
                         ByVal Schedule As DateTime, ByVal Priority As Integer, ByVal Retry As Integer)
        If CheckMobile(MSISDN) = False Then Exit Sub

        If SMSText.Length > 160 Then SMSText = SMSText.Substring(0, 160)

        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry) " & _
                "VALUES (@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry)"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)

        With cmdSQL
            .CommandText = sql
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", Schedule))
            .Parameters.Add(New SqlParameter("@Priority", Priority))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", Port))
            .Parameters.Add(New SqlParameter("@Retry", Retry))
        End With

        Try
            cmdSQL.ExecuteNonQuery()
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 115, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    Public Sub InsertSMS(ByVal MSISDN As String, ByVal SMSText As String, ByVal Port As Integer, _
                     ByVal Schedule As DateTime, ByVal Priority As Integer, ByVal Retry As Integer, _
                     ByVal ExtLinkID As Integer)

        If CheckMobile(MSISDN) = False Then Exit Sub
        If SMSText.Length > 160 Then SMSText = SMSText.Substring(0, 160)

        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry,ExtLinkID) " & _
                "VALUES (@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry,@ExtLinkID)"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)

        With cmdSQL
            .CommandText = sql
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", Schedule))
            .Parameters.Add(New SqlParameter("@Priority", Priority))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", Port))
            .Parameters.Add(New SqlParameter("@Retry", Retry))
            .Parameters.Add(New SqlParameter("@ExtLinkID", ExtLinkID))
        End With

        Try
            ' The counters are zeroed just before this single insert. Afterwards they report only
            ' this message, or nothing if the insert failed.
            ResetCounter()
            cmdSQL.ExecuteNonQuery()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            EventLog.WriteEntry("EES", e.Message, EventLogEntryType.Warning, 115, 3)
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The counters are not reset here, so the counts add to whatever earlier calls left. Part
    ''' length is 70 or 160 as chosen by CheckUnicodeString, blank parts are skipped, and each part
    ''' is stored with retry 2. The port is used as given, with no routing.
    ''' </summary>
    Public Sub InsertSMS2(ByVal SenderID As String, ByVal MSISDN As String, ByVal SMSText As String, ByVal Port As Integer, _
                     ByVal Schedule As DateTime, ByVal Priority As Integer, ByVal Retry As Integer, _
                     ByVal ExtLinkID As Integer, ByVal MaxSMSCount As Integer)

        Dim i, smslen As Integer
        Dim sText As String
        If CheckMobile(MSISDN) = False Then Exit Sub

        Dim smsPart As String
        Try
            sText = SMSText

            If CheckUnicodeString(SMSText) Then
                smslen = 70
            Else
                smslen = 160
            End If

            For i = 0 To MaxSMSCount - 1
                smsPart = sText.Substring(0, smslen)
                sText = sText.Substring(smsPart.Length)
                If smsPart.Trim.Equals(String.Empty) = False Then
                    InsertNoResetSMS2(SenderID, MSISDN, smsPart, Port, Schedule, Priority, 2, ExtLinkID)
                End If
            Next
        Catch e As Exception
            smsPart = sText
            If smsPart.Trim.Equals(String.Empty) = False Then InsertNoResetSMS2(SenderID, MSISDN, smsPart, Port, Schedule, Priority, 2, ExtLinkID)
        End Try

    End Sub

    ''' <summary>
    ''' SenderID is stored in the TPoA column. Parts coming from InsertSMS2 are already at most 160
    ''' characters, so the cut below leaves them unchanged.
    ''' </summary>
    Private Sub InsertNoResetSMS2(ByVal SenderID As String, ByVal MSISDN As String, ByVal SMSText As String, ByVal Port As Integer, _
                     ByVal Schedule As DateTime, ByVal Priority As Integer, ByVal Retry As Integer, _
                     ByVal ExtLinkID As Integer)


        If CheckMobile(MSISDN) = False Then Exit Sub
        If SMSText.Length > 160 Then SMSText = SMSText.Substring(0, 160)

        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(TPoA,MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry,ExtLinkID) " & _
                "VALUES (@TPoA,@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry,@ExtLinkID)"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)

        With cmdSQL
            .CommandText = sql
            .Parameters.Add(New SqlParameter("@TPoA", SenderID))
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", Schedule))
            .Parameters.Add(New SqlParameter("@Priority", Priority))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", Port))
            .Parameters.Add(New SqlParameter("@Retry", Retry))
            .Parameters.Add(New SqlParameter("@ExtLinkID", ExtLinkID))
        End With

        Try
            cmdSQL.ExecuteNonQuery()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            ' Logged with the default event id and category; the "InsertSMS2: " prefix identifies
            ' where the entry came from.
            EventLog.WriteEntry("EES", "InsertSMS2: " & e.Message, EventLogEntryType.Warning)
        Finally
            cmdSQL.Dispose()
        End Try

    End Sub

    Public Sub InsertSMS2(ByVal SenderID As String, ByVal MSISDN As String, ByVal SMSText As String, ByVal Port As Integer, _
                     ByVal Schedule As DateTime, ByVal Priority As Integer, ByVal Retry As Integer, _
                     ByVal ExtLinkID As Integer)

        ' The mobile check runs before the counters are reset, so a rejected number leaves the
        ' previous counts in place.
        If CheckMobile(MSISDN) = False Then Exit Sub
        ResetCounter()
        If SMSText.Length > 160 Then SMSText = SMSText.Substring(0, 160)

        Dim sql As String = "INSERT INTO tblOutlog " & _
                "(TPoA,MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry,ExtLinkID) " & _
                "VALUES (@TPoA,@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry,@ExtLinkID)"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)

        With cmdSQL
            .CommandText = sql
            .Parameters.Add(New SqlParameter("@TPoA", SenderID))
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", Schedule))
            .Parameters.Add(New SqlParameter("@Priority", Priority))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", Port))
            .Parameters.Add(New SqlParameter("@Retry", Retry))
            .Parameters.Add(New SqlParameter("@ExtLinkID", ExtLinkID))
        End With

        Try
            cmdSQL.ExecuteNonQuery()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            EventLog.WriteEntry("EES", "InsertSMS2: " & e.Message, EventLogEntryType.Warning)
        Finally
            cmdSQL.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Same as the previous overload without ExtLinkID: one row, text cut to 160 characters and the
    ''' port used as given.
    ''' </summary>
    Public Sub InsertSMS2(ByVal SenderID As String, ByVal MSISDN As String, ByVal SMSText As String, ByVal Port As Integer, _
                         ByVal Schedule As DateTime, ByVal Priority As Integer, ByVal Retry As Integer)

        Dim sql As String

        If CheckMobile(MSISDN) = False Then Exit Sub
        ResetCounter()
        If SMSText.Length > 160 Then SMSText = SMSText.Substring(0, 160)

        sql = "INSERT INTO tblOutlog " & _
                "(TPoA,MSISDN,SMSText,Schedule,Priority,Status,COMPort,Retry) " & _
                "VALUES (@TPoA,@MSISDN,@SMSText,@Schedule,@Priority,@Status,@COMPort,@Retry)"
        Dim cmdSQL As New SqlCommand(sql, cnSQL)


        With cmdSQL
            .CommandText = sql
            .Parameters.Add(New SqlParameter("@TPoA", SenderID))
            .Parameters.Add(New SqlParameter("@MSISDN", MSISDN))
            .Parameters.Add(New SqlParameter("@SMSText", SMSText))
            .Parameters.Add(New SqlParameter("@Schedule", Schedule))
            .Parameters.Add(New SqlParameter("@Priority", Priority))
            .Parameters.Add(New SqlParameter("@Status", "P"))
            .Parameters.Add(New SqlParameter("@COMPort", Port))
            .Parameters.Add(New SqlParameter("@Retry", Retry))
        End With

        Try
            cmdSQL.ExecuteNonQuery()
            IncrementSMSCount(MSISDN)
        Catch e As Exception
            EventLog.WriteEntry("EES", "InsertSMS2: " & e.Message, EventLogEntryType.Warning)
        Finally
            cmdSQL.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when any character's AscW code is above 255. "café" gives False because é is
    ''' 233, while text with "€" gives True. Empty or Nothing text has Len 0 and returns False.
    ''' Callers use a True result to choose 70-character parts.
    ''' </summary>
    Private Function CheckUnicodeString(ByVal value As String) As Boolean
        Dim cValue As Integer
        Dim counter As Integer
        For counter = 1 To Len(value)
            cValue = AscW(Mid(value, counter, 1))
            If cValue < 0 Or cValue > 255 Then Return True
        Next
        Return False
    End Function

    Private Function CheckMobile(ByRef MSISDN As String) As Boolean
        Dim m As cMobile
        ' The country code is loaded from Config only while the cached value is empty. A
        ' configured code is read once per instance and reused for every later check.
        If CountryCode.Equals(String.Empty) Then
            Dim cfg As New Config(cs)
            CountryCode = cfg.CountryCode
            cfg.Dispose()
            cfg = Nothing
        End If
        ' The number goes through cMobile, built with the country code. IsMobile's result decides
        ' acceptance, and whatever Mobile holds afterwards is written back through ByRef, so the
        ' insert methods store that form.
        m = New cMobile(CountryCode)
        m.Mobile = MSISDN
        CheckMobile = m.IsMobile()
        MSISDN = m.Mobile

    End Function

End Class
