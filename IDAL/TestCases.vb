Public Interface TestCases
    Function Read(ByVal session As Telroro.Framework.Platform.ESSession, ByVal testCaseGID As System.Guid) As BE.TestCases
    Sub Save(ByVal session As Telroro.Framework.Platform.ESSession, ByVal testCaseDataSet As BE.TestCases)
    ''' <summary>
    ''' Dots in namespaceName become subfolders of the TestCases folder.
    ''' </summary>
    Sub Save(ByVal session As Telroro.Framework.Platform.ESSession, ByVal testCaseDataSet As BE.TestCases, ByVal namespaceName As String)
    Function ReadAll(ByVal session As Telroro.Framework.Platform.ESSession) As BE.TestCases
    Function ReadAll(ByVal session As Telroro.Framework.Platform.ESSession, ByVal nameSpaceName As String) As BE.TestCases
    Function ReadAllForExport(ByVal session As Telroro.Framework.Platform.ESSession) As BE.TestCases
    Sub Delete(ByVal session As Telroro.Framework.Platform.ESSession, ByVal testCaseGID As System.Guid)
    ''' <summary>
    ''' A leading or trailing * in name or description widens the match.
    ''' </summary>
    Function ReadByName(ByVal session As Telroro.Framework.Platform.ESSession, ByVal name As String) As BE.TestCases
    Function ReadByDescription(ByVal session As Telroro.Framework.Platform.ESSession, ByVal description As String) As BE.TestCases
End Interface
