''' <summary>
''' The data module's rules that the dialogs rest on.
''' </summary>
Public Class DataModuleTests

    ''' <summary>
    ''' GetFileSize adds 1023 before dividing by 1024: 1 byte gives 1, 1024 bytes give 2047\1024 =
    ''' 1, and 1025 bytes give 2048\1024 = 2.
    ''' </summary>
    <Fact>
    Public Sub FileSizeIsInWholeKilobytesRoundedUp()
        Using data As New TestData
            Assert.Equal("1 KB", GetFileSize(data.MakeFile("a", 1)))
            Assert.Equal("1 KB", GetFileSize(data.MakeFile("b", 1024)))
            Assert.Equal("2 KB", GetFileSize(data.MakeFile("c", 1025)))
        End Using
    End Sub

    <Fact>
    Public Sub IsSomethingIsFalseForNothingNullAndBlank()
        ' The AndAlso chain stops at the first failing test: Nothing, then DBNull, then text that
        ' trims to empty.
        Assert.False(IsSomething(Nothing))
        Assert.False(IsSomething(DBNull.Value))
        Assert.False(IsSomething("  "))
        Assert.True(IsSomething("Client"))
    End Sub

    <Fact>
    Public Sub ExecuteNonQueryBindsTheCollectionsValuesByTheStatementsNames()
        Using data As New TestData
            Dim id As String = data.AddRecord("a.txt", "Before")
            Dim p As New Collection
            ' The key's case differs from @RecordID, and @Name occurs twice; each distinct name is
            ' bound once, found in a Collection whose keys ignore case.
            p.Add(id, "@recordid")
            p.Add("it's", "@Name")
            Assert.Equal(1, ExecuteNonQuery("update dataentry set name = @Name, comments = @Name where recordid = @RecordID", p))
            Assert.Equal("it's|it's", data.Field("name", id) & "|" & data.Field("comments", id))
        End Using
    End Sub

    <Fact>
    Public Sub CaptionOfAUserFieldIsItsNameInUse()
        ' NGet picks split part 0 for A and part 2 for C, then trims the spaces around it.
        CurrentSettings = New IndexSettings With {.UserFieldInUse = "Client; NO ;Project"}
        Assert.Equal("Client", NGet("UserFieldA", "Caption"))
        Assert.Equal("Project", NGet("UserFieldC", "Caption"))
    End Sub

End Class
