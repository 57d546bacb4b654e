''' <summary>
''' The steps of each security user's running task, in order, with the error text of a step that
''' failed. Shared across requests and the background threads PrepareTasks starts.
''' </summary>
Public Class ProgressBar
    Private Shared ReadOnly _oTasks As New Dictionary(Of String, List(Of String()))

    Public Shared Sub AddTask(ByVal sUserName As String, ByVal sTask As String, ByVal sError As String)
        SyncLock _oTasks
            If Not _oTasks.ContainsKey(sUserName) Then _oTasks(sUserName) = New List(Of String())
            _oTasks(sUserName).Add(New String() {sTask, sError})
        End SyncLock
    End Sub

    Public Shared Sub ClearTasks(ByVal sUserName As String)
        SyncLock _oTasks
            _oTasks.Remove(sUserName)
        End SyncLock
    End Sub

    Public Shared Function GetAllTasks(ByVal sUserName As String) As String
        Dim sHTML As String = "<table class='progress'>"
        SyncLock _oTasks
            If _oTasks.ContainsKey(sUserName) Then
                For Each aTask As String() In _oTasks(sUserName)
                    sHTML &= "<tr><td>" & HttpUtility.HtmlEncode(aTask(0)) & "</td>"
                    If aTask(1) <> "" Then sHTML &= "<td class='error' style='color:red'>ERROR: " & HttpUtility.HtmlEncode(aTask(1)) & "</td>"
                    sHTML &= "</tr>"
                Next
            End If
        End SyncLock
        Return sHTML & "</table>"
    End Function
End Class
