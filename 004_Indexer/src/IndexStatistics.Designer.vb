Partial Class IndexStatistics
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents UiButtonOK As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents HostedMainPanel As System.Windows.Forms.Panel
    Friend WithEvents UiLabel11 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel10 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel9 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel8 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel5 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel6 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel4 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel2 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel7 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabel1 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents LabelIndexFileSize As System.Windows.Forms.Label
    Friend WithEvents LabelDateLastModified As System.Windows.Forms.Label
    Friend WithEvents LabelFavouritesNo As System.Windows.Forms.Label
    Friend WithEvents LabelAudioVideoCount As System.Windows.Forms.Label
    Friend WithEvents LabelImageCount As System.Windows.Forms.Label
    Friend WithEvents LabelDocumentCount As System.Windows.Forms.Label
    Friend WithEvents LabelIndexType As System.Windows.Forms.Label
    Friend WithEvents LabelIndexDescription As System.Windows.Forms.Label
    Friend WithEvents LabelMediaFileReferenceNo As System.Windows.Forms.Label
    Friend WithEvents LabelTotalFileSize As System.Windows.Forms.Label
    Friend WithEvents UiLabelFileName As DataDynamics.SharpUI.Input.UiLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

End Class
