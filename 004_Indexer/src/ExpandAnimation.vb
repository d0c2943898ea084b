''' <summary>
''' Dialog whose Cancel button calls cleanUpFile and then closes with DialogResult.Cancel; its Load
''' handler runs nothing.
''' </summary>
Public Class ExpandAnimation
    Private Sub UiButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UiButtonCancel.Click
        Call cleanUpFile()
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub ExpandAnimation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
