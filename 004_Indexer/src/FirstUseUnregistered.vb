' Handles the buttons of the first-use dialog shown to unregistered copies.
Imports System.Reflection.Assembly
Imports Infralution.Licensing
Imports DataDynamics.SharpUI

Public Class FirstUseUnregistered

    Private Sub UiButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiButtonClose.Click
        ' Leaves full-screen mode on the MDI parent, syncs its toolbar button, and re-enables the
        ' font controls and formatting toolbar before CloseFirstUse runs and the dialog hides.
        CurrentMDI.ToolStripCheckBoxFullScreen.Checked = False
        CurrentMDI.UiToolBarMDINav.CheckButtonStatus(CurrentMDI.ToolStripCheckBoxFullScreen, False)
        CurrentMDI.FullScreen = False
        CurrentMDI.ToolStripComboBoxFont.Enabled = True
        CurrentMDI.ToolStripComboBoxFontSize.Enabled = True
        UiWindowManager.MDIContainer.UiToolBarFormatting.Enable()

        CloseFirstUse()

        Me.Hide()
    End Sub

    Private Sub UiLabelGuidedTour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiLabelGuidedTour.Click
        ' The guided-tour link shows only a notice.
        MessageBox.Show("Coming Soon...", "Indexer User Guide", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
