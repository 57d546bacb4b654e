Imports System.Configuration
Imports System.Net.Mail

''' <summary>
''' Mails the user's feedback, with the signed-in user's name, to Pelrotia1EmailAddress through
''' web.config's SMTP settings, then shows EmailResult 1 (sent) or 2 (failed).
''' </summary>
Public Class Feedback
    Inherits System.Web.UI.Page

    Protected WithEvents lblResult As System.Web.UI.WebControls.Label
    Protected WithEvents txtMessage As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdSend As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' EmailResult is set by the redirect at the end of cmdSend_Click. Any other value, or none,
    ''' leaves the label unchanged.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        Select Case Request.QueryString("EmailResult")
            Case "1"
                lblResult.Text = "Thank you, your feedback was sent."
            Case "2"
                lblResult.Text = "Your feedback could not be sent. Please try again later."
        End Select
    End Sub

    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        ' Stops on any failing validator on the page, so no mail is built.
        If Not IsValid Then Exit Sub
        Dim sEmailResult As String = "1"
        Try
            Using oMessage As New MailMessage()
                ' The recipient comes from appSettings. SmtpClient, created without arguments,
                ' takes its host and credentials from the system.net mailSettings section of
                ' web.config.
                oMessage.To.Add(ConfigurationManager.AppSettings("Pelrotia1EmailAddress"))
                oMessage.Subject = "GaldaRio feedback from " & CStr(Session("SecurityUserName"))
                oMessage.Body = "From: " & CStr(Session("SecurityUserName")) & vbCrLf & vbCrLf & txtMessage.Text
                Using oClient As New SmtpClient()
                    oClient.Send(oMessage)
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, such as a bad address or an SMTP error, is shown as message 2 instead
            ' of an error page.
            sEmailResult = "2"
        End Try
        ' Redirecting back means a browser refresh does not send the mail again. The call is
        ' outside the Try, so the ThreadAbortException raised by Redirect is never caught as a
        ' send failure.
        Response.Redirect("Feedback.aspx?EmailResult=" & sEmailResult)
    End Sub

End Class
