<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExpandImage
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
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.FileSizeLabel = New System.Windows.Forms.Label
        Me.FileSavedLabel = New System.Windows.Forms.Label
        Me.SizeLabel = New System.Windows.Forms.Label
        Me.UiButtonCancel = New DataDynamics.SharpUI.Input.UiButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.UiCheckBoxActualSize = New DataDynamics.SharpUI.Input.UiCheckBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(950, 750)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(12, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "File Name:"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(12, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(128, 15)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Size:"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(12, 43)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(128, 15)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Date Saved:"
        '
        'FileSizeLabel
        '
        Me.FileSizeLabel.BackColor = System.Drawing.Color.Transparent
        Me.FileSizeLabel.ForeColor = System.Drawing.Color.White
        Me.FileSizeLabel.Location = New System.Drawing.Point(156, 5)
        Me.FileSizeLabel.Name = "FileSizeLabel"
        Me.FileSizeLabel.Size = New System.Drawing.Size(496, 15)
        Me.FileSizeLabel.TabIndex = 3
        '
        'FileSavedLabel
        '
        Me.FileSavedLabel.BackColor = System.Drawing.Color.Transparent
        Me.FileSavedLabel.ForeColor = System.Drawing.Color.White
        Me.FileSavedLabel.Location = New System.Drawing.Point(156, 23)
        Me.FileSavedLabel.Name = "FileSavedLabel"
        Me.FileSavedLabel.Size = New System.Drawing.Size(496, 15)
        Me.FileSavedLabel.TabIndex = 1
        '
        'SizeLabel
        '
        Me.SizeLabel.BackColor = System.Drawing.Color.Transparent
        Me.SizeLabel.ForeColor = System.Drawing.Color.White
        Me.SizeLabel.Location = New System.Drawing.Point(156, 43)
        Me.SizeLabel.Name = "SizeLabel"
        Me.SizeLabel.Size = New System.Drawing.Size(314, 15)
        Me.SizeLabel.TabIndex = 10
        '
        'UiButtonCancel
        '
        Me.UiButtonCancel.Location = New System.Drawing.Point(560, 18)
        Me.UiButtonCancel.Name = "UiButtonCancel"
        Me.UiButtonCancel.Size = New System.Drawing.Size(76, 22)
        Me.UiButtonCancel.TabIndex = 9
        Me.UiButtonCancel.Text = "Cancel"
        Me.UiButtonCancel.Transparent = True
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(12, 68)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(560, 304)
        Me.Panel1.TabIndex = 8
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.UiCheckBoxActualSize)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.FileSizeLabel)
        Me.Panel2.Controls.Add(Me.FileSavedLabel)
        Me.Panel2.Controls.Add(Me.SizeLabel)
        Me.Panel2.Controls.Add(Me.UiButtonCancel)
        Me.Panel2.Controls.Add(Me.Panel1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(584, 378)
        Me.Panel2.TabIndex = 0
        '
        'UiCheckBoxActualSize
        '
        Me.UiCheckBoxActualSize.Location = New System.Drawing.Point(594, 8)
        Me.UiCheckBoxActualSize.Name = "UiCheckBoxActualSize"
        Me.UiCheckBoxActualSize.Size = New System.Drawing.Size(103, 25)
        Me.UiCheckBoxActualSize.TabIndex = 12
        Me.UiCheckBoxActualSize.Text = "Actual Size"
        '
        'ExpandImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 378)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "ExpandImage"
        Me.Text = "ExpandImage"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents FileSizeLabel As System.Windows.Forms.Label
    Friend WithEvents FileSavedLabel As System.Windows.Forms.Label
    Friend WithEvents SizeLabel As System.Windows.Forms.Label
    Friend WithEvents UiButtonCancel As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents UiCheckBoxActualSize As DataDynamics.SharpUI.Input.UiCheckBox
End Class
