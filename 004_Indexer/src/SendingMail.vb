' Builds the form through its designer's InitializeComponent. The Load handler is empty, so
' everything the form shows comes from designer settings.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports DataDynamics.SharpUI.Input

#End Region

Public Class SendingMail

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " Event Procedures "

    Private Sub SendingMail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#End Region

End Class
