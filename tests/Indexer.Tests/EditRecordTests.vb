''' <summary>
''' EditRecord, opened from the main window for the selected record: its user fields and default
''' values, Save, Cancel and the Enter key, and the record's lock in the database.
''' </summary>
Public Class EditRecordTests

    ''' <summary>
    ''' CurrentSettings is shared module state that EditRecord reads, so each test sets its own; B
    ''' and C get five blank defaults.
    ''' </summary>
    Private Shared Sub UseSettings(ByVal inUse As String, ByVal valuesA As String)
        CurrentSettings = New IndexSettings With {.UserFieldInUse = inUse, .UserValuesA = valuesA, .UserValuesB = ";;;;", .UserValuesC = ";;;;"}
    End Sub

    <Fact>
    Public Sub LoadsUserFieldsAndDefaultsThenSavesAndUnlocks()
        Using data As New TestData
            ' NO hides field B; of A's defaults, the blank and space-only entries are expected to
            ' be dropped, leaving Acme and Beta, with the first, Acme, shown in place of the
            ' record's Old.
            UseSettings("Client;NO;Project", "Acme; ;Beta;;")
            Dim id As String = data.AddRecord(data.MakeFile("clip.mpg", 10), "Clip", "1999", "", "Old")
            data.ShowWindow()
            data.SelectRecord(id)
            Dim seen As String = Nothing
            TestData.WhenShown(Of EditRecord)(
                Sub(dialog)
                    ' f4 is read while the dialog is open, after EditRecord_Click has written the
                    ' user's name there as the lock.
                    seen = String.Join("|", dialog.UiLabelUserFieldA.Text, dialog.UiComboBoxUserValuesA.Text, String.Join(",", dialog.UiComboBoxUserValuesA.Items.Cast(Of Object)()),
                                       dialog.UiLabelUserFieldB.Text, dialog.UiComboBoxUserValuesB.Text, dialog.UiLabelUserFieldC.Text, dialog.UiTextBoxName.Text, data.Field("f4", id))
                    dialog.UiTextBoxName.Text = "Clip Two"
                    dialog.UiComboBoxUserValuesC.Text = "Indexer"
                    TestData.Click(dialog.UiButtonSave)
                End Sub)
            data.ClickEntry("Edit Record...")

            ' Field B's label and value are empty because NO hides it.
            Assert.Equal("Client|Acme|Acme,Beta|||Project|Clip|" & Environment.UserName, seen)
            ' The f4 expected after Save is empty: the lock is released.
            Assert.Equal("Clip Two|Acme|Indexer|", String.Join("|", data.Field("name", id), data.Field("userfieldavalue", id), data.Field("userfieldcvalue", id), data.Field("f4", id)))
            ' On OK, EditRecord_Click refills the list and reloads the record, so the only row's
            ' Name column shows the saved name.
            Assert.Equal("Clip Two", data.Window.ListViewRecords.Items(0).SubItems(1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub CancelUnlocksAndSavesNothing()
        Using data As New TestData
            UseSettings("A;B;C", ";;;;")
            Dim id As String = data.AddRecord(data.MakeFile("a.txt", 10), "Name")
            data.ShowWindow()
            data.SelectRecord(id)
            TestData.WhenShown(Of EditRecord)(
                Sub(dialog)
                    dialog.UiTextBoxName.Text = "Changed"
                    TestData.Click(dialog.UiButtonCancel)
                End Sub)
            data.ClickEntry("Edit Record...")

            ' Cancel leaves the name as it was and still clears the lock in f4.
            Assert.Equal("Name|", data.Field("name", id) & "|" & data.Field("f4", id))
        End Using
    End Sub

    ''' <summary>
    ''' The record's own field name wins over the setting's; "no" in any case hides a field; a
    ''' blank first default leaves the record's value.
    ''' </summary>
    <Fact>
    Public Sub RecordsOwnNameWinsAndNoInAnyCaseHidesAField()
        Using data As New TestData
            ' nO hides B as NO does; the first default is a single space, so the record's own
            ' value Own stays, and only Second is listed.
            UseSettings("Client;nO;Project", " ;Second;;;")
            Dim id As String = data.AddRecord(data.MakeFile("a.txt", 10), "Name", "", "Customer", "Own")
            data.ShowWindow()
            data.SelectRecord(id)
            Dim seen As String = Nothing
            TestData.WhenShown(Of EditRecord)(
                Sub(dialog)
                    seen = String.Join("|", dialog.UiLabelUserFieldA.Text, dialog.UiComboBoxUserValuesA.Text, dialog.UiComboBoxUserValuesA.Items.Count, dialog.UiLabelUserFieldB.Text)
                    dialog.Close()
                End Sub)
            data.ClickEntry("Edit Record...")

            Assert.Equal("Customer|Own|1|", seen)
        End Using
    End Sub

    <Fact>
    Public Sub EnterSavesExceptFromTheNameBox()
        Using data As New TestData
            UseSettings("A;B;C", ";;;;")
            Dim id As String = data.AddRecord(data.MakeFile("a.txt", 10), "Name")
            data.ShowWindow()
            data.SelectRecord(id)
            Dim stillOpen As Boolean
            TestData.WhenShown(Of EditRecord)(
                Sub(dialog)
                    ' Focus followed by DoEvents lets the focus change be processed before Enter
                    ' is raised on the form itself.
                    dialog.UiTextBoxName.Focus()
                    Application.DoEvents()
                    dialog.UiTextBoxName.Text = "In Name Box"
                    TestData.Raise(dialog, "KeyDown", New KeyEventArgs(Keys.Enter))
                    ' Enter from the name box must neither close the dialog nor write the typed
                    ' name.
                    stillOpen = dialog.Visible AndAlso data.Field("name", id) = "Name"
                    dialog.UiTextBoxYear.Focus()
                    Application.DoEvents()
                    TestData.Raise(dialog, "KeyDown", New KeyEventArgs(Keys.Enter))
                End Sub)
            data.ClickEntry("Edit Record...")

            Assert.True(stillOpen)
            ' The name typed earlier is saved by the second Enter, raised with the year box
            ' focused.
            Assert.Equal("In Name Box", data.Field("name", id))
        End Using
    End Sub

End Class
