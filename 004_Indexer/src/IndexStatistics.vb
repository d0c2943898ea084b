Option Strict On
Option Explicit On

Imports DataDynamics.SharpUI.Input
Imports VistaDB.Provider

Public Class IndexStatistics

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        'DO NOT REMOVE OR MODIFY.
        InitializeComponent()
    End Sub

    Private Sub UiButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UiButtonOK.Click
        Me.Dispose()
        Me.Close()
        Me.Hide()
    End Sub

    Public Sub FetchData()

    End Sub

    Private Sub IndexStatistics_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Center form which has been opened within the mainmenu form
        Dim parentLocation As Point = ParentForm.Location
        ' Centres on ParentForm, which must be set: a parent at (100, 50) sized 800x600 and a
        ' 400x300 form give (300, 200).
        Location = New Point((parentLocation.X + ParentForm.Width \ 2) - Width \ 2, (parentLocation.Y + ParentForm.Height \ 2) - Height \ 2)

    End Sub

End Class
