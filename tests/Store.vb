<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The XMLFiles folder beside the test program, which all DAL classes share, and the datasets
''' that the tests save into it.
''' </summary>
Module Store

    Public ReadOnly Session As New Telroro.Framework.Platform.ESSession()
    Public ReadOnly XMLFilesFolder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLFiles")

    ''' <summary>
    ''' Empties Actions, Lists, Sets and TestCases, keeping the folders themselves.
    ''' </summary>
    Public Sub EmptyFolders()
        For Each folder As String In IO.Directory.GetDirectories(XMLFilesFolder)
            For Each file As String In IO.Directory.GetFiles(folder)
                IO.File.Delete(file)
            Next
            For Each subfolder As String In IO.Directory.GetDirectories(folder)
                IO.Directory.Delete(subfolder, True)
            Next
        Next
    End Sub

    Public Function FilePath(ByVal ParamArray parts() As String) As String
        Return IO.Path.Combine(XMLFilesFolder, IO.Path.Combine(parts))
    End Function

    Public Function NewAction(ByVal name As String) As BE.Actions
        Dim actionDataSet As New BE.Actions()
        Dim actionRow As BE.Actions.ActionsRow = actionDataSet._Actions.NewActionsRow()
        actionRow.GID = Guid.NewGuid()
        actionRow.Name = name
        actionRow.Params = String.Empty
        actionDataSet._Actions.AddActionsRow(actionRow)
        Return actionDataSet
    End Function

    ''' <summary>
    ''' A test case with one action a name; a name or description of Nothing stays null.
    ''' </summary>
    Public Function NewTestCase(ByVal name As String, ByVal description As String, ByVal ParamArray actionNames() As String) As BE.TestCases
        Dim testCaseDataSet As New BE.TestCases()
        Dim testCaseRow As BE.TestCases.TestCasesRow = testCaseDataSet._TestCases.NewTestCasesRow()
        testCaseRow.GID = Guid.NewGuid()
        If name IsNot Nothing Then testCaseRow.Name = name
        If description IsNot Nothing Then testCaseRow.Description = description
        testCaseDataSet._TestCases.AddTestCasesRow(testCaseRow)
        For Each actionName As String In actionNames
            Dim actionRow As BE.TestCases.ActionsRow = testCaseDataSet.Actions.NewActionsRow()
            actionRow.GID = Guid.NewGuid()
            actionRow.fTestCaseGID = testCaseRow.GID
            actionRow.Name = actionName
            actionRow.Params = String.Empty
            testCaseDataSet.Actions.AddActionsRow(actionRow)
        Next
        Return testCaseDataSet
    End Function

    ''' <summary>
    ''' A list with one item a test case GID; Nothing makes an item with no fTestCaseGID.
    ''' </summary>
    Public Function NewList(ByVal name As String, ByVal ParamArray testCaseGIDs() As Guid?) As BE.Lists
        Dim listDataSet As New BE.Lists()
        Dim listRow As BE.Lists.ListsRow = listDataSet._Lists.NewListsRow()
        listRow.GID = Guid.NewGuid()
        listRow.Name = name
        listDataSet._Lists.AddListsRow(listRow)
        For Each testCaseGID As Guid? In testCaseGIDs
            Dim listItemRow As BE.Lists.ListItemsRow = listDataSet.ListItems.NewListItemsRow()
            listItemRow.GID = Guid.NewGuid()
            listItemRow.fListGID = listRow.GID
            If testCaseGID.HasValue Then listItemRow.fTestCaseGID = testCaseGID.Value
            listDataSet.ListItems.AddListItemsRow(listItemRow)
        Next
        Return listDataSet
    End Function

    Public Function GIDOf(ByVal entityDataSet As DataSet) As Guid
        Return CType(entityDataSet.Tables(0).Rows(0)("GID"), Guid)
    End Function

    Public Function NamesOf(ByVal table As DataTable) As String()
        Return table.Rows.Cast(Of DataRow)().Select(Function(row) row("Name").ToString()).OrderBy(Function(name) name).ToArray()
    End Function

End Module
