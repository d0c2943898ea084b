<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditRecord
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

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents UiLabel3 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents UiButtonSave As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonCancel As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents UiLabel1 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel2 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserFieldA As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserFieldB As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserFieldC As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel7 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel8 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiTextBoxName As DataDynamics.SharpUI.Input.UiTextBox
    Friend WithEvents UiTextBoxYear As DataDynamics.SharpUI.Input.UiTextBox
    Friend WithEvents UiTextBoxComments As DataDynamics.SharpUI.Input.UiTextBox
    Friend WithEvents UiLabelFilenameValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiComboBoxUserValuesA As DataDynamics.SharpUI.Input.UiComboBox
    Friend WithEvents UiComboBoxUserValuesB As DataDynamics.SharpUI.Input.UiComboBox
    Friend WithEvents UiComboBoxUserValuesC As DataDynamics.SharpUI.Input.UiComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LinkLabelReset As System.Windows.Forms.LinkLabel
End Class
