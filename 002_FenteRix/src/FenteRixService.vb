Imports System.ServiceProcess
Imports System.Xml.Serialization

''' <summary>
''' The FenteRix service. On start it reads ev.xml and rules.xml from its own folder and watches
''' each log named in the rules with one clsEvt. On stop it releases them and writes what each one
''' sent into the sent folder, which the config program's History tab lists.
''' </summary>
Public Class FenteRixService
    Inherits ServiceBase

    Private monitors As New List(Of clsEvt)
    Private folder As String = Path.GetDirectoryName(GetType(FenteRixService).Assembly.Location)

    Public Sub New()
        Me.ServiceName = "FenteRix"
    End Sub

    Shared Sub Main()
        ServiceBase.Run(New FenteRixService)
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim serializer As New XmlSerializer(GetType(EvtSettings))
        Dim fs As New FileStream(Path.Combine(folder, "ev.xml"), FileMode.Open)
        Dim settings As EvtSettings = CType(serializer.Deserialize(fs), EvtSettings)
        fs.Close()
        Dim rules As New EvtConfig
        rules.ReadXml(Path.Combine(folder, "rules.xml"))
        For Each r As DataRow In rules.Log.DefaultView.ToTable(True, "LogType").Rows
            If Not IsDBNull(r("LogType")) Then monitors.Add(New clsEvt(CStr(r("LogType")), rules.Log, settings))
        Next
    End Sub

    Protected Overrides Sub OnStop()
        Dim stamp As String = DateTime.Now.ToString("yyyyMMddHHmmss")
        Directory.CreateDirectory(Path.Combine(folder, "sent"))
        For Each monitor As clsEvt In monitors
            monitor.Dispose()
            monitor.SentItemDT.WriteXml(Path.Combine(folder, "sent", monitor.SentItemDT.TableName & "_" & stamp & ".xml"))
        Next
        monitors.Clear()
    End Sub

End Class
