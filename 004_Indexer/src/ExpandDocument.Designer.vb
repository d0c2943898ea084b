<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExpandDocument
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
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.FileSizeLabel = New System.Windows.Forms.Label
        Me.FileSavedLabel = New System.Windows.Forms.Label
        Me.UiButtonCancel = New DataDynamics.SharpUI.Input.UiButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TextControl1 = New TXTextControl.TextControl
        Me.PageLabel = New System.Windows.Forms.Label
        Me.UiSlider1 = New DataDynamics.SharpUI.Input.UiSlider
        Me.UiZoomLabel = New DataDynamics.SharpUI.Input.UiLabel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.UiTextBoxSearch = New DataDynamics.SharpUI.Input.UiTextBox
        Me.UiButtonSearch = New DataDynamics.SharpUI.Input.UiButton
        Me.UiCheckBoxCaseSensitive = New DataDynamics.SharpUI.Input.UiCheckBox
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.FileSizeLabel)
        Me.Panel2.Controls.Add(Me.FileSavedLabel)
        Me.Panel2.Controls.Add(Me.UiButtonCancel)
        Me.Panel2.Controls.Add(Me.Panel1)
        Me.Panel2.Controls.Add(Me.UiSlider1)
        Me.Panel2.Controls.Add(Me.UiZoomLabel)
        Me.Panel2.Controls.Add(Me.UiTextBoxSearch)
        Me.Panel2.Controls.Add(Me.UiButtonSearch)
        Me.Panel2.Controls.Add(Me.UiCheckBoxCaseSensitive)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(584, 378)
        Me.Panel2.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(12, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Document File Name:"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(12, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 15)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Document Size:"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(12, 43)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(113, 15)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Document Date Saved:"
        '
        'FileSizeLabel
        '
        Me.FileSizeLabel.BackColor = System.Drawing.Color.Transparent
        Me.FileSizeLabel.ForeColor = System.Drawing.Color.White
        Me.FileSizeLabel.Location = New System.Drawing.Point(127, 23)
        Me.FileSizeLabel.Name = "FileSizeLabel"
        Me.FileSizeLabel.Size = New System.Drawing.Size(289, 15)
        Me.FileSizeLabel.TabIndex = 3
        '
        'FileSavedLabel
        '
        Me.FileSavedLabel.BackColor = System.Drawing.Color.Transparent
        Me.FileSavedLabel.ForeColor = System.Drawing.Color.White
        Me.FileSavedLabel.Location = New System.Drawing.Point(129, 43)
        Me.FileSavedLabel.Name = "FileSavedLabel"
        Me.FileSavedLabel.Size = New System.Drawing.Size(287, 15)
        Me.FileSavedLabel.TabIndex = 1
        '
        'UiButtonCancel
        '
        Me.UiButtonCancel.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.UiButtonCancel.Glow = False
        Me.UiButtonCancel.Location = New System.Drawing.Point(494, 17)
        Me.UiButtonCancel.Name = "UiButtonCancel"
        Me.UiButtonCancel.Size = New System.Drawing.Size(76, 22)
        Me.UiButtonCancel.TabIndex = 9
        Me.UiButtonCancel.Text = "Cancel"
        Me.UiButtonCancel.Tooltip = ""
        Me.UiButtonCancel.Transparent = True
        Me.UiButtonCancel.UseVisualStyleBackColor = True
        Me.UiButtonCancel.Visible = True
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.TextControl1)
        Me.Panel1.Controls.Add(Me.PageLabel)
        Me.Panel1.Location = New System.Drawing.Point(12, 68)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(560, 304)
        Me.Panel1.TabIndex = 8
        '
        'TextControl1
        '
        Me.TextControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextControl1.EditMode = False
        Me.TextControl1.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.TextControl1.Location = New System.Drawing.Point(0, 0)
        Me.TextControl1.Name = "TextControl1"
        Me.TextControl1.Size = New System.Drawing.Size(558, 302)
        Me.TextControl1.TabIndex = 1
        Me.TextControl1.Visible = False
        '
        'PageLabel
        '
        Me.PageLabel.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.PageLabel.Location = New System.Drawing.Point(386, 185)
        Me.PageLabel.Name = "PageLabel"
        Me.PageLabel.Size = New System.Drawing.Size(58, 23)
        Me.PageLabel.TabIndex = 3
        '
        'UiSlider1
        '
        Me.UiSlider1.BeginColor = System.Drawing.SystemColors.Control
        Me.UiSlider1.BoxColor = System.Drawing.SystemColors.Control
        Me.UiSlider1.EndColor = System.Drawing.Color.DarkGray
        Me.UiSlider1.Location = New System.Drawing.Point(420, 373)
        Me.UiSlider1.Maximum = 30
        Me.UiSlider1.Name = "UiSlider1"
        Me.UiSlider1.Size = New System.Drawing.Size(127, 20)
        Me.UiSlider1.TabIndex = 6
        Me.UiSlider1.ToolTip = Me.ToolTip1
        Me.UiSlider1.Value = 0
        Me.UiSlider1.Visible = False
        '
        'UiZoomLabel
        '
        Me.UiZoomLabel.ForeColor = System.Drawing.Color.White
        Me.UiZoomLabel.Location = New System.Drawing.Point(338, 374)
        Me.UiZoomLabel.Name = "UiZoomLabel"
        Me.UiZoomLabel.Size = New System.Drawing.Size(93, 23)
        Me.UiZoomLabel.TabIndex = 7
        Me.UiZoomLabel.Text = "UiLabel1"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'UiTextBoxSearch
        '
        Me.UiTextBoxSearch.AcceptsTab = True
        Me.UiTextBoxSearch.Location = New System.Drawing.Point(142, 374)
        Me.UiTextBoxSearch.Name = "UiTextBoxSearch"
        Me.UiTextBoxSearch.Size = New System.Drawing.Size(133, 20)
        Me.UiTextBoxSearch.TabIndex = 10
        '
        'UiButtonSearch
        '
        Me.UiButtonSearch.Glow = False
        Me.UiButtonSearch.Location = New System.Drawing.Point(61, 373)
        Me.UiButtonSearch.Name = "UiButtonSearch"
        Me.UiButtonSearch.Size = New System.Drawing.Size(75, 25)
        Me.UiButtonSearch.TabIndex = 11
        Me.UiButtonSearch.Text = "Search"
        Me.UiButtonSearch.Tooltip = ""
        Me.UiButtonSearch.Transparent = True
        Me.UiButtonSearch.UseVisualStyleBackColor = True
        '
        'UiCheckBoxCaseSensitive
        '
        Me.UiCheckBoxCaseSensitive.ForeColor = System.Drawing.Color.White
        Me.UiCheckBoxCaseSensitive.Location = New System.Drawing.Point(2, 381)
        Me.UiCheckBoxCaseSensitive.Name = "UiCheckBoxCaseSensitive"
        Me.UiCheckBoxCaseSensitive.Size = New System.Drawing.Size(109, 22)
        Me.UiCheckBoxCaseSensitive.Style = DataDynamics.SharpUI.Input.UiCheckBox.EnumStyle.Slider
        Me.UiCheckBoxCaseSensitive.TabIndex = 12
        Me.UiCheckBoxCaseSensitive.Text = "Case Sensitive"
        '
        'ExpandDocument
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 406)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "ExpandDocument"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Document View"
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents FileSizeLabel As System.Windows.Forms.Label
    Friend WithEvents FileSavedLabel As System.Windows.Forms.Label
    Friend WithEvents UiButtonCancel As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TextControl1 As TXTextControl.TextControl
    Friend WithEvents PageLabel As System.Windows.Forms.Label
    Friend WithEvents UiSlider1 As DataDynamics.SharpUI.Input.UiSlider
    Friend WithEvents UiZoomLabel As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents UiTextBoxSearch As DataDynamics.SharpUI.Input.UiTextBox
    Friend WithEvents UiButtonSearch As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiCheckBoxCaseSensitive As DataDynamics.SharpUI.Input.UiCheckBox
End Class
