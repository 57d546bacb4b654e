''' <summary>
''' Where PrepareTasks sends every task: shows ProgressBarScreen and looks again every few seconds
''' for the task's id in ThreadResults. When it is there, drops it and goes on by Task.
''' </summary>
Public Class PleaseWait
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If

        For Each sKey As String In New String() {"IsFileUploaded", "IsBulkSMSSent", "IsSMSListReady", "IsSMSReplyListReady"}
            If Request.QueryString(sKey) <> "" Then
                Dim oID As New Guid(Request.QueryString(sKey))
                If ThreadResults.Contains(oID) Then
                    ThreadResults.Remove(oID)
                    GoOn()
                End If
            End If
        Next

        Response.AddHeader("Refresh", "3")
    End Sub

    Private Sub GoOn()
        Select Case Request.QueryString("Task")
            Case "UploadFile", "SendBulkSMS"
                ' SMSBrowse reads the list again when its cached one is gone.
                Session("SMSDS") = Nothing
                Session("SMSGridIndex") = -1
                Session("SMSPageNumber") = 0
                Response.Redirect("SMSBrowse.aspx?AccountName=" & Server.UrlEncode(Request.QueryString("AccountName")))
            Case "GetSMSList"
                Response.Redirect("SMSListBrowse.aspx")
            Case "GetSMSReplyList"
                Response.Redirect("SMSReplyListBrowse.aspx")
        End Select
    End Sub

End Class
