''' <summary>
''' A Windows Forms window that declares handlers for Yes, No, load and three label clicks. Every
''' handler has an empty body, so calling any of them adds nothing beyond what the inherited Form
''' class does.
''' </summary>
Public Class AddRecordsConfirm
    Inherits System.Windows.Forms.Form

    Private Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub AddRecordsConfirm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub UiLabelA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub UiLabelB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub UiLabelC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

End Class
