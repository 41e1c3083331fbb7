''' <summary>
''' Checks the Sets DAL with a set file written by hand with WriteXml, since no set is saved through
''' the DAL here. The file holds one set with two test cases, each with one param value, in a
''' Regression subfolder, and Read by GID must return all of its rows.
''' </summary>
Public Class SetsTests

    Private ReadOnly setsDAL As IDAL.Sets = New Sets()

    Public Sub New()
        EmptyFolders()
    End Sub

    <Fact>
    Public Sub Read_ReturnsTheSetWithItsTestCasesAndParamValues()
        Dim fileSet As New BE.Sets()
        Dim setRow As BE.Sets.SetsRow = fileSet._Sets.NewSetsRow()
        setRow.GID = Guid.NewGuid()
        setRow.Name = "Nightly"
        fileSet._Sets.AddSetsRow(setRow)
        For seqNum As Integer = 1 To 2
            Dim testCaseRow As BE.Sets.TestCasesRow = fileSet.TestCases.NewTestCasesRow()
            testCaseRow.GID = Guid.NewGuid()
            testCaseRow.fSetGID = setRow.GID
            testCaseRow.SeqNum = seqNum
            testCaseRow.fTestCaseGID = Guid.NewGuid()
            fileSet.TestCases.AddTestCasesRow(testCaseRow)
            Dim paramValueRow As BE.Sets.ParamValuesRow = fileSet.ParamValues.NewParamValuesRow()
            paramValueRow.GID = Guid.NewGuid()
            paramValueRow.fTestCaseGID = testCaseRow.GID
            paramValueRow.ParamName = "User"
            paramValueRow.ParamValue = "user" & seqNum
            fileSet.ParamValues.AddParamValuesRow(paramValueRow)
        Next
        ' Naming the dataset NewDataSet gives the written XML that root element, the same root
        ' that the hand-written files in RulesTests use.
        fileSet.DataSetName = "NewDataSet"
        IO.Directory.CreateDirectory(FilePath("Sets", "Regression"))
        fileSet.WriteXml(FilePath("Sets", "Regression", setRow.GID.ToString() & ".xml"))
        ' This file, not named by a GID, sits at the top and must be passed over while the set is
        ' found one folder deeper.
        IO.File.WriteAllText(FilePath("Sets", "notes.txt"), String.Empty)

        Dim readSet As BE.Sets = setsDAL.Read(Session, setRow.GID)

        Assert.Equal("Nightly", readSet._Sets.Rows(0)("Name"))
        ' ExecuteInThreads was never set, so false means the missing flag was filled in on read.
        Assert.False(CType(readSet._Sets.Rows(0), BE.Sets.SetsRow).ExecuteInThreads)
        Assert.Equal(2, readSet.TestCases.Rows.Count)
        Assert.Equal({"user1", "user2"}, readSet.ParamValues.Select("", "ParamValue").Select(Function(row) CStr(row("ParamValue"))).ToArray())
    End Sub

End Class
