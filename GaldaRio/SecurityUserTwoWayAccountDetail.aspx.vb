''' <summary>
''' Lets the user with security name ADMINUSER link a security user to two-way accounts by moving
''' account codes from an available list to a selected list, then saving one record per selected
''' code. On the first load the view mode comes from the query string, and in ADD mode the available
''' codes are fetched, cached in Session("TwoWayAccountsDS") and bound by BindList. The select and
''' deselect buttons move items between the two list boxes on postback, and the lists carry their
''' contents between requests. OK validates the page, writes the records and returns to the browse
''' page, while Cancel returns without saving.
''' </summary>
Public Class SecurityUserTwoWayAccountDetail
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents cmdOk As System.Web.UI.WebControls.Button
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lblViewMode As System.Web.UI.WebControls.Label
    Protected WithEvents valSumReport As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents lblSecurityUserID As System.Web.UI.WebControls.Label
    Protected WithEvents reqSecurityUserID As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtSecurityUserID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAccountList As System.Web.UI.WebControls.Label
    Protected WithEvents lbAccountList As System.Web.UI.WebControls.ListBox
    Protected WithEvents cmdSelectAccount As System.Web.UI.WebControls.Button
    Protected WithEvents cmdDeselectAccount As System.Web.UI.WebControls.Button
    Protected WithEvents lblSecurityUserTwoWayAccountID As System.Web.UI.WebControls.Label
    Protected WithEvents txtSecurityUserTwoWayAccountID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lbSelectedAccountList As System.Web.UI.WebControls.ListBox

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.


#End Region

    ''' <summary>
    ''' One detail object is reused for every record saved in cmdOk_Click; its properties are
    ''' overwritten before each AddRecord call.
    ''' </summary>
    Dim moSecurityUserAccountDetail As New ObriRix.SecurityUserTwoWayAccountDetail
    Dim moGenFunctions As New ObriRix.GaldaRioFunctions
    ''' <summary>
    ''' Set only on the first load, so later postbacks rely on lblViewMode, which keeps the mode
    ''' between requests.
    ''' </summary>
    Dim sViewMode As String

#Region " Form Events "

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Response.Redirect ends the current response, so no later code in this handler runs once
        ' either check fails.
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        ' Trim and ToUpper make the comparison ignore case and surrounding spaces, so " adminuser
        ' " passes.
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If

        ' The account lists are bound only on the first request; on postbacks they keep the items
        ' as moved by the select and deselect buttons.
        If Not IsPostBack Then
            sViewMode = Request.QueryString("ViewMode")

            lblViewMode.Text = sViewMode.Trim

            If lblViewMode.Text.Trim = "ADD" Then
                PopulateAvailableAccountList()
            End If

            EnableDisableControls()

        End If

        'Section where you add client-side code
        txtSecurityUserID.Attributes.Add("readonly", "True")

    End Sub
#End Region

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim oItem As ListItem
        ' IsValid reflects the page validators, including the required-field check on the security
        ' user ID.
        If Page.IsValid Then
            'Add two way account details to the database
            Dim sSecurityUserID As String = txtSecurityUserID.Text.Trim
            Dim sTwoWayAccount As String = ""
            ' Each selected code becomes its own AddRecord call with the same user ID, so three
            ' selected codes create three records; an empty list saves nothing but still
            ' redirects.
            For Each oItem In lbSelectedAccountList.Items
                sTwoWayAccount = oItem.Text.Trim

                With moSecurityUserAccountDetail
                    .SecurityUserID = sSecurityUserID
                    .TwoWayAccountName = sTwoWayAccount
                    .AddRecord()
                End With
            Next

            Response.Redirect("SecurityUserTwoWayAccountBrowse.aspx")

        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Response.Redirect("SecurityUserTwoWayAccountBrowse.aspx")
    End Sub


    Private Sub cmdSelectAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectAccount.Click
        Dim itemFound As ListItem
        If Not lbAccountList.SelectedItem Is Nothing Then
            Dim lbItem As String = lbAccountList.SelectedItem.Text
            ' Moving an item only when it is absent from the target list keeps a code from
            ' appearing twice in the selected list.
            itemFound = lbSelectedAccountList.Items.FindByText(lbItem)
            If itemFound Is Nothing Then
                lbSelectedAccountList.Items.Add(lbItem)
                ' This selects the first item of the target list, not necessarily the item just
                ' moved.
                lbSelectedAccountList.SelectedIndex = 0
                ' Removes the item whose text matches, so the code appears in only one of the two
                ' lists.
                lbAccountList.Items.Remove(lbItem)
            End If
        End If

    End Sub

    Private Sub cmdDeselectAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeselectAccount.Click
        Dim itemFound As ListItem
        If Not lbSelectedAccountList.SelectedItem Is Nothing Then
            Dim lbItem As String = lbSelectedAccountList.SelectedItem.Text
            itemFound = lbAccountList.Items.FindByText(lbItem)
            If itemFound Is Nothing Then
                lbAccountList.Items.Add(lbItem)
                ' Mirrors the select handler: the code returns to the available list only if it is
                ' absent there.
                lbAccountList.SelectedIndex = 0
                lbSelectedAccountList.Items.Remove(lbItem)
            End If

        End If

    End Sub

    Private Sub EnableDisableControls()

        If lblViewMode.Text = "ADD" Then
            ' Set to 0 and disabled in ADD mode.
            txtSecurityUserTwoWayAccountID.Text = 0
            txtSecurityUserTwoWayAccountID.Enabled = False
        End If

    End Sub

    Private Sub PopulateAvailableAccountList()

        Dim oGenFun As New ObriRix.GaldaRioFunctions
        Dim dsAvailableAccounts As New DataSet

        With oGenFun
            .UserName = Session("UserName")
            .Password = Session("Password")
            .SecurityUserName = Session("SecurityUserName")
            ' The session credentials set above are assigned to the functions object before this
            ' call fetches the account list.
            dsAvailableAccounts = .GetFullTwoWayAccountListDS
            'Store available accounts into session

            Session("TwoWayAccountsDS") = dsAvailableAccounts

            ' BindList reads the DataSet back from the session rather than taking it as a
            ' parameter, so the session entry must be set first.
            BindList()

            If Not dsAvailableAccounts Is Nothing Then
                dsAvailableAccounts = Nothing
            End If

        End With

    End Sub

    Private Sub BindList()
        Dim dsAvailableAccounts As New DataSet
        dsAvailableAccounts = Session("TwoWayAccountsDS")
        With lbAccountList
            ' Binds the first table of the cached DataSet, using its Code column as both the
            ' displayed text and the value.
            .DataSource = dsAvailableAccounts.Tables(0)
            .DataMember = "Code"
            .DataTextField = "Code"
            .DataValueField = "Code"
            .DataBind()
        End With

    End Sub

End Class
