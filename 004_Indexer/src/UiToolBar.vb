''' <summary>
''' A tool bar of the main window.
''' </summary>
Public Class UiToolBar
    Inherits ToolStrip

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Checks or clears one of the bar's buttons.
    ''' </summary>
    Public Sub CheckButtonStatus(ByVal button As ToolStripButton, ByVal status As Boolean)
        button.Checked = status
    End Sub

    ''' <summary>
    ''' Lets the bar's tools be used again.
    ''' </summary>
    Public Sub Enable()
        Me.Enabled = True
    End Sub

End Class
