''' <summary>
''' Reads one action by GID, reads all actions, or saves an Actions dataset, each within an
''' ESSession.
''' </summary>
Public Interface Actions
    Function Read(ByVal session As Telroro.Framework.Platform.ESSession, ByVal actionGID As System.Guid) As BE.Actions
    Sub Save(ByVal session As Telroro.Framework.Platform.ESSession, ByVal actionDataSet As BE.Actions)
    Function ReadAll(ByVal session As Telroro.Framework.Platform.ESSession) As BE.Actions
End Interface
