''' <summary>
''' The rules that the DAL classes share: what Save writes, which copy Read finds, and how files
''' with missing or bad values read.
''' </summary>
Public Class RulesTests

    Private ReadOnly actionsDAL As IDAL.Actions = New Actions()
    Private ReadOnly listsDAL As IDAL.Lists = New Lists()
    Private ReadOnly setsDAL As IDAL.Sets = New Sets()
    Private ReadOnly testCasesDAL As IDAL.TestCases = New TestCases()

    Public Sub New()
        EmptyFolders()
    End Sub

    <Fact>
    Public Sub Save_WritesNothingUnlessTheDataSetHoldsExactlyOneRow()
        Dim twoTestCases As BE.TestCases = NewTestCase("First", Nothing)
        ' Merge adds the second test case's row, so _TestCases holds two rows; the Lists dataset
        ' is built the same way.
        twoTestCases.Merge(NewTestCase("Second", Nothing))
        Dim twoLists As BE.Lists = NewList("First")
        twoLists.Merge(NewList("Second"))

        ' Each Save here gets either zero or two main rows, including the calls with a namespace.
        actionsDAL.Save(Session, New BE.Actions())
        listsDAL.Save(Session, twoLists, "Smoke")
        testCasesDAL.Save(Session, twoTestCases)
        testCasesDAL.Save(Session, New BE.TestCases(), "Login")

        ' GetFileSystemEntries counts folders as well as files, so a namespace folder made before
        ' the row count is checked would also fail these asserts.
        Assert.Empty(IO.Directory.GetFileSystemEntries(FilePath("Actions")))
        Assert.Empty(IO.Directory.GetFileSystemEntries(FilePath("Lists")))
        Assert.Empty(IO.Directory.GetFileSystemEntries(FilePath("TestCases")))
    End Sub

    <Fact>
    Public Sub ReadAndDelete_PreferTheShallowerCopyAndSkipFilesNotNamedByAGID()
        Dim deepTestCase As BE.TestCases = NewTestCase("Deep", Nothing)
        testCasesDAL.Save(Session, deepTestCase, "Login")
        ' The same GID is saved again at the top under a new name, leaving two files with one GID:
        ' Login\GID.xml holding Deep and GID.xml holding Top.
        CType(deepTestCase._TestCases.Rows(0), BE.TestCases.TestCasesRow).Name = "Top"
        testCasesDAL.Save(Session, deepTestCase)
        Dim deepList As BE.Lists = NewList("Deep")
        listsDAL.Save(Session, deepList, "Smoke")
        CType(deepList._Lists.Rows(0), BE.Lists.ListsRow).Name = "Top"
        listsDAL.Save(Session, deepList)
        ' A file whose name is not a GID must be passed over by Read and Delete rather than make
        ' them fail.
        For Each folder As String In {"Actions", "Lists", "TestCases"}
            IO.File.WriteAllText(FilePath(folder, "notes.txt"), String.Empty)
        Next
        ' Deleting a GID that has no file must not throw.
        listsDAL.Delete(Session, Guid.NewGuid())
        testCasesDAL.Delete(Session, Guid.NewGuid())

        ' Read must return the top-level copy, named Top, not the deeper copy named Deep.
        Assert.Equal({"Top"}, NamesOf(testCasesDAL.Read(Session, GIDOf(deepTestCase))._TestCases))
        Assert.Equal({"Top"}, NamesOf(listsDAL.Read(Session, GIDOf(deepList))._Lists))
        ' A GID with no file must read as Nothing, and this holds for each of the four DAL
        ' classes.
        Assert.Null(actionsDAL.Read(Session, Guid.NewGuid()))
        Assert.Null(listsDAL.Read(Session, Guid.NewGuid()))
        Assert.Null(setsDAL.Read(Session, Guid.NewGuid()))
        Assert.Null(testCasesDAL.Read(Session, Guid.NewGuid()))
    End Sub

    <Fact>
    Public Sub AFileThatFailsToRead_ThrowsApplicationExceptionNamingTheFile()
        Dim badTestCase As String = FilePath("TestCases", Guid.NewGuid().ToString() & ".xml")
        Dim badList As String = FilePath("Lists", Guid.NewGuid().ToString() & ".xml")
        ' The GID element holds text that cannot be read into the dataset's Guid column, so
        ' loading either file fails.
        IO.File.WriteAllText(badTestCase, "<NewDataSet><TestCases><GID>not a GID</GID></TestCases></NewDataSet>")
        IO.File.WriteAllText(badList, "<NewDataSet><Lists><GID>not a GID</GID></Lists></NewDataSet>")

        ' The exception must be an ApplicationException whose message includes the file's name, so
        ' the bad file can be found.
        Assert.Contains(IO.Path.GetFileName(badTestCase), Assert.Throws(Of ApplicationException)(Function() testCasesDAL.ReadAll(Session)).Message)
        Assert.Contains(IO.Path.GetFileName(badList), Assert.Throws(Of ApplicationException)(Function() listsDAL.ReadAll(Session)).Message)
    End Sub

    <Fact>
    Public Sub EmptyParamsReadAsNull_AndMissingFlagsReadAsFalse()
        ' The builders set Params to an empty string and never set Inactive, ExpectedException or
        ' ExecuteInThreads.
        Dim action As BE.Actions = NewAction("Open browser")
        Dim testCase As BE.TestCases = NewTestCase("Login", Nothing, "Open page")
        Dim list As BE.Lists = NewList("Smoke", Guid.NewGuid())
        actionsDAL.Save(Session, action)
        testCasesDAL.Save(Session, testCase)
        listsDAL.Save(Session, list)

        ' An empty Params written to the file must read back as null, not as an empty string.
        Assert.True(actionsDAL.Read(Session, GIDOf(action))._Actions.Rows(0).IsNull("Params"))
        Dim readAction As BE.TestCases.ActionsRow = testCasesDAL.Read(Session, GIDOf(testCase)).Actions.Rows(0)
        Assert.True(readAction.IsNull("Params"))
        ' The typed Boolean properties throw when the column is null, so reading false here means
        ' the missing flags were filled in on read.
        Assert.False(readAction.Inactive)
        Assert.False(readAction.ExpectedException)
        Dim readList As BE.Lists = listsDAL.Read(Session, GIDOf(list))
        Assert.False(CType(readList._Lists.Rows(0), BE.Lists.ListsRow).ExecuteInThreads)
        Assert.False(CType(readList.ListItems.Rows(0), BE.Lists.ListItemsRow).Inactive)
    End Sub

End Class
