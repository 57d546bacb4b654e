''' <summary>
''' The results of finished background tasks by the id PrepareTasks gave them; PleaseWait looks an
''' id up and drops it.
''' </summary>
Public Class ThreadResults
    Private Shared ReadOnly _oResults As New Dictionary(Of Guid, String)

    Public Shared Sub Add(ByVal oID As Guid, ByVal sResult As String)
        SyncLock _oResults
            _oResults(oID) = sResult
        End SyncLock
    End Sub

    Public Shared Function Contains(ByVal oID As Guid) As Boolean
        SyncLock _oResults
            Return _oResults.ContainsKey(oID)
        End SyncLock
    End Function

    Public Shared Sub Remove(ByVal oID As Guid)
        SyncLock _oResults
            _oResults.Remove(oID)
        End SyncLock
    End Sub
End Class
