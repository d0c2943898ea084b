Imports System.IO

''' <summary>
''' The main window: the records of the open database, sorted by a click on a column, and an entry
''' in the Record menu for each dialog, which works on the selected record.
''' </summary>
Public Class MainMDI

    Private lvwColumnSorter As New ListViewColumnSorter
    Private m_FullScreen As Boolean

    Public Sub New()
        InitializeComponent()
        CurrentMDI = Me
        ListViewRecords.ListViewItemSorter = lvwColumnSorter
        RecordMenu.DropDownItems.Add("Copy File To...", Nothing, AddressOf CopyFile_Click)
        RecordMenu.DropDownItems.Add("Move File To...", Nothing, AddressOf MoveFile_Click)
        RecordMenu.DropDownItems.Add("Send File To Recycle Bin", Nothing, AddressOf RecycleFile_Click)
        RecordMenu.DropDownItems.Add("Sending Mail", Nothing, AddressOf SendingMail_Click)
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

    Private Sub SendingMail_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim notice As New SendingMail
        notice.Show(Me)
    End Sub

End Class
