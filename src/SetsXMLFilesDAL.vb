' Loads a test set, stored as an XML file named after its GID, into a typed BE.Sets dataset. Read
' starts at the shared XMLFilesPath root and hands the search to ReadFromPath, which walks the
' folder tree until a file name matches the GID. It then calls ReadSet to copy that file's Sets,
' TestCases and ParamValues rows, column by column, into the typed tables. The session argument is
' not used by this read path, and when no file matches, Read returns Nothing.
Imports Telroro.Tests.BE
Imports Telroro.Framework.Helpers.Configurations
Imports Telroro.Framework.Patterns.IO.Interfaces
Imports Telroro.Framework.Platform
Imports System.IO
Partial Public Class Sets
    Inherits EntityBase
    Implements Telroro.Tests.IDAL.Sets

    ''' <summary>
    ''' Computed once, when the type is first used, from three parts: the application directory, the
    ''' XMLFiles_Directory value that Sections.Settings gives for Tests.xml, and a Sets subfolder.
    ''' It ends with a backslash, which ReadFromPath relies on when it appends a folder name and
    ''' another backslash to build each child path.
    ''' </summary>
    Private Shared XMLFilesPath As String = ESConstants.GetDirectoryPath(ESDirectoryPath.ApplicationDirectory) & Telroro.Framework.Helpers.Configurations.Sections.Settings("Tests.xml", "XMLFiles_Directory") & "\Sets\"

    Public Overloads Function Read(ByVal session As Framework.Platform.ESSession, ByVal setGID As Guid) As BE.Sets Implements IDAL.Sets.Read

        ' Returns Nothing when no file in the tree matches, so callers must check the result
        ' before using it.
        Return ReadFromPath(setGID, XMLFilesPath)

    End Function

    ''' <summary>
    ''' Searches depth first and the first match wins. Every file in a folder is checked before
    ''' any subfolder, so a GID present in two folders resolves to the shallower copy. A file
    ''' whose name does not parse as a Guid is skipped.
    ''' </summary>
    Private Function ReadFromPath(ByVal setGID As Guid, ByVal path As String) As BE.Sets

        Dim fileGID As Guid
        For Each file As String In System.IO.Directory.GetFiles(path)
            ' The GID comes from the file name alone, so moving a file to another folder does not
            ' change which set it answers for.
            If (file.LastIndexOf("."c) > -1) AndAlso Guid.TryParse(GetFileNameWithoutDecorations(file), fileGID) AndAlso (setGID = fileGID) Then

                Return ReadSet(file)

            End If
        Next

        For Each directory As String In System.IO.Directory.GetDirectories(path)

            ' The child path is rebuilt from the current path plus the folder name, so path must
            ' end with a backslash; with XMLFilesPath as root, a folder Smoke is searched as
            ' root\Smoke\.
            Dim folderset As Telroro.Tests.BE.Sets = ReadFromPath(setGID, path & GetDirectoryNameWithoutDecorations(directory) & "\")

            If folderset IsNot Nothing Then Return folderset

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Copies each table of the untyped file dataset into the typed one by hand, so only the listed
    ''' columns are carried over and any other column in the file is dropped. The Sets table and its
    ''' GID column must be present: a missing Sets table, or a GID that is null or not a Guid
    ''' string, makes this method throw.
    ''' </summary>
    Private Function ReadSet(ByVal fileName As String) As Telroro.Tests.BE.Sets

        Dim fileDS As New DataSet
        fileDS.ReadXml(fileName)

        Dim setsDS As New Telroro.Tests.BE.Sets
        Dim setRow As Telroro.Tests.BE.Sets.SetsRow
        For Each rSet As DataRow In fileDS.Tables("Sets").Rows
            setRow = setsDS._Sets.NewSetsRow()
            setRow.GID = New Guid(CStr(rSet("GID")))
            ' An optional column that is absent from the file leaves the new row's field
            ' untouched, while a column that is present but null is set to null explicitly.
            If fileDS.Tables("Sets").Columns.Contains("Name") Then
                If rSet.IsNull("Name") = False Then
                    setRow.Name = CStr(rSet("Name"))
                Else
                    setRow.SetNameNull()
                End If
            End If
            If fileDS.Tables("Sets").Columns.Contains("Description") Then
                If rSet.IsNull("Description") = False Then
                    setRow.Description = CStr(rSet("Description"))
                Else
                    setRow.SetDescriptionNull()
                End If
            End If
            If fileDS.Tables("Sets").Columns.Contains("Comment") Then
                If rSet.IsNull("Comment") = False Then
                    setRow.Comment = CStr(rSet("Comment"))
                Else
                    setRow.SetCommentNull()
                End If
            End If
            ' ExecuteInThreads never stays null: both a missing column and a null value become
            ' False.
            If fileDS.Tables("Sets").Columns.Contains("ExecuteInThreads") Then
                If rSet.IsNull("ExecuteInThreads") = False Then
                    setRow.ExecuteInThreads = CBool(rSet("ExecuteInThreads"))
                Else
                    setRow.ExecuteInThreads = False
                End If
            Else
                setRow.ExecuteInThreads = False
            End If
            setsDS._Sets.AddSetsRow(setRow)
        Next

        Dim testCaseRow As Telroro.Tests.BE.Sets.TestCasesRow
        ' The TestCases and ParamValues tables are optional; a file with only a Sets table yields
        ' a dataset with empty child tables.
        If fileDS.Tables.Contains("TestCases") Then
            For Each rTestCase As DataRow In fileDS.Tables("TestCases").Rows
                testCaseRow = setsDS.TestCases.NewTestCasesRow()
                testCaseRow.GID = New Guid(CStr(rTestCase("GID")))
                ' fSetGID is required just like GID; the Guid constructor throws if either value
                ' is missing or malformed.
                testCaseRow.fSetGID = New Guid(CStr(rTestCase("fSetGID")))
                If fileDS.Tables("TestCases").Columns.Contains("SeqNum") Then
                    If rTestCase.IsNull("SeqNum") = False Then
                        testCaseRow.SeqNum = CInt(rTestCase("SeqNum"))
                    Else
                        testCaseRow.SetSeqNumNull()
                    End If
                End If
                If fileDS.Tables("TestCases").Columns.Contains("fTestCaseGID") Then
                    If rTestCase.IsNull("fTestCaseGID") = False Then
                        testCaseRow.fTestCaseGID = New Guid(CStr(rTestCase("fTestCaseGID")))
                    Else
                        testCaseRow.SetfTestCaseGIDNull()
                    End If
                End If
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
                If fileDS.Tables("TestCases").Columns.Contains("Inactive") Then
                    If rTestCase.IsNull("Inactive") = False Then
                        testCaseRow.Inactive = CBool(rTestCase("Inactive"))
                    Else
                        testCaseRow.Inactive = False
                    End If
                Else
                    testCaseRow.Inactive = False
                End If
                setsDS.TestCases.AddTestCasesRow(testCaseRow)
            Next
        End If

        Dim paramValueRow As Telroro.Tests.BE.Sets.ParamValuesRow
        If fileDS.Tables.Contains("ParamValues") Then
            For Each rParamValue As DataRow In fileDS.Tables("ParamValues").Rows
                paramValueRow = setsDS.ParamValues.NewParamValuesRow()
                paramValueRow.GID = New Guid(CStr(rParamValue("GID")))
                paramValueRow.fTestCaseGID = New Guid(CStr(rParamValue("fTestCaseGID")))
                If fileDS.Tables("ParamValues").Columns.Contains("ParamName") Then
                    If rParamValue.IsNull("ParamName") = False Then
                        paramValueRow.ParamName = CStr(rParamValue("ParamName"))
                    Else
                        paramValueRow.SetParamNameNull()
                    End If
                End If
                If fileDS.Tables("ParamValues").Columns.Contains("ParamValue") Then
                    If rParamValue.IsNull("ParamValue") = False Then
                        paramValueRow.ParamValue = CStr(rParamValue("ParamValue"))
                    Else
                        paramValueRow.SetParamValueNull()
                    End If
                End If
                setsDS.ParamValues.AddParamValuesRow(paramValueRow)
            Next
        End If

        ' Marks every copied row as Unchanged, so change tracking on the returned dataset only
        ' reports edits made after the read.
        setsDS.AcceptChanges()

        Return setsDS

    End Function

End Class
