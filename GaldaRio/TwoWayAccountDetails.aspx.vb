' Page where a logged-in user picks a two-way account and views its Vodacom, MTN and Cell C
' numbers and outbound URL and email. Page_Load turns away requests without a session user name
' and sets the culture. On the first load it shows the logged-on user and fills the account list.
' The list's DataSet is kept in Session("TwoWayAccountsDS"), so PopulateAvailableTwoWayAccountList
' must store it before BindList reads it. Choosing an account copies its code into
' txtSelectedAccountName, and GetTwoWayAccountDetails uses that text box as its lookup key.
Option Strict Off
Option Explicit On
Imports ObriRix
Public Class TwoWayAccountDetails
    Inherits System.Web.UI.Page

    Protected WithEvents lblSecurityUserID As System.Web.UI.WebControls.Label
    Protected WithEvents txtSecurityUserID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAvailableAccountList As System.Web.UI.WebControls.Label
    Protected WithEvents lbAvailableAccountList As System.Web.UI.WebControls.ListBox
    Protected WithEvents txtSelectedAccountName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtVodacomNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblVodacomNumber As System.Web.UI.WebControls.Label
    Protected WithEvents lblMTNNumber As System.Web.UI.WebControls.Label
    Protected WithEvents txtMTNNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCellCNumber As System.Web.UI.WebControls.Label
    Protected WithEvents txtCellCNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOutboundURL As System.Web.UI.WebControls.Label
    Protected WithEvents txtOutboundURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOutboundEmail As System.Web.UI.WebControls.Label
    Protected WithEvents txtOutboundEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSelectedAccountName As System.Web.UI.WebControls.Label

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
        ' Or evaluates both sides, and a missing session entry compares equal to "", so both the
        ' empty and missing cases redirect. The single-argument Redirect ends the request, so
        ' nothing below runs for them.
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If

        'Set the Date format to dd/mm/yyyy
        Dim vCultureInfo As New System.Globalization.CultureInfo("en-ZA") 'sets Date format for South Africa dd/mm/yyyy
        ' Only the short date pattern is overridden; the other en-ZA settings stay as they are.
        vCultureInfo.DateTimeFormat.ShortDatePattern = "dd/MM/yyyy" 'sets Date format dd/MM/yyyy
        ' Culture is set on the request thread, so it has to be set again on every load, postbacks
        ' included.
        System.Threading.Thread.CurrentThread.CurrentCulture = vCultureInfo
        System.Threading.Thread.CurrentThread.CurrentUICulture = vCultureInfo

        ' Postbacks rely on view state to keep the user ID and the list, so these calls run once.
        If Not IsPostBack Then
            Dim vGaldaRioFunctions As New GaldaRioFunctions
            With vGaldaRioFunctions
                ' Every GaldaRioFunctions instance needs these three session values before any
                ' call.
                .UserName = Session("UserName")
                .Password = Session("Password")
                .SecurityUserName = Session("SecurityUserName")

                txtSecurityUserID.Text = vGaldaRioFunctions.GetLoggedOnUser
                txtSecurityUserID.ReadOnly = True
            End With

            PopulateAvailableTwoWayAccountList()
        End If

    End Sub

    Private Sub PopulateAvailableTwoWayAccountList()
        Dim vGaldaRioFunctions As New GaldaRioFunctions
        Dim vds As New DataSet

        With vGaldaRioFunctions
            .UserName = Session("UserName")
            .Password = Session("Password")
            .SecurityUserName = Session("SecurityUserName")
            ' The local dataset goes into session because BindList reads it from there and not
            ' from a parameter.
            vds = .GetAvailableTwoWayAccountListDS
            'vds contains all the user acounts that are available for this company

            Session("TwoWayAccountsDS") = vds

            BindList()
        End With

        If Not vds Is Nothing Then
            ' This only drops the local reference; the session entry still holds the dataset.
            vds = Nothing
        End If
    End Sub

    Private Sub BindList()
        Dim vds As New DataSet

        vds = Session("TwoWayAccountsDS")

        ' Only the first table is bound, and the item text and value both come from its Code
        ' column.
        Me.lbAvailableAccountList.DataSource = vds.Tables.Item(0)
        Me.lbAvailableAccountList.DataMember = "Code"
        Me.lbAvailableAccountList.DataTextField = "Code"
        Me.lbAvailableAccountList.DataValueField = "Code"
        Me.lbAvailableAccountList.DataBind()
    End Sub

    Private Sub GetTwoWayAccountDetails()
        'Get the Vodacom, MTN and Cell C Numbers and the outbound details for the selected account
        Dim vGaldaRioFunctions As New GaldaRioFunctions
        Dim vds As New DataSet
        Dim drw As DataRow
        With vGaldaRioFunctions
            .UserName = Session("UserName")
            .Password = Session("Password")
            .SecurityUserName = Session("SecurityUserName")
            ' The key is the text box filled by the selection handler, so that handler must run
            ' first.
            vds = .GetTwoWayAccountDetails(Me.txtSelectedAccountName.Text.Trim)

            ' With several rows the last one's values stay on screen; with no rows the text boxes
            ' keep their earlier values.
            For Each drw In vds.Tables.Item(0).Rows
                txtVodacomNumber.Text = drw("VodacomNumber")
                txtMTNNumber.Text = drw("MTNNumber")
                txtCellCNumber.Text = drw("CellCNumber")
                txtOutboundURL.Text = drw("OutboundURL")
                txtOutboundEmail.Text = drw("OutboundEmail")
            Next
        End With
    End Sub

    Private Sub lbAvailableAccountList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbAvailableAccountList.SelectedIndexChanged
        Dim vSelectedItem As String

        ' A change event with no selected item leaves the displayed details untouched.
        If Not lbAvailableAccountList.SelectedItem Is Nothing Then
            vSelectedItem = lbAvailableAccountList.SelectedItem.Text
        Else
            Exit Sub
        End If

        Me.txtSelectedAccountName.Text = vSelectedItem.Trim

        'Get the Account Details
        GetTwoWayAccountDetails()

    End Sub
End Class
