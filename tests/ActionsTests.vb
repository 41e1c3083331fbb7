''' <summary>
''' Checks the Actions DAL against the XMLFiles folder by saving actions and then moving one saved
''' file, still named by its GID, into a subfolder by hand. Read by GID is expected to find the
''' moved file as well as the one left in place, while ReadAll is expected to list only the files at
''' the top of the Actions folder.
''' </summary>
Public Class ActionsTests

    Private ReadOnly actionsDAL As IDAL.Actions = New Actions()

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts from emptied folders.
        EmptyFolders()
    End Sub

    <Fact>
    Public Sub Save_ThenRead_FindsTheActionAlsoInASubfolder()
        Dim kept As BE.Actions = NewAction("Open browser")
        Dim moved As BE.Actions = NewAction("Close browser")
        actionsDAL.Save(Session, kept)
        actionsDAL.Save(Session, moved)
        IO.Directory.CreateDirectory(FilePath("Actions", "Web"))
        IO.File.Move(FilePath("Actions", GIDOf(moved).ToString() & ".xml"), FilePath("Actions", "Web", GIDOf(moved).ToString() & ".xml"))

        Assert.Equal({"Open browser"}, NamesOf(actionsDAL.Read(Session, GIDOf(kept))._Actions))
        Assert.Equal({"Close browser"}, NamesOf(actionsDAL.Read(Session, GIDOf(moved))._Actions))
    End Sub

    <Fact>
    Public Sub ReadAll_ReadsTheTopFolderOnly()
        Dim inSubfolder As BE.Actions = NewAction("Close browser")
        actionsDAL.Save(Session, NewAction("Open browser"))
        actionsDAL.Save(Session, NewAction("Type text"))
        actionsDAL.Save(Session, inSubfolder)
        IO.Directory.CreateDirectory(FilePath("Actions", "Web"))
        IO.File.Move(FilePath("Actions", GIDOf(inSubfolder).ToString() & ".xml"), FilePath("Actions", "Web", GIDOf(inSubfolder).ToString() & ".xml"))

        Assert.Equal({"Open browser", "Type text"}, NamesOf(actionsDAL.ReadAll(Session)._Actions))
    End Sub

End Class
