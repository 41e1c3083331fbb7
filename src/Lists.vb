' Keeps each test list, with its items, as one XML file named by its GID under a Lists folder tree
' whose subfolders come from dotted namespaces. Save copies a one-row data set, with both tables,
' through the shared Merge helper and writes it. Reads go through ReadList, which copies plain XML
' rows into the typed Lists data set and wraps any failure with the file name. Read, Delete and
' the test-case check walk the tree depth first, files before subfolders, and stop at the first
' hit. ReadAll gathers either the whole tree or one namespace folder.
Imports System.IO
Imports Telroro.Framework.Helpers.Configurations
Imports Telroro.Framework.Platform
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Telroro.Tests.BE
Imports Telroro.Tests.IDAL
Imports Telroro.Framework.Platform.BHelper.ES0DSUtil

Public Class Lists
    Inherits EntityBase
    Implements IDAL.Lists

#Region "Properties"

    ''' <summary>
    ''' Built once per type and ending in \Lists\, so namespace folders and file names can be
    ''' appended directly.
    ''' </summary>
    Private Shared XMLFilesPath As String = ESConstants.GetDirectoryPath(ESDirectoryPath.ApplicationDirectory) + Sections.Settings("Tests.xml", "XMLFiles_Directory") + "\Lists\"

#End Region

#Region "Public Methods"

    Public Function Read(ByVal session As Framework.Platform.ESSession, ByVal listGID As System.Guid) As Tests.BE.Lists Implements IDAL.Lists.Read
        Return ReadFromPath(listGID, XMLFilesPath)
    End Function

    Public Sub Save(ByVal session As Framework.Platform.ESSession, ByVal listDataSet As Tests.BE.Lists) Implements IDAL.Lists.Save
        ' Zero or several Lists rows make the call return without writing anything or raising an
        ' error.
        If listDataSet._Lists.Rows.Count = 1 Then
            Dim listsRow As Tests.BE.Lists.ListsRow = listDataSet._Lists.Rows(0)

            Dim newDS As New DataSet("NewDataSet")
            newDS.Tables.Add(listDataSet._Lists.Clone())
            ' Empty clones of both tables receive the merge, and Merge ignores any other table.
            ' Every ListItems row in the data set is written, whether or not its fListGID matches
            ' this list.
            newDS.Tables.Add(listDataSet.ListItems.Clone())
            Merge(newDS, listDataSet, False)
            newDS.AcceptChanges()
            ' Writes to the top folder, overwriting an earlier save of the same GID there.
            newDS.WriteXml(XMLFilesPath + listsRow.GID.ToString() + ".xml")
        End If
    End Sub

    Public Sub Save(ByVal session As Framework.Platform.ESSession, ByVal listDataSet As BE.Lists, ByVal namespaceName As String) Implements IDAL.Lists.Save
        If listDataSet._Lists.Rows.Count = 1 Then
            Dim listsRow As Tests.BE.Lists.ListsRow = listDataSet._Lists.Rows(0)

            Dim newDS As New DataSet("NewDataSet")
            newDS.Tables.Add(listDataSet._Lists.Clone())
            newDS.Tables.Add(listDataSet.ListItems.Clone())
            Merge(newDS, listDataSet, False)
            newDS.AcceptChanges()

            ' Dots become subfolders: "Smoke.Login" writes to Lists\Smoke\Login\{GID}.xml. The
            ' folder is created when it does not exist yet. In VB,
            ' Nothing compares equal to String.Empty, so Nothing writes to the top folder. A file
            ' with the same GID elsewhere in the tree is left in place.
            If namespaceName <> String.Empty Then
                IO.Directory.CreateDirectory(XMLFilesPath + namespaceName.Replace(".", "\"))
                newDS.WriteXml(XMLFilesPath + namespaceName.Replace(".", "\") + "\" + listsRow.GID.ToString() + ".xml")
            Else
                newDS.WriteXml(XMLFilesPath + listsRow.GID.ToString() + ".xml")
            End If
        End If
    End Sub

    Public Function ReadAll(ByVal session As Framework.Platform.ESSession) As Tests.BE.Lists Implements IDAL.Lists.ReadAll
        Dim listDataSet As New Tests.BE.Lists()
        ' Walks the whole tree and merges every file into one data set, so lists saved under any
        ' namespace are included.
        ReadAllFromPathRecursive(listDataSet, XMLFilesPath)
        
        listDataSet.AcceptChanges()
        Return listDataSet
    End Function

    Public Function ReadAll(ByVal session As Framework.Platform.ESSession, ByVal nameSpaceName As String) As Tests.BE.Lists Implements IDAL.Lists.ReadAll
        Dim listDataSet As New Tests.BE.Lists()
        ' Reads only the namespace's own folder, not its subfolders: Smoke.Login reads
        ' Lists\Smoke\Login. An empty name reads the top folder. Nothing makes Replace throw, and
        ' a folder that does not exist makes GetFiles throw.
        For Each oneFile As String In IO.Directory.GetFiles(XMLFilesPath + nameSpaceName.Replace(".", "\"))
            If oneFile.Contains(".") Then
                Merge(listDataSet, ReadList(oneFile), False)
            End If
        Next
        listDataSet.AcceptChanges()
        Return listDataSet
    End Function

    Public Sub Delete(ByVal session As Framework.Platform.ESSession, ByVal listGID As System.Guid) Implements IDAL.Lists.Delete
        ' Removes the first file whose name matches the GID, searching files before subfolders.
        ' The found flag from DeleteFromPath is dropped, so an unknown GID does nothing.
        DeleteFromPath(listGID, XMLFilesPath)
    End Sub

    Public Function DoesTestCaseParticipateInList(ByVal session As Framework.Platform.ESSession, ByVal testCaseGID As System.Guid) As Boolean Implements IDAL.Lists.DoesTestCaseParticipateInList
        ' Reads list files across the tree until one has an item pointing at the test case, so a
        ' False answer costs a read of every file.
        Return DoesTestCaseParticipateInListRecursive(XMLFilesPath, testCaseGID)
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Checks files before subfolders, depth first, and returns the first match or Nothing. Files
    ''' whose names do not parse as a GUID are skipped.
    ''' </summary>
    Private Function ReadFromPath(ByVal listGID As System.Guid, ByVal path As String) As Tests.BE.Lists
        Dim fileGID As Guid
        For Each oneFile As String In IO.Directory.GetFiles(path)
            ' Names are compared as GUIDs, not as text, so a file name written in upper case still
            ' matches.
            If oneFile.LastIndexOf("."c) > -1 AndAlso Guid.TryParse(GetFileNameWithoutDecorations(oneFile), fileGID) AndAlso listGID.Equals(fileGID) Then
                Return ReadList(oneFile)
            End If
        Next
        Dim childResult As Tests.BE.Lists
        For Each oneDirectory As String In IO.Directory.GetDirectories(path)
            ' Folders are visited in the order GetDirectories returns them, so when the same GID
            ' sits in two sibling folders, that order decides which file is read.
            childResult = ReadFromPath(listGID, path + GetDirectoryNameWithoutDecorations(oneDirectory) + "\")
            If Not childResult Is Nothing Then
                Return childResult
            End If
        Next
        Return Nothing
    End Function


    Private Sub ReadAllFromPathRecursive(ByVal listsDataSet As Tests.BE.Lists, ByVal path As String)
        For Each oneFile As String In IO.Directory.GetFiles(path)
            If oneFile.Contains(".") Then
                Merge(listsDataSet, ReadList(oneFile), False)
            End If
        Next
        For Each oneDirectory As String In IO.Directory.GetDirectories(path)
            ' Each level passes the same data set down, so rows from every folder accumulate in
            ' it.
            ReadAllFromPathRecursive(listsDataSet, path + GetDirectoryNameWithoutDecorations(oneDirectory) + "\")
        Next
    End Sub

    Private Function DoesTestCaseParticipateInListRecursive(ByVal path As String, ByVal testCaseGID As System.Guid) As Boolean
        Dim tmpListsDataSet As Tests.BE.Lists
        Dim tmpListRow As Tests.BE.Lists.ListsRow
        Dim tmpListItemRow As Tests.BE.Lists.ListItemsRow
        For Each oneFile As String In IO.Directory.GetFiles(path)
            If oneFile.Contains(".") Then
                tmpListsDataSet = ReadList(oneFile)
                ' Only files holding exactly one list are checked, and their items are reached
                ' through GetListItemsRows on that row.
                If tmpListsDataSet._Lists.Count = 1 Then
                    tmpListRow = tmpListsDataSet._Lists.Rows(0)
                    For Each tmpListItemRow In tmpListRow.GetListItemsRows()
                        ' Items with no test case are skipped. The null test comes first so that
                        ' AndAlso never reads a null typed field.
                        If (Not tmpListItemRow.IsfTestCaseGIDNull()) AndAlso tmpListItemRow.fTestCaseGID = testCaseGID Then
                            Return True
                        End If
                    Next
                End If
            End If
        Next
        For Each oneDirectory As String In IO.Directory.GetDirectories(path)
            If (DoesTestCaseParticipateInListRecursive(path + GetDirectoryNameWithoutDecorations(oneDirectory) + "\", testCaseGID)) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Function ReadList(ByVal fileName As String) As Tests.BE.Lists
        ' Any exception below, from a missing file to a bad GID, is rethrown as an
        ' ApplicationException naming the file, with the original as its inner exception.
        Try
            Dim readXMLDataSet As New DataSet()
            ' With no schema in the file, ReadXml infers every column as text and leaves out
            ' columns that appear in no row. That is why each optional column is looked up before
            ' it is used.
            readXMLDataSet.ReadXml(fileName)

            Dim listsDataSet As New Tests.BE.Lists()
            Dim listsRow As BE.Lists.ListsRow

            For Each listRow As DataRow In readXMLDataSet.Tables("Lists").Rows
                listsRow = listsDataSet._Lists.NewListsRow()
                ' GID has no fallback: a missing or malformed value ends the read with the wrapped
                ' exception.
                listsRow.GID = New Guid(CStr(listRow("GID")))


                If (readXMLDataSet.Tables("Lists").Columns.Contains("Name")) Then
                    If (Not listRow.IsNull("Name")) Then
                        listsRow.Name = CType(listRow("Name"), String)
                    Else
                        listsRow.SetNameNull()
                    End If
                End If
                If (readXMLDataSet.Tables("Lists").Columns.Contains("Description")) Then
                    If (Not listRow.IsNull("Description")) Then
                        listsRow.Description = CType(listRow("Description"), String)
                    Else
                        listsRow.SetDescriptionNull()
                    End If
                End If
                If (readXMLDataSet.Tables("Lists").Columns.Contains("Comment")) Then
                    If (Not listRow.IsNull("Comment")) Then
                        listsRow.Comment = CType(listRow("Comment"), String)
                    Else
                        listsRow.SetCommentNull()
                    End If
                End If
                ' The Boolean flags ExecuteInThreads and Inactive are set on every path: a missing
                ' column or a null value gives False, and the text true gives True.
                If (readXMLDataSet.Tables("Lists").Columns.Contains("ExecuteInThreads")) Then
                    If (Not listRow.IsNull("ExecuteInThreads")) Then
                        listsRow.ExecuteInThreads = CType(listRow("ExecuteInThreads"), Boolean)
                    Else
                        listsRow.ExecuteInThreads = False
                    End If
                Else
                    listsRow.ExecuteInThreads = False
                End If

                listsDataSet._Lists.AddListsRow(listsRow)
            Next

            ' A file without a ListItems table yields a list with no items.
            If readXMLDataSet.Tables.Contains("ListItems") Then
                Dim listItemsRow As BE.Lists.ListItemsRow
                For Each listItemRow As DataRow In readXMLDataSet.Tables("ListItems").Rows
                    listItemsRow = listsDataSet.ListItems.NewListItemsRow()

                    listItemsRow.GID = New Guid(CStr(listItemRow("GID")))
                    ' Like GID, fListGID is required, and it is the only value that ties the item
                    ' to its list.
                    listItemsRow.fListGID = New Guid(CStr(listItemRow("fListGID")))
                    If (readXMLDataSet.Tables("ListItems").Columns.Contains("SeqNum")) Then
                        If (Not listItemRow.IsNull("SeqNum")) Then
                            ' The inferred column is text, so CType converts it, for example "3"
                            ' to the integer 3. Non-numeric text throws.
                            listItemsRow.SeqNum = CType(listItemRow("SeqNum"), Integer)
                        Else
                            listItemsRow.SetSeqNumNull()
                        End If
                    End If
                    If (readXMLDataSet.Tables("ListItems").Columns.Contains("fTestCaseGID")) Then
                        If (Not listItemRow.IsNull("fTestCaseGID")) Then
                            listItemsRow.fTestCaseGID = New Guid(CStr(listItemRow("fTestCaseGID")))
                        Else
                            listItemsRow.SetfTestCaseGIDNull()
                        End If
                    End If
                    If (readXMLDataSet.Tables("ListItems").Columns.Contains("Name")) Then
                        If (Not listItemRow.IsNull("Name")) Then
                            listItemsRow.Name = CType(listItemRow("Name"), String)
                        Else
                            listItemsRow.SetNameNull()
                        End If
                    End If
                    If (readXMLDataSet.Tables("ListItems").Columns.Contains("Description")) Then
                        If (Not listItemRow.IsNull("Description")) Then
                            listItemsRow.Description = CType(listItemRow("Description"), String)
                        Else
                            listItemsRow.SetDescriptionNull()
                        End If
                    End If
                    If (readXMLDataSet.Tables("ListItems").Columns.Contains("Inactive")) Then
                        If (Not listItemRow.IsNull("Inactive")) Then
                            listItemsRow.Inactive = CType(listItemRow("Inactive"), Boolean)
                        Else
                            listItemsRow.Inactive = False
                        End If
                    Else
                        listItemsRow.Inactive = False
                    End If
                    ' Items are added after all Lists rows, so the list each item names by
                    ' fListGID is already present.
                    listsDataSet.ListItems.AddListItemsRow(listItemsRow)
                Next
            End If

            listsDataSet.AcceptChanges()
            Return listsDataSet
        Catch ex As Exception
            Throw New ApplicationException(String.Format("Failed reading List [{0}]", fileName), ex)
        End Try
    End Function

    Private Function DeleteFromPath(ByVal listGID As System.Guid, ByVal path As String) As Boolean
        Dim fileGID As Guid
        For Each oneFile As String In IO.Directory.GetFiles(path)
            ' Same match as ReadFromPath: the part of the name before the last dot must parse as
            ' the GUID.
            If oneFile.LastIndexOf("."c) > -1 AndAlso Guid.TryParse(GetFileNameWithoutDecorations(oneFile), fileGID) AndAlso listGID.Equals(fileGID) Then
                System.IO.File.Delete(oneFile)
                ' Returning right after the delete removes at most one file per call, and the True
                ' result also stops the search in every parent folder.
                Return True
            End If
        Next
        For Each oneDirectory As String In IO.Directory.GetDirectories(path)
            If DeleteFromPath(listGID, path + GetDirectoryNameWithoutDecorations(oneDirectory) + "\") Then
                Return True
            End If
        Next
        Return False
    End Function


#End Region

End Class
