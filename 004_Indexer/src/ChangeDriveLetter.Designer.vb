<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChangeDriveLetter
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
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.UiButtonReplace = New DataDynamics.SharpUI.Input.UiButton
        Me.UiButtonCancel = New DataDynamics.SharpUI.Input.UiButton
        Me.UiComboBoxFromDrive = New DataDynamics.SharpUI.Input.UiComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.UiComboBoxToDrive = New DataDynamics.SharpUI.Input.UiComboBox
        Me.TitleBar1 = New Crownwood.DotNetMagic.Controls.TitleBar
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(8, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(216, 32)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Identify please the particular drives that you want to change and confirm."
        '
        'UiButtonReplace
        '
        Me.UiButtonReplace.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonReplace.ForeColor = System.Drawing.Color.Black
        Me.UiButtonReplace.Image = Nothing
        Me.UiButtonReplace.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonReplace.Location = New System.Drawing.Point(224, 128)
        Me.UiButtonReplace.Name = "UiButtonReplace"
        Me.UiButtonReplace.Size = New System.Drawing.Size(72, 24)
        Me.UiButtonReplace.TabIndex = 3
        Me.UiButtonReplace.Text = "&Replace"
        '
        'UiButtonCancel
        '
        Me.UiButtonCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonCancel.ForeColor = System.Drawing.Color.Black
        Me.UiButtonCancel.Image = Nothing
        Me.UiButtonCancel.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonCancel.Location = New System.Drawing.Point(12, 128)
        Me.UiButtonCancel.Name = "UiButtonCancel"
        Me.UiButtonCancel.Size = New System.Drawing.Size(72, 24)
        Me.UiButtonCancel.TabIndex = 4
        Me.UiButtonCancel.Text = "&Cancel"
        '
        'UiComboBoxFromDrive
        '
        Me.UiComboBoxFromDrive.Location = New System.Drawing.Point(80, 87)
        Me.UiComboBoxFromDrive.Name = "UiComboBoxFromDrive"
        Me.UiComboBoxFromDrive.Size = New System.Drawing.Size(72, 21)
        Me.UiComboBoxFromDrive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.UiComboBoxFromDrive.TabIndex = 12
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(26, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 15)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "From drive:"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(161, 90)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 15)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "To drive:"
        '
        'UiComboBoxToDrive
        '
        Me.UiComboBoxToDrive.Location = New System.Drawing.Point(211, 87)
        Me.UiComboBoxToDrive.Name = "UiComboBoxToDrive"
        Me.UiComboBoxToDrive.Size = New System.Drawing.Size(72, 21)
        Me.UiComboBoxToDrive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.UiComboBoxToDrive.TabIndex = 15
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
        Me.TitleBar1.Location = New System.Drawing.Point(-1, 0)
        Me.TitleBar1.Name = "TitleBar1"
        Me.TitleBar1.ShowClose = False
        Me.TitleBar1.ShowMaximize = False
        Me.TitleBar1.ShowMinimize = False
        Me.TitleBar1.ShowPin = False
        Me.TitleBar1.Size = New System.Drawing.Size(311, 32)
        Me.TitleBar1.TabIndex = 16
        Me.TitleBar1.Text = "Change Drive Letter"
        '
        'ChangeDriveLetter
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(308, 160)
        Me.Controls.Add(Me.TitleBar1)
        Me.Controls.Add(Me.UiComboBoxToDrive)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.UiComboBoxFromDrive)
        Me.Controls.Add(Me.UiButtonCancel)
        Me.Controls.Add(Me.UiButtonReplace)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ChangeDriveLetter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Change Drive Letter"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents UiButtonReplace As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonCancel As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiComboBoxFromDrive As DataDynamics.SharpUI.Input.UiComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents UiComboBoxToDrive As DataDynamics.SharpUI.Input.UiComboBox
    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
End Class
