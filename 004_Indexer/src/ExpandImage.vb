' Shows an image file in a popup with its file size, saved date and pixel dimensions, and lets the
' user drag the picture to scroll it. The file path comes from the form's Tag. Load calls
' LoadImage and then ImageSize, which fits the form and scroll panel to the image when the
' actual-size box is checked. MouseDown stores the grab point in InitialStartLocation, and
' MouseMove uses it to shift the panel's scroll position.
Imports System.Reflection.Assembly
Imports DataDynamics.SharpUI

Public Class ExpandImage

#Region "Private Members"
    ''' <summary>
    ''' Pointer position inside the picture at the last mouse-down, used as the drag origin by
    ''' MouseMove.
    ''' </summary>
    Dim InitialStartLocation As Point

#End Region
#Region "Procedures and Functions"
    Private Sub LoadImage()
        ' Image.FromFile keeps the file open for as long as the image exists.
        Me.PictureBox1.Image = Image.FromFile(Me.Tag)
        FileSizeLabel.Text = GetFileSize(Me.Tag.ToString)
        FileSavedLabel.Text = GetFileSaveDate(Me.Tag.ToString)
        ' Dimensions are shown height first, then width.
        SizeLabel.Text = (Me.PictureBox1.Image.Height & ", " & Me.PictureBox1.Image.Width)


    End Sub

    Private Sub ImageSize()
        ' Acts only when the box is checked; unchecking leaves the current layout in place.
        If UiCheckBoxActualSize.Checked = True Then

            ' For example, an 800x300 image gives a client area of 820x395, a panel width of 815
            ' and, because 300 is under 400, a panel height of 304.
            Me.ClientSize = New System.Drawing.Size(PictureBox1.Image.Width + 20, PictureBox1.Image.Height + 95)
            Me.UiCheckBoxActualSize.Location = New System.Drawing.Point(Me.ClientSize.Width - 40, 8)
            Me.UiButtonCancel.Location = New System.Drawing.Point(Me.ClientSize.Width - 100, 18)
            Me.SizeLabel.Width = PictureBox1.Image.Width
            Me.FileSizeLabel.Width = PictureBox1.Image.Width
            Me.FileSavedLabel.Width = PictureBox1.Image.Width

            ' A width of exactly 500, or a height of exactly 400 below, matches neither branch and
            ' leaves that panel dimension unchanged.
            If PictureBox1.Image.Width < 500 Then
                Me.Panel1.Width = 560
            ElseIf PictureBox1.Image.Width > 500 Then
                Me.Panel1.Width = PictureBox1.Image.Width + 15
            End If

            If PictureBox1.Image.Height < 400 Then
                Me.Panel1.Height = 304
            ElseIf PictureBox1.Image.Height > 400 Then
                Me.Panel1.Height = PictureBox1.Image.Height + 15
            End If

        End If

    End Sub

#End Region

#Region "Form Events"
    Private Sub ExpandImage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.UiButtonCancel.Focus()
        LoadImage()
        ImageSize()

    End Sub

    Private Sub UiCheckBoxActualSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UiCheckBoxActualSize.CheckedChanged
        ImageSize()

    End Sub

    Private Sub UiButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiButtonCancel.Click
        Me.Hide()
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter

    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        Me.InitialStartLocation = New Point(e.X, e.Y)
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            ' AutoScrollPosition reads back negative offsets but is set with positive ones, so the
            ' getter is negated. Subtracting the pointer's travel then moves the content with the
            ' pointer: if scrolled to x=100 and dragged 10 pixels right, the new x is 90.
            Me.Panel1.AutoScrollPosition = New Point(-Panel1.AutoScrollPosition.X - (e.X - InitialStartLocation.X), -Me.Panel1.AutoScrollPosition.Y - (e.Y - Me.InitialStartLocation.Y))


        End If

    End Sub

    Private Sub ExpandImage_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        ' Hides the popup as soon as focus moves elsewhere.
        Me.Hide()
    End Sub

#End Region

End Class
