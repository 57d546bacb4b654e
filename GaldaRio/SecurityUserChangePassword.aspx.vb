''' <summary>
''' Lets a user change a password after confirming the old one. On first load, LoadData fills the
''' read-only identity boxes, and the stored old password is kept in session for comparison when OK
''' is pressed. A SecurityUserID of 0 in the query string means the signed-in user is changing their
''' own password, so the ID is found from the session user name. Any other ID marks a call from the
''' admin browse page. That mode is recorded in lblIsAdminCall, which survives postbacks, and it
''' decides whether OK and Cancel return to SecurityUserBrowse.aspx or Welcome.aspx.
''' </summary>
Public Class SecurityUserChangePassword
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblSecurityUserName As System.Web.UI.WebControls.Label
    Protected WithEvents lblIsAdminCall As System.Web.UI.WebControls.Label
    Protected WithEvents lblWrongOldPassword As System.Web.UI.WebControls.Label
    Protected WithEvents comPassword As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents txtSecurityUserID As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSecurityUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSecurityUserLongName As System.Web.UI.WebControls.Label

    Protected WithEvents lblSecurityUserID As System.Web.UI.WebControls.Label
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.Button
    Protected WithEvents txtSecurityUserNewWord As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSecurityUserLongName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSecurityUserOldWord As System.Web.UI.WebControls.Label
    Protected WithEvents txtSecurityUserOldWord As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSecurityUserNewWord As System.Web.UI.WebControls.Label
    Protected WithEvents cmdOk As System.Web.UI.WebControls.Button

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Private moSecurityUserChangePassword As New ObriRix.SecurityUserChangePassword
    ''' <summary>
    ''' Holds the ID as text and is filled only during the first, non-postback load.
    ''' </summary>
    Private nSecurityUserID As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If

        If Not IsPostBack Then
            nSecurityUserID = Request.QueryString("SecurityUserID")
            ' The query value is converted to a number. Zero switches to self-service mode and
            ' looks up the caller's own ID.
            If CType(nSecurityUserID, Double) = 0 Then
                lblIsAdminCall.Text = "False"
                nSecurityUserID = GetSecurityUserID()
            Else
                lblIsAdminCall.Text = "True"
            End If
            With moSecurityUserChangePassword
                .LoadData(CType(nSecurityUserID, Long))
                txtSecurityUserID.Text = CType(.SecurityUserID, String)
                txtSecurityUserName.Text = .SecurityUserName
                txtSecurityUserLongName.Text = .SecurityUserLongName
                ' The stored password is kept in session rather than on the page, so cmdOk_Click
                ' can check the typed old password on a later postback.
                Session("SecurityUserOldWord") = .SecurityUserOldWord
            End With
        End If
        ' Runs on every request so the identity boxes stay read-only and only the two password
        ' boxes can be edited.
        EnableDisableControls()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' IsValid covers the page's validators, such as comPassword. Nothing is checked or saved
        ' while any of them fails.
        If Not IsValid Then Exit Sub
        Dim SecurityUserOldWordDB As String = CType(Session("SecurityUserOldWord"), String)
        ' Both sides are trimmed, so leading and trailing spaces in either password are ignored in
        ' the match.
        If (txtSecurityUserOldWord.Text.Trim = SecurityUserOldWordDB.Trim) Then
            lblWrongOldPassword.Text = ""
            With moSecurityUserChangePassword
                ' The ID comes back from the disabled text box filled at first load, and Val turns
                ' its text into a number.
                .SecurityUserID = Val(txtSecurityUserID.Text)
                .SecurityUserName = (txtSecurityUserName.Text)
                .SecurityUserOldWord = txtSecurityUserOldWord.Text
                .SecurityUserNewWord = txtSecurityUserNewWord.Text
                .UpdateRecord()
            End With
            If (lblIsAdminCall.Text.Trim = "True") Then
                Response.Redirect("SecurityUserBrowse.aspx")
            Else
                Response.Redirect("Welcome.aspx")
            End If
        Else
            lblWrongOldPassword.Text = "The old password is incorrect! Please re-type your old password and try again."
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancel uses the same mode flag as OK, so the user returns to the page they came from
        ' without saving.
        If (lblIsAdminCall.Text.Trim = "True") Then
            Response.Redirect("SecurityUserBrowse.aspx")
        Else
            Response.Redirect("Welcome.aspx")
        End If
    End Sub

    Private Sub EnableDisableControls()
        txtSecurityUserID.Enabled = False
        txtSecurityUserName.Enabled = False
        txtSecurityUserLongName.Enabled = False
        txtSecurityUserOldWord.Enabled = True
        txtSecurityUserNewWord.Enabled = True
    End Sub

    ''' <summary>
    ''' Resolves the signed-in user's ID from the SecurityUserName held in session, using a helper
    ''' object. It returns 0 until the helper's result is assigned.
    ''' </summary>
    Private Function GetSecurityUserID() As Long
        Dim oSecurity As New ObriRix.GaldaRioFunctions
        GetSecurityUserID = 0
        With oSecurity
            .SecurityUserName = Session("SecurityUserName")
            GetSecurityUserID = .GetSecurityUserID()
        End With
    End Function

End Class
