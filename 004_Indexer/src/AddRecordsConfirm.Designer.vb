<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddRecordsConfirm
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddRecordsConfirm))
        Me.TitleBar1 = New Crownwood.DotNetMagic.Controls.TitleBar
        Me.UiButtonYes = New DataDynamics.SharpUI.Input.UiButton
        Me.UiButtonNo = New DataDynamics.SharpUI.Input.UiButton
        Me.UiLabelNameOfFiles = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserA = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserB = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserC = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelYear = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelComments = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelYearValue = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserCValue = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserBValue = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelUserAValue = New DataDynamics.SharpUI.Input.UiLabel
        Me.TextBoxComments = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.UiLabelQuestion = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelValues = New DataDynamics.SharpUI.Input.UiLabel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TitleBar1
        '
        Me.TitleBar1.AllowClose = False
        Me.TitleBar1.AllowContextClose = False
        Me.TitleBar1.AllowContextMenu = False
        Me.TitleBar1.AllowFloating = False
        Me.TitleBar1.AllowPin = False
        Me.TitleBar1.BackColor = System.Drawing.Color.Gray
        Me.TitleBar1.DoubleClickAction = Crownwood.DotNetMagic.Enums.DoubleClickAction.None
        Me.TitleBar1.ForeColor = System.Drawing.Color.Black
        Me.TitleBar1.Location = New System.Drawing.Point(-1, -1)
        Me.TitleBar1.Name = "TitleBar1"
        Me.TitleBar1.ShowClose = False
        Me.TitleBar1.ShowMaximize = False
        Me.TitleBar1.ShowMinimize = False
        Me.TitleBar1.ShowPin = False
        Me.TitleBar1.Size = New System.Drawing.Size(429, 32)
        Me.TitleBar1.TabIndex = 0
        Me.TitleBar1.Text = "Add records To IM&S"
        '
        'UiButtonYes
        '
        Me.UiButtonYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.UiButtonYes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonYes.ForeColor = System.Drawing.Color.Black
        Me.UiButtonYes.Image = Nothing
        Me.UiButtonYes.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonYes.Location = New System.Drawing.Point(184, 440)
        Me.UiButtonYes.Name = "UiButtonYes"
        Me.UiButtonYes.Size = New System.Drawing.Size(72, 24)
        Me.UiButtonYes.TabIndex = 7
        Me.UiButtonYes.Text = "&Yes"
        '
        'UiButtonNo
        '
        Me.UiButtonNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.UiButtonNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonNo.ForeColor = System.Drawing.Color.Black
        Me.UiButtonNo.Image = Nothing
        Me.UiButtonNo.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonNo.Location = New System.Drawing.Point(264, 440)
        Me.UiButtonNo.Name = "UiButtonNo"
        Me.UiButtonNo.Size = New System.Drawing.Size(72, 24)
        Me.UiButtonNo.TabIndex = 8
        Me.UiButtonNo.Text = "&No"
        '
        'UiLabelNameOfFiles
        '
        Me.UiLabelNameOfFiles.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelNameOfFiles.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelNameOfFiles.Location = New System.Drawing.Point(36, 278)
        Me.UiLabelNameOfFiles.Name = "UiLabelNameOfFiles"
        Me.UiLabelNameOfFiles.Size = New System.Drawing.Size(320, 48)
        Me.UiLabelNameOfFiles.TabIndex = 13
        '
        'UiLabelUserA
        '
        Me.UiLabelUserA.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelUserA.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelUserA.Location = New System.Drawing.Point(36, 110)
        Me.UiLabelUserA.Name = "UiLabelUserA"
        Me.UiLabelUserA.Size = New System.Drawing.Size(320, 16)
        Me.UiLabelUserA.TabIndex = 14
        '
        'UiLabelUserB
        '
        Me.UiLabelUserB.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelUserB.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelUserB.Location = New System.Drawing.Point(36, 126)
        Me.UiLabelUserB.Name = "UiLabelUserB"
        Me.UiLabelUserB.Size = New System.Drawing.Size(320, 16)
        Me.UiLabelUserB.TabIndex = 15
        '
        'UiLabelUserC
        '
        Me.UiLabelUserC.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelUserC.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelUserC.Location = New System.Drawing.Point(36, 142)
        Me.UiLabelUserC.Name = "UiLabelUserC"
        Me.UiLabelUserC.Size = New System.Drawing.Size(320, 16)
        Me.UiLabelUserC.TabIndex = 16
        '
        'UiLabelYear
        '
        Me.UiLabelYear.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelYear.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelYear.Location = New System.Drawing.Point(36, 158)
        Me.UiLabelYear.Name = "UiLabelYear"
        Me.UiLabelYear.Size = New System.Drawing.Size(320, 16)
        Me.UiLabelYear.TabIndex = 17
        '
        'UiLabelComments
        '
        Me.UiLabelComments.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelComments.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelComments.Location = New System.Drawing.Point(36, 174)
        Me.UiLabelComments.Name = "UiLabelComments"
        Me.UiLabelComments.Size = New System.Drawing.Size(320, 16)
        Me.UiLabelComments.TabIndex = 18
        '
        'UiLabelYearValue
        '
        Me.UiLabelYearValue.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelYearValue.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelYearValue.Location = New System.Drawing.Point(114, 158)
        Me.UiLabelYearValue.Name = "UiLabelYearValue"
        Me.UiLabelYearValue.Size = New System.Drawing.Size(240, 16)
        Me.UiLabelYearValue.TabIndex = 21
        '
        'UiLabelUserCValue
        '
        Me.UiLabelUserCValue.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelUserCValue.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelUserCValue.Location = New System.Drawing.Point(114, 142)
        Me.UiLabelUserCValue.Name = "UiLabelUserCValue"
        Me.UiLabelUserCValue.Size = New System.Drawing.Size(240, 16)
        Me.UiLabelUserCValue.TabIndex = 20
        '
        'UiLabelUserBValue
        '
        Me.UiLabelUserBValue.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelUserBValue.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelUserBValue.Location = New System.Drawing.Point(114, 126)
        Me.UiLabelUserBValue.Name = "UiLabelUserBValue"
        Me.UiLabelUserBValue.Size = New System.Drawing.Size(240, 16)
        Me.UiLabelUserBValue.TabIndex = 19
        '
        'UiLabelUserAValue
        '
        Me.UiLabelUserAValue.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelUserAValue.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelUserAValue.Location = New System.Drawing.Point(114, 110)
        Me.UiLabelUserAValue.Name = "UiLabelUserAValue"
        Me.UiLabelUserAValue.Size = New System.Drawing.Size(240, 16)
        Me.UiLabelUserAValue.TabIndex = 22
        '
        'TextBoxComments
        '
        Me.TextBoxComments.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.TextBoxComments.Location = New System.Drawing.Point(36, 190)
        Me.TextBoxComments.Multiline = True
        Me.TextBoxComments.Name = "TextBoxComments"
        Me.TextBoxComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxComments.Size = New System.Drawing.Size(320, 64)
        Me.TextBoxComments.TabIndex = 23
        Me.TextBoxComments.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.UiLabelQuestion)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.GroupBox1.Location = New System.Drawing.Point(36, 392)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(320, 48)
        Me.GroupBox1.TabIndex = 24
        Me.GroupBox1.TabStop = False
        '
        'UiLabelQuestion
        '
        Me.UiLabelQuestion.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelQuestion.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelQuestion.Location = New System.Drawing.Point(80, 18)
        Me.UiLabelQuestion.Name = "UiLabelQuestion"
        Me.UiLabelQuestion.Size = New System.Drawing.Size(8, 16)
        Me.UiLabelQuestion.TabIndex = 17
        '
        'UiLabelValues
        '
        Me.UiLabelValues.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelValues.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelValues.Location = New System.Drawing.Point(204, 62)
        Me.UiLabelValues.Name = "UiLabelValues"
        Me.UiLabelValues.Size = New System.Drawing.Size(152, 16)
        Me.UiLabelValues.TabIndex = 25
        '
        'PictureBox1
        '
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(20, 44)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox1.TabIndex = 26
        Me.PictureBox1.TabStop = False
        '
        'AddRecordsConfirm
        '
        Me.AcceptButton = Me.UiButtonYes
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(426, 478)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.UiLabelValues)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TextBoxComments)
        Me.Controls.Add(Me.UiLabelUserAValue)
        Me.Controls.Add(Me.UiLabelYearValue)
        Me.Controls.Add(Me.UiLabelUserCValue)
        Me.Controls.Add(Me.UiLabelUserBValue)
        Me.Controls.Add(Me.UiLabelComments)
        Me.Controls.Add(Me.UiLabelYear)
        Me.Controls.Add(Me.UiLabelUserC)
        Me.Controls.Add(Me.UiLabelUserB)
        Me.Controls.Add(Me.UiLabelUserA)
        Me.Controls.Add(Me.UiLabelNameOfFiles)
        Me.Controls.Add(Me.UiButtonNo)
        Me.Controls.Add(Me.UiButtonYes)
        Me.Controls.Add(Me.TitleBar1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(135, 136)
        Me.Name = "AddRecordsConfirm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Batch OBROTRO Service"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
    Friend WithEvents UiButtonYes As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonNo As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiLabelNameOfFiles As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserA As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserB As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserC As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelYear As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelComments As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelYearValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserCValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserBValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelUserAValue As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents TextBoxComments As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents UiLabelQuestion As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelValues As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
