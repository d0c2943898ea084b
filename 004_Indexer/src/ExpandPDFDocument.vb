Imports System.Reflection.Assembly
Imports DataDynamics.SharpUI
Public Class ExpandPDFDocument

#Region "Procedures and Functions"


    Private Sub LoadDocument()
        ' Binds the viewer to the document component on the form. No file is opened here.
        AxgtPDFViewerX1.Document = Me.AxgtPDFDocumentX1
        ' Str adds a leading space for positive numbers, so a slider value of 30 shows " 60 %".
        ' Only the label is set here; the viewer's zoom factor changes only in the slider handler.
        Me.UiZoomLabel.Text = (Str(UiSlider1.Value * 2) & " %")

    End Sub

#End Region
#Region "Form Events"

    Private Sub ExpandPDFDocument_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Focus goes to Cancel before the viewer is bound.
        Me.UiButtonCancel.Focus()
        LoadDocument()
    End Sub

    Private Sub UiButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiButtonCancel.Click
        ' Hiding rather than closing keeps the form instance alive, so it can be shown again.
        Me.Hide()

    End Sub

    ''' <summary>
    ''' A slider value of 30 gives a zoom of 60.
    ''' </summary>
    Private Sub UiSlider1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiSlider1.ValueChanged
        Me.UiZoomLabel.Text = (Str(UiSlider1.Value * 2) & " %")
        ' Uses the same doubling as the label, so the text and the viewer zoom always agree.
        Me.AxgtPDFViewerX1.Presentation.ZoomFactor = UiSlider1.Value * 2

    End Sub

    Private Sub ExpandPDFDocument_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus


    End Sub

    ''' <summary>
    ''' Both LostFocus handlers run when focus leaves, and this one hides the form just as Cancel
    ''' does.
    ''' </summary>
    Private Sub ExpandPDFDocument_LostFocusHide(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        Me.Hide()
    End Sub

    Private Sub ExpandPDFDocument_FormClosed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ExpandPDFDocument_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

    End Sub

#End Region

End Class
