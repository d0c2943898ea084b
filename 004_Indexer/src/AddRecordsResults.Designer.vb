<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddRecordsResults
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddRecordsResults))
        Me.ButtonsPanel = New System.Windows.Forms.Panel
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.RecordsImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.MastheadPanel = New System.Windows.Forms.Panel
        Me.TitleBar1 = New Crownwood.DotNetMagic.Controls.TitleBar
        Me.SuffixPanel = New System.Windows.Forms.Panel
        Me.UiButtonClose = New DataDynamics.SharpUI.Input.UiButton
        Me.UiLabel1 = New DataDynamics.SharpUI.Input.UiLabel
        Me.UiLabel3 = New DataDynamics.SharpUI.Input.UiLabel
        Me.ButtonsPanel.SuspendLayout()
        Me.MastheadPanel.SuspendLayout()
        Me.SuffixPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonsPanel
        '
        Me.ButtonsPanel.Controls.Add(Me.UiButtonClose)
        Me.ButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonsPanel.Location = New System.Drawing.Point(0, 563)
        Me.ButtonsPanel.Name = "ButtonsPanel"
        Me.ButtonsPanel.Size = New System.Drawing.Size(796, 40)
        Me.ButtonsPanel.TabIndex = 3
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader2, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(796, 133)
        Me.ListView1.SmallImageList = Me.RecordsImageList
        Me.ListView1.TabIndex = 4
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Code"
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Type"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "User A"
        Me.ColumnHeader4.Width = 90
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "User B"
        Me.ColumnHeader2.Width = 90
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "User C"
        Me.ColumnHeader5.Width = 90
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Year"
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Comments"
        Me.ColumnHeader7.Width = 125
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Files"
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Result"
        '
        'RecordsImageList
        '
        Me.RecordsImageList.ImageStream = CType(resources.GetObject("RecordsImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.RecordsImageList.TransparentColor = System.Drawing.Color.White
        Me.RecordsImageList.Images.SetKeyName(0, "")
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "Records Results"
        '
        'MastheadPanel
        '
        Me.MastheadPanel.Controls.Add(Me.TitleBar1)
        Me.MastheadPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.MastheadPanel.Location = New System.Drawing.Point(0, 0)
        Me.MastheadPanel.Name = "MastheadPanel"
        Me.MastheadPanel.Size = New System.Drawing.Size(796, 96)
        Me.MastheadPanel.TabIndex = 5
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
        Me.TitleBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TitleBar1.ForeColor = System.Drawing.Color.Black
        Me.TitleBar1.Location = New System.Drawing.Point(0, 0)
        Me.TitleBar1.Name = "TitleBar1"
        Me.TitleBar1.ShowClose = False
        Me.TitleBar1.ShowMaximize = False
        Me.TitleBar1.ShowMinimize = False
        Me.TitleBar1.ShowPin = False
        Me.TitleBar1.Size = New System.Drawing.Size(796, 96)
        Me.TitleBar1.TabIndex = 0
        Me.TitleBar1.Text = ""
        '
        'SuffixPanel
        '
        Me.SuffixPanel.Controls.Add(Me.ListView1)
        Me.SuffixPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SuffixPanel.Location = New System.Drawing.Point(0, 416)
        Me.SuffixPanel.Name = "SuffixPanel"
        Me.SuffixPanel.Size = New System.Drawing.Size(796, 147)
        Me.SuffixPanel.TabIndex = 6
        '
        'UiButtonClose
        '
        Me.UiButtonClose.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiButtonClose.ForeColor = System.Drawing.Color.DarkBlue
        Me.UiButtonClose.Image = Nothing
        Me.UiButtonClose.ImageAlign = DataDynamics.Shared.ImageAlignment.MiddleLeft
        Me.UiButtonClose.Location = New System.Drawing.Point(376, 8)
        Me.UiButtonClose.Name = "UiButtonClose"
        Me.UiButtonClose.Size = New System.Drawing.Size(72, 24)
        Me.UiButtonClose.TabIndex = 2
        Me.UiButtonClose.Text = "&Close"
        '
        'UiLabel1
        '
        Me.UiLabel1.BackColor = System.Drawing.Color.Transparent
        Me.UiLabel1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.UiLabel1.ForeColor = System.Drawing.Color.Black
        Me.UiLabel1.Location = New System.Drawing.Point(8, 408)
        Me.UiLabel1.Name = "UiLabel1"
        Me.UiLabel1.Size = New System.Drawing.Size(77, 13)
        Me.UiLabel1.TabIndex = 10
        Me.UiLabel1.Text = "Candidate file:"
        '
        'UiLabel3
        '
        Me.UiLabel3.Location = New System.Drawing.Point(8, 8)
        Me.UiLabel3.Name = "UiLabel3"
        Me.UiLabel3.Size = New System.Drawing.Size(2, 2)
        Me.UiLabel3.TabIndex = 17
        '
        'AddRecordsResults
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.UiButtonClose
        Me.ClientSize = New System.Drawing.Size(796, 603)
        Me.Controls.Add(Me.SuffixPanel)
        Me.Controls.Add(Me.MastheadPanel)
        Me.Controls.Add(Me.ButtonsPanel)
        Me.Controls.Add(Me.UiLabel3)
        Me.Controls.Add(Me.UiLabel1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "AddRecordsResults"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "    Preview Multiple Records"
        Me.ButtonsPanel.ResumeLayout(False)
        Me.MastheadPanel.ResumeLayout(False)
        Me.SuffixPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonsPanel As System.Windows.Forms.Panel
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UiButtonClose As DataDynamics.SharpUI.Input.UiButton
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents MastheadPanel As System.Windows.Forms.Panel
    Friend WithEvents UiLabel3 As DataDynamics.SharpUI.Input.UiLabel
    Friend WithEvents TitleBar1 As Crownwood.DotNetMagic.Controls.TitleBar
    Friend WithEvents RecordsImageList As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents SuffixPanel As System.Windows.Forms.Panel
    Friend WithEvents UiLabel1 As DataDynamics.SharpUI.Input.UiLabel
End Class
