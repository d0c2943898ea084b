<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditMultipleRecordsConfirm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
    Friend WithEvents UiButtonYes As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonNo As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiLabelUserA As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserB As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserC As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelYear As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelYearValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserCValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserBValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserAValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents UiLabelQuestion As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelValues As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
