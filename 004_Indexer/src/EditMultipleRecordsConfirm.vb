''' <summary>
''' Handles the Yes and No buttons, the title-bar close click and a combo box selection change for a
''' confirmation dialog; none of these handlers contains statements.
''' </summary>
Public Class EditMultipleRecordsConfirm
    Private Sub UiButtonNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UiButtonNo.Click

    End Sub

    Private Sub UiButtonYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UiButtonYes.Click

    End Sub

    Private Sub TitleBar1_CloseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TitleBar1.CloseClick

    End Sub

    Private Sub UiComboBoxE3_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
End Class
