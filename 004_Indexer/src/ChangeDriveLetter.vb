''' <summary>
''' A Windows Forms window whose Cancel, OK and load handlers all have empty bodies, so they add
''' nothing to the inherited Form.
''' </summary>
Public Class ChangeDriveLetter
    Inherits System.Windows.Forms.Form

    Private Sub UiButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub UiButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ChangeDriveLetter_Load(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

End Class
