Option Strict Off
Option Explicit On

Imports ObriRix.SecurityUserAccountDetail
Imports ObriRix.GaldaRioFunctions
Imports System
Imports System.Web.HttpServerUtility
Imports System.Web.UI.WebControls

''' <summary>
''' Add page. Account codes are moved between the available and selected lists, and one link is
''' saved per selected code.
''' </summary>
Public Class SecurityUserAccountDetail
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only on the first request. On postbacks the mode is read from lblViewMode, which keeps
    ''' its text across posts.
    ''' </summary>
    Dim sViewMode As String
    Dim moSecurityUserAccountDetail As New ObriRix.SecurityUserAccountDetail
    Dim moGenFunctions As New ObriRix.GaldaRioFunctions

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' *******************************************************************
        ' To force a user to log on before using this page
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If
        ' *******************************************************************
        If Not IsPostBack Then
            ' Get the View Mode, via the query string
            sViewMode = Request.QueryString("ViewMode")
            ' ViewMode must be in the query string. The Browse page's Add button passes
            ' ViewMode=ADD.
            lblViewMode.Text = sViewMode.Trim()
            If lblViewMode.Text.Trim() = "ADD" Then
                ' Both lists are filled only on the first request and survive postbacks through
                ' their own state.
                PopulateAvailableAccountList()
            End If
            EnableDisableControls()
        End If
        txtSecurityUserID.Attributes.Add("readonly", "True")
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        If Page.IsValid Then
            ' Assign form entries to the business logic properties and 
            ' save them to the database

            ' Add Record
            Dim lsSecurityUserID As String
            Dim loItem As ListItem
            Dim lsAccountCode As String
            lsSecurityUserID = txtSecurityUserID.Text.Trim()
            lsAccountCode = ""
            ' One AddRecord per selected code, reusing the same object. An empty list saves
            ' nothing and still redirects.
            For Each loItem In lbSelectedAccountList.Items
                lsAccountCode = loItem.Text.Trim()
                With moSecurityUserAccountDetail
                    .SecurityUserID = lsSecurityUserID
                    .AccountName = lsAccountCode
                    .AddRecord()
                End With
            Next
            Response.Redirect("SecurityUserAccountBrowse.aspx")
        Else 'Nothing to be done
        End If
    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Response.Redirect("SecurityUserAccountBrowse.aspx")
    End Sub

    Private Sub cmdSelectAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectAccount.Click
        Dim lsItem As String
        If Me.lbAccountList.SelectedItem IsNot Nothing Then
            lsItem = Me.lbAccountList.SelectedItem.Text
            ' The code is added only if absent, and removed from the source only when added, so
            ' neither list gets duplicates.
            If (Me.lbSelectedAccountList.Items.FindByText(lsItem)) Is Nothing Then
                Me.lbSelectedAccountList.Items.Add(lsItem)
                ' Selects the first item, not the one just moved.
                Me.lbSelectedAccountList.SelectedIndex = 0
                ' Remove by string matches Text and Value. Both are the code here, because
                ' BindList binds both to "Code" and Items.Add(string) sets both.
                Me.lbAccountList.Items.Remove(lsItem)
            End If
        End If
    End Sub

    Private Sub cmdDeselectAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeselectAccount.Click
        Dim lsItem As String

        If Me.lbSelectedAccountList.SelectedItem IsNot Nothing Then
            lsItem = Me.lbSelectedAccountList.SelectedItem.Text

            If (Me.lbAccountList.Items.FindByText(lsItem)) Is Nothing Then
                Me.lbAccountList.Items.Add(lsItem)
                Me.lbAccountList.SelectedIndex = 0
                Me.lbSelectedAccountList.Items.Remove(lsItem)
            End If
        End If
    End Sub


    Private Sub EnableDisableControls()
        ' Enable / Disable the appropriate controls given the view mode

        If lblViewMode.Text = "ADD" Then
            ' Default the key to zero
            txtSecurityUserAccountID.Text = CStr(0)
            txtSecurityUserAccountID.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads every account with the signed-in user's session credentials. The result is cached for
    ''' BindList.
    ''' </summary>
    Private Sub PopulateAvailableAccountList()

        Dim mobjGaldaRioFunctionsBus As New ObriRix.GaldaRioFunctions
        Dim mobjDataSet As New DataSet

        With mobjGaldaRioFunctionsBus
            .UserName = Session("UserName")
            .Password = Session("Password")
            .SecurityUserName = CStr(Session("SecurityUserName"))
            mobjDataSet = .GetFullAccountListDS()
            ' Must be stored before BindList, which reads only Session("AccountsDS").
            Session("AccountsDS") = mobjDataSet
        End With
        BindList()
        If mobjDataSet IsNot Nothing Then mobjDataSet = Nothing
        mobjGaldaRioFunctionsBus = Nothing

    End Sub

    ''' <summary>
    ''' Expects Session("AccountsDS") to hold a table with a "Code" column.
    ''' </summary>
    Private Sub BindList()
        Dim moDataset As New DataSet

        ' Get the DATASET from the session
        moDataset = Session("AccountsDS")

        'Let the listbox know where is its data to display, takes a datasource as a parameter.
        lbAccountList.DataSource = moDataset.Tables(0)
        'Populates the listbox, this is like [DataMember] in datalists, datagrids, and such.
        lbAccountList.DataMember = "Code" '***Bind On column
        'This tells the listbox what table value to display.
        lbAccountList.DataTextField = "Code" '***Ie, this gets displayed
        'This tell what to worry about when posting back. IsSelected only sees the data field not the text field
        lbAccountList.DataValueField = "Code"  '***If value on listbox changed on postback, do the check against this ValueField
        lbAccountList.DataBind()

    End Sub

End Class
