Imports System.IO
Imports System.Text.RegularExpressions
Imports VistaDB.Provider

''' <summary>
''' The program's data: the open database, the record, settings and collection the dialogs work on,
''' and the helpers they share.
''' </summary>
Public Module DataModule

    ''' <summary>
    ''' The main window, also reached as UiWindowManager.MDIContainer.
    ''' </summary>
    Public CurrentMDI As MainMDI
    Public CurrentRecord As New IndexRecord
    Public CurrentSettings As New IndexSettings
    Public CurrentCollection As New IndexCollection

    ''' <summary>
    ''' The schema a new database is made with, shipped beside the program.
    ''' </summary>
    Public ReadOnly SchemaFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Indexer.sql")

    ''' <summary>
    ''' Opens the database file, making it from the schema when it doesn't exist yet; the collection
    ''' takes the file's name as its title and its folder as its location.
    ''' </summary>
    Public Sub OpenDatabase(ByVal filename As String)
        Dim isNew As Boolean = Not File.Exists(filename)
        VistaDB.VistaDBConnectionManager.Connection = New VistaDBConnection("Data Source=" & filename)
        If isNew Then
            ExecuteNonQuery(File.ReadAllText(SchemaFile), New Collection)
        End If
        CurrentCollection.CollTitle = Path.GetFileNameWithoutExtension(filename)
        CurrentCollection.PhysicalLocation = Path.GetDirectoryName(Path.GetFullPath(filename))
        My.Settings.MRUList1 = filename
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Runs the statement with the values of p bound to its @ names (the collection's keys).
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sql As String, ByVal p As Collection) As Integer
        Using command As VistaDB.IVistaDBCommand = VistaDB.VistaDBConnectionManager.Connection.CreateCommand(sql)
            AddParameters(command, sql, p)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Runs the query with the values of p bound to its @ names and gives each row's first columns
    ''' as text.
    ''' </summary>
    Public Function ExecuteQuery(ByVal sql As String, ByVal p As Collection, ByVal columns As Integer) As List(Of String())
        Dim rows As New List(Of String())
        Using command As VistaDB.IVistaDBCommand = VistaDB.VistaDBConnectionManager.Connection.CreateCommand(sql)
            AddParameters(command, sql, p)
            Using reader As VistaDB.IVistaDBDataReader = command.ExecuteReader(False)
                While reader.Read()
                    Dim row(columns - 1) As String
                    For i As Integer = 0 To columns - 1
                        row(i) = reader.GetString(i)
                    Next
                    rows.Add(row)
                End While
            End Using
        End Using
        Return rows
    End Function

    Private Sub AddParameters(ByVal command As VistaDB.IVistaDBCommand, ByVal sql As String, ByVal p As Collection)
        For Each name As String In Regex.Matches(sql, "@\w+").Cast(Of Match)().Select(Function(m) m.Value).Distinct()
            command.Parameters.Add(name, p(name))
        Next
    End Sub

    ''' <summary>
    ''' The records of the open database, for the main window's list.
    ''' </summary>
    Public Function GetRecords() As List(Of String())
        Return ExecuteQuery("select recordid, filename, name, year from dataentry order by recordid", New Collection, 4)
    End Function

    ''' <summary>
    ''' Makes the record with this id the current record.
    ''' </summary>
    Public Sub LoadRecord(ByVal recordid As String)
        Dim p As New Collection
        p.Add(recordid, "@RecordID")
        Dim row() As String = ExecuteQuery("select recordid, filename, name, year, comments, userfieldaname, userfieldavalue, userfieldbname, userfieldbvalue, userfieldcname, userfieldcvalue from dataentry where recordid = @RecordID", p, 11)(0)
        CurrentRecord = New IndexRecord With {.RecordID = row(0), .Filename = row(1), .Name = row(2), .Year = row(3), .Comments = row(4), _
            .UserFieldAName = row(5), .UserFieldAValue = row(6), .UserFieldBName = row(7), .UserFieldBValue = row(8), .UserFieldCName = row(9), .UserFieldCValue = row(10)}
    End Sub

    ''' <summary>
    ''' Appends the message, with the time, to the program's error log.
    ''' </summary>
    Public Sub LogError(ByVal message As String)
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Licensing2.LicenseConfig.ProductName)
        Directory.CreateDirectory(folder)
        File.AppendAllText(Path.Combine(folder, "errors.log"), DateTime.Now.ToString() & " " & message & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' True for a value that holds something: not Nothing, not Null and not blank text.
    ''' </summary>
    Public Function IsSomething(ByVal value As Object) As Boolean
        Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso value.ToString.Trim <> ""
    End Function

    ''' <summary>
    ''' The file's size in whole kilobytes, rounded up, e.g. "12 KB".
    ''' </summary>
    Public Function GetFileSize(ByVal filename As String) As String
        Return ((New FileInfo(filename).Length + 1023) \ 1024).ToString() & " KB"
    End Function

    ''' <summary>
    ''' When the file was last saved, as the general date of the current culture.
    ''' </summary>
    Public Function GetFileSaveDate(ByVal filename As String) As String
        Return File.GetLastWriteTime(filename).ToString()
    End Function

    ''' <summary>
    ''' An attribute of a user field: its "Caption" is the name CurrentSettings.UserFieldInUse gives
    ''' it, e.g. "Project" for UserFieldC with "Client;NO;Project".
    ''' </summary>
    Public Function NGet(ByVal field As String, ByVal attribute As String) As String
        Return CurrentSettings.UserFieldInUse.Split(";"c)("ABC".IndexOf(field.Substring(field.Length - 1))).Trim
    End Function

    Public Sub ShowWarningDialog(ByVal message As String, ByVal title As String)
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Gives the main window back its list of records, which the first-use view covered.
    ''' </summary>
    Public Sub CloseFirstUse()
        CurrentMDI.ListViewRecords.Visible = True
    End Sub

    ''' <summary>
    ''' Lets go of the record's file once its viewer is done with it: a viewer holds the file open
    ''' until it is collected, and until then the file can't be moved or deleted.
    ''' </summary>
    Public Sub cleanUpFile()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' 2.54 centimetres to the inch, 72 points to the inch.
    ''' </summary>
    Public Function CentimetersToPoints(ByVal centimeters As Single) As Single
        Return centimeters / 2.54F * 72.0F
    End Function

End Module

''' <summary>
''' A record of the dataentry table.
''' </summary>
Public Class IndexRecord
    Public RecordID As String = ""
    Public Filename As String = ""
    Public Name As String = ""
    Public Year As String = ""
    Public Comments As String = ""
    Public UserFieldAName As String = ""
    Public UserFieldAValue As String = ""
    Public UserFieldBName As String = ""
    Public UserFieldBValue As String = ""
    Public UserFieldCName As String = ""
    Public UserFieldCValue As String = ""
End Class

''' <summary>
''' The user fields' settings: UserFieldInUse names fields A, B and C (NO hides one), and each
''' UserValues list holds five default values; all ';'-separated.
''' </summary>
Public Class IndexSettings
    Public UserFieldInUse As String = "User Field A;User Field B;User Field C"
    Public UserValuesA As String = ";;;;"
    Public UserValuesB As String = ";;;;"
    Public UserValuesC As String = ";;;;"
End Class

''' <summary>
''' The open collection: its title and where it is kept.
''' </summary>
Public Class IndexCollection
    Public CollTitle As String = ""
    Public PhysicalLocation As String = ""
End Class
