''' <summary>
''' A database and files made for a test in a temp folder, opened through the program's own
''' OpenDatabase, and the main window over it.
''' </summary>
Public Class TestData
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "IndexerTests", Guid.NewGuid().ToString("N"))
    Public Window As MainMDI

    ''' <summary>
    ''' The control library's evaluation shows its licence form, modal, when the form its banner went
    ''' with closes: this closes it, as the user does.
    ''' </summary>
    Private ReadOnly LicenceCloser As New Timer With {.Interval = 50}

    Public Sub New()
        AddHandler LicenceCloser.Tick, Sub()
                                          For Each form As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "SharpUILicenseForm" AndAlso f.Visible).ToList()
                                              form.Close()
                                          Next
                                      End Sub
        LicenceCloser.Start()
        Directory.CreateDirectory(Folder)
        OpenDatabase(Path.Combine(Folder, "Collection.vdb"))
    End Sub

    ''' <summary>
    ''' A file of the given size in the test's folder.
    ''' </summary>
    Public Function MakeFile(ByVal name As String, ByVal size As Integer) As String
        Dim filename As String = Path.Combine(Folder, name)
        File.WriteAllBytes(filename, New Byte(size - 1) {})
        Return filename
    End Function

    ''' <summary>
    ''' Adds a record for the file and gives its id.
    ''' </summary>
    Public Function AddRecord(ByVal filename As String, Optional ByVal name As String = "", Optional ByVal year As String = "", _
                              Optional ByVal userFieldAName As String = "", Optional ByVal userFieldAValue As String = "", Optional ByVal f4 As String = "") As String
        Dim p As New Collection
        p.Add(filename, "@Filename")
        p.Add(name, "@Name")
        p.Add(year, "@Year")
        p.Add(userFieldAName, "@AName")
        p.Add(userFieldAValue, "@AValue")
        p.Add(f4, "@F4")
        ExecuteNonQuery("insert into dataentry (filename, name, year, userfieldaname, userfieldavalue, f4) values (@Filename, @Name, @Year, @AName, @AValue, @F4)", p)
        Return ExecuteQuery("select max(recordid) from dataentry", New Collection, 1)(0)(0)
    End Function

    Public Function Field(ByVal column As String, ByVal recordid As String) As String
        Dim p As New Collection
        p.Add(recordid, "@RecordID")
        Return ExecuteQuery("select " & column & " from dataentry where recordid = @RecordID", p, 1)(0)(0)
    End Function

    ''' <summary>
    ''' The main window, shown, listing the database's records.
    ''' </summary>
    Public Function ShowWindow() As MainMDI
        Window = New MainMDI()
        Window.Show()
        Application.DoEvents()
        Return Window
    End Function

    ''' <summary>
    ''' Selects the record in the main window's list, as a click on it does.
    ''' </summary>
    Public Sub SelectRecord(ByVal recordid As String)
        Window.ListViewRecords.Items.Cast(Of ListViewItem)().First(Function(item) item.Tag.ToString = recordid).Selected = True
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clicks the Record menu's entry of this text.
    ''' </summary>
    Public Sub ClickEntry(ByVal text As String)
        Window.RecordMenu.DropDownItems.Cast(Of ToolStripItem)().First(Function(item) item.Text = text).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs the action on the first open form of type T once it shows (for a modal dialog, inside
    ''' its loop), then goes on with what opened it.
    ''' </summary>
    Public Shared Sub WhenShown(Of T As Form)(ByVal action As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim form As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If form IsNot Nothing Then
                                       timer.Stop()
                                       timer.Dispose()
                                       action(form)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Calls the control's protected On<name> with the event's arguments, as the user's click, key or
    ''' mouse does.
    ''' </summary>
    Public Shared Sub Raise(ByVal control As Control, ByVal name As String, ByVal e As EventArgs)
        control.GetType().GetMethod("On" & name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public, Nothing, New Type() {e.GetType()}, Nothing) _
            .Invoke(control, New Object() {e})
        Application.DoEvents()
    End Sub

    Public Shared Sub Click(ByVal control As Control)
        Raise(control, "Click", EventArgs.Empty)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Window IsNot Nothing Then
            Window.Close()
            Window.Dispose()
        End If
        VistaDB.VistaDBConnectionManager.Connection.Dispose()
        VistaDB.VistaDBConnectionManager.Connection = Nothing
        LicenceCloser.Dispose()
        Directory.Delete(Folder, True)
    End Sub

End Class
