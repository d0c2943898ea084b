Imports System.Drawing

''' <summary>
''' The views the main window opens on the selected record's file: image, document, PDF and
''' animation.
''' </summary>
Public Class ViewTests

    ''' <summary>
    ''' Adds a record for the file, shows the main window, selects the record and clicks the named
    ''' Record menu entry. The view is taken as the last open form of type T.
    ''' </summary>
    Private Shared Function OpenView(Of T As Form)(ByVal data As TestData, ByVal filename As String, ByVal entry As String) As T
        Dim id As String = data.AddRecord(filename)
        data.ShowWindow()
        data.SelectRecord(id)
        data.ClickEntry(entry)
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    <Fact>
    Public Sub ImageShowsSizeAndDateGoesToActualSizeAndScrollsByDragging()
        Using data As New TestData
            Dim filename As String = Path.Combine(data.Folder, "photo.png")
            Using bitmap As New Bitmap(800, 600)
                bitmap.Save(filename, Imaging.ImageFormat.Png)
            End Using
            Dim view As ExpandImage = OpenView(Of ExpandImage)(data, filename, "Expand Image")

            ' The label gives height before width: 600, 800 for this 800x600 image.
            Assert.Equal("600, 800", view.SizeLabel.Text)
            Assert.Equal(GetFileSize(filename), view.FileSizeLabel.Text)
            Assert.Equal(File.GetLastWriteTime(filename).ToString(), view.FileSavedLabel.Text)

            ' At actual size, the client area is 20 wider and 95 taller than the 800x600 image,
            ' and the panel is 15 larger in both directions.
            view.UiCheckBoxActualSize.Checked = True
            Application.DoEvents()
            Assert.Equal(New Size(820, 695), view.ClientSize)
            Assert.Equal(New Size(815, 615), view.Panel1.Size)

            ' The panel is shrunk so that there is room to scroll. The drag goes from (100,100) to
            ' (60,70), a move of (-40,-30), and the panel's AutoScrollPosition must then read
            ' (-40,-30).
            view.Panel1.Size = New Size(300, 200)
            Application.DoEvents()
            TestData.Raise(view.PictureBox1, "MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0))
            TestData.Raise(view.PictureBox1, "MouseMove", New MouseEventArgs(MouseButtons.Left, 0, 60, 70, 0))
            Assert.Equal(New Point(-40, -30), view.Panel1.AutoScrollPosition)
            view.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DocumentLoadsZoomsBySliderAndFindsWithAndWithoutCase()
        Using data As New TestData
            Dim filename As String = Path.Combine(data.Folder, "letter.txt")
            File.WriteAllText(filename, "Dear World, the world is round.")
            Dim view As ExpandDocument = OpenView(Of ExpandDocument)(data, filename, "Expand Document")

            Assert.Equal(GetFileSize(filename), view.FileSizeLabel.Text)
            ' For this 31-character text the slider tops out at 25 and the label shows 50 %. The
            ' 1000-character document below gives 100 and 150 %.
            Assert.Equal(25, view.UiSlider1.Maximum)
            Assert.Equal(" 50 %", view.UiZoomLabel.Text)
            Assert.Contains("the world is round", view.TextControl1.Text)

            ' A slider value of 10 gives zoom factor 20, twice the slider value; the PDF view
            ' shows the same ratio with 30 giving 60.
            view.UiSlider1.Value = 10
            Application.DoEvents()
            Assert.Equal(20, view.TextControl1.ZoomFactor)
            Assert.Equal(" 20 %", view.UiZoomLabel.Text)

            ' In "Dear World, the world is round.", the case-sensitive search must select the
            ' lowercase "world" at index 16. Without case, it must select "World" at index 5.
            view.UiTextBoxSearch.Text = "world"
            view.UiCheckBoxCaseSensitive.Checked = True
            TestData.Click(view.UiButtonSearch)
            Assert.Equal(16, view.TextControl1.SelectionStart)
            ' The selection is put back at the start before the second search.
            view.TextControl1.Select(0, 0)
            view.UiCheckBoxCaseSensitive.Checked = False
            TestData.Click(view.UiButtonSearch)
            Assert.Equal(5, view.TextControl1.SelectionStart)
            view.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DocumentOfAThousandCharactersOpensAtOneHundredAndFiftyPercent()
        Using data As New TestData
            Dim filename As String = Path.Combine(data.Folder, "long.txt")
            File.WriteAllText(filename, New String("a"c, 1000))
            Dim view As ExpandDocument = OpenView(Of ExpandDocument)(data, filename, "Expand Document")

            Assert.Equal(100, view.UiSlider1.Maximum)
            Assert.Equal(" 150 %", view.UiZoomLabel.Text)
            view.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DocumentSearchAndZoomRowShowsWithinTheView()
        Using data As New TestData
            Dim view As ExpandDocument = OpenView(Of ExpandDocument)(data, data.MakeFile("a.txt", 10), "Expand Document")

            ' Every control in the search and zoom row must be visible, and its bounds, mapped
            ' through screen coordinates into the view's client space, must lie inside the client
            ' rectangle. The control's name is the failure message.
            For Each control As Control In New Control() {view.UiCheckBoxCaseSensitive, view.UiButtonSearch, view.UiTextBoxSearch, view.UiZoomLabel, view.UiSlider1}
                Assert.True(control.Visible AndAlso view.ClientRectangle.Contains(view.RectangleToClient(control.RectangleToScreen(control.ClientRectangle))), control.Name)
            Next
            view.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PdfBindsTheViewerAndZoomsBySlider()
        Using data As New TestData
            Dim view As ExpandPDFDocument = OpenView(Of ExpandPDFDocument)(data, data.MakeFile("a.pdf", 10), "Expand PDF Document")

            ' The PDF viewer must be bound to the form's own document control.
            Assert.Same(view.AxgtPDFDocumentX1, view.AxgtPDFViewerX1.Document)
            view.UiSlider1.Value = 30
            Application.DoEvents()
            Assert.Equal(60, view.AxgtPDFViewerX1.Presentation.ZoomFactor)
            Assert.Equal(" 60 %", view.UiZoomLabel.Text)
            view.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AnimationCancelCloses()
        Using data As New TestData
            Dim id As String = data.AddRecord(data.MakeFile("clip.mpg", 10))
            data.ShowWindow()
            data.SelectRecord(id)
            Dim closedBy As DialogResult
            ' The handler is set up before the menu click because the dialog's modal loop holds
            ' ClickEntry until the dialog closes. The timer then runs inside that loop, clicks
            ' Cancel and records the DialogResult.
            TestData.WhenShown(Of ExpandAnimation)(
                Sub(dialog)
                    TestData.Click(dialog.UiButtonCancel)
                    closedBy = dialog.DialogResult
                End Sub)
            data.ClickEntry("Expand Animation")

            ' Cancel must both give DialogResult.Cancel and leave no ExpandAnimation form open.
            Assert.Equal(DialogResult.Cancel, closedBy)
            Assert.Empty(Application.OpenForms.OfType(Of ExpandAnimation)())
        End Using
    End Sub

End Class
