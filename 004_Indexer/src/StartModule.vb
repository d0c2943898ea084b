#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

#End Region

''' <summary>
''' The program's start: the splash screen, then the main window.
''' </summary>
Public Module StartModule

    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New Splash())
    End Sub

End Module
