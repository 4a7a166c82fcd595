Imports System.Reflection
Imports System.Threading

''' <summary>
''' Test helper: runs frmConfig the way the program opens it, on a UI thread of its own, in the
''' test install folder (this assembly's folder, where the shipped ev.xml and rules.xml are laid
''' anew for each test), and answers the message boxes it shows.
''' </summary>
Friend Class FormHarness

    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Public Shared ReadOnly Shipped As String = Path.Combine(Folder, "..", "..", "003_FenteRixConfig", "src")

    ''' <summary>Every message box shown, as "caption|text".</summary>
    Public Shared ReadOnly Boxes As New List(Of String)
    ''' <summary>The answers given to the next message boxes, in order; OK when none is left.</summary>
    Public Shared ReadOnly Answers As New Queue(Of DialogResult)

    ''' <summary>Lays the shipped settings, rules and an empty sent folder into the install folder.</summary>
    Public Shared Sub Reset()
        File.Copy(Path.Combine(Shipped, "ev.xml"), Path.Combine(Folder, "ev.xml"), True)
        File.Copy(Path.Combine(Shipped, "rules.xml"), Path.Combine(Folder, "rules.xml"), True)
        If Directory.Exists(Path.Combine(Folder, "sent")) Then Directory.Delete(Path.Combine(Folder, "sent"), True)
        Directory.CreateDirectory(Path.Combine(Folder, "sent"))
        Boxes.Clear()
        Answers.Clear()
    End Sub

    ''' <summary>Opens frmConfig on a new UI thread, runs body with it, closes it without saving.</summary>
    Public Shared Sub WithForm(ByVal body As Action(Of FenteRixConfig.frmConfig))
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Dim answerer As New System.Windows.Forms.Timer With {.Interval = 50}
                                 AddHandler answerer.Tick, AddressOf Answer
                                 answerer.Start()
                                 Dim form As New FenteRixConfig.frmConfig
                                 Try
                                     form.Show()
                                     Application.DoEvents()
                                     body(form)
                                 Catch ex As Exception
                                     failure = ex
                                 Finally
                                     Answers.Clear()
                                     Answers.Enqueue(DialogResult.No)
                                     form.Close()
                                     form.Dispose()
                                     answerer.Dispose()
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ui.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Private Shared Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToArray
            If open.GetType.Name = "MessageBoxForm" AndAlso open.DialogResult = DialogResult.None Then
                Dim text As Object = open.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(open)
                Boxes.Add(open.Text & "|" & CStr(text))
                open.DialogResult = If(Answers.Count > 0, Answers.Dequeue, DialogResult.OK)
            End If
        Next
    End Sub

    ''' <summary>Calls a private method of the form, as its own buttons and load do.</summary>
    Public Shared Function CallPrivate(ByVal form As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return form.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Function

End Class
