''' <summary>
''' ReportWithoutImages, run from the main window after SetReportTitle: its header from the open
''' collection, its detail from tblImageDetail.
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Runs the report from the main window, closing the title dialog and, where no printer is set up,
    ''' the report's warning about it; beforeReport runs once the record is selected.
    ''' </summary>
    Private Shared Function Run(ByVal data As TestData, ByVal id As String, Optional ByVal beforeReport As Action = Nothing) As ReportWithoutImages
        data.ShowWindow()
        data.SelectRecord(id)
        If beforeReport IsNot Nothing Then beforeReport()
        Dim titleShown As Boolean
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso (TypeOf f Is SetReportTitle OrElse f.Text = "Printer Problem")).ToList()
                                           titleShown = titleShown Or TypeOf dialog Is SetReportTitle
                                           dialog.Close()
                                       Next
                                   End Sub
            timer.Start()
            Dim report As ReportWithoutImages = data.Window.RunReport()
            Assert.True(titleShown)
            Return report
        End Using
    End Function

    <Fact>
    Public Sub FillsHeaderFromTheCollectionAndDetailFromImageDetail()
        Using data As New TestData
            CurrentSettings = New IndexSettings With {.UserFieldInUse = "Discs;Boxes;Shelves"}
            data.AddRecord(data.MakeFile("other.mpg", 10), "Other", "1980", "", "7")
            Dim id As String = data.AddRecord(data.MakeFile("clip.mpg", 10), "Clip", "1999", "", "3")
            Dim report As ReportWithoutImages = Run(data, id)

            Assert.Equal("Collection", report.TitleLabel.Text)
            Assert.Equal(data.Folder, report.TextBox4.Text)
            Assert.Equal("Collection Cont.", report.PageHeaderText.Text)
            Assert.Equal(Path.Combine(data.Folder, "clip.mpg"), report.Filename.Text)
            Assert.Equal("3 Discs", report.UserFieldA.Text)
            Assert.Equal(" Boxes", report.UserFieldB.Text)
            Assert.Equal("1999", report.Year.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AQuoteInTheFileNameStaysInsideTheQuery()
        Using data As New TestData
            Dim id As String = data.AddRecord(data.MakeFile("O'Brien.mpg", 10), "", "2001")
            Assert.Equal("2001", Run(data, id).Year.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ARecordGoneFromTheDatabaseLeavesTheDetailEmpty()
        Using data As New TestData
            CurrentSettings = New IndexSettings With {.UserFieldInUse = "Discs;Boxes;Shelves"}
            Dim id As String = data.AddRecord(data.MakeFile("gone.mpg", 10), "Gone", "1999", "", "3")
            Dim p As New Collection
            p.Add(id, "@RecordID")
            ' Another user of the shared database removes the record once it is chosen.
            Dim report As ReportWithoutImages = Run(data, id, Sub() ExecuteNonQuery("delete from dataentry where recordid = @RecordID", p))

            Assert.Equal("Collection", report.TitleLabel.Text)
            Assert.True(report.Filename.Text = "" AndAlso report.UserFieldA.Text = "" AndAlso report.Year.Text = "")
        End Using
    End Sub

End Class
