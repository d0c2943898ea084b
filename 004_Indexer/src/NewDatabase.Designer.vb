Partial Class NewDatabase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NewDatabase))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TitleBar1 = New Crownwood.DotNetMagic.Controls.TitleBar
        Me.UiButtonOK = New DataDynamics.SharpUI.Input.UiButton
        Me.UiButtonCancel = New DataDynamics.SharpUI.Input.UiButton
        Me.UiLabel1 = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiTextBoxIndexName = New DataDynamics.SharpUI.Input.UiTextBox
        Me.UiLabel2 = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiButtonBrowseFolder = New DataDynamics.SharpUI.Input.UiButton
        Me.UiRadioButtonArchive = New DataDynamics.SharpUI.Input.UiRadioButton
        Me.UiRadioButtonInPlace = New DataDynamics.SharpUI.Input.UiRadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.UiLabel3 = New DataDynamics.SharpUI.Input.UiLabel
        Me.HostedMainPanel = New System.Windows.Forms.Panel
        Me.UiTabView1 = New DataDynamics.SharpUI.Panels.UiTabView
        Me.UiTabPage1 = New DataDynamics.SharpUI.Panels.UiTabPage
        Me.UiTabPage2 = New DataDynamics.SharpUI.Panels.UiTabPage
        Me.UiLabelArchive = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabelInPlace = New DataDynamics.SharpUI.Input.UiLabel
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.LabelIndexFolder = New System.Windows.Forms.Label
        Me.ilImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.UiButtonHelp = New DataDynamics.SharpUI.Input.UiButton
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.HostedMainPanel.SuspendLayout()
        Me.UiTabView1.SuspendLayout()
        Me.UiTabPage1.SuspendLayout()
        Me.UiTabPage2.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.TitleBar1)
        Me.Panel1.Location = New System.Drawing.Point(-1, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(520, 32)
        Me.Panel1.TabIndex = 0
        '
        'TitleBar1
        '
        Me.TitleBar1.BackColor = System.Drawing.Color.FromArgb(CType(CType(106, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.TitleBar1.Caption = "Create New Index Or Archive (Page 1 of 2)"
        Me.TitleBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TitleBar1.PreProcessMessageDelegate = Nothing
        Me.TitleBar1.ShowIcon = False
        Me.TitleBar1.Size = New System.Drawing.Size(518, 30)
        Me.TitleBar1.TabIndex = 0
        '
        'UiButtonOK
        '
        Me.UiButtonOK.DialogResult = System.Windows.Forms.DialogResult.None
        Me.UiButtonOK.Location = New System.Drawing.Point(1, 449)
        Me.UiButtonOK.Name = "UiButtonOK"
        Me.UiButtonOK.Size = New System.Drawing.Size(104, 24)
        Me.UiButtonOK.TabIndex = 1
        Me.UiButtonOK.Text = "Next >>>"
        Me.UiButtonOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UiButtonCancel
        '
        Me.UiButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.UiButtonCancel.Location = New System.Drawing.Point(106, 449)
        Me.UiButtonCancel.Name = "UiButtonCancel"
        Me.UiButtonCancel.Size = New System.Drawing.Size(104, 24)
        Me.UiButtonCancel.TabIndex = 2
        Me.UiButtonCancel.Text = "Cancel"
        Me.UiButtonCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UiLabel1
        '
        Me.UiLabel1.BackColor = System.Drawing.Color.Transparent
        Me.UiLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UiLabel1.AutoSize = True
        Me.UiLabel1.Location = New System.Drawing.Point(23, 5)
        Me.UiLabel1.Name = "UiLabel1"
        Me.UiLabel1.Size = New System.Drawing.Size(96, 13)
        Me.UiLabel1.TabIndex = 4
        Me.UiLabel1.Text = "Index/Archive Name:"
        '
        'UiTextBoxIndexName
        '
        Me.UiTextBoxIndexName.BackColor = System.Drawing.Color.White
        Me.UiTextBoxIndexName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UiTextBoxIndexName.Location = New System.Drawing.Point(25, 20)
        Me.UiTextBoxIndexName.Name = "UiTextBoxIndexName"
        Me.UiTextBoxIndexName.Size = New System.Drawing.Size(230, 19)
        Me.UiTextBoxIndexName.TabIndex = 0
        Me.UiTextBoxIndexName.TopLabel = True
        '
        'UiLabel2
        '
        Me.UiLabel2.BackColor = System.Drawing.Color.Transparent
        Me.UiLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UiLabel2.AutoSize = True
        Me.UiLabel2.Location = New System.Drawing.Point(23, 119)
        Me.UiLabel2.Name = "UiLabel2"
        Me.UiLabel2.Size = New System.Drawing.Size(101, 13)
        Me.UiLabel2.TabIndex = 7
        Me.UiLabel2.Text = "Image Storage Mode:"
        '
        'UiButtonBrowseFolder
        '
        Me.UiButtonBrowseFolder.DialogResult = System.Windows.Forms.DialogResult.None
        Me.UiButtonBrowseFolder.Location = New System.Drawing.Point(437, 77)
        Me.UiButtonBrowseFolder.Name = "UiButtonBrowseFolder"
        Me.UiButtonBrowseFolder.Size = New System.Drawing.Size(66, 19)
        Me.UiButtonBrowseFolder.TabIndex = 9
        Me.UiButtonBrowseFolder.Text = "Browse..."
        Me.UiButtonBrowseFolder.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UiRadioButtonArchive
        '
        Me.UiRadioButtonArchive.BackColor = System.Drawing.Color.Transparent
        Me.UiRadioButtonArchive.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UiRadioButtonArchive.Checked = True
        Me.UiRadioButtonArchive.Location = New System.Drawing.Point(9, 5)
        Me.UiRadioButtonArchive.Name = "UiRadioButtonArchive"
        Me.UiRadioButtonArchive.Size = New System.Drawing.Size(464, 19)
        Me.UiRadioButtonArchive.TabIndex = 11
        Me.UiRadioButtonArchive.Text = "Imported images are stored in the Images folder"
        '
        'UiRadioButtonInPlace
        '
        Me.UiRadioButtonInPlace.BackColor = System.Drawing.Color.Transparent
        Me.UiRadioButtonInPlace.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UiRadioButtonInPlace.Location = New System.Drawing.Point(9, 32)
        Me.UiRadioButtonInPlace.Name = "UiRadioButtonInPlace"
        Me.UiRadioButtonInPlace.Size = New System.Drawing.Size(394, 20)
        Me.UiRadioButtonInPlace.TabIndex = 12
        Me.UiRadioButtonInPlace.Text = "Imported images are not stored on disk by Indexer (kept in place)"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(25, 135)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(478, 1)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        '
        'UiLabel3
        '
        Me.UiLabel3.BackColor = System.Drawing.Color.Transparent
        Me.UiLabel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UiLabel3.AutoSize = True
        Me.UiLabel3.Location = New System.Drawing.Point(23, 61)
        Me.UiLabel3.Name = "UiLabel3"
        Me.UiLabel3.Size = New System.Drawing.Size(319, 13)
        Me.UiLabel3.TabIndex = 15
        Me.UiLabel3.Text = "Index/Archive Folder (Images, Masked Images and Text are stored in):"
        '
        'HostedMainPanel
        '
        Me.HostedMainPanel.BackColor = System.Drawing.Color.Gray
        Me.HostedMainPanel.Controls.Add(Me.UiTabView1)
        Me.HostedMainPanel.Controls.Add(Me.UiButtonBrowseFolder)
        Me.HostedMainPanel.Controls.Add(Me.UiButtonOK)
        Me.HostedMainPanel.Controls.Add(Me.UiButtonCancel)
        Me.HostedMainPanel.Location = New System.Drawing.Point(-1, 27)
        Me.HostedMainPanel.Name = "HostedMainPanel"
        Me.HostedMainPanel.Size = New System.Drawing.Size(520, 478)
        Me.HostedMainPanel.TabIndex = 0
        '
        'UiTabView1
        '
        Me.UiTabView1.AllowSiblingDragAndDrop = False
        Me.UiTabView1.Controls.Add(Me.UiTabPage1)
        Me.UiTabView1.Controls.Add(Me.UiTabPage2)
        Me.UiTabView1.Controls.Add(Me.UiLabelArchive)
        Me.UiTabView1.Controls.Add(Me.UiLabelInPlace)
        Me.UiTabView1.DefaultPageAppearance.TitleButtonForegroundHot = System.Drawing.Color.DimGray
        Me.UiTabView1.DefaultPageAppearance.TitleButtonForegroundPressed = System.Drawing.Color.Gray
        Me.UiTabView1.DefaultPageAppearance.TitleForegroundHot = System.Drawing.Color.DimGray
        Me.UiTabView1.DefaultPageAppearance.TitleForegroundPressed = System.Drawing.Color.Gray
        Me.UiTabView1.Dock = System.Windows.Forms.DockStyle.Right
        Me.UiTabView1.Location = New System.Drawing.Point(0, 0)
        Me.UiTabView1.Name = "UiTabView1"
        Me.UiTabView1.TabPages.AddRange(New DataDynamics.SharpUI.Panels.UiTabPage() {Me.UiTabPage1, Me.UiTabPage2})
        Me.UiTabView1.SelectedTab = Me.UiTabPage1
        Me.UiTabView1.ShowTitleButtons = True
        Me.UiTabView1.Size = New System.Drawing.Size(520, 477)
        Me.UiTabView1.TabAppearance.FlatBorderColor = System.Drawing.Color.White
        Me.UiTabView1.TabAppearance.GradientColor1 = System.Drawing.Color.LightGray
        Me.UiTabView1.TabAppearance.GradientColor2 = System.Drawing.Color.White
        Me.UiTabView1.TabAppearance.SelectedBorderColor = System.Drawing.Color.Silver
        Me.UiTabView1.TabAppearance.SelectedGradientColor1 = System.Drawing.Color.WhiteSmoke
        Me.UiTabView1.TabAppearance.SelectedGradientColor2 = System.Drawing.Color.LightSteelBlue
        Me.UiTabView1.TabAppearance.SelectedHotBorderColor = System.Drawing.Color.White
        Me.UiTabView1.TabIndex = 10
        Me.UiTabView1.FlatStyle = DataDynamics.Shared.UiFlatStyle.Flat
        '
        'UiTabPage1
        '
        Me.UiTabPage1.Controls.Add(Me.UiLabel1)
        Me.UiTabPage1.Controls.Add(Me.GroupBox1)
        Me.UiTabPage1.Controls.Add(Me.UiTextBoxIndexName)
        Me.UiTabPage1.Controls.Add(Me.UiLabel2)
        Me.UiTabPage1.Controls.Add(Me.UiRadioButtonInPlace)
        Me.UiTabPage1.Controls.Add(Me.UiLabel3)
        Me.UiTabPage1.Controls.Add(Me.UiRadioButtonArchive)
        Me.UiTabPage1.Fill = True
        Me.UiTabPage1.HideTitleBar = True
        Me.UiTabPage1.Location = New System.Drawing.Point(1, 20)
        Me.UiTabPage1.Name = "UiTabPage1"
        Me.UiTabPage1.Pinned = True
        Me.UiTabPage1.Size = New System.Drawing.Size(518, 456)
        Me.UiTabPage1.TitleBarHeight = 14
        '
        'UiTabPage2
        '
        Me.UiTabPage2.Controls.Add(Me.MainPanel)
        Me.UiTabPage2.Location = New System.Drawing.Point(1, 22)
        Me.UiTabPage2.Name = "UiTabPage2"
        Me.UiTabPage2.Size = New System.Drawing.Size(676, 477)
        Me.UiTabPage2.TabItemWidth = 0
        '
        'UiLabelArchive
        '
        Me.UiLabelArchive.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelArchive.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UiLabelArchive.AutoSize = True
        Me.UiLabelArchive.Location = New System.Drawing.Point(846, 9)
        Me.UiLabelArchive.Name = "UiLabelArchive"
        Me.UiLabelArchive.Size = New System.Drawing.Size(471, 27)
        Me.UiLabelArchive.TabIndex = 14
        Me.UiLabelArchive.Text = "An Archive stores all images in the Images folder within the Index/Archive folder." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The only filepath needed in the database is the Inde" & _
            "x/Archive folder and the relative path to the images within the folder."
        '
        'UiLabelInPlace
        '
        Me.UiLabelInPlace.BackColor = System.Drawing.Color.Transparent
        Me.UiLabelInPlace.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UiLabelInPlace.AutoSize = True
        Me.UiLabelInPlace.Location = New System.Drawing.Point(847, 100)
        Me.UiLabelInPlace.Name = "UiLabelInPlace"
        Me.UiLabelInPlace.Size = New System.Drawing.Size(466, 27)
        Me.UiLabelInPlace.TabIndex = 13
        Me.UiLabelInPlace.Text = "An Index stores images where they are contained on disk and only the filepaths t" & _
            "o the images need to be saved. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "These filepaths can be added individually after th" & _
            "e index has been created or automatically on import."
        '
        'MainPanel
        '
        Me.MainPanel.BackColor = System.Drawing.Color.White
        Me.MainPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MainPanel.Controls.Add(Me.LabelIndexFolder)
        Me.MainPanel.Location = New System.Drawing.Point(3, 19)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(514, 454)
        Me.MainPanel.TabIndex = 0
        '
        'LabelIndexFolder
        '
        Me.LabelIndexFolder.BackColor = System.Drawing.Color.Gray
        Me.LabelIndexFolder.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelIndexFolder.Location = New System.Drawing.Point(-1, -1)
        Me.LabelIndexFolder.Name = "LabelIndexFolder"
        Me.LabelIndexFolder.Size = New System.Drawing.Size(516, 19)
        Me.LabelIndexFolder.TabIndex = 4
        Me.LabelIndexFolder.Text = " Index Folder"
        '
        'ilImageList
        '
        Me.ilImageList.ImageSize = New System.Drawing.Size(48, 48)
        Me.ilImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'UiButtonHelp
        '
        Me.UiButtonHelp.Location = New System.Drawing.Point(1, 449)
        Me.UiButtonHelp.Name = "UiButtonHelp"
        Me.UiButtonHelp.Size = New System.Drawing.Size(43, 24)
        Me.UiButtonHelp.TabIndex = 5
        Me.UiButtonHelp.Text = "Help"
        '
        'NewDatabase
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(518, 505)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.HostedMainPanel)
        Me.Controls.Add(Me.UiButtonHelp)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "NewDatabase"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create New Index Or Archive"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.HostedMainPanel.ResumeLayout(False)
        Me.UiTabView1.ResumeLayout(False)
        Me.UiTabPage1.ResumeLayout(False)
        Me.UiTabPage1.PerformLayout()
        Me.UiTabPage2.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
    Friend WithEvents UiButtonOK As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiButtonCancel As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiLabel1 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiTextBoxIndexName As DataDynamics.SharpUI.Input.UiTextBox
    Friend WithEvents UiLabel2 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiButtonBrowseFolder As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents UiRadioButtonArchive As DataDynamics.SharpUI.Input.UiRadioButton
    Friend WithEvents UiRadioButtonInPlace As DataDynamics.SharpUI.Input.UiRadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents UiLabel3 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents HostedMainPanel As System.Windows.Forms.Panel
    Friend WithEvents UiTabView1 As DataDynamics.SharpUI.Panels.UiTabView
    Friend WithEvents UiTabPage1 As DataDynamics.SharpUI.Panels.UiTabPage
    Friend WithEvents UiTabPage2 As DataDynamics.SharpUI.Panels.UiTabPage
    Friend WithEvents UiLabelArchive As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents UiLabelInPlace As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents LabelIndexFolder As System.Windows.Forms.Label
    Friend WithEvents ilImageList As System.Windows.Forms.ImageList
    Friend WithEvents UiButtonHelp As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
