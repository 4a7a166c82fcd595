Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.FenteRixConfig.frmConfig
        End Sub

    End Class

End Namespace
