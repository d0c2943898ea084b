<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainMDI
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
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenDatabaseMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.RecordMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.UiToolBarMDINav = New Indexer.UiToolBar
        Me.ToolStripCheckBoxFullScreen = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonNavigation = New System.Windows.Forms.ToolStripButton
        Me.UiToolBarFormatting = New Indexer.UiToolBar
        Me.ToolStripComboBoxFont = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripComboBoxFontSize = New System.Windows.Forms.ToolStripComboBox
        Me.ListViewRecords = New System.Windows.Forms.ListView
        Me.ColumnHeaderFile = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeaderName = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeaderYear = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeaderType = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeaderDate = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeaderSize = New System.Windows.Forms.ColumnHeader
        Me.MenuStrip1.SuspendLayout()
        Me.UiToolBarMDINav.SuspendLayout()
        Me.UiToolBarFormatting.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.RecordMenu})
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenDatabaseMenu})
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Text = "&File"
        '
        'OpenDatabaseMenu
        '
        Me.OpenDatabaseMenu.Name = "OpenDatabaseMenu"
        Me.OpenDatabaseMenu.Text = "&Open Database..."
        '
        'RecordMenu
        '
        Me.RecordMenu.Name = "RecordMenu"
        Me.RecordMenu.Text = "&Record"
        '
        'UiToolBarMDINav
        '
        Me.UiToolBarMDINav.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripCheckBoxFullScreen, Me.ToolStripButtonNavigation})
        Me.UiToolBarMDINav.Name = "UiToolBarMDINav"
        '
        'ToolStripCheckBoxFullScreen
        '
        Me.ToolStripCheckBoxFullScreen.CheckOnClick = True
        Me.ToolStripCheckBoxFullScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripCheckBoxFullScreen.Name = "ToolStripCheckBoxFullScreen"
        Me.ToolStripCheckBoxFullScreen.Text = "Full Screen"
        '
        'ToolStripButtonNavigation
        '
        Me.ToolStripButtonNavigation.CheckOnClick = True
        Me.ToolStripButtonNavigation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonNavigation.Name = "ToolStripButtonNavigation"
        Me.ToolStripButtonNavigation.Text = "Navigation"
        '
        'UiToolBarFormatting
        '
        Me.UiToolBarFormatting.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripComboBoxFont, Me.ToolStripComboBoxFontSize})
        Me.UiToolBarFormatting.Name = "UiToolBarFormatting"
        '
        'ToolStripComboBoxFont
        '
        Me.ToolStripComboBoxFont.Name = "ToolStripComboBoxFont"
        '
        'ToolStripComboBoxFontSize
        '
        Me.ToolStripComboBoxFontSize.Name = "ToolStripComboBoxFontSize"
        Me.ToolStripComboBoxFontSize.Size = New System.Drawing.Size(50, 25)
        '
        'ListViewRecords
        '
        Me.ListViewRecords.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderFile, Me.ColumnHeaderName, Me.ColumnHeaderYear, Me.ColumnHeaderType, Me.ColumnHeaderDate, Me.ColumnHeaderSize})
        Me.ListViewRecords.Dock = System.Windows.Forms.DockStyle.Left
        Me.ListViewRecords.FullRowSelect = True
        Me.ListViewRecords.HideSelection = False
        Me.ListViewRecords.MultiSelect = False
        Me.ListViewRecords.Name = "ListViewRecords"
        Me.ListViewRecords.Size = New System.Drawing.Size(560, 400)
        Me.ListViewRecords.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderFile
        '
        Me.ColumnHeaderFile.Text = "File"
        Me.ColumnHeaderFile.Width = 150
        '
        'ColumnHeaderName
        '
        Me.ColumnHeaderName.Text = "Name"
        Me.ColumnHeaderName.Width = 100
        '
        'ColumnHeaderYear
        '
        Me.ColumnHeaderYear.Text = "Year"
        Me.ColumnHeaderYear.Width = 50
        '
        'ColumnHeaderType
        '
        Me.ColumnHeaderType.Text = "Type"
        Me.ColumnHeaderType.Width = 50
        '
        'ColumnHeaderDate
        '
        Me.ColumnHeaderDate.Text = "Date Saved"
        Me.ColumnHeaderDate.Width = 130
        '
        'ColumnHeaderSize
        '
        Me.ColumnHeaderSize.Text = "Size"
        Me.ColumnHeaderSize.Width = 70
        '
        'MainMDI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.ListViewRecords)
        Me.Controls.Add(Me.UiToolBarFormatting)
        Me.Controls.Add(Me.UiToolBarMDINav)
        Me.Controls.Add(Me.MenuStrip1)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MainMDI"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.UiToolBarMDINav.ResumeLayout(False)
        Me.UiToolBarMDINav.PerformLayout()
        Me.UiToolBarFormatting.ResumeLayout(False)
        Me.UiToolBarFormatting.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenDatabaseMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecordMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UiToolBarMDINav As Indexer.UiToolBar
    Friend WithEvents ToolStripCheckBoxFullScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonNavigation As System.Windows.Forms.ToolStripButton
    Friend WithEvents UiToolBarFormatting As Indexer.UiToolBar
    Friend WithEvents ToolStripComboBoxFont As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripComboBoxFontSize As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ListViewRecords As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderYear As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderType As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderSize As System.Windows.Forms.ColumnHeader
End Class
