' Stores each action as its own XML file, named by its GID, in a folder built from
' GetDirectoryPath's result and the XMLFiles_Directory setting. Save copies a one-row data set
' through the shared Merge helper into a fresh data set and writes it. Read searches the folder
' tree for a file whose name parses as the requested GID. ReadAll merges the files in the top
' folder. Both reads go through ReadAction, which copies plain XML rows into the typed Actions
' data set.
Imports System.io
Imports Telroro.Framework.Helpers.Configurations
Imports Telroro.Framework.Platform
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Telroro.Tests.BE
Imports Telroro.Tests.IDAL
Imports Telroro.Framework.Platform.BHelper.ES0DSUtil

Public Class Actions
    Inherits EntityBase
    Implements IDAL.Actions


#Region "Properties"

    ''' <summary>
    ''' Built once per type and ending in a backslash, so file names and subfolder names can be
    ''' appended directly.
    ''' </summary>
    Private Shared XMLFilesPath As String = ESConstants.GetDirectoryPath(ESDirectoryPath.ApplicationDirectory) + Sections.Settings("Tests.xml", "XMLFiles_Directory") + "\Actions\"

#End Region

#Region "IDAL.Actions Members"

    Public Function Read(ByVal session As Framework.Platform.ESSession, ByVal actionGID As System.Guid) As BE.Actions Implements IDAL.Actions.Read
        Return ReadFromPath(actionGID, XMLFilesPath)
    End Function

    Public Sub Save(ByVal session As Framework.Platform.ESSession, ByVal actionDataSet As BE.Actions) Implements IDAL.Actions.Save
        ' Zero or several Actions rows make the call return without writing anything or raising an
        ' error.
        If actionDataSet._Actions.Rows.Count = 1 Then
            Dim actionsRow As BE.Actions.ActionsRow = actionDataSet._Actions.Rows(0)

            Dim newDS As New DataSet("NewDataSet")
            ' The target holds only an empty clone of the Actions table, and Merge ignores schema
            ' the target lacks, so only Actions rows and columns reach the file.
            newDS.Tables.Add(actionDataSet._Actions.Clone())
            Merge(newDS, actionDataSet, False)
            newDS.AcceptChanges()
            ' The file name is the GID, so saving the same action again overwrites its file in the
            ' top folder. Read checks that folder before any subfolder.
            newDS.WriteXml(XMLFilesPath + actionsRow.GID.ToString() + ".xml")
        End If
    End Sub

    Public Function ReadAll(ByVal session As Framework.Platform.ESSession) As BE.Actions Implements IDAL.Actions.ReadAll
        Dim actionDataSet As New Tests.BE.Actions()
        ' Only files directly in the Actions folder are read, while Read also searches subfolders.
        For Each oneFile As String In IO.Directory.GetFiles(XMLFilesPath)
            If oneFile.Contains(".") Then
                Merge(actionDataSet, ReadAction(oneFile), False)
            End If
        Next
        actionDataSet.AcceptChanges()
        Return actionDataSet
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Checks a folder's files before its subfolders, depth first, and returns the first match or
    ''' Nothing. Files whose names do not parse as a GUID are skipped.
    ''' </summary>
    Private Function ReadFromPath(ByVal actionGID As System.Guid, ByVal path As String) As BE.Actions
        Dim fileGID As Guid
        For Each oneFile As String In IO.Directory.GetFiles(path)
            ' The dot test runs first because GetFileNameWithoutDecorations cuts at the last dot
            ' and would throw on a name without one. A name such as a.b.xml leaves a.b, which
            ' TryParse rejects.
            If oneFile.LastIndexOf("."c) > -1 AndAlso Guid.TryParse(GetFileNameWithoutDecorations(oneFile), fileGID) AndAlso actionGID.Equals(fileGID) Then
                Return ReadAction(oneFile)
            End If
        Next
        Dim childResult As Tests.BE.Actions
        For Each oneDirectory As String In IO.Directory.GetDirectories(path)
            ' The child path is rebuilt from the parent path and the folder's last segment. For
            ' example, X\Actions\ and X\Actions\Smoke give X\Actions\Smoke\.
            childResult = ReadFromPath(actionGID, path + GetDirectoryNameWithoutDecorations(oneDirectory) + "\")
            If Not childResult Is Nothing Then
                Return childResult
            End If
        Next
        Return Nothing
    End Function


    Private Function ReadAction(ByVal fileName As String) As Tests.BE.Actions
        Dim readDataSet As New DataSet()
        ' With no schema in the file, ReadXml infers every column as text and leaves out any
        ' column that appears in no row. A file without an Actions table leaves Tables("Actions")
        ' as Nothing, and the loop throws.
        readDataSet.ReadXml(fileName)
        Dim actionDataSet As New Tests.BE.Actions()

        Dim actionsRow As BE.Actions.ActionsRow
        For Each actionRow As DataRow In readDataSet.Tables("Actions").Rows
            actionsRow = actionDataSet._Actions.NewActionsRow()
            actionsRow.GID = New Guid(CStr(actionRow("GID")))


            ' An optional column is copied only when the file has it. When it is absent, the new
            ' row keeps whatever default the typed table gives it.
            If (readDataSet.Tables("Actions").Columns.Contains("Name")) Then
                If (Not actionRow.IsNull("Name")) Then
                    actionsRow.Name = CType(actionRow("Name"), String)
                Else
                    actionsRow.SetNameNull()
                End If
            End If
            If (readDataSet.Tables("Actions").Columns.Contains("Description")) Then
                If (Not actionRow.IsNull("Description")) Then
                    actionsRow.Description = CType(actionRow("Description"), String)
                Else
                    actionsRow.SetDescriptionNull()
                End If
            End If
            If (readDataSet.Tables("Actions").Columns.Contains("ExecutionClass")) Then
                If (Not actionRow.IsNull("ExecutionClass")) Then
                    actionsRow.ExecutionClass = CType(actionRow("ExecutionClass"), String)
                Else
                    actionsRow.SetExecutionClassNull()
                End If
            End If
            If (readDataSet.Tables("Actions").Columns.Contains("Params")) Then
                If (Not actionRow.IsNull("Params")) Then
                    ' An empty Params string is stored as null, the same as a missing value.
                    If CType(actionRow("Params"), String).Length = 0 Then
                        actionsRow.SetParamsNull()
                    Else
                        actionsRow.Params = CType(actionRow("Params"), String)
                    End If
                Else
                    actionsRow.SetParamsNull()
                End If
            End If

            actionDataSet._Actions.AddActionsRow(actionsRow)
        Next
        actionDataSet.AcceptChanges()

        Return actionDataSet
    End Function

#End Region

End Class
