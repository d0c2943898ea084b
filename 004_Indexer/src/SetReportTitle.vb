' Builds the dialog through InitializeComponent, which must run first because the UiButtonOK and
' UiButtonCancel controls its handlers are bound to come from the designer. The Load, OK, Cancel
' and KeyDown handlers all have empty bodies, so this code does nothing in response to clicks or
' keys.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports Crownwood.DotNetMagic.Controls
Imports DataDynamics.SharpUI.Input

#End Region

Public Class SetReportTitle

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " Event Procedures "

    Private Sub SetReportTitle_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub UiButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiButtonOK.Click

    End Sub

    Private Sub SetReportTitle_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown

    End Sub

    Private Sub UiButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UiButtonCancel.Click

    End Sub

#End Region

End Class
