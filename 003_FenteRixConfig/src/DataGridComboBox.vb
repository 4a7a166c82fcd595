Public Class DataGridComboBox
    Inherits System.Windows.Forms.ComboBox

    #Region "variable"
    ''' <summary>
    ''' Starts True for every new instance; any code holding the control can change it.
    ''' </summary>
    Public isInEditOrNavigateMode As Boolean = True
    #End Region

End Class
