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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.UiLabel3 = New DataDynamics.SharpUI.Input.UiLabel
        Me.TitleBar1 = New Crownwood.DotNetMagic.Controls.TitleBar
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.UiButtonSave = New DataDynamics.SharpUI.Input.UiButton
        Me.UiButtonCancel = New DataDynamics.SharpUI.Input.UiButton
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.UiLabel1 = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabel2 = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserFieldA = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserFieldB = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserFieldC = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabel7 = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabel8 = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiTextBoxName = New DataDynamics.SharpUI.Input.UiTextBox
        Me.UiTextBoxYear = New DataDynamics.SharpUI.Input.UiTextBox
        Me.UiTextBoxComments = New DataDynamics.SharpUI.Input.UiTextBox
        Me.UiLabelFilenameValue = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiComboBoxUserValuesA = New DataDynamics.SharpUI.Input.UiComboBox
        Me.UiComboBoxUserValuesB = New DataDynamics.SharpUI.Input.UiComboBox
        Me.UiComboBoxUserValuesC = New DataDynamics.SharpUI.Input.UiComboBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LinkLabelReset = New System.Windows.Forms.LinkLabel
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.UiLabel3)
        Me.Panel1.Controls.Add(Me.TitleBar1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(400, 52)
        '
        'UiLabel3
        '
        Me.UiLabel3.Location = New System.Drawing.Point(8, 34)
        Me.UiLabel3.Name = "UiLabel3"
        Me.UiLabel3.Size = New System.Drawing.Size(380, 16)
        Me.UiLabel3.Text = "Change the record's values, then Save."
        '
        'TitleBar1
        '
        Me.TitleBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TitleBar1.Name = "TitleBar1"
        Me.TitleBar1.Size = New System.Drawing.Size(400, 30)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LinkLabelReset)
        Me.Panel2.Controls.Add(Me.UiButtonSave)
        Me.Panel2.Controls.Add(Me.UiButtonCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(400, 36)
        '
        'UiButtonSave
        '
        Me.UiButtonSave.Location = New System.Drawing.Point(232, 6)
        Me.UiButtonSave.Name = "UiButtonSave"
        Me.UiButtonSave.Size = New System.Drawing.Size(76, 24)
        Me.UiButtonSave.TabIndex = 8
        Me.UiButtonSave.Text = "&Save"
        '
        'UiButtonCancel
        '
        Me.UiButtonCancel.Location = New System.Drawing.Point(316, 6)
        Me.UiButtonCancel.Name = "UiButtonCancel"
        Me.UiButtonCancel.Size = New System.Drawing.Size(76, 24)
        Me.UiButtonCancel.TabIndex = 9
        Me.UiButtonCancel.Text = "&Cancel"
        '
        'LinkLabelReset
        '
        Me.LinkLabelReset.Location = New System.Drawing.Point(8, 10)
        Me.LinkLabelReset.Name = "LinkLabelReset"
        Me.LinkLabelReset.Size = New System.Drawing.Size(100, 16)
        Me.LinkLabelReset.Text = "Reset"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.UiLabel1)
        Me.Panel3.Controls.Add(Me.UiLabelFilenameValue)
        Me.Panel3.Controls.Add(Me.UiLabel2)
        Me.Panel3.Controls.Add(Me.UiTextBoxName)
        Me.Panel3.Controls.Add(Me.UiLabelUserFieldA)
        Me.Panel3.Controls.Add(Me.UiComboBoxUserValuesA)
        Me.Panel3.Controls.Add(Me.UiLabelUserFieldB)
        Me.Panel3.Controls.Add(Me.UiComboBoxUserValuesB)
        Me.Panel3.Controls.Add(Me.UiLabelUserFieldC)
        Me.Panel3.Controls.Add(Me.UiComboBoxUserValuesC)
        Me.Panel3.Controls.Add(Me.UiLabel7)
        Me.Panel3.Controls.Add(Me.UiTextBoxYear)
        Me.Panel3.Controls.Add(Me.UiLabel8)
        Me.Panel3.Controls.Add(Me.UiTextBoxComments)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Name = "Panel3"
        '
        'UiLabel1
        '
        Me.UiLabel1.Location = New System.Drawing.Point(8, 8)
        Me.UiLabel1.Name = "UiLabel1"
        Me.UiLabel1.Size = New System.Drawing.Size(100, 20)
        Me.UiLabel1.Text = "File:"
        '
        'UiLabelFilenameValue
        '
        Me.UiLabelFilenameValue.Location = New System.Drawing.Point(112, 8)
        Me.UiLabelFilenameValue.Name = "UiLabelFilenameValue"
        Me.UiLabelFilenameValue.Size = New System.Drawing.Size(280, 20)
        '
        'UiLabel2
        '
        Me.UiLabel2.Location = New System.Drawing.Point(8, 34)
        Me.UiLabel2.Name = "UiLabel2"
        Me.UiLabel2.Size = New System.Drawing.Size(100, 20)
        Me.UiLabel2.Text = "Name:"
        '
        'UiTextBoxName
        '
        Me.UiTextBoxName.Location = New System.Drawing.Point(112, 34)
        Me.UiTextBoxName.Name = "UiTextBoxName"
        Me.UiTextBoxName.Size = New System.Drawing.Size(280, 20)
        Me.UiTextBoxName.TabIndex = 1
        '
        'UiLabelUserFieldA
        '
        Me.UiLabelUserFieldA.Location = New System.Drawing.Point(8, 60)
        Me.UiLabelUserFieldA.Name = "UiLabelUserFieldA"
        Me.UiLabelUserFieldA.Size = New System.Drawing.Size(100, 20)
        '
        'UiComboBoxUserValuesA
        '
        Me.UiComboBoxUserValuesA.Location = New System.Drawing.Point(112, 60)
        Me.UiComboBoxUserValuesA.Name = "UiComboBoxUserValuesA"
        Me.UiComboBoxUserValuesA.Size = New System.Drawing.Size(280, 20)
        Me.UiComboBoxUserValuesA.TabIndex = 2
        '
        'UiLabelUserFieldB
        '
        Me.UiLabelUserFieldB.Location = New System.Drawing.Point(8, 86)
        Me.UiLabelUserFieldB.Name = "UiLabelUserFieldB"
        Me.UiLabelUserFieldB.Size = New System.Drawing.Size(100, 20)
        '
        'UiComboBoxUserValuesB
        '
        Me.UiComboBoxUserValuesB.Location = New System.Drawing.Point(112, 86)
        Me.UiComboBoxUserValuesB.Name = "UiComboBoxUserValuesB"
        Me.UiComboBoxUserValuesB.Size = New System.Drawing.Size(280, 20)
        Me.UiComboBoxUserValuesB.TabIndex = 3
        '
        'UiLabelUserFieldC
        '
        Me.UiLabelUserFieldC.Location = New System.Drawing.Point(8, 112)
        Me.UiLabelUserFieldC.Name = "UiLabelUserFieldC"
        Me.UiLabelUserFieldC.Size = New System.Drawing.Size(100, 20)
        '
        'UiComboBoxUserValuesC
        '
        Me.UiComboBoxUserValuesC.Location = New System.Drawing.Point(112, 112)
        Me.UiComboBoxUserValuesC.Name = "UiComboBoxUserValuesC"
        Me.UiComboBoxUserValuesC.Size = New System.Drawing.Size(280, 20)
        Me.UiComboBoxUserValuesC.TabIndex = 4
        '
        'UiLabel7
        '
        Me.UiLabel7.Location = New System.Drawing.Point(8, 138)
        Me.UiLabel7.Name = "UiLabel7"
        Me.UiLabel7.Size = New System.Drawing.Size(100, 20)
        Me.UiLabel7.Text = "Year:"
        '
        'UiTextBoxYear
        '
        Me.UiTextBoxYear.Location = New System.Drawing.Point(112, 138)
        Me.UiTextBoxYear.Name = "UiTextBoxYear"
        Me.UiTextBoxYear.Size = New System.Drawing.Size(80, 20)
        Me.UiTextBoxYear.TabIndex = 5
        '
        'UiLabel8
        '
        Me.UiLabel8.Location = New System.Drawing.Point(8, 164)
        Me.UiLabel8.Name = "UiLabel8"
        Me.UiLabel8.Size = New System.Drawing.Size(100, 20)
        Me.UiLabel8.Text = "Comments:"
        '
        'UiTextBoxComments
        '
        Me.UiTextBoxComments.Location = New System.Drawing.Point(112, 164)
        Me.UiTextBoxComments.Name = "UiTextBoxComments"
        Me.UiTextBoxComments.Size = New System.Drawing.Size(280, 20)
        Me.UiTextBoxComments.TabIndex = 6
        '
        'EditRecord
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 284)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "EditRecord"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Record"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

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
