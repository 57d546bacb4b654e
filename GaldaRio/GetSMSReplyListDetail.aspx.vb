Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ObriRix
Imports System.Globalization
Imports System.Threading


Public Class GetSMSReplyListDetail
    Inherits System.Web.UI.Page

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
        'Put user code to initialize the page here
        Dim lcSMSFunction As GaldaRioFunctions
        Dim thisCI As New CultureInfo("en-ZA")


        ' Redirect ends the request, so nothing below runs for a visitor who is not logged in.
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        ' This runs on every request, postbacks included, so CDate in the click handler reads
        ' dates day first: 05/03 is 5 March, not 3 May.
        thisCI.DateTimeFormat.ShortDatePattern = "dd/MM/yyyy"
        Thread.CurrentThread.CurrentCulture = thisCI
        Thread.CurrentThread.CurrentUICulture = thisCI

        ' The list is filled only on first load. On postback it keeps its items from view
        ' state.
        If Not IsPostBack Then

            'get logged on user
            lcSMSFunction = New GaldaRioFunctions
            With lcSMSFunction
                .UserName = CStr(Session("UserName"))
                .Password = CStr(Session("Password"))
                .SecurityUserName = CStr(Session("SecurityUserName"))
                txtSecurityUserID.Text = lcSMSFunction.GetLoggedOnUser
                txtSecurityUserID.ReadOnly = True
            End With

            PopulateAvailableTwoWayAccountList()
        End If
    End Sub

    Private Sub cmdGetSMSReplyList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetSMSReplyList.Click
        'go to the reply list of the selected account for the chosen dates
        Dim lcFromDate, lcToDate As String
        Dim ldFromDate, ldToDate As Date

        If IsValid = True Then
            'remove the index
            Session("SMSReplyListGridIndex") = Nothing
            Session("SMSReplyListPageNumber") = Nothing
            ldFromDate = CDate(txtFromDate.Text.Trim)
            ldToDate = CDate(txtToDate.Text.Trim)
            'need to add one day to the to date.
            ldToDate = DateAdd(DateInterval.Day, 1, ldToDate)
            'Convert to a string
            lcFromDate = Format(ldFromDate, "long date")
            ' ToDate already holds the day after the chosen one, so 10/06 becomes 11/06. The
            ' "long date" text follows the en-ZA culture set in Page_Load.
            lcToDate = Format(ldToDate, "long date")
            Response.Redirect("PrepareTasks.aspx?Task=GetSMSReplyList&AccountName=" & Server.UrlEncode(txtSelectedAccountName.Text.Trim) & "&FromDate=" & lcFromDate & "&ToDate=" & lcToDate)
        End If

    End Sub

    Private Sub PopulateAvailableTwoWayAccountList()
        Dim lcSMSFunction As GaldaRioFunctions
        Dim lcAccountDS As DataSet

        lcSMSFunction = New GaldaRioFunctions
        lcAccountDS = New DataSet
        With lcSMSFunction
            .UserName = CStr(Session("UserName"))
            .Password = CStr(Session("Password"))
            .SecurityUserName = CStr(Session("SecurityUserName"))
            lcAccountDS = .GetAvailableTwoWayAccountListDS
            ' BindList reads the accounts from this session key, so it must be set before
            ' BindList is called.
            Session("TwoWayAccountsDS") = lcAccountDS
            BindList()

            If Not lcAccountDS Is Nothing Then
                lcAccountDS = Nothing
            End If
        End With
    End Sub

    Private Sub BindList()
        Dim lcSet As New DataSet

        'BIND THE LIST.

        lcSet = CType(Session("TwoWayAccountsDS"), DataSet)
        'bind the set to the list
        With lbAvailableAccountList
            ' The Code column gives both the text and the value of each item.
            .DataSource = lcSet.Tables(0)
            .DataMember = "Code"
            .DataTextField = "Code"
            .DataValueField = "Code"
            .DataBind()
        End With
    End Sub

    Private Sub lbAvailableAccountList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAvailableAccountList.SelectedIndexChanged
        'keep a record of what the user selected.
        Dim lcAccountName As String = ""

        ' With no selection the name is blanked, so its required validator blocks the submit.
        If Not lbAvailableAccountList.SelectedItem Is Nothing Then
            lcAccountName = lbAvailableAccountList.SelectedItem.Text
        End If
        txtSelectedAccountName.Text = lcAccountName.Trim
    End Sub
End Class
