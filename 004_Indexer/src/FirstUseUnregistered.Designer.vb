<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FirstUseUnregistered
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Me.components IsNot Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.UiButtonClose = New DataDynamics.SharpUI.Input.UiButton
        Me.UiLabelCurrentStatus = New DataDynamics.SharpUI.Input.UiLabel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.UiLabelWelcome = New DataDynamics.SharpUI.Input.UiLabel
        Me.TitleBar1 = New Crownwood.DotNetMagic.Controls.TitleBar
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.UiLabelGuidedTour = New DataDynamics.SharpUI.Input.UiLabel
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UiButtonClose
        '
        Me.UiButtonClose.Name = "UiButtonClose"
        '
        'UiLabelCurrentStatus
        '
        Me.UiLabelCurrentStatus.Name = "UiLabelCurrentStatus"
        '
        'PictureBox1
        '
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'UiLabelWelcome
        '
        Me.UiLabelWelcome.Name = "UiLabelWelcome"
        '
        'TitleBar1
        '
        Me.TitleBar1.Name = "TitleBar1"
        '
        'PictureBox3
        '
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.TabStop = False
        '
        'UiLabelGuidedTour
        '
        Me.UiLabelGuidedTour.Name = "UiLabelGuidedTour"
        '
        'FirstUseUnregistered
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.UiButtonClose)
        Me.Controls.Add(Me.UiLabelCurrentStatus)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.UiLabelWelcome)
        Me.Controls.Add(Me.TitleBar1)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.UiLabelGuidedTour)
        Me.Name = "FirstUseUnregistered"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UiButtonClose As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiLabelCurrentStatus As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents UiLabelWelcome As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents UiLabelGuidedTour As DataDynamics.SharpUI.Input.UiLabel
End Class
