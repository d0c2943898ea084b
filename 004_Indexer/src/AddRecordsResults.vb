''' <summary>
''' A Windows Forms window with Cancel, OK and load handlers, each with an empty body that adds
''' nothing to the inherited Form.
''' </summary>
Public Class AddRecordsResults
    Inherits System.Windows.Forms.Form

    Private Sub UiButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub UiButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub AddRecordsResults_Load(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

End Class
