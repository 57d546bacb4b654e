' Stand-in for the SMS provider, an ASP.NET application of its own served on 127.0.0.1:8081. It keeps
' every message it is sent in App_Data/messages.txt and answers from that: the send gateway (/send)
' and the credits query (/credits), and the third-party HTTP API (/http/auth, sendmsg, querymsg,
' getbalance), which GaldaRioFunctions calls. Each account starts with the Credits in web.config,
' less one for each message it sent; an API user's messages are kept under "user@api_id".
Public Class Gateway
    Inherits HttpApplication

    Private Shared ReadOnly _oLock As New Object
    ' The third-party API's sessions: session id to "user@api_id".
    Private Shared ReadOnly _oSessions As New Dictionary(Of String, String)

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        Dim sAnswer As String
        Select Case Request.Path.ToLower()
            Case "/send"
                sAnswer = Send(Request("username"), Request("originator"), Request("mobile"), Request("message"))
            Case "/credits"
                sAnswer = "OK: " & CreditsLeft(Request("username"))
            Case "/http/auth"
                Dim sSessionID As String = Guid.NewGuid().ToString("N")
                SyncLock _oLock
                    _oSessions(sSessionID) = Request("user") & "@" & Request("api_id")
                End SyncLock
                sAnswer = "OK: " & sSessionID
            Case "/http/sendmsg", "/http/getbalance"
                Dim sAccount As String = Nothing
                SyncLock _oLock
                    _oSessions.TryGetValue(If(Request("session_id"), ""), sAccount)
                End SyncLock
                If sAccount Is Nothing Then
                    sAnswer = "ERR: 003, Session ID expired"
                ElseIf Request.Path.ToLower() = "/http/getbalance" Then
                    sAnswer = "Credit: " & CreditsLeft(sAccount)
                Else
                    sAnswer = Send(sAccount, Request("from"), Request("to"), Request("text")).Replace("SENT:", "ID:")
                End If
            Case "/http/querymsg"
                Dim sAccount As String = Request("user") & "@" & Request("api_id")
                If Messages().Any(Function(m) m(0) = Request("apimsgid") AndAlso m(1) = sAccount) Then
                    sAnswer = "ID: " & Request("apimsgid") & " Status: 004"
                Else
                    sAnswer = "ERR: 116, Invalid message ID"
                End If
            Case Else
                Exit Sub
        End Select
        Response.ContentType = "text/plain"
        Response.Write(sAnswer)
        CompleteRequest()
    End Sub

    ' Keeps the message and answers "SENT: <id>", or an error without SENT when no credit is left.
    Public Shared Function Send(ByVal sAccount As String, ByVal sOriginator As String, ByVal sMobile As String, ByVal sText As String) As String
        SyncLock _oLock
            If CreditsLeft(sAccount) <= 0 Then Return "ERROR: no credits left for " & sAccount
            Dim nID As Integer = Messages().Count + 1
            IO.File.AppendAllText(MessageFile(), String.Join(vbTab, New String() {nID, sAccount, sOriginator, sMobile, sText, Now.ToString("yyyy-MM-dd HH:mm:ss")}).Replace(vbCr, " ").Replace(vbLf, " ") & vbLf)
            Return "SENT: " & nID
        End SyncLock
    End Function

    Public Shared Function CreditsLeft(ByVal sAccount As String) As Integer
        SyncLock _oLock
            Return CInt(ConfigurationManager.AppSettings("Credits")) - Messages().Where(Function(m) m(1) = sAccount).Count()
        End SyncLock
    End Function

    ' Every kept message: id, account, originator, mobile, text, time.
    Public Shared Function Messages() As List(Of String())
        SyncLock _oLock
            If Not IO.File.Exists(MessageFile()) Then Return New List(Of String())
            Return IO.File.ReadAllLines(MessageFile()).Where(Function(l) l <> "").Select(Function(l) l.Split(vbTab(0))).ToList()
        End SyncLock
    End Function

    Private Shared Function MessageFile() As String
        Dim sFolder As String = IO.Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
        IO.Directory.CreateDirectory(sFolder)
        Return IO.Path.Combine(sFolder, "messages.txt")
    End Function
End Class
