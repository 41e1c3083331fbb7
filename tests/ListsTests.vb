''' <summary>
''' Checks the Lists DAL, whose Save takes an optional dotted namespace that becomes nested folders
''' under Lists. Each test starts from emptied folders, saves lists built by NewList, and checks
''' either the files on disk or what Read, ReadAll, Delete and DoesTestCaseParticipateInList return.
''' </summary>
Public Class ListsTests

    Private ReadOnly listsDAL As IDAL.Lists = New Lists()

    Public Sub New()
        EmptyFolders()
    End Sub

    <Fact>
    Public Sub Save_AtTheTopAndIntoANewNamespace_ThenReadByGID()
        Dim topList As BE.Lists = NewList("Smoke", Guid.NewGuid(), Guid.NewGuid())
        Dim namespaceList As BE.Lists = NewList("Login", Guid.NewGuid())
        listsDAL.Save(Session, topList)
        ' The namespace "Smoke.Login" is expected to become the folders Lists\Smoke\Login, neither
        ' of which exists before this call.
        listsDAL.Save(Session, namespaceList, "Smoke.Login")

        Assert.True(IO.File.Exists(FilePath("Lists", "Smoke", "Login", GIDOf(namespaceList).ToString() & ".xml")))
        Dim readList As BE.Lists = listsDAL.Read(Session, GIDOf(topList))
        Assert.Equal({"Smoke"}, NamesOf(readList._Lists))
        ' The two test case GIDs gave two ListItems rows, and they must come back linked to the
        ' list row through the dataset's relation.
        Assert.Equal(2, CType(readList._Lists.Rows(0), BE.Lists.ListsRow).GetListItemsRows().Length)
        Assert.Equal({"Login"}, NamesOf(listsDAL.Read(Session, GIDOf(namespaceList))._Lists))
    End Sub

    <Fact>
    Public Sub ReadAll_ReadsTheWholeTreeOrOneNamespaceFolderOnly()
        listsDAL.Save(Session, NewList("Top"))
        listsDAL.Save(Session, NewList("Smoke"), "Smoke")
        listsDAL.Save(Session, NewList("Login"), "Smoke.Login")

        Assert.Equal({"Login", "Smoke", "Top"}, NamesOf(listsDAL.ReadAll(Session)._Lists))
        Assert.Equal({"Smoke"}, NamesOf(listsDAL.ReadAll(Session, "Smoke")._Lists))
        ' An empty namespace reads only the top folder, unlike the call with no namespace, which
        ' reads the whole tree.
        Assert.Equal({"Top"}, NamesOf(listsDAL.ReadAll(Session, String.Empty)._Lists))
    End Sub

    <Fact>
    Public Sub Delete_RemovesOnlyTheListOfThatGID()
        Dim deleted As BE.Lists = NewList("Old")
        listsDAL.Save(Session, deleted, "Smoke")
        listsDAL.Save(Session, NewList("Kept"))

        ' The list to delete sits in the Smoke folder, so Delete has to look below the top folder.
        listsDAL.Delete(Session, GIDOf(deleted))

        Assert.Null(listsDAL.Read(Session, GIDOf(deleted)))
        Assert.Equal({"Kept"}, NamesOf(listsDAL.ReadAll(Session)._Lists))
    End Sub

    <Fact>
    Public Sub DoesTestCaseParticipateInList_LooksThroughTheTreeAndSkipsItemsWithoutATestCase()
        Dim testCaseGID As Guid = Guid.NewGuid()
        ' An item saved with no fTestCaseGID must not stop the search, and the matching GID sits
        ' two folders deep.
        listsDAL.Save(Session, NewList("Empty item", New Guid?()))
        listsDAL.Save(Session, NewList("Smoke", Guid.NewGuid(), testCaseGID), "Smoke.Login")

        Assert.True(listsDAL.DoesTestCaseParticipateInList(Session, testCaseGID))
        Assert.False(listsDAL.DoesTestCaseParticipateInList(Session, Guid.NewGuid()))
    End Sub

End Class
