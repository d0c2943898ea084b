''' <summary>
''' Dialog for editing the record held in CurrentRecord. On load it sets the title from the record's
''' file name and fills three optional user fields from CurrentSettings and the record. Save writes
''' the edited values back to the record's dataentry row. Cancel only clears that row's f4 column.
''' Both Save and Cancel close the dialog by setting DialogResult, so the caller sees OK or Cancel.
''' Pressing Enter outside the name box also saves.
''' </summary>
Public Class EditRecord
    ''' <summary>
    ''' Clears the record's lock before closing, so a cancelled edit does not leave the row locked.
    ''' </summary>
    Private Sub UiButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UiButtonCancel.Click
        Call unlockRecord(CurrentRecord.RecordID)
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub UiButtonSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UiButtonSave.Click
        ' DialogResult is set only when the update succeeds, so a failed save keeps the dialog
        ' open.
        Call saveRecord()
    End Sub

    ''' <summary>
    ''' Settings strings are split on ";". UserFieldInUse must have at least three entries, one each
    ''' for fields A to C, and each UserValues list must have at least five, or the indexing below
    ''' throws. For example, with UserFieldInUse "Client;NO;Project", field A is labelled "Client"
    ''' unless the record names it, field B is left untouched, and field C is labelled "Project".
    ''' </summary>
    Private Sub loadUserValues()
        '----------------------------------------------------------------------------
        ' 09.08.2007 - Check for default user values first
        '            - If no default then use sql database
        '----------------------------------------------------------------------------

        ' get the user values from settings (not updated in sql so far ...)
        UiComboBoxUserValuesA.Items.Clear()
        ' Items and text are cleared first so nothing from an earlier load remains, including for
        ' fields that are switched off with "NO".
        UiComboBoxUserValuesB.Items.Clear()
        UiComboBoxUserValuesC.Items.Clear()

        UiComboBoxUserValuesA.Text = ""
        UiComboBoxUserValuesB.Text = ""
        UiComboBoxUserValuesC.Text = ""

        ' Positions 0, 1 and 2 of this list map to fields A, B and C. Any entry other than "NO",
        ' in any letter case, turns the field on and doubles as its default label.
        Dim arrUserFieldInUseList = CurrentSettings.UserFieldInUse.Split(";")
        Dim arrUserValuesAList = CurrentSettings.UserValuesA.Split(";")
        Dim arrUserValuesBList = CurrentSettings.UserValuesB.Split(";")
        Dim arrUserValuesCList = CurrentSettings.UserValuesC.Split(";")

        ' User Field A
        If arrUserFieldInUseList(0).Trim.ToUpper <> "NO" Then

            ' A field name stored on the record takes precedence over the label from settings.
            If IsSomething(CurrentRecord.UserFieldAName) Then
                UiLabelUserFieldA.Text = CurrentRecord.UserFieldAName
            Else
                UiLabelUserFieldA.Text = arrUserFieldInUseList(0).Trim
            End If

            ' The record's value is shown first, but a non-empty first default below replaces it.
            ' For example, with the value "X" and the defaults "Draft;Final;;;", the box shows
            ' "Draft" and lists Draft and Final.
            UiComboBoxUserValuesA.Text = CurrentRecord.UserFieldAValue

            ' Default Values

            If arrUserValuesAList(0).Trim <> "" Then
                UiComboBoxUserValuesA.Items.Add(arrUserValuesAList(0).Trim)
                UiComboBoxUserValuesA.Text = arrUserValuesAList(0).Trim
            End If
            ' Blank entries after trimming are skipped, so up to five defaults are listed in the
            ' order given.
            If arrUserValuesAList(1).Trim <> "" Then
                UiComboBoxUserValuesA.Items.Add(arrUserValuesAList(1).Trim)
            End If
            If arrUserValuesAList(2).Trim <> "" Then
                UiComboBoxUserValuesA.Items.Add(arrUserValuesAList(2).Trim)
            End If
            If arrUserValuesAList(3).Trim <> "" Then
                UiComboBoxUserValuesA.Items.Add(arrUserValuesAList(3).Trim)
            End If
            If arrUserValuesAList(4).Trim <> "" Then
                UiComboBoxUserValuesA.Items.Add(arrUserValuesAList(4).Trim)
            End If
        End If

        ' User Field B
        If arrUserFieldInUseList(1).Trim.ToUpper <> "NO" Then

            ' Field B follows the same rules as field A, using position 1 of the in-use list.
            If IsSomething(CurrentRecord.UserFieldBName) Then
                UiLabelUserFieldB.Text = CurrentRecord.UserFieldBName
            Else
                UiLabelUserFieldB.Text = arrUserFieldInUseList(1).Trim
            End If

            ' As with field A, a non-empty first default for B replaces this record value.
            UiComboBoxUserValuesB.Text = CurrentRecord.UserFieldBValue

            ' Default Values

            If arrUserValuesBList(0).Trim <> "" Then
                UiComboBoxUserValuesB.Items.Add(arrUserValuesBList(0).Trim)
                UiComboBoxUserValuesB.Text = arrUserValuesBList(0).Trim
            End If
            If arrUserValuesBList(1).Trim <> "" Then
                UiComboBoxUserValuesB.Items.Add(arrUserValuesBList(1).Trim)
            End If
            If arrUserValuesBList(2).Trim <> "" Then
                UiComboBoxUserValuesB.Items.Add(arrUserValuesBList(2).Trim)
            End If
            If arrUserValuesBList(3).Trim <> "" Then
                UiComboBoxUserValuesB.Items.Add(arrUserValuesBList(3).Trim)
            End If
            If arrUserValuesBList(4).Trim <> "" Then
                UiComboBoxUserValuesB.Items.Add(arrUserValuesBList(4).Trim)
            End If
        End If

        ' User Field C
        If arrUserFieldInUseList(2).Trim.ToUpper <> "NO" Then

            ' Field C follows the same rules, using position 2 of the in-use list.
            If IsSomething(CurrentRecord.UserFieldCName) Then
                UiLabelUserFieldC.Text = CurrentRecord.UserFieldCName
            Else
                UiLabelUserFieldC.Text = arrUserFieldInUseList(2).Trim
            End If

            ' As with field A, a non-empty first default for C replaces this record value.
            UiComboBoxUserValuesC.Text = CurrentRecord.UserFieldCValue

            ' Default Values

            If arrUserValuesCList(0).Trim <> "" Then
                UiComboBoxUserValuesC.Items.Add(arrUserValuesCList(0).Trim)
                UiComboBoxUserValuesC.Text = arrUserValuesCList(0).Trim
            End If
            If arrUserValuesCList(1).Trim <> "" Then
                UiComboBoxUserValuesC.Items.Add(arrUserValuesCList(1).Trim)
            End If
            If arrUserValuesCList(2).Trim <> "" Then
                UiComboBoxUserValuesC.Items.Add(arrUserValuesCList(2).Trim)
            End If
            If arrUserValuesCList(3).Trim <> "" Then
                UiComboBoxUserValuesC.Items.Add(arrUserValuesCList(3).Trim)
            End If
            If arrUserValuesCList(4).Trim <> "" Then
                UiComboBoxUserValuesC.Items.Add(arrUserValuesCList(4).Trim)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Empties the f4 column of the current row. The row is chosen by CurrentRecord.RecordID. The
    ''' function returns False and logs the error if the update throws.
    ''' </summary>
    Private Function unlockRecord(ByVal recordid As String) As Boolean
        ' set the record to unlocked in the database
        Try
            Dim s As String = "update dataentry set f4 = @F4 where recordid = @RecordID"
            ' Each value is stored with its SQL parameter name as its Collection key.
            Dim p As New Collection
            p.Add("", "@F4")
            p.Add(CurrentRecord.RecordID, "@RecordID")
            ExecuteNonQuery(s, p)
            Return True
        Catch ex As Exception
            LogError("unlockRecord: " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the dialog's values into the record, releases its lock and closes the dialog. Errors
    ''' are logged and leave the dialog open.
    ''' </summary>
    Private Sub saveRecord()
        Try
            Dim s As String = "update dataentry set name = @Name, year = @Year, comments = @Comments, userfieldavalue = @UserFieldAValue, " & _
                "userfieldbvalue = @UserFieldBValue, userfieldcvalue = @UserFieldCValue, f4 = @F4 where recordid = @RecordID"
            Dim p As New Collection
            p.Add(UiTextBoxName.Text, "@Name")
            p.Add(UiTextBoxYear.Text, "@Year")
            p.Add(UiTextBoxComments.Text, "@Comments")
            p.Add(UiComboBoxUserValuesA.Text, "@UserFieldAValue")
            p.Add(UiComboBoxUserValuesB.Text, "@UserFieldBValue")
            p.Add(UiComboBoxUserValuesC.Text, "@UserFieldCValue")
            ' Emptying f4 in the same statement releases the lock as part of the save, so no
            ' separate unlockRecord call is made here.
            p.Add("", "@F4")
            p.Add(CurrentRecord.RecordID, "@RecordID")
            ExecuteNonQuery(s, p)
            ' This line is reached only when ExecuteNonQuery did not throw.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            LogError("saveRecord: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The title is set before the user fields are loaded. Both read CurrentRecord, which must
    ''' already hold the record to edit.
    ''' </summary>
    Private Sub EditRecord_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TitleBar1.Text = "Edit Current Record: " & CurrentRecord.Filename
        Call loadUserValues()
    End Sub

    Private Sub DEDesktop_KeyPressDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter is left to the name box when it has focus and triggers a save everywhere else.
        If Not UiTextBoxName.Focused Then
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                ' SuppressKeyPress stops the KeyPress event that would otherwise follow, including
                ' the system beep.
                e.SuppressKeyPress = True ' disables the bing
                e.Handled = True
                Call saveRecord()
            End If
        End If
    End Sub

End Class
