''' <summary>
''' Checks the TestCases DAL. Save takes an optional dotted namespace that becomes nested folders.
''' Read by GID returns a test case together with its Actions rows. The tests also cover ReadAll
''' over the tree or over one folder, ReadAllForExport, Delete, and the wildcard searches. Each test
''' starts from emptied folders, and the search theories compare sorted names joined by commas.
''' </summary>
Public Class TestCasesTests

    Private ReadOnly testCasesDAL As IDAL.TestCases = New TestCases()

    Public Sub New()
        EmptyFolders()
    End Sub

    <Fact>
    Public Sub Save_AtTheTopAndIntoANewNamespace_ThenReadByGID()
        Dim topTestCase As BE.TestCases = NewTestCase("Login", Nothing, "Open page", "Sign in")
        Dim namespaceTestCase As BE.TestCases = NewTestCase("Admin", Nothing, "Open admin page")
        testCasesDAL.Save(Session, topTestCase)
        testCasesDAL.Save(Session, namespaceTestCase, "Login.Admin")

        ' "Login.Admin" must become TestCases\Login\Admin even though no Login folder existed
        ' before this call.
        Assert.True(IO.File.Exists(FilePath("TestCases", "Login", "Admin", GIDOf(namespaceTestCase).ToString() & ".xml")))
        Dim readTestCase As BE.TestCases = testCasesDAL.Read(Session, GIDOf(topTestCase))
        Assert.Equal({"Login"}, NamesOf(readTestCase._TestCases))
        Assert.Equal({"Open page", "Sign in"}, NamesOf(readTestCase.Actions))
        Assert.Equal({"Open admin page"}, NamesOf(testCasesDAL.Read(Session, GIDOf(namespaceTestCase)).Actions))
    End Sub

    <Fact>
    Public Sub ReadAll_ReadsTheWholeTreeOrOneNamespaceFolderOnly()
        testCasesDAL.Save(Session, NewTestCase("Top", Nothing, "Open page"))
        testCasesDAL.Save(Session, NewTestCase("Login", Nothing), "Login")
        testCasesDAL.Save(Session, NewTestCase("Admin", Nothing), "Login.Admin")

        Dim allTestCases As BE.TestCases = testCasesDAL.ReadAll(Session)
        Assert.Equal({"Admin", "Login", "Top"}, NamesOf(allTestCases._TestCases))
        ' The Actions rows of every file read are gathered into one dataset, and only Top was
        ' given an action.
        Assert.Equal({"Open page"}, NamesOf(allTestCases.Actions))
        Assert.Equal({"Login"}, NamesOf(testCasesDAL.ReadAll(Session, "Login")._TestCases))
    End Sub

    <Fact>
    Public Sub ReadAllForExport_StampsEachTestCaseWithTheNamespaceOfItsFolder()
        testCasesDAL.Save(Session, NewTestCase("Top", Nothing))
        testCasesDAL.Save(Session, NewTestCase("Login", Nothing), "Login")
        testCasesDAL.Save(Session, NewTestCase("Admin", Nothing), "Login.Admin")

        Dim exported As BE.TestCases = testCasesDAL.ReadAllForExport(Session)

        ' Sorting by Name descending gives Top, Login, Admin, so the expected namespaces are the
        ' empty string for the top folder, then each folder path joined with dots.
        Assert.Equal({"", "Login", "Login.Admin"}, exported._TestCases.Select("", "Name DESC").Select(Function(row) row("_Namespace").ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub Delete_RemovesOnlyTheTestCaseOfThatGID()
        Dim deleted As BE.TestCases = NewTestCase("Old", Nothing)
        testCasesDAL.Save(Session, deleted, "Login")
        testCasesDAL.Save(Session, NewTestCase("Kept", Nothing))

        testCasesDAL.Delete(Session, GIDOf(deleted))
        ' A GID with no file must be passed over without an error.
        testCasesDAL.Delete(Session, Guid.NewGuid())

        Assert.Null(testCasesDAL.Read(Session, GIDOf(deleted)))
        Assert.Equal({"Kept"}, NamesOf(testCasesDAL.ReadAll(Session)._TestCases))
    End Sub

    ''' <summary>
    ''' Four test cases, one of them with neither name nor description.
    ''' </summary>
    Private Sub SaveSearchedTestCases()
        testCasesDAL.Save(Session, NewTestCase("Login admin", "Signs in as admin"))
        testCasesDAL.Save(Session, NewTestCase("Logout", "Signs out"), "Login")
        testCasesDAL.Save(Session, NewTestCase("Admin login", "Admin signs in"))
        ' The name stays null; NamesOf turns it into an empty string, which sorts first as the
        ' leading empty entry in the expected results.
        testCasesDAL.Save(Session, NewTestCase(Nothing, Nothing))
    End Sub

    ''' <summary>
    ''' A term without * matches as if * ended it, so "log" finds names that start with log, and
    ''' case is ignored. A * counts only at either end, so "lo*in" matches nothing. An empty term
    ''' returns every test case, the nameless one included, while "*" leaves that one out.
    ''' </summary>
    <Theory>
    <InlineData("*login*", "Admin login,Login admin")>
    <InlineData("log*", "Login admin,Logout")>
    <InlineData("log", "Login admin,Logout")>
    <InlineData("*LOGIN", "Admin login")>
    <InlineData("lo*in", "")>
    <InlineData("", ",Admin login,Login admin,Logout")>
    <InlineData("*", "Admin login,Login admin,Logout")>
    Public Sub ReadByName_FollowsTheWildcardRules(ByVal name As String, ByVal expectedNames As String)
        ' Logout is saved in the Login folder, so each expected result that names it shows the
        ' search reaching subfolders.
        SaveSearchedTestCases()

        Assert.Equal(expectedNames, String.Join(",", NamesOf(testCasesDAL.ReadByName(Session, name)._TestCases)))
    End Sub

    ''' <summary>
    ''' The same rules apply to Description, including the empty term that also returns the test
    ''' case with no description.
    ''' </summary>
    <Theory>
    <InlineData("*signs in*", "Admin login,Login admin")>
    <InlineData("signs*", "Login admin,Logout")>
    <InlineData("signs", "Login admin,Logout")>
    <InlineData("*SIGNS IN", "Admin login")>
    <InlineData("", ",Admin login,Login admin,Logout")>
    <InlineData("*", "Admin login,Login admin,Logout")>
    Public Sub ReadByDescription_FollowsTheWildcardRules(ByVal description As String, ByVal expectedNames As String)
        SaveSearchedTestCases()

        Assert.Equal(expectedNames, String.Join(",", NamesOf(testCasesDAL.ReadByDescription(Session, description)._TestCases)))
    End Sub

End Class
