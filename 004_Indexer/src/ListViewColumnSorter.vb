Option Strict On
Option Explicit On

''' <summary>
''' Sorts list view rows by one column; column 3 puts folders ahead of files and column 5 compares
''' sizes by their numeric part. Set SortColumn and Order before each sort.
''' </summary>
Public Class ListViewColumnSorter
    Implements IComparer
    ''' <summary>
    ''' Specifies the column to be sorted
    ''' </summary>
    Private ColumnToSort As Integer
    ''' <summary>
    ''' Specifies the order in which to sort (i.e. 'Ascending').
    ''' </summary>
    Private OrderOfSort As SortOrder
    ''' <summary>
    ''' Case insensitive comparer object
    ''' </summary>
    Private ObjectCompare As CaseInsensitiveComparer

    ''' <summary>
    ''' Class constructor.  Initializes various elements
    ''' </summary>
    Public Sub New()
        ' Initialize the column to '0'
        ColumnToSort = 0

        ' Initialize the sort order to 'none'
        OrderOfSort = SortOrder.None

        ' Initialize the CaseInsensitiveComparer object
        ObjectCompare = New CaseInsensitiveComparer()

    End Sub
    ''' <summary>
    ''' This method is inherited from the IComparer interface.  It compares the two objects passed using a case insensitive comparison.
    ''' </summary>
    ''' <returns>The result of the comparison. "0" if equal, negative if "x" is less than "y" and positive if "x" is greater than "y"</returns>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim compareResult As Integer
        Dim listviewX As ListViewItem
        Dim listviewY As ListViewItem

        ' Cast the objects to be compared to ListViewItem objects
        listviewX = CType(x, ListViewItem)
        ' Both arguments must be ListViewItem, or CType throws. SortColumn must be a valid subitem
        ' index for every row.
        listviewY = CType(y, ListViewItem)

        'Additional sorting is required per column; Date = 4, File Type = 3
        'If the SortOrder is set to 'Ascending' then the following is applied. Otherwise if 'Descending' the
        'Comparison is negated (-)
        If ColumnToSort = 3 Then
            ' Compare the two items
            If listviewX.SubItems(ColumnToSort).Text = "File" _
            And listviewY.SubItems(ColumnToSort).Text = "Folder" Then
                ' Only the exact pair "File" against "Folder" is special. Folders come before
                ' files in ascending order and after them in descending order.
                compareResult = If(OrderOfSort = SortOrder.Ascending, 1, -1)
            ElseIf listviewX.SubItems(ColumnToSort).Text = "Folder" _
            And listviewY.SubItems(ColumnToSort).Text = "File" Then
                compareResult = If(OrderOfSort = SortOrder.Ascending, -1, 1)
            Else
                ' Perform the comparison or reverse sort.  
                ' First attempt an integer parse of the two values.  
                '  If problems or exceptions then perform a string compare
                Try
                    ' A numeric difference makes "9" sort before "10", which a text compare would
                    ' reverse. If either value fails to parse, both go to the text compare below.
                    compareResult = If(OrderOfSort = SortOrder.Ascending, _
                        Int32.Parse(listviewX.SubItems(ColumnToSort).Text) - _
                        Int32.Parse(listviewY.SubItems(ColumnToSort).Text), _
                        Int32.Parse(listviewY.SubItems(ColumnToSort).Text) - _
                        Int32.Parse(listviewX.SubItems(ColumnToSort).Text))
                Catch
                    ' Incase there are problems with the parse, compare as string()
                    compareResult = If(OrderOfSort = SortOrder.Ascending, _
                        ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text), _
                        0 - _
                        ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text))
                End Try
            End If

        ElseIf ColumnToSort = 5 Then '//File Size
            'first strip the numerics
            If listviewX.SubItems(ColumnToSort).Text = "" _
            And listviewY.SubItems(ColumnToSort).Text = "" Then
                ' Two blank sizes count as equal in either order.
                compareResult = If(OrderOfSort = SortOrder.Ascending, _
                    0, _
                    0 - _
                    ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text))
            ElseIf listviewX.SubItems(ColumnToSort).Text <> "" _
            And listviewY.SubItems(ColumnToSort).Text = "" Then
                ' A blank size counts as smaller than any filled one, so blanks lead in ascending
                ' order.
                compareResult = If(OrderOfSort = SortOrder.Ascending, 1, -1)
            ElseIf listviewX.SubItems(ColumnToSort).Text = "" _
            And listviewY.SubItems(ColumnToSort).Text <> "" Then
                compareResult = If(OrderOfSort = SortOrder.Ascending, -1, 1)
            Else
                ' Perform the comparison or reverse sort.  
                ' First attempt an integer parse of the two values.  
                '  If problems or exceptions then perform a string compare
                Try
                    ' Only the text before the last space is parsed, so "1024 KB" compares as
                    ' 1024. A value with no space makes Substring throw, and the pair falls back
                    ' to the text compare.
                    compareResult = If(OrderOfSort = SortOrder.Ascending, _
                        Int32.Parse(listviewX.SubItems(ColumnToSort).Text.Substring(0, listviewX.SubItems(ColumnToSort).Text.LastIndexOf(" "))) - _
                        Int32.Parse(listviewY.SubItems(ColumnToSort).Text.Substring(0, listviewY.SubItems(ColumnToSort).Text.LastIndexOf(" "))), _
                        Int32.Parse(listviewY.SubItems(ColumnToSort).Text.Substring(0, listviewY.SubItems(ColumnToSort).Text.LastIndexOf(" "))) - _
                        Int32.Parse(listviewX.SubItems(ColumnToSort).Text.Substring(0, listviewX.SubItems(ColumnToSort).Text.LastIndexOf(" "))))

                Catch
                    ' Incase there are problems with the parse, compare as string()
                    compareResult = If(OrderOfSort = SortOrder.Ascending, _
                        ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text), _
                        0 - _
                        ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text))
                End Try
            End If

        Else
            ' String comparison for the other columns
            compareResult = If(OrderOfSort = SortOrder.Ascending, _
                ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text), _
                0 - ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text))
        End If

        ' Return the result of the comparison
        Return compareResult

    End Function
    ''' <summary>
    ''' Gets or sets the number of the column to which to apply the sorting operation (Defaults to '0').
    ''' </summary>
    Public Property SortColumn() As Integer
        Set(ByVal Value As Integer)
            ' This only stores the index; nothing is resorted here.
            ColumnToSort = Value
        End Set
        Get
            Return ColumnToSort
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
    ''' </summary>
    Public Property Order() As SortOrder
        Set(ByVal Value As SortOrder)
            ' Any value other than Ascending, including the default None, takes the descending
            ' branches in Compare.
            OrderOfSort = Value
        End Set
        Get
            Return OrderOfSort
        End Get
    End Property
End Class
