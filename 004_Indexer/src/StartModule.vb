#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

#End Region

''' <summary>
''' The program's start: the splash screen while the main window is made, then the main window.
''' </summary>
Public Module StartModule

    Public Sub Main()
        Application.EnableVisualStyles()
        Dim splashScreen As New Splash()
        splashScreen.Show()
        Application.DoEvents()
        Dim mainWindow As New MainMDI()
        splashScreen.Close()
        Application.Run(mainWindow)
    End Sub

End Module
