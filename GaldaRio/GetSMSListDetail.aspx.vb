Imports System.Globalization
Imports System.Threading

''' <summary>
''' The criteria of the SMS List report, made as GetSMSReplyListDetail is, over the user's SMS
''' accounts: PrepareTasks' GetSMSList task asks the provider for what it sent in the range.
''' </summary>
Public Class GetSMSListDetail
    Inherits System.Web.UI.Page

    Protected WithEvents txtSecurityUserID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lbAvailableAccountList As System.Web.UI.WebControls.ListBox
    Protected WithEvents txtSelectedAccountName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFromDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtToDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdGetSMSList As System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If

        ' Set on every request, because the thread culture is not kept between requests. It has to
        ' be set before cmdGetSMSList_Click runs CDate, so typed dates are read day first.
        Dim thisCI As New CultureInfo("en-ZA")
        thisCI.DateTimeFormat.ShortDatePattern = "dd/MM/yyyy"
        Thread.CurrentThread.CurrentCulture = thisCI
        Thread.CurrentThread.CurrentUICulture = thisCI

        ' The account list is filled only on the first load. On postbacks, view state keeps its
        ' items.
        If Not IsPostBack Then
            Dim lcSMSFunction As New GaldaRioFunctions
            With lcSMSFunction
                ' The session credentials are passed so that GaldaRioFunctions can connect as the
                ' signed-in user.
                .UserName = CStr(Session("UserName"))
                .Password = CStr(Session("Password"))
                .SecurityUserName = CStr(Session("SecurityUserName"))
                txtSecurityUserID.Text = .GetLoggedOnUser
                txtSecurityUserID.ReadOnly = True
                lbAvailableAccountList.DataSource = .GetAvailableAccountListDS.Tables(0)
            End With
            ' The account code is used both as the text and as the value of each item.
            lbAvailableAccountList.DataTextField = "Code"
            lbAvailableAccountList.DataValueField = "Code"
            lbAvailableAccountList.DataBind()
        End If
    End Sub

    Private Sub cmdGetSMSList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetSMSList.Click
        If IsValid Then
            ' Clearing these keys makes SMSListBrowse skip its restore, so a new report opens on
            ' its first page with no row selected.
            Session("SMSListGridIndex") = Nothing
            Session("SMSListPageNumber") = Nothing
            ' "long date" is a named format, so the text follows the long date pattern of the
            ' culture set in Page_Load.
            Dim lcFromDate As String = Format(CDate(txtFromDate.Text.Trim), "long date")
            ' The end date is moved one day on. If the same day is picked in both fields, the
            ' range becomes that day up to the start of the next, not an empty span.
            Dim lcToDate As String = Format(DateAdd(DateInterval.Day, 1, CDate(txtToDate.Text.Trim)), "long date")
            Response.Redirect("PrepareTasks.aspx?Task=GetSMSList&AccountName=" & Server.UrlEncode(txtSelectedAccountName.Text.Trim) & "&FromDate=" & lcFromDate & "&ToDate=" & lcToDate)
        End If
    End Sub

    Private Sub lbAvailableAccountList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAvailableAccountList.SelectedIndexChanged
        ' SelectedItem is Nothing when the selection was cleared. In that case the account box
        ' keeps its old text.
        If Not lbAvailableAccountList.SelectedItem Is Nothing Then txtSelectedAccountName.Text = lbAvailableAccountList.SelectedItem.Text.Trim
    End Sub

End Class
