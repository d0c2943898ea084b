Imports System.IO

''' <summary>
''' The main window: the records of the open database, sorted by a click on a column, and an entry
''' in the Record menu for each dialog, which works on the selected record (NewDatabase's is in the
''' File menu).
''' </summary>
Public Class MainMDI

    Private lvwColumnSorter As New ListViewColumnSorter
    Private m_FullScreen As Boolean

    Public Sub New()
        InitializeComponent()
        CurrentMDI = Me
        ListViewRecords.ListViewItemSorter = lvwColumnSorter
        FileMenu.DropDownItems.Add("New Index Or Archive...", Nothing, Sub() ShowModal(New NewDatabase))
        RecordMenu.DropDownItems.Add("Edit Record...", Nothing, AddressOf EditRecord_Click)
        RecordMenu.DropDownItems.Add("Edit Multiple Records...", Nothing, Sub() ShowModal(New EditMultipleRecordsConfirm))
        RecordMenu.DropDownItems.Add("Expand Image", Nothing, Sub() ShowView(New ExpandImage))
        RecordMenu.DropDownItems.Add("Expand Document", Nothing, Sub() ShowView(New ExpandDocument))
        RecordMenu.DropDownItems.Add("Expand PDF Document", Nothing, Sub() ShowView(New ExpandPDFDocument))
        RecordMenu.DropDownItems.Add("Expand Animation", Nothing, Sub() If HasRecord() Then ShowModal(New ExpandAnimation))
        RecordMenu.DropDownItems.Add("Report Without Images...", Nothing, Sub() RunReport())
        RecordMenu.DropDownItems.Add("Index Statistics", Nothing, AddressOf IndexStatistics_Click)
        RecordMenu.DropDownItems.Add("Change Drive Letter...", Nothing, Sub() ShowModal(New ChangeDriveLetter))
        RecordMenu.DropDownItems.Add("Add Records...", Nothing, Sub() ShowModal(New AddRecordsConfirm))
        RecordMenu.DropDownItems.Add("Add Records Results", Nothing, Sub() ShowModal(New AddRecordsResults))
        RecordMenu.DropDownItems.Add("Confirm File Replace", Nothing, Sub() ShowModal(New ConfirmFileReplace))
        RecordMenu.DropDownItems.Add("Send Email...", Nothing, Sub() ShowModal(New ConfirmSendEmail))
        RecordMenu.DropDownItems.Add("Sending Mail", Nothing, Sub() Call New SendingMail().Show(Me))
        RecordMenu.DropDownItems.Add("Venn Diagram", Nothing, Sub() ShowModal(New VennForm))
        RecordMenu.DropDownItems.Add("Copy File To...", Nothing, AddressOf CopyFile_Click)
        RecordMenu.DropDownItems.Add("Move File To...", Nothing, AddressOf MoveFile_Click)
        RecordMenu.DropDownItems.Add("Send File To Recycle Bin", Nothing, AddressOf RecycleFile_Click)
    End Sub

    ''' <summary>
    ''' Full screen fills the screen with the window, without its border.
    ''' </summary>
    Public Property FullScreen() As Boolean
        Get
            Return m_FullScreen
        End Get
        Set(ByVal value As Boolean)
            m_FullScreen = value
            Me.FormBorderStyle = If(value, FormBorderStyle.None, FormBorderStyle.Sizable)
            Me.WindowState = If(value, FormWindowState.Maximized, FormWindowState.Normal)
        End Set
    End Property

    ''' <summary>
    ''' Opens the database used last, and shows the first-use view while the product is unregistered.
    ''' </summary>
    Private Sub MainMDI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Licensing2.LicenseConfig.ProductName
        If File.Exists(My.Settings.MRUList1) Then
            OpenDatabase(My.Settings.MRUList1)
            FillRecords()
        End If
        If Not Licensing2.LicenseConfig.IsRegistered Then
            ListViewRecords.Visible = False
            ToolStripCheckBoxFullScreen.Checked = True
            ToolStripComboBoxFont.Enabled = False
            ToolStripComboBoxFontSize.Enabled = False
            UiToolBarFormatting.Enabled = False
            Dim firstUse As New FirstUseUnregistered
            firstUse.MdiParent = Me
            firstUse.WindowState = FormWindowState.Maximized
            firstUse.Show()
        End If
    End Sub

    ''' <summary>
    ''' Lists the records of the open database: file, name, year, and the file's type, save date and
    ''' size as found on disk.
    ''' </summary>
    Public Sub FillRecords()
        ListViewRecords.Items.Clear()
        For Each row As String() In GetRecords()
            Dim item As New ListViewItem(New String() {Path.GetFileName(row(1)), row(2), row(3), If(Directory.Exists(row(1)), "Folder", "File"), "", ""})
            item.Tag = row(0)
            If File.Exists(row(1)) Then
                item.SubItems(4).Text = GetFileSaveDate(row(1))
                item.SubItems(5).Text = GetFileSize(row(1))
            End If
            ListViewRecords.Items.Add(item)
        Next
    End Sub

    Private Sub OpenDatabaseMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenDatabaseMenu.Click
        Using dialog As New OpenFileDialog
            dialog.CheckFileExists = False
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                OpenDatabase(dialog.FileName)
                FillRecords()
            End If
        End Using
    End Sub

    Private Sub ListViewRecords_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewRecords.SelectedIndexChanged
        If ListViewRecords.SelectedItems.Count > 0 Then
            LoadRecord(ListViewRecords.SelectedItems(0).Tag.ToString)
        End If
    End Sub

    ''' <summary>
    ''' A click on a column sorts the list by it; a second click on the same column reverses the order.
    ''' </summary>
    Private Sub ListViewRecords_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewRecords.ColumnClick
        If e.Column = lvwColumnSorter.SortColumn And lvwColumnSorter.Order = SortOrder.Ascending Then
            lvwColumnSorter.Order = SortOrder.Descending
        Else
            lvwColumnSorter.SortColumn = e.Column
            lvwColumnSorter.Order = SortOrder.Ascending
        End If
        ListViewRecords.Sort()
    End Sub

    Private Sub ToolStripCheckBoxFullScreen_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripCheckBoxFullScreen.CheckedChanged
        FullScreen = ToolStripCheckBoxFullScreen.Checked
    End Sub

    ''' <summary>
    ''' False, with a warning, while no record is selected.
    ''' </summary>
    Private Function HasRecord() As Boolean
        If ListViewRecords.SelectedItems.Count = 0 Then
            ShowWarningDialog("Please select a record first.", Licensing2.LicenseConfig.ProductName)
            Return False
        End If
        Return True
    End Function

    Private Sub CopyFile_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        FileOperation(False)
    End Sub

    Private Sub MoveFile_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        FileOperation(True)
    End Sub

    ''' <summary>
    ''' Copies or moves the record's file to a folder the user chooses.
    ''' </summary>
    Private Sub FileOperation(ByVal move As Boolean)
        If Not HasRecord() Then Return
        Using dialog As New FolderBrowserDialog
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Dim fileOps As New EnhancedFileOps(CurrentRecord.Filename, Me.Handle)
                If Not If(move, fileOps.MoveWithProgress(dialog.SelectedPath), fileOps.CopyWithProgress(dialog.SelectedPath)) Then
                    ShowWarningDialog("The file could not be " & If(move, "moved", "copied") & ": " & CurrentRecord.Filename, "File Operation")
                End If
            End If
        End Using
    End Sub

    Private Sub RecycleFile_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not HasRecord() Then Return
        If Not New EnhancedFileOps(CurrentRecord.Filename, Me.Handle).SendToRecycleBin() Then
            ShowWarningDialog("The file could not be sent to the recycle bin: " & CurrentRecord.Filename, "File Operation")
        End If
    End Sub

    Private Sub ShowModal(ByVal dialog As Form)
        Using dialog
            dialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Shows the record's file in the view, which hides itself when done.
    ''' </summary>
    Private Sub ShowView(ByVal view As Form)
        If Not HasRecord() Then Return
        view.Tag = CurrentRecord.Filename
        view.Show(Me)
    End Sub

    ''' <summary>
    ''' Locks the record, edits it, and lists the saved values.
    ''' </summary>
    Private Sub EditRecord_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not HasRecord() Then Return
        Dim p As New Collection
        p.Add(Environment.UserName, "@F4")
        p.Add(CurrentRecord.RecordID, "@RecordID")
        ExecuteNonQuery("update dataentry set f4 = @F4 where recordid = @RecordID", p)
        Using dialog As New EditRecord
            dialog.UiLabelFilenameValue.Text = CurrentRecord.Filename
            dialog.UiTextBoxName.Text = CurrentRecord.Name
            dialog.UiTextBoxYear.Text = CurrentRecord.Year
            dialog.UiTextBoxComments.Text = CurrentRecord.Comments
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Dim recordid As String = CurrentRecord.RecordID
                FillRecords()
                LoadRecord(recordid)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Asks for the report's title, then runs the report of the selected record.
    ''' </summary>
    Public Function RunReport() As ReportWithoutImages
        If Not HasRecord() Then Return Nothing
        ShowModal(New SetReportTitle)
        Dim report As New ReportWithoutImages
        report.Run()
        Return report
    End Function

    ''' <summary>
    ''' The statistics open within the main window, which they centre on.
    ''' </summary>
    Private Sub IndexStatistics_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim statistics As New IndexStatistics
        statistics.MdiParent = Me
        statistics.Show()
    End Sub

End Class
