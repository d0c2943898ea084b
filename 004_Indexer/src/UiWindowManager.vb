''' <summary>
''' The program's windows: MDIContainer is the main window, the same one as CurrentMDI.
''' </summary>
Public Module UiWindowManager

    Public ReadOnly Property MDIContainer() As MainMDI
        Get
            Return CurrentMDI
        End Get
    End Property

End Module
