''' <summary>
''' Reads one set, as a BE.Sets dataset, by GID within a session.
''' </summary>
Public Interface Sets
    Function Read(ByVal session As Telroro.Framework.Platform.ESSession, ByVal setGID As System.Guid) As BE.Sets
End Interface
