<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfirmFileReplace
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfirmFileReplace))
        Me.UiButtonNo = New DataDynamics.SharpUI.Input.UiButton
        Me.UiButtonYes = New DataDynamics.SharpUI.Input.UiButton
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.UiLabelASize = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelADateAndTime = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelBDateAndTime = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelBSize = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelToBeReplacedFile = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelReplacerFile = New DataDynamics.SharpUI.Input.UiLabel
        Me.PictureBoxA = New System.Windows.Forms.PictureBox
        Me.PictureBoxB = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'UiButtonNo
        '
        Me.UiButtonNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.UiButtonNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonNo.ForeColor = System.Drawing.Color.Black
        Me.UiButtonNo.Image = Nothing
        Me.UiButtonNo.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonNo.Location = New System.Drawing.Point(264, 240)
        Me.UiButtonNo.Name = "UiButtonNo"
        Me.UiButtonNo.Size = New System.Drawing.Size(72, 24)
        Me.UiButtonNo.TabIndex = 11
        Me.UiButtonNo.Text = "&No"
        '
        'UiButtonYes
        '
        Me.UiButtonYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.UiButtonYes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonYes.ForeColor = System.Drawing.Color.Black
        Me.UiButtonYes.Image = Nothing
        Me.UiButtonYes.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonYes.Location = New System.Drawing.Point(184, 240)
        Me.UiButtonYes.Name = "UiButtonYes"
        Me.UiButtonYes.Size = New System.Drawing.Size(72, 24)
        Me.UiButtonYes.TabIndex = 10
        Me.UiButtonYes.Text = "&Yes"
        '
        'PictureBox2
        '
        Me.PictureBox2.ErrorImage = Nothing
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.InitialImage = Nothing
        Me.PictureBox2.Location = New System.Drawing.Point(8, 8)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox2.TabIndex = 12
        Me.PictureBox2.TabStop = False
        '
        'UiLabelASize
        '
        Me.UiLabelASize.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelASize.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelASize.Location = New System.Drawing.Point(24, 80)
        Me.UiLabelASize.Name = "UiLabelASize"
        Me.UiLabelASize.Size = New System.Drawing.Size(456, 16)
        Me.UiLabelASize.TabIndex = 17
        '
        'UiLabelADateAndTime
        '
        Me.UiLabelADateAndTime.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelADateAndTime.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelADateAndTime.Location = New System.Drawing.Point(24, 96)
        Me.UiLabelADateAndTime.Name = "UiLabelADateAndTime"
        Me.UiLabelADateAndTime.Size = New System.Drawing.Size(456, 16)
        Me.UiLabelADateAndTime.TabIndex = 18
        '
        'UiLabelBDateAndTime
        '
        Me.UiLabelBDateAndTime.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelBDateAndTime.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelBDateAndTime.Location = New System.Drawing.Point(24, 176)
        Me.UiLabelBDateAndTime.Name = "UiLabelBDateAndTime"
        Me.UiLabelBDateAndTime.Size = New System.Drawing.Size(456, 16)
        Me.UiLabelBDateAndTime.TabIndex = 20
        '
        'UiLabelBSize
        '
        Me.UiLabelBSize.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelBSize.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.UiLabelBSize.Location = New System.Drawing.Point(24, 160)
        Me.UiLabelBSize.Name = "UiLabelBSize"
        Me.UiLabelBSize.Size = New System.Drawing.Size(456, 16)
        Me.UiLabelBSize.TabIndex = 19
        '
        'UiLabelToBeReplacedFile
        '
        Me.UiLabelToBeReplacedFile.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelToBeReplacedFile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiLabelToBeReplacedFile.Location = New System.Drawing.Point(16, 144)
        Me.UiLabelToBeReplacedFile.Name = "UiLabelToBeReplacedFile"
        Me.UiLabelToBeReplacedFile.Size = New System.Drawing.Size(248, 16)
        Me.UiLabelToBeReplacedFile.TabIndex = 22
        '
        'UiLabelReplacerFile
        '
        Me.UiLabelReplacerFile.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelReplacerFile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiLabelReplacerFile.Location = New System.Drawing.Point(16, 64)
        Me.UiLabelReplacerFile.Name = "UiLabelReplacerFile"
        Me.UiLabelReplacerFile.Size = New System.Drawing.Size(248, 16)
        Me.UiLabelReplacerFile.TabIndex = 21
        '
        'PictureBoxA
        '
        Me.PictureBoxA.ErrorImage = Nothing
        Me.PictureBoxA.Image = CType(resources.GetObject("PictureBoxA.Image"), System.Drawing.Image)
        Me.PictureBoxA.InitialImage = Nothing
        Me.PictureBoxA.Location = New System.Drawing.Point(8, 56)
        Me.PictureBoxA.Name = "PictureBoxA"
        Me.PictureBoxA.Size = New System.Drawing.Size(8, 8)
        Me.PictureBoxA.TabIndex = 23
        Me.PictureBoxA.TabStop = False
        '
        'PictureBoxB
        '
        Me.PictureBoxB.ErrorImage = Nothing
        Me.PictureBoxB.Image = CType(resources.GetObject("PictureBoxB.Image"), System.Drawing.Image)
        Me.PictureBoxB.InitialImage = Nothing
        Me.PictureBoxB.Location = New System.Drawing.Point(8, 140)
        Me.PictureBoxB.Name = "PictureBoxB"
        Me.PictureBoxB.Size = New System.Drawing.Size(8, 8)
        Me.PictureBoxB.TabIndex = 24
        Me.PictureBoxB.TabStop = False
        '
        'ConfirmFileReplace
        '
        Me.AcceptButton = Me.UiButtonYes
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(496, 278)
        Me.Controls.Add(Me.PictureBoxB)
        Me.Controls.Add(Me.PictureBoxA)
        Me.Controls.Add(Me.UiLabelToBeReplacedFile)
        Me.Controls.Add(Me.UiLabelReplacerFile)
        Me.Controls.Add(Me.UiLabelBDateAndTime)
        Me.Controls.Add(Me.UiLabelBSize)
        Me.Controls.Add(Me.UiLabelADateAndTime)
        Me.Controls.Add(Me.UiLabelASize)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.UiButtonNo)
        Me.Controls.Add(Me.UiButtonYes)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(240, 192)
        Me.Name = "ConfirmFileReplace"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ConfirmFileReplace"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UiButtonNo As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonYes As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents UiLabelASize As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelADateAndTime As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelBDateAndTime As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelBSize As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelToBeReplacedFile As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelReplacerFile As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents PictureBoxA As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxB As System.Windows.Forms.PictureBox
End Class
