Imports System.Drawing

''' <summary>
''' The dialogs the main window opens without a record's file: statistics, first use, and those
''' that only open and close.
''' </summary>
Public Class DialogTests

    <Fact>
    Public Sub IndexStatisticsCentresOnTheMainWindow()
        Using data As New TestData
            Dim window As MainMDI = data.ShowWindow()
            ' Single throws unless exactly one first-use view is open, which MainMDI_Load shows
            ' only while the product is unregistered; it is closed here before the statistics
            ' open.
            TestData.Click(window.MdiChildren.OfType(Of FirstUseUnregistered)().Single().UiButtonClose)
            data.ClickEntry("Index Statistics")
            Dim statistics As IndexStatistics = window.MdiChildren.OfType(Of IndexStatistics)().Single()

            ' Integer division centres the form: a window at Left 100 and Width 800, with a
            ' 300-wide form, gives 100 + 400 - 150 = 350.
            Assert.Equal(New Point(window.Left + window.Width \ 2 - statistics.Width \ 2, window.Top + window.Height \ 2 - statistics.Height \ 2), statistics.Location)
            statistics.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FirstUseShowsUnregisteredAndItsCloseResetsFullScreenAndFontBoxes()
        Using data As New TestData
            Dim window As MainMDI = data.ShowWindow()
            Dim firstUse As FirstUseUnregistered = window.MdiChildren.OfType(Of FirstUseUnregistered)().Single()
            ' MainMDI_Load checked the full-screen box, whose handler sets FullScreen, and it
            ' disabled the font boxes and hid the list.
            Assert.True(window.FullScreen)
            Assert.False(window.ToolStripComboBoxFont.Enabled)
            Assert.False(window.ListViewRecords.Visible)

            TestData.Click(firstUse.UiButtonClose)

            Assert.False(firstUse.Visible)
            ' Closing the view is expected to undo each of those load-time changes, both the
            ' property and the box that drives it.
            Assert.False(window.FullScreen)
            Assert.False(window.ToolStripCheckBoxFullScreen.Checked)
            Assert.Equal(FormBorderStyle.Sizable, window.FormBorderStyle)
            Assert.True(window.ToolStripComboBoxFont.Enabled And window.ToolStripComboBoxFontSize.Enabled And window.UiToolBarFormatting.Enabled)
            Assert.True(window.ListViewRecords.Visible)
        End Using
    End Sub

    <Theory>
    <InlineData("Edit Multiple Records...", GetType(EditMultipleRecordsConfirm))>
    <InlineData("Change Drive Letter...", GetType(ChangeDriveLetter))>
    <InlineData("Add Records...", GetType(AddRecordsConfirm))>
    <InlineData("Add Records Results", GetType(AddRecordsResults))>
    <InlineData("Confirm File Replace", GetType(ConfirmFileReplace))>
    <InlineData("Send Email...", GetType(ConfirmSendEmail))>
    <InlineData("Venn Diagram", GetType(VennForm))>
    Public Sub DialogOpensAndCloses(ByVal entry As String, ByVal dialogType As Type)
        Using data As New TestData
            data.ShowWindow()
            Dim shown As Boolean
            ' ShowModal's ShowDialog does not return until the dialog closes, so ClickEntry
            ' blocks; this timer ticks inside the dialog's message loop and closes the first
            ' visible form of the wanted type.
            Dim timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType() Is dialogType AndAlso f.Visible)
                                       If dialog IsNot Nothing Then
                                           ' The timer is stopped before Close so no later tick
                                           ' looks for the dialog again.
                                           timer.Stop()
                                           shown = True
                                           dialog.Close()
                                       End If
                                   End Sub
            timer.Start()
            data.ClickEntry(entry)
            timer.Dispose()

            ' shown stays false if no such dialog ever became visible; ShowModal's Using disposes
            ' the closed dialog, so no form of its type should remain open.
            Assert.True(shown)
            Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) f.GetType() Is dialogType)
        End Using
    End Sub

    ''' <summary>
    ''' Each confirmation answers Yes by Enter (its AcceptButton) and No by its No button; Close only
    ''' ends a dialog that no answer closed.
    ''' </summary>
    <Fact>
    Public Sub ConfirmationsAnswerYesByEnterAndNoByMouse()
        Using data As New TestData
            data.ShowWindow()
            Dim answers As New List(Of DialogResult)
            Dim answer As Action(Of Form) = Sub(dialog)
                                                ' Both answers go to the same dialog: the Yes from
                                                ' its AcceptButton is recorded before the No button
                                                ' overwrites DialogResult.
                                                dialog.AcceptButton.PerformClick()
                                                answers.Add(dialog.DialogResult)
                                                TestData.Click(dialog.Controls("UiButtonNo"))
                                                answers.Add(dialog.DialogResult)
                                                dialog.Close()
                                            End Sub
            ' Each handler is set up before its click, since the click does not return until the
            ' modal dialog closes.
            TestData.WhenShown(Of AddRecordsConfirm)(answer)
            data.ClickEntry("Add Records...")
            TestData.WhenShown(Of ConfirmFileReplace)(answer)
            data.ClickEntry("Confirm File Replace")

            Assert.Equal(New DialogResult() {DialogResult.Yes, DialogResult.No, DialogResult.Yes, DialogResult.No}, answers.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub AddRecordsCommentsBoxSitsClearOfTheQuestionAndButtons()
        Using data As New TestData
            data.ShowWindow()
            Dim overlapped As New List(Of String)
            TestData.WhenShown(Of AddRecordsConfirm)(
                Sub(dialog)
                    ' Bounds are relative to each control's parent, so this overlap test holds
                    ' only while the four controls share one container.
                    For Each control As Control In New Control() {dialog.GroupBox1, dialog.UiButtonYes, dialog.UiButtonNo}
                        If dialog.TextBoxComments.Bounds.IntersectsWith(control.Bounds) Then overlapped.Add(control.Name)
                    Next
                    dialog.Close()
                End Sub)
            data.ClickEntry("Add Records...")

            Assert.Empty(overlapped)
        End Using
    End Sub

    ''' <summary>
    ''' NewDatabase opens from the File menu on its first page; Next (DialogResult None) leaves it
    ''' open, Cancel closes it.
    ''' </summary>
    <Fact>
    Public Sub NewDatabaseOpensOnItsFirstPageAndCancelCloses()
        Using data As New TestData
            Dim window As MainMDI = data.ShowWindow()
            Dim seen As String = Nothing
            TestData.WhenShown(Of NewDatabase)(
                Sub(dialog)
                    ' OK is expected to leave DialogResult None, so the dialog stays open on its
                    ' first tab with the archive choice checked.
                    TestData.Click(dialog.UiButtonOK)
                    seen = String.Join("|", dialog.Visible, dialog.UiTabView1.SelectedTab Is dialog.UiTabPage1, dialog.UiTabPage1.Visible, dialog.UiTabPage2.Visible,
                                       dialog.UiRadioButtonArchive.Checked)
                    TestData.Click(dialog.UiButtonCancel)
                End Sub)
            ' The entry has no field of its own; the constructor added it to the File menu, so it
            ' is found by its text.
            window.FileMenu.DropDownItems.Cast(Of ToolStripItem)().First(Function(item) item.Text = "New Index Or Archive...").PerformClick()
            ' DoEvents lets the closing dialog's pending messages run before OpenForms is checked.
            Application.DoEvents()

            Assert.Equal("True|True|True|False|True", seen)
            Assert.Empty(Application.OpenForms.OfType(Of NewDatabase)())
        End Using
    End Sub

    <Fact>
    Public Sub SendingMailShowsAndCloses()
        Using data As New TestData
            data.ShowWindow()
            ' Unlike the other entries, this one calls Show rather than ShowDialog, so the click
            ' returns with the notice still open, and each click opens a new one.
            data.ClickEntry("Sending Mail")
            Dim notice As SendingMail = Application.OpenForms.OfType(Of SendingMail)().Single()
            Assert.True(notice.Visible)
            notice.Close()
            Assert.Empty(Application.OpenForms.OfType(Of SendingMail)())
        End Using
    End Sub

End Class
