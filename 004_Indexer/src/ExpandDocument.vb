' Shows a document file in a preview window with zoom, page and search controls. The file path
' comes from the form's Tag. Load calls LoadDocument, which fills the file-size and saved-date
' labels, loads the text, and picks a slider range and starting value from the document length.
' The slider handlers turn that value into the TextControl zoom, doubling it for short texts. The
' search box and button run Find with or without case matching. The navigation button on the
' shared currentmdi form decides whether page information is shown.
Imports System.Reflection.Assembly
Imports DataDynamics.SharpUI
Imports TXTextControl

Public Class ExpandDocument

#Region "Private Members"

#End Region

#Region "Public Members"
#End Region

#Region "Properties"
#End Region

#Region "Procedures and Functions"

    Public Sub LoadDocument()

        FileSizeLabel.Text = GetFileSize(Me.Tag.ToString)
        FileSavedLabel.Text = GetFileSaveDate(Me.Tag.ToString)

        ' Tries the internal Unicode format first and falls back to auto-detection on any
        ' exception, so files in other formats still open.
        Try
            TextControl1.Load(Me.Tag.ToString, StreamType.InternalUnicodeFormat)
        Catch ex As Exception
            TextControl1.Load(Me.Tag.ToString, StreamType.AutoDetect)
        End Try

        ' Texts under 400 characters get a 25-step slider; all others get 100.
        If TextControl1.Length < 400 Then
            UiSlider1.Maximum = 25
        ElseIf TextControl1.Length >= 400 Then
            UiSlider1.Maximum = 100
        End If

        ' The starting value depends on length: for example, 1000 characters gives 75. At 10000
        ' characters or more no branch matches, so the slider keeps its current value.
        If TextControl1.Length < 400 Then
            UiSlider1.Value = 25
        ElseIf TextControl1.Length < 1500 Then
            UiSlider1.Value = 75
        ElseIf TextControl1.Length < 5000 Then
            UiSlider1.Value = 100
        ElseIf TextControl1.Length < 10000 Then
            UiSlider1.Value = 50
        End If

        ' The label shows twice the slider value; Str adds a leading space, so a value of 75 reads
        ' " 150 %".
        UiZoomLabel.Text = (Str(UiSlider1.Value * 2) & " %")

        ' The page label and its tooltip are set only while the navigation toolbar button on
        ' currentmdi is checked.
        If currentmdi.ToolStripButtonNavigation.Checked = True Then

            PageLabel.Visible = TextControl1.AutoPageSwitch
            Me.ToolTip1.SetToolTip(Me.PageLabel, (Str(TextControl1.CurrentPage) & " of " & Str(TextControl1.PageCount)))



        End If



        UiSlider1.Visible = True
        TextControl1.Visible = True
    End Sub

#End Region

#Region "Form Events"
    Private Sub ExpandDocument_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UiButtonCancel.Focus()
        LoadDocument()
        ' Runs after LoadDocument so the tooltip reflects the value that LoadDocument chose.
        Me.ToolTip1.SetToolTip(Me.UiSlider1, (Str(UiSlider1.Value * 2) & " %"))
    End Sub

    Private Sub UiButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiButtonCancel.Click
        Me.Hide()
    End Sub

    Private Sub UiSlider1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiSlider1.Scroll
        ' Texts under 1500 characters zoom at twice the slider value and longer ones at the value
        ' itself: for 3000 characters and a value of 60, ZoomFactor is 60.
        If TextControl1.Length < 1500 Then
            TextControl1.ZoomFactor = UiSlider1.Value * 2
        Else
            TextControl1.ZoomFactor = UiSlider1.Value
        End If

        UiZoomLabel.Text = (Str(UiSlider1.Value * 2) & " %")
    End Sub

    Private Sub UiSlider1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiSlider1.ValueChanged
        ' Ignores slider changes while the form is not visible; otherwise it applies the same zoom
        ' rule as the Scroll handler.
        If Me.Visible = False Then Exit Sub
        UiZoomLabel.Text = (Str(UiSlider1.Value * 2) & " %")
        If TextControl1.Length < 1500 Then
            TextControl1.ZoomFactor = UiSlider1.Value * 2
        Else
            TextControl1.ZoomFactor = UiSlider1.Value
        End If
    End Sub

    Private Sub TextControl1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextControl1.Scroll
        ' Keeps the page label current while scrolling, under the same navigation-button condition
        ' as LoadDocument.
        If currentmdi.ToolStripButtonNavigation.Checked = True Then
            Me.PageLabel.Text = ("Page " & Str(TextControl1.CurrentPage) & " of " & Str(TextControl1.PageCount))
        End If
    End Sub

    Private Sub UiButtonSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiButtonSearch.Click
        ' A case-sensitive search passes FindOptions.MatchCase; otherwise Find runs with its
        ' default options.
        If UiCheckBoxCaseSensitive.Checked = True Then
            Dim searchText As String = UiTextBoxSearch.Text
            TextControl1.Find(searchText, -1, FindOptions.MatchCase)

        ElseIf UiCheckBoxCaseSensitive.Checked = False Then
            Dim searchText As String = UiTextBoxSearch.Text
            TextControl1.Find(searchText)
        End If
    End Sub

    Private Sub UiTextBoxSearch_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UiTextBoxSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Stops the Enter keystroke from reaching the text box, then runs the same search as
            ' the Search button.
            e.SuppressKeyPress = True
            If UiCheckBoxCaseSensitive.Checked = True Then
                Dim searchText As String = UiTextBoxSearch.Text
                TextControl1.Find(searchText, -1, FindOptions.MatchCase)

            ElseIf UiCheckBoxCaseSensitive.Checked = False Then
                Dim searchText As String = UiTextBoxSearch.Text
                TextControl1.Find(searchText)
            End If
        End If
    End Sub

    Private Sub ExpandDocument_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
    End Sub

#End Region

End Class
