''' <summary>
''' A Windows Forms window whose Yes click and key-down handlers both have empty bodies, so they add
''' no behavior.
''' </summary>
Public Class ConfirmSendEmail
    Inherits System.Windows.Forms.Form

    Private Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ConfirmSendEmail_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub
End Class
