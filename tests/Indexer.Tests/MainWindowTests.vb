''' <summary>
''' The main window: the list of the open database's records and its sorting, and the file
''' operations it hands the selected record's file to.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Returns the text of one column for every row, top to bottom, so that an assertion can check
    ''' the order the list was sorted into.
    ''' </summary>
    Private Shared Function Column(ByVal window As MainMDI, ByVal index As Integer) As String()
        Return window.ListViewRecords.Items.Cast(Of ListViewItem)().Select(Function(item) item.SubItems(index).Text).ToArray()
    End Function

    ''' <summary>
    ''' Invokes ListView's protected OnColumnClick through reflection, which raises ColumnClick on
    ''' the window's list just as a click on the column header does.
    ''' </summary>
    Private Shared Sub ClickColumn(ByVal window As MainMDI, ByVal index As Integer)
        GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
            .Invoke(window.ListViewRecords, New Object() {New ColumnClickEventArgs(index)})
    End Sub

    <Fact>
    Public Sub ListSortsOnAColumnClickAndReversesOnTheNext()
        Using data As New TestData
            data.AddRecord(data.MakeFile("b.txt", 10 * 1024), "Beta")
            data.AddRecord(Path.Combine(data.Folder, "Sub"), "Alpha")
            data.AddRecord(data.MakeFile("a.txt", 2 * 1024), "Gamma")
            ' The "Sub" record's path is made a folder, so the assertions below expect an empty
            ' size cell and the type Folder for it.
            Directory.CreateDirectory(Path.Combine(data.Folder, "Sub"))
            Dim window As MainMDI = data.ShowWindow()
            window.FillRecords()

            ' The first click on the size column sorts it ascending, with the empty folder entry
            ' first and 2 KB before 10 KB, so sizes compare as numbers, not as text. A second
            ' click on the same column reverses the order.
            ClickColumn(window, 5)
            Assert.Equal(New String() {"", "2 KB", "10 KB"}, Column(window, 5))
            ClickColumn(window, 5)
            Assert.Equal(New String() {"10 KB", "2 KB", ""}, Column(window, 5))
            ' A click on another column sorts ascending by that column.
            ClickColumn(window, 1)
            Assert.Equal(New String() {"Alpha", "Beta", "Gamma"}, Column(window, 1))
            ClickColumn(window, 3)
            Assert.Equal(New String() {"Folder", "File", "File"}, Column(window, 3))
        End Using
    End Sub

    <Fact>
    Public Sub FileOperationsReturnFalseWithoutTheShellAndLeaveTheFile()
        Using data As New TestData
            Dim filename As String = data.MakeFile("a.txt", 10)
            Dim target As String = Path.Combine(data.Folder, "Target")
            Directory.CreateDirectory(target)
            ' Each operation must report False and leave the source file in place and the target
            ' folder empty.
            Dim fileOps As New EnhancedFileOps(filename, IntPtr.Zero)

            Assert.False(fileOps.CopyWithProgress(target))
            Assert.False(fileOps.MoveWithProgress(target))
            Assert.False(fileOps.SendToRecycleBin())
            Assert.True(File.Exists(filename))
            Assert.Empty(Directory.GetFiles(target))
        End Using
    End Sub

End Class
