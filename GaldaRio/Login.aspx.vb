''' <summary>
''' The sign-in form. ValidateOleDBConnection checks the user name and password; on success the
''' session is set and the menu and welcome pages are loaded into the frames.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
    Protected WithEvents txtUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdLogin As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' The messages are shown only on a first GET, for example after the redirect that Page_Load on
    ''' other pages makes with Message=NotLoggedIn.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            Select Case Request.QueryString("Message")
                Case "NotLoggedIn"
                    lblMessage.Text = "You are not signed in. Please sign in."
                Case "Logout"
                    lblMessage.Text = "You have signed out."
            End Select
        End If
    End Sub

    Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click
        If Not IsValid Then Exit Sub
        Dim appFuncs As New ObriRix.GaldaRioFunctions
        ' The credentials are checked as typed, but the stored user name is trimmed.
        If appFuncs.ValidateOleDBConnection(txtUserName.Text, txtPassword.Text) Then
            ' Other pages count the user as signed in when UserName is not empty. SecurityUserName
            ' is used for the ADMINUSER check and in mail subjects. The password is kept because
            ' pages pass it back to GaldaRioFunctions to connect.
            Session("UserName") = txtUserName.Text.Trim
            Session("Password") = txtPassword.Text
            Session("SecurityUserName") = txtUserName.Text.Trim
            ' The script runs inside a frame, so it goes through parent.parent to reach the
            ' frameset and change both the left frame and the content frame.
            Response.Write("<script language='javascript'>" & vbCrLf & _
                "  parent.parent.frames.LeftFrame.location.href = 'AfterLoginLeft.aspx'; " & vbCrLf & _
                "  parent.parent.frames.ContentFrame.location.href = 'Welcome.aspx'; " & vbCrLf & _
                "</script>")
            ' Ends the response, so only the script is sent and not the rest of the sign-in page.
            Response.End()
        Else
            lblMessage.Text = "Invalid user name or password."
        End If
    End Sub

End Class
