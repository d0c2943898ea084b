' InitializeComponent builds the window, and Load does nothing. StartModule shows it and pumps
' messages once, then closes it after the main window is built.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports Infralution.Licensing

#End Region

Public Class Splash

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " Event Procedures "

    Private Sub Splash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#End Region

End Class
