' Stand-in for the Telroro Framework, which cannot be had here: only the members that the
' XML-files DAL calls, written from its callers.

Namespace Platform

    ''' <summary>
    ''' The session every IDAL call takes. The DAL does not use it.
    ''' </summary>
    Public Class ESSession
    End Class

    ''' <summary>
    ''' The folders GetDirectoryPath can name.
    ''' </summary>
    Public Enum ESDirectoryPath
        ApplicationDirectory = 0
    End Enum

    Public Class ESConstants

        ''' <summary>
        ''' The program's folder, always ending in a separator, since callers append names
        ''' directly.
        ''' </summary>
        Public Shared Function GetDirectoryPath(ByVal directoryPath As ESDirectoryPath) As String
            Dim path As String = AppDomain.CurrentDomain.BaseDirectory
            If Not path.EndsWith(IO.Path.DirectorySeparatorChar) Then path &= IO.Path.DirectorySeparatorChar
            Return path
        End Function
    End Class

End Namespace

Namespace Platform.BHelper

    Public Class ES0DSUtil

        ''' <summary>
        ''' Reports on the console, after a failed merge, which rows of the dataset's tables hold
        ''' errors, so the failure can be traced.
        ''' </summary>
        Public Shared Sub CheckConstraints(ByVal ds As DataSet, ByVal ex As Exception)
            Console.WriteLine("CheckConstraints: '{0}'", ex.Message)
            For Each table As DataTable In ds.Tables
                For Each row As DataRow In table.GetErrors()
                    Console.WriteLine("{0}: '{1}'", table.TableName, row.RowError)
                    For Each column As DataColumn In row.GetColumnsInError()
                        Console.WriteLine("  {0}: '{1}'", column.ColumnName, row.GetColumnError(column))
                    Next
                Next
            Next
        End Sub
    End Class

End Namespace

Namespace Platform.DevPatterns.Specification

    Public Interface ISpecification(Of T)
        Function IsSatisfiedBy(ByVal candidate As T) As Boolean
    End Interface

End Namespace

Namespace Helpers.Configurations

    Public Class Sections

        ''' <summary>
        ''' Reads the settings file of that name from the program's folder, whose root holds one
        ''' element a key, and returns the text stored under the key.
        ''' </summary>
        Public Shared Function Settings(ByVal fileName As String, ByVal key As String) As String
            Dim settingsDocument As New Xml.XmlDocument()
            settingsDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName))
            Return settingsDocument.DocumentElement(key).InnerText
        End Function
    End Class

End Namespace
