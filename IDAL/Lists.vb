''' <summary>
''' Reads lists by GID, all at once, or within one namespace, and saves them with or without a
''' namespace. It also deletes a list by GID and answers DoesTestCaseParticipateInList for a test
''' case GID. Every call takes an ESSession and works on BE.Lists datasets.
''' </summary>
Public Interface Lists
    Function Read(ByVal session As Telroro.Framework.Platform.ESSession, ByVal listGID As System.Guid) As BE.Lists
    Sub Save(ByVal session As Telroro.Framework.Platform.ESSession, ByVal listDataSet As BE.Lists)
    ''' <summary>
    ''' Dots in namespaceName become subfolders of the Lists folder.
    ''' </summary>
    Sub Save(ByVal session As Telroro.Framework.Platform.ESSession, ByVal listDataSet As BE.Lists, ByVal namespaceName As String)
    Function ReadAll(ByVal session As Telroro.Framework.Platform.ESSession) As BE.Lists
    Function ReadAll(ByVal session As Telroro.Framework.Platform.ESSession, ByVal nameSpaceName As String) As BE.Lists
    Sub Delete(ByVal session As Telroro.Framework.Platform.ESSession, ByVal listGID As System.Guid)
    Function DoesTestCaseParticipateInList(ByVal session As Telroro.Framework.Platform.ESSession, ByVal testCaseGID As System.Guid) As Boolean
End Interface
