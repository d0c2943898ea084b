#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports Crownwood.DotNetMagic.Common
Imports Crownwood.DotNetMagic.Controls
Imports DataDynamics.SharpUI.Input

#End Region

Partial Class SetReportTitle
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents UiButtonOK As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonCancel As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiTextBoxReportTitle As DataDynamics.SharpUI.Input.UiTextBox
    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LabelMockupTitle As System.Windows.Forms.Label
    Friend WithEvents LabelInstructions As System.Windows.Forms.Label
    Friend WithEvents UiLabel1 As DataDynamics.SharpUI.Input.UiLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'SetReportTitle
        '
        Me.AcceptButton = Me.UiButtonOK
        Me.CancelButton = Me.UiButtonCancel
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

    End Sub

End Class
