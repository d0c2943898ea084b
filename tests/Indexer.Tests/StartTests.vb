''' <summary>
''' The start: the splash screen, then the main window on the database used last, which runs until
''' it is closed.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainShowsTheMainWindowAndEndsWhenItCloses()
        Using data As New TestData
            data.AddRecord(data.MakeFile("a.txt", 1))
            Dim shown As MainMDI = Nothing
            ' The timer ticks from the message loop that Main runs. Once the main window is
            ' visible, the tick stops the timer, keeps the window and closes it, and that close is
            ' what lets Main return.
            Using timer As New Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub()
                                           If CurrentMDI IsNot Nothing AndAlso CurrentMDI.Visible Then
                                               timer.Stop()
                                               shown = CurrentMDI
                                               CurrentMDI.Close()
                                           End If
                                       End Sub
                ' Cleared first so that a window left from an earlier test cannot satisfy the
                ' tick.
                CurrentMDI = Nothing
                timer.Start()
                StartModule.Main()
            End Using

            ' After Main returns, the splash must also be gone, and the window must have listed
            ' the single record.
            Assert.NotNull(shown)
            Assert.Same(shown, UiWindowManager.MDIContainer)
            Assert.Empty(Application.OpenForms.OfType(Of Splash)())
            Assert.Equal("a.txt", shown.ListViewRecords.Items.Cast(Of ListViewItem)().Single().Text)
        End Using
    End Sub

End Class
