Imports ObriRix

''' <summary>
''' The caller of GaldaRioFunctions' third-party SMS API client: Send authenticates, sends and shows
''' the message id; Query shows a sent message's status; Credits shows the balance.
''' </summary>
Public Class ThirdPartySMS
    Inherits System.Web.UI.Page

    Protected WithEvents txtApiID As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCellNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtOriginator As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMessage As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMessageID As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdSend As System.Web.UI.WebControls.Button
    Protected WithEvents cmdQuery As System.Web.UI.WebControls.Button
    Protected WithEvents cmdCredits As System.Web.UI.WebControls.Button
    Protected WithEvents lblResult As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Created with each request for the page. Each button handler calls it directly.
    ''' </summary>
    Private moFunctions As New GaldaRioFunctions

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        ' Only ADMINUSER (trimmed, any case) may use this page. Everyone else is sent to
        ' Welcome.aspx.
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If
        ' These client hooks are added on every load, postbacks included, so the text boxes keep
        ' their key checks and the character count after each round trip.
        txtMessage.Attributes.Add("onfocus", "javascript:SMSMessageCountDown()")
        txtMessage.Attributes.Add("onKeyPress", "javascript:isCharIllegal()")
        txtOriginator.Attributes.Add("onKeyPress", "javascript:isApostrophe()")
    End Sub

    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        If Not IsValid Then Exit Sub
        ' A session id is obtained first and then passed to the send call. The cell number is
        ' converted by GetInternationalNumber before it is sent.
        Dim sSessionID As String = moFunctions.AuthenticateVodazoneSMS(txtApiID.Text, txtUserName.Text)
        Dim sAnswer As String = moFunctions.SendVodazoneSMS(sSessionID, moFunctions.GetInternationalNumber(txtCellNumber.Text), txtOriginator.Text, txtMessage.Text)
        ' Success is a reply that starts with "ID:". For example, "ID: abc12" puts "abc12" in
        ' txtMessageID, ready for Query.
        If sAnswer.StartsWith("ID:") Then
            txtMessageID.Text = sAnswer.Substring(3).Trim
            lblResult.Text = "Sent"
        Else
            ' Any other reply is shown in full. It is HTML-encoded because a Label writes its text
            ' to the page as is.
            lblResult.Text = HttpUtility.HtmlEncode(sAnswer)
        End If
    End Sub

    Private Sub cmdQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQuery.Click
        ' Query passes the API id and user name straight through and does not authenticate first.
        lblResult.Text = HttpUtility.HtmlEncode(moFunctions.QueryVodazoneSMS(txtApiID.Text, txtUserName.Text, txtMessageID.Text))
    End Sub

    Private Sub cmdCredits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCredits.Click
        ' Credits authenticates first and passes the session id it gets to the balance call.
        lblResult.Text = HttpUtility.HtmlEncode(moFunctions.GetVodazoneAccountCredits(moFunctions.AuthenticateVodazoneSMS(txtApiID.Text, txtUserName.Text)))
    End Sub

End Class
