''' <summary>
''' The alert rules: one table, Log, one row per rule. The config program edits it in its grid and
''' the service reads it; both keep it in rules.xml. The defaults let a row added in the grid be
''' read by the service: no type ticked, any source, any event ID, alert on every match.
''' </summary>
<System.ComponentModel.DesignerCategory("code")>
Public Class EvtConfig
    Inherits DataSet

    Private tableLog As DataTable

    Public Sub New()
        MyBase.New("EvtConfig")
        tableLog = Me.Tables.Add("Log")
        With tableLog.Columns
            With .Add("ID", GetType(Integer))
                .AutoIncrement = True
                .AutoIncrementSeed = 1
            End With
            .Add("LogType", GetType(String))
            For Each flag As String In New String() {"T_Error", "T_Warning", "T_FailureAudit", "T_Information", "T_SuccessAudit"}
                .Add(flag, GetType(Boolean)).DefaultValue = False
            Next
            .Add("Source", GetType(String)).DefaultValue = "*"
            .Add("EventID", GetType(String)).DefaultValue = "*"
            .Add("Mobile", GetType(String))
            .Add("Email", GetType(String))
            .Add("Repeated", GetType(Integer)).DefaultValue = 1
            .Add("TimeInterval", GetType(Integer)).DefaultValue = 0
            .Add("Description", GetType(String))
            .Add("Occured", GetType(Integer)).DefaultValue = 0
            .Add("LastOccured", GetType(DateTime))
        End With
    End Sub

    Public ReadOnly Property Log() As DataTable
        Get
            Return tableLog
        End Get
    End Property

End Class
