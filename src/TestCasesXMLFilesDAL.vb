' Stores test cases as one XML file per test case, named by its GID, in a folder tree under the
' shared XMLFilesPath root, where nested folders form a dotted namespace. Read and Delete find a
' file by walking that tree depth first. The full-tree reads load each file through ReadTestCase,
' keep it when a specification object accepts it, and merge each kept dataset into one result.
' ReadByName and ReadByDescription turn a pattern with leading or trailing stars into one of the
' private specification classes, while Save writes a copy holding only the TestCases and Actions
' tables, at the root or in a namespace folder. None of the methods use the session argument.
Imports Telroro.Tests.BE
Imports Telroro.Framework.Helpers.Configurations
Imports Telroro.Framework.Patterns.IO.Interfaces
Imports Telroro.Framework.Platform
Imports System.IO
Imports Telroro.Framework.Platform.DevPatterns.Specification

Partial Public Class TestCases
    Inherits EntityBase
    Implements Telroro.Tests.IDAL.TestCases

    ''' <summary>
    ''' Wildcard marker for ReadByName and ReadByDescription; every occurrence is stripped from the
    ''' pattern, not only the leading and trailing ones.
    ''' </summary>
    Private Const STAR_TOKEN As String = "*"

    ''' <summary>
    ''' Built the same way as the Sets root but ending in a TestCases subfolder; the trailing
    ''' backslash is needed by every recursive walker below, since each appends a folder name and a
    ''' backslash to it.
    ''' </summary>
    Private Shared XMLFilesPath As String = ESConstants.GetDirectoryPath(ESDirectoryPath.ApplicationDirectory) & Telroro.Framework.Helpers.Configurations.Sections.Settings("Tests.xml", "XMLFiles_Directory") & "\TestCases\"

    Public Overloads Function Read(ByVal session As Framework.Platform.ESSession, ByVal testCaseGID As Guid) As BE.TestCases Implements IDAL.TestCases.Read

        ' Returns Nothing when no file in the tree has this GID.
        Return ReadFromPath(testCaseGID, XMLFilesPath)

    End Function

    Public Overloads Sub Save(ByVal session As Framework.Platform.ESSession, ByVal testCaseDataSet As BE.TestCases) Implements IDAL.TestCases.Save

        ' Only a dataset with exactly one test case row is written; with zero or several rows the
        ' call returns without writing and without raising an error.
        If testCaseDataSet._TestCases.Rows.Count <> 1 Then Return
        Dim tcr As Telroro.Tests.BE.TestCases.TestCasesRow = testCaseDataSet._TestCases.Rows(0)

        ' We use a seperate copy so as not to delete all attributes of our testcase
        Dim savingDS As DataSet = New DataSet("NewDataSet")
        ' Clone copies only the table schemas, so savingDS starts with empty TestCases and Actions
        ' tables and the rows come in through Merge.
        savingDS.Tables.Add(testCaseDataSet._TestCases.Clone())
        savingDS.Tables.Add(testCaseDataSet.Actions.Clone())

        Merge(savingDS, testCaseDataSet, False)
        ' Committing first removes any rows marked deleted, so the file holds only the rows that
        ' remain.
        savingDS.AcceptChanges()
        ' Without a namespace the file lands in the root, for example root\{GID}.xml, and an
        ' existing file with that name is replaced.
        savingDS.WriteXml(XMLFilesPath & tcr.GID.ToString() & ".xml")
    End Sub

    ''' <summary>
    ''' Dots in the namespace become folders, so "Login.Admin" writes root\Login\Admin\GID.xml.
    ''' The folder is created first when it does not exist yet, because WriteXml does not
    ''' create it.
    ''' </summary>
    Public Overloads Sub Save(ByVal session As Framework.Platform.ESSession, ByVal testCaseDataSet As BE.TestCases, ByVal namespaceName As String) Implements IDAL.TestCases.Save

        If testCaseDataSet._TestCases.Rows.Count <> 1 Then Return
        Dim tcr As Telroro.Tests.BE.TestCases.TestCasesRow = testCaseDataSet._TestCases.Rows(0)

        ' We use a seperate copy so as not to delete all attributes of our testcase
        Dim savingDS As DataSet = New DataSet("NewDataSet")
        savingDS.Tables.Add(testCaseDataSet._TestCases.Clone())
        savingDS.Tables.Add(testCaseDataSet.Actions.Clone())

        Merge(savingDS, testCaseDataSet, False)
        savingDS.AcceptChanges()

        ' An empty namespace writes to the root exactly like the two-argument Save. Saving under a
        ' new namespace does not remove a copy left in another folder, and the GID searches below
        ' return whichever copy they reach first.
        If Not namespaceName = String.Empty Then
            System.IO.Directory.CreateDirectory(XMLFilesPath & namespaceName.Replace("."c, "\"c))
            savingDS.WriteXml(XMLFilesPath & namespaceName.Replace("."c, "\"c) & "\" & tcr.GID.ToString() & ".xml")
        Else
            savingDS.WriteXml(XMLFilesPath & tcr.GID.ToString() & ".xml")
        End If

    End Sub

    Public Overloads Function ReadAll(ByVal session As Framework.Platform.ESSession) As BE.TestCases Implements IDAL.TestCases.ReadAll

        Dim testCasesDS As New Telroro.Tests.BE.TestCases
        ' AllTestCasesSpec accepts every candidate, so the result holds each file in the tree that
        ' loads as exactly one test case.
        ReadAllFromPathRecursive(testCasesDS, XMLFilesPath, New AllTestCasesSpec)
        testCasesDS.AcceptChanges()

        Return testCasesDS

    End Function

    Public Overloads Function ReadAll(ByVal session As Framework.Platform.ESSession, ByVal nameSpaceName As String) As BE.TestCases Implements IDAL.TestCases.ReadAll

        Dim testCasesDS As New Telroro.Tests.BE.TestCases
        ' Reads only the namespace folder itself, not its subfolders, and unlike the recursive
        ' reads applies no single-row check. Dots map to backslashes, so "Login.Admin" lists
        ' root\Login\Admin; an empty name lists the root files, and a folder that does not exist
        ' makes Directory.GetFiles throw.
        For Each file As String In System.IO.Directory.GetFiles(XMLFilesPath & nameSpaceName.Replace("."c, "\"c))
            If file.Contains(".") Then Merge(testCasesDS, ReadTestCase(file), False)
        Next
        testCasesDS.AcceptChanges()

        Return testCasesDS

    End Function

    Public Overloads Function ReadAllForExport(ByVal session As Framework.Platform.ESSession) As BE.TestCases Implements IDAL.TestCases.ReadAllForExport

        Dim testCasesDS As New Telroro.Tests.BE.TestCases
        ' The walk starts with an empty namespace, so test cases in root files get no namespace
        ' assigned, while those in subfolders get one built from the folder names.
        ReadAllForExportFromPathRecursive(testCasesDS, XMLFilesPath, New AllTestCasesSpec, String.Empty)
        testCasesDS.AcceptChanges()

        Return testCasesDS

    End Function

    Public Overloads Sub Delete(ByVal session As Framework.Platform.ESSession, ByVal testCaseGID As Guid) Implements IDAL.TestCases.Delete

        ' The result of DeleteFromPath is ignored, so deleting a GID that no file carries does
        ' nothing and raises no error.
        Call DeleteFromPath(testCaseGID, XMLFilesPath)

    End Sub

    Public Overloads Function ReadByName(ByVal session As Framework.Platform.ESSession, ByVal name As String) As BE.TestCases Implements IDAL.TestCases.ReadByName

        Dim testCasesDS As New Telroro.Tests.BE.TestCases
        Dim testCaseSpec As ISpecification(Of BE.TestCases) = Nothing

        ' Pattern forms, traced: "*log*" matches names containing log; "log*" and a plain "log"
        ' match names starting with log; "*log" matches names ending with log; and "" matches
        ' everything. A lone "*" takes the first branch and becomes Contains with an empty string,
        ' which matches every test case with a non-null name. Because Replace removes all stars,
        ' "lo*g*" searches for names starting with log.
        If (name.StartsWith(STAR_TOKEN) AndAlso name.EndsWith(STAR_TOKEN)) Then
            testCaseSpec = New NameContainsSpec(name.Replace(STAR_TOKEN, String.Empty))
        Else
            If (name.EndsWith(STAR_TOKEN)) Then
                testCaseSpec = New NameStartsSpec(name.Replace(STAR_TOKEN, String.Empty))
            Else
                If (name.StartsWith(STAR_TOKEN)) Then
                    testCaseSpec = New NameEndsSpec(name.Replace(STAR_TOKEN, String.Empty))
                Else
                    ' IF NO STARS ARE DEFINED, WE WILL GET ALL THAT BEGIN WITH THIS NAME 
                    If (name.Length > 0) Then
                        testCaseSpec = New NameStartsSpec(name)
                    Else
                        testCaseSpec = New AllTestCasesSpec
                    End If
                End If
            End If
        End If

        ' All matching is case-insensitive, and a test case with a null name never matches; both
        ' rules are enforced in the specification classes.
        ReadAllFromPathRecursive(testCasesDS, XMLFilesPath, testCaseSpec)
        testCasesDS.AcceptChanges()

        Return testCasesDS

    End Function

    Public Overloads Function ReadByDescription(ByVal session As Framework.Platform.ESSession, ByVal description As String) As BE.TestCases Implements IDAL.TestCases.ReadByDescription

        Dim testCasesDS As New Telroro.Tests.BE.TestCases
        Dim testCaseSpec As ISpecification(Of BE.TestCases) = Nothing

        ' Same star rules as ReadByName, applied to Description: for example, "*timeout" keeps
        ' test cases whose description ends with timeout in any letter case, and a null
        ' description never matches.
        If (description.StartsWith(STAR_TOKEN) AndAlso description.EndsWith(STAR_TOKEN)) Then
            testCaseSpec = New DescriptionContainsSpec(description.Replace(STAR_TOKEN, String.Empty))
        Else
            If (description.EndsWith(STAR_TOKEN)) Then
                testCaseSpec = New DescriptionStartsSpec(description.Replace(STAR_TOKEN, String.Empty))
            Else
                If (description.StartsWith(STAR_TOKEN)) Then
                    testCaseSpec = New DescriptionEndsSpec(description.Replace(STAR_TOKEN, String.Empty))
                Else
                    ' IF NO STARS ARE DEFINED, WE WILL GET ALL THAT BEGIN WITH THIS DESCRIPTION 
                    If (description.Length > 0) Then
                        testCaseSpec = New DescriptionStartsSpec(description)
                    Else
                        testCaseSpec = New AllTestCasesSpec
                    End If
                End If
            End If
        End If

        ReadAllFromPathRecursive(testCasesDS, XMLFilesPath, testCaseSpec)
        testCasesDS.AcceptChanges()

        Return testCasesDS

    End Function

    ''' <summary>
    ''' Same depth-first, first-match search as Sets.ReadFromPath. Shallower copies win, and a
    ''' file whose name is not a Guid is skipped.
    ''' </summary>
    Private Function ReadFromPath(ByVal testCaseGID As Guid, ByVal path As String) As BE.TestCases

        Dim fileGID As Guid
        For Each file As String In System.IO.Directory.GetFiles(path)
            ' Matching uses only the file name, so the namespace folder a test case sits in does
            ' not affect whether it is found.
            If (file.LastIndexOf("."c) > -1) AndAlso Guid.TryParse(GetFileNameWithoutDecorations(file), fileGID) AndAlso (testCaseGID = fileGID) Then

                Return ReadTestCase(file)

            End If
        Next

        For Each directory As String In System.IO.Directory.GetDirectories(path)

            ' The recursive call gets the path plus the folder name plus a backslash, so a search
            ' from root\ for a file in root\Login\Admin passes through root\Login\ and then
            ' root\Login\Admin\.
            Dim testCase As Telroro.Tests.BE.TestCases = ReadFromPath(testCaseGID, path & GetDirectoryNameWithoutDecorations(directory) & "\")

            If testCase IsNot Nothing Then Return testCase

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Accumulates into the caller's dataset rather than returning one, so each recursive call adds
    ''' to the same result, with a folder's files merged before those of its subfolders.
    ''' ReadTestCase throws on any file it cannot parse and nothing here catches it, so one bad file
    ''' stops the whole read.
    ''' </summary>
    Private Sub ReadAllFromPathRecursive(ByVal testCasesDataSet As Telroro.Tests.BE.TestCases, ByVal path As String, ByVal spec As ISpecification(Of BE.TestCases))

        For Each file As String In System.IO.Directory.GetFiles(path)
            ' Contains checks the whole path string returned by GetFiles, not just the extension.
            If file.Contains(".") Then
                Dim testCase As Telroro.Tests.BE.TestCases = ReadTestCase(file)
                ' WE ALLOW TO HAVE NOT LOADED TEST CASE DATASET (WE DON'T ALLOW INVALID TESTCASES)
                If Not testCase._TestCases.Rows.Count = 1 Then Continue For
                ' Test cases the spec rejects are never merged, so the result can hold fewer test
                ' cases than the number of files read.
                If spec.IsSatisfiedBy(testCase) Then
                    Merge(testCasesDataSet, testCase, False)
                End If
            End If
        Next

        For Each directory As String In System.IO.Directory.GetDirectories(path)

            ReadAllFromPathRecursive(testCasesDataSet, path & GetDirectoryNameWithoutDecorations(directory) & "\", spec)

        Next

    End Sub

    ''' <summary>
    ''' Works like ReadAllFromPathRecursive but also writes onto each accepted test case the folder
    ''' chain it came from. The chain is stored in the dotted form that the namespace overload of
    ''' Save turns back into folders.
    ''' </summary>
    Private Sub ReadAllForExportFromPathRecursive(ByVal testCasesDataSet As Telroro.Tests.BE.TestCases, ByVal path As String, ByVal spec As ISpecification(Of BE.TestCases), ByVal namespaceName As String)

        For Each file As String In System.IO.Directory.GetFiles(path)
            If file.Contains(".") Then
                Dim testCase As Telroro.Tests.BE.TestCases = ReadTestCase(file)
                ' WE ALLOW TO HAVE NOT LOADED TEST CASE DATASET (WE DON'T ALLOW INVALID TESTCASES)
                If Not testCase._TestCases.Rows.Count = 1 Then Continue For
                If spec.IsSatisfiedBy(testCase) Then
                    ' Root files have an empty namespaceName, so their _Namespace is left as
                    ' ReadTestCase produced it rather than set to an empty string.
                    If Not namespaceName = String.Empty Then

                        Dim tcr As Telroro.Tests.BE.TestCases.TestCasesRow = testCase._TestCases.Rows(0)
                        tcr._Namespace = namespaceName
                    End If
                    Merge(testCasesDataSet, testCase, False)
                End If
            End If
        Next

        For Each directory As String In System.IO.Directory.GetDirectories(path)

            Dim dirNamespace As String = String.Empty

            If Not namespaceName = String.Empty Then
                ' Worked example: starting at root with an empty namespace, folder Login gives
                ' "Login", and its subfolder Admin gives "Login.Admin", which is what test cases
                ' found in root\Login\Admin\ receive.
                dirNamespace = namespaceName & "." & GetDirectoryNameWithoutDecorations(directory)

            Else
                dirNamespace = GetDirectoryNameWithoutDecorations(directory)
            End If

            ReadAllForExportFromPathRecursive(testCasesDataSet, path & GetDirectoryNameWithoutDecorations(directory) & "\", spec, dirNamespace)

        Next

    End Sub

    ''' <summary>
    ''' Rebuilds a typed dataset from an untyped ReadXml load, copying only the listed TestCases and
    ''' Actions columns and dropping any other column in the file. Any failure, such as a missing
    ''' TestCases table, a missing GID or a value that is not a Guid, is rethrown as an
    ''' ApplicationException naming the file, with the original exception as its inner exception.
    ''' </summary>
    Private Function ReadTestCase(ByVal fileName As String) As Telroro.Tests.BE.TestCases

        Try
            Dim fileDS As New DataSet
            fileDS.ReadXml(fileName)

            Dim testCasesDS As New Telroro.Tests.BE.TestCases
            Dim testCaseRow As Telroro.Tests.BE.TestCases.TestCasesRow
            ' A file may hold more than one TestCases row; all of them are copied here, and it is
            ' the callers' single-row checks that then reject such a dataset.
            For Each rTestCase As DataRow In fileDS.Tables("TestCases").Rows
                testCaseRow = testCasesDS._TestCases.NewTestCasesRow()
                testCaseRow.GID = New Guid(CStr(rTestCase("GID")))
                ' As in the Sets reader, an absent optional column leaves the row field untouched,
                ' while a present null value is stored as null.
                If fileDS.Tables("TestCases").Columns.Contains("Name") Then
                    If rTestCase.IsNull("Name") = False Then
                        testCaseRow.Name = CStr(rTestCase("Name"))
                    Else
                        testCaseRow.SetNameNull()
                    End If
                End If
                If fileDS.Tables("TestCases").Columns.Contains("Description") Then
                    If rTestCase.IsNull("Description") = False Then
                        testCaseRow.Description = CStr(rTestCase("Description"))
                    Else
                        testCaseRow.SetDescriptionNull()
                    End If
                End If
                If fileDS.Tables("TestCases").Columns.Contains("Comment") Then
                    If rTestCase.IsNull("Comment") = False Then
                        testCaseRow.Comment = CStr(rTestCase("Comment"))
                    Else
                        testCaseRow.SetCommentNull()
                    End If
                End If
                testCasesDS._TestCases.AddTestCasesRow(testCaseRow)
            Next

            Dim actionRow As Telroro.Tests.BE.TestCases.ActionsRow
            If fileDS.Tables.Contains("Actions") Then
                For Each rAction As DataRow In fileDS.Tables("Actions").Rows
                    actionRow = testCasesDS.Actions.NewActionsRow()
                    actionRow.GID = New Guid(CStr(rAction("GID")))
                    ' Each action needs GID and fTestCaseGID; a null or malformed value throws
                    ' here, and the Catch turns that into the file-level error.
                    actionRow.fTestCaseGID = New Guid(CStr(rAction("fTestCaseGID")))
                    If fileDS.Tables("Actions").Columns.Contains("fActionGID") Then
                        If rAction.IsNull("fActionGID") = False Then
                            actionRow.fActionGID = New Guid(CStr(rAction("fActionGID")))
                        Else
                            actionRow.SetfActionGIDNull()
                        End If
                    End If
                    If fileDS.Tables("Actions").Columns.Contains("SeqNum") Then
                        If rAction.IsNull("SeqNum") = False Then
                            actionRow.SeqNum = CInt(rAction("SeqNum"))
                        Else
                            actionRow.SetSeqNumNull()
                        End If
                    End If
                    If fileDS.Tables("Actions").Columns.Contains("Name") Then
                        If rAction.IsNull("Name") = False Then
                            actionRow.Name = CStr(rAction("Name"))
                        Else
                            actionRow.SetNameNull()
                        End If
                    End If
                    If fileDS.Tables("Actions").Columns.Contains("Description") Then
                        If rAction.IsNull("Description") = False Then
                            actionRow.Description = CStr(rAction("Description"))
                        Else
                            actionRow.SetDescriptionNull()
                        End If
                    End If
                    If fileDS.Tables("Actions").Columns.Contains("fParentActionGID") Then
                        If rAction.IsNull("fParentActionGID") = False Then
                            actionRow.fParentActionGID = New Guid(CStr(rAction("fParentActionGID")))
                        Else
                            actionRow.SetfParentActionGIDNull()
                        End If
                    End If

                    ' WHEN SAVING DATASET WITH EMPTY STRING ("") IN DATACOLUMN VALUE
                    ' WE GET AN EXCEPTION WHEN DECODING IT (REPORTED ALSO IN MSDN)
                    ' SO WE CHECK STRING'S LENGHT BEFOREHAND
                    If fileDS.Tables("Actions").Columns.Contains("Params") Then
                        If rAction.IsNull("Params") = False Then
                            ' Example: a Params value of "" is stored as null, so after loading,
                            ' an empty Params and a missing one look the same to callers.
                            If CStr(rAction("Params")).Length = 0 Then
                                actionRow.SetParamsNull()
                            Else
                                actionRow.Params = CStr(rAction("Params"))
                            End If
                        Else
                            actionRow.SetParamsNull()
                        End If
                    End If
                    ' Inactive and ExpectedException never stay null: a missing column and a null
                    ' value both become False.
                    If fileDS.Tables("Actions").Columns.Contains("Inactive") Then
                        If rAction.IsNull("Inactive") = False Then
                            actionRow.Inactive = CBool(rAction("Inactive"))
                        Else
                            actionRow.Inactive = False
                        End If
                    Else
                        actionRow.Inactive = False
                    End If
                    If fileDS.Tables("Actions").Columns.Contains("ExpectedException") Then
                        If rAction.IsNull("ExpectedException") = False Then
                            actionRow.ExpectedException = CBool(rAction("ExpectedException"))
                        Else
                            actionRow.ExpectedException = False
                        End If
                    Else
                        actionRow.ExpectedException = False
                    End If
                    testCasesDS.Actions.AddActionsRow(actionRow)
                Next
            End If

            ' Rows are committed so they are in the Unchanged state before callers merge or edit
            ' them.
            testCasesDS.AcceptChanges()
            Return testCasesDS

        Catch ex As Exception

            Throw New ApplicationException(String.Format("Failed reading TestCase [{0}]", fileName), ex)

        End Try

    End Function

    ''' <summary>
    ''' Returns True as soon as one file is deleted, which stops the search at every level above.
    ''' Only the first match found, shallower folders first, is removed, and False means no file in
    ''' the tree carries the GID.
    ''' </summary>
    Private Function DeleteFromPath(ByVal testCaseGID As Guid, ByVal path As String) As Boolean

        Dim fileGID As Guid
        For Each filePath As String In System.IO.Directory.GetFiles(path)
            If (filePath.LastIndexOf("."c) > -1) AndAlso Guid.TryParse(GetFileNameWithoutDecorations(filePath), fileGID) AndAlso (testCaseGID = fileGID) Then

                File.Delete(filePath)
                Return True

            End If
        Next

        For Each directory As String In System.IO.Directory.GetDirectories(path)

            If DeleteFromPath(testCaseGID, path & GetDirectoryNameWithoutDecorations(directory) & "\") Then Return True

        Next

        Return False

    End Function


#Region "Specification Classes"

    ''' <summary>
    ''' Accepts every candidate without inspecting it; the single-row check is left to the walker
    ''' that calls it.
    ''' </summary>
    Private Class AllTestCasesSpec
        Implements ISpecification(Of BE.TestCases)

        Public Function IsSatisfiedBy(ByVal candidate As BE.TestCases) As Boolean Implements DevPatterns.Specification.ISpecification(Of BE.TestCases).IsSatisfiedBy

            Return True

        End Function
    End Class

    ' NAME SPECIFICATION (BEGIN WITH)
    Private Class NameStartsSpec
        Implements ISpecification(Of BE.TestCases)

        ''' <summary>
        ''' Stored as given and lowered at each comparison, so matching ignores letter case.
        ''' </summary>
        Private _name As String = String.Empty

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public Function IsSatisfiedBy(ByVal candidate As BE.TestCases) As Boolean Implements DevPatterns.Specification.ISpecification(Of BE.TestCases).IsSatisfiedBy

            ' WE ALLOW TO HAVE NOT LOADED TEST CASE DATASET (WE DON'T ALLOW INVALID TESTCASES)
            If Not candidate._TestCases.Rows.Count = 1 Then Return False

            Dim tcr As BE.TestCases.TestCasesRow = candidate._TestCases.Rows(0)
            If tcr.IsNameNull Then Return False

            ' Example: a pattern "Log" accepts a test case named "login admin", because both sides
            ' are lowered before StartsWith.
            If tcr.Name.ToLower.StartsWith(_name.ToLower) Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class

    ' NAME SPECIFICATION (END WITH)
    Private Class NameEndsSpec
        Implements ISpecification(Of BE.TestCases)

        Private _name As String = String.Empty

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public Function IsSatisfiedBy(ByVal candidate As BE.TestCases) As Boolean Implements DevPatterns.Specification.ISpecification(Of BE.TestCases).IsSatisfiedBy

            ' WE ALLOW TO HAVE NOT LOADED TEST CASE DATASET (WE DON'T ALLOW INVALID TESTCASES)
            If Not candidate._TestCases.Rows.Count = 1 Then Return False

            Dim tcr As BE.TestCases.TestCasesRow = candidate._TestCases.Rows(0)
            If tcr.IsNameNull Then Return False

            ' Example: a pattern "admin" accepts "Login.ADMIN", and an empty pattern accepts every
            ' non-null name.
            If tcr.Name.ToLower.EndsWith(_name.ToLower) Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class

    ' NAME SPECIFICATION (CONTAINS)
    Private Class NameContainsSpec
        Implements ISpecification(Of BE.TestCases)

        Private _name As String = String.Empty

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public Function IsSatisfiedBy(ByVal candidate As BE.TestCases) As Boolean Implements DevPatterns.Specification.ISpecification(Of BE.TestCases).IsSatisfiedBy

            ' WE ALLOW TO HAVE NOT LOADED TEST CASE DATASET (WE DON'T ALLOW INVALID TESTCASES)
            If Not candidate._TestCases.Rows.Count = 1 Then Return False

            Dim tcr As BE.TestCases.TestCasesRow = candidate._TestCases.Rows(0)
            If tcr.IsNameNull Then Return False

            ' An empty pattern, as produced by the lone star search, makes Contains true for every
            ' non-null name.
            If tcr.Name.ToLower.Contains(_name.ToLower) Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class

    ' DESCRIPTION SPECIFICATION (BEGIN WITH)
    Private Class DescriptionStartsSpec
        Implements ISpecification(Of BE.TestCases)

        Private _description As String = String.Empty

        Public Sub New(ByVal description As String)
            _description = description
        End Sub

        Public Function IsSatisfiedBy(ByVal candidate As BE.TestCases) As Boolean Implements DevPatterns.Specification.ISpecification(Of BE.TestCases).IsSatisfiedBy

            ' WE ALLOW TO HAVE NOT LOADED TEST CASE DATASET (WE DON'T ALLOW INVALID TESTCASES)
            If Not candidate._TestCases.Rows.Count = 1 Then Return False

            Dim tcr As BE.TestCases.TestCasesRow = candidate._TestCases.Rows(0)
            ' A null description fails this spec even for an empty pattern.
            If tcr.IsDescriptionNull Then Return False

            If tcr.Description.ToLower.StartsWith(_description.ToLower) Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class

    ' DESCRIPTION SPECIFICATION (END WITH)
    Private Class DescriptionEndsSpec
        Implements ISpecification(Of BE.TestCases)

        Private _description As String = String.Empty

        Public Sub New(ByVal description As String)
            _description = description
        End Sub

        Public Function IsSatisfiedBy(ByVal candidate As BE.TestCases) As Boolean Implements DevPatterns.Specification.ISpecification(Of BE.TestCases).IsSatisfiedBy

            ' WE ALLOW TO HAVE NOT LOADED TEST CASE DATASET (WE DON'T ALLOW INVALID TESTCASES)
            If Not candidate._TestCases.Rows.Count = 1 Then Return False

            Dim tcr As BE.TestCases.TestCasesRow = candidate._TestCases.Rows(0)
            If tcr.IsDescriptionNull Then Return False

            ' Both sides are lowered, so the patterns "TIMEOUT" and "timeout" select the same test
            ' cases.
            If tcr.Description.ToLower.EndsWith(_description.ToLower) Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class

    ' DESCRIPTION SPECIFICATION (CONTAINS)
    Private Class DescriptionContainsSpec
        Implements ISpecification(Of BE.TestCases)

        Private _description As String = String.Empty

        Public Sub New(ByVal description As String)
            _description = description
        End Sub

        Public Function IsSatisfiedBy(ByVal candidate As BE.TestCases) As Boolean Implements DevPatterns.Specification.ISpecification(Of BE.TestCases).IsSatisfiedBy

            ' WE ALLOW TO HAVE NOT LOADED TEST CASE DATASET (WE DON'T ALLOW INVALID TESTCASES)
            If Not candidate._TestCases.Rows.Count = 1 Then Return False

            Dim tcr As BE.TestCases.TestCasesRow = candidate._TestCases.Rows(0)
            If tcr.IsDescriptionNull Then Return False

            ' Example: the pattern "retry" accepts the description "Login with Retry loop".
            If tcr.Description.ToLower.Contains(_description.ToLower) Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class

#End Region

End Class
