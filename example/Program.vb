''' <summary>
''' Calls the XML-files DAL as the product does: through the IDAL interfaces on the DAL classes.
''' </summary>
Module Program

    ''' <summary>
    ''' Builds one test case with two actions, saves it and reads it back, and searches by name. It
    ''' then saves a list holding that test case and asks whether the test case takes part in a
    ''' list.
    ''' </summary>
    Sub Main()
        Dim session As New Telroro.Framework.Platform.ESSession()
        ' New TestCases() and New Lists() name the DAL classes, not the BE datasets, which are
        ' written fully qualified. Typing them as IDAL interfaces limits calls to the interface
        ' members.
        Dim testCasesDAL As Telroro.Tests.IDAL.TestCases = New TestCases()
        Dim listsDAL As Telroro.Tests.IDAL.Lists = New Lists()

        Dim testCaseDataSet As New Telroro.Tests.BE.TestCases()
        Dim testCaseRow As Telroro.Tests.BE.TestCases.TestCasesRow = testCaseDataSet._TestCases.NewTestCasesRow()
        ' The GID must be set before AddTestCasesRow, because the key refuses a row without one.
        testCaseRow.GID = Guid.NewGuid()
        testCaseRow.Name = "Login as admin"
        testCaseRow.Description = "Opens the login page and signs in"
        testCaseDataSet._TestCases.AddTestCasesRow(testCaseRow)
        For seqNum As Integer = 1 To 2
            Dim actionRow As Telroro.Tests.BE.TestCases.ActionsRow = testCaseDataSet.Actions.NewActionsRow()
            actionRow.GID = Guid.NewGuid()
            ' This value is the only link from an action to its test case, since no relation joins
            ' the tables.
            actionRow.fTestCaseGID = testCaseRow.GID
            ' The loop runs with seqNum 1 then 2, giving actions "Step 1" and "Step 2".
            actionRow.SeqNum = seqNum
            actionRow.Name = "Step " & seqNum
            testCaseDataSet.Actions.AddActionsRow(actionRow)
        Next
        testCasesDAL.Save(session, testCaseDataSet)

        Dim readBack As Telroro.Tests.BE.TestCases = testCasesDAL.Read(session, testCaseRow.GID)
        ' Rows(0) throws if Read returns no test case. Reading Name through the indexer yields
        ' DBNull instead of throwing, unlike the typed property.
        Console.WriteLine("Read {0}: '{1}' with {2} actions", testCaseRow.GID, readBack._TestCases.Rows(0)("Name"), readBack.Actions.Rows.Count)
        For Each found As DataRow In testCasesDAL.ReadByName(session, "login*")._TestCases.Rows
            Console.WriteLine("Found by name 'login*': {0} '{1}'", found("GID"), found("Name"))
        Next

        Dim listDataSet As New Telroro.Tests.BE.Lists()
        Dim listRow As Telroro.Tests.BE.Lists.ListsRow = listDataSet._Lists.NewListsRow()
        listRow.GID = Guid.NewGuid()
        listRow.Name = "Smoke"
        listDataSet._Lists.AddListsRow(listRow)
        Dim listItemRow As Telroro.Tests.BE.Lists.ListItemsRow = listDataSet.ListItems.NewListItemsRow()
        listItemRow.GID = Guid.NewGuid()
        listItemRow.fListGID = listRow.GID
        listItemRow.fTestCaseGID = testCaseRow.GID
        listDataSet.ListItems.AddListItemsRow(listItemRow)
        ' This is the two-argument Save, so no namespace is given.
        listsDAL.Save(session, listDataSet)

        Console.WriteLine("Takes part in a list: {0}", listsDAL.DoesTestCaseParticipateInList(session, testCaseRow.GID))
    End Sub

End Module
