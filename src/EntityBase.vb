''' <summary>
''' Shared base for the file-backed data classes, supplying Merge and two path trims. Merge attaches
''' a MergeFailed handler that prints each conflict and merges with MissingSchemaAction.Ignore, so
''' tables and columns the target lacks are dropped. It passes any exception and the target to
''' CheckConstraints before rethrowing, and it detaches the handler in Finally. The trims keep the
''' text after the last slash: C:\d\Lists\abc.xml gives abc, and a file name without a dot throws.
''' </summary>
Public MustInherit Class EntityBase

    Protected Sub Merge(ByVal dsTarget As System.Data.DataSet, ByVal ds As System.Data.DataSet, ByVal preserveChanges As Boolean)
        AddHandler dsTarget.MergeFailed, AddressOf Me.Merge_Failed

        Try
            dsTarget.Merge(ds, preserveChanges, MissingSchemaAction.Ignore)
        Catch ex As Exception
            Telroro.Framework.Platform.BHelper.ES0DSUtil.CheckConstraints(dsTarget, ex)
            Throw
        Finally
            RemoveHandler dsTarget.MergeFailed, AddressOf Me.Merge_Failed
        End Try
    End Sub

    Private Sub Merge_Failed(ByVal sender As Object, ByVal e As MergeFailedEventArgs)

        Console.WriteLine("Merge_Failed Event: '{0}'", e.Conflict)
    End Sub

    Protected Function GetFileNameWithoutDecorations(ByVal fileName As String) As String
        Dim fileNameWithoutExtension = fileName.Substring(0, fileName.LastIndexOf("."c))
        Return fileNameWithoutExtension.Substring(fileNameWithoutExtension.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
    End Function

    Protected Function GetDirectoryNameWithoutDecorations(ByVal directoryName As String) As String
        Return directoryName.Substring(directoryName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
    End Function
End Class
