''' <summary>
''' Shows one account for viewing, changing or adding and saves it through an ObriRix.AccountDetail
''' object. Page_Load admits only a logged-in user whose security name is ADMINUSER, then on the
''' first request loads the record unless the mode is ADD and locks controls to suit the mode. The
''' mode lives in lblViewMode, whose text survives postbacks, so cmdOk_Click reads it there. Saving
''' and cancelling both return to AccountBrowse.aspx.
''' </summary>
Public Class AccountDetail
    Inherits System.Web.UI.Page
    Protected WithEvents cmdOk As System.Web.UI.WebControls.Button
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lblViewMode As System.Web.UI.WebControls.Label
    Protected WithEvents valSumReport As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents lblAccountID As System.Web.UI.WebControls.Label
    Protected WithEvents txtAccountID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAccountName As System.Web.UI.WebControls.Label
    Protected WithEvents reqAccountName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtAccountName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRequiredFileName As System.Web.UI.WebControls.Label

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' A fresh instance is made on every request, so on postback it holds nothing until cmdOk_Click
    ''' fills it from the text boxes.
    ''' </summary>
    Private moAccountDetail As New ObriRix.AccountDetail
    ''' <summary>
    ''' Set only on the first request and unset on postbacks, which is why later handlers read the
    ''' mode from lblViewMode.
    ''' </summary>
    Private sViewMode As String
    Private nAccountID As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            ' Response.Redirect ends the request here, so the admin check below never runs for a
            ' user who is not logged in.
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If
        If Not IsPostBack Then 'In the original Page Load
            nAccountID = Request.QueryString("AccountID")
            sViewMode = Request.QueryString("ViewMode")
            lblViewMode.Text = sViewMode.Trim
            If lblViewMode.Text.Trim <> "ADD" Then
                With moAccountDetail
                    .LoadData(nAccountID)
                    Me.txtAccountID.Text = .AccountID
                    Me.txtAccountName.Text = .AccountName
                End With
            End If
            EnableDisableControls()
        End If
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If IsValid Then
            With moAccountDetail
                ' Val reads leading digits only, so "12ab" becomes 12.
                .AccountID = Val(Me.txtAccountID.Text)
                .AccountName = Me.txtAccountName.Text

                ' ADD inserts a new record; every other mode updates the record loaded by
                ' AccountID.
                If lblViewMode.Text.Trim = "ADD" Then
                    .AddRecord()
                Else
                    .UpdateRecord()
                End If
            End With
            Response.Redirect("AccountBrowse.aspx")
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Response.Redirect("AccountBrowse.aspx")
    End Sub
    Private Sub EnableDisableControls()
        ' VIEW locks both boxes and hides OK; CHANGE and ADD leave only the name editable.
        If lblViewMode.Text.Trim = "VIEW" Then
            Me.txtAccountID.Enabled = False
            Me.txtAccountName.Enabled = False
            Me.cmdOk.Visible = False
        ElseIf lblViewMode.Text = "CHANGE" Then
            Me.txtAccountID.Enabled = False
        ElseIf lblViewMode.Text = "ADD" Then
            Me.txtAccountID.Enabled = False
        End If
    End Sub

End Class
