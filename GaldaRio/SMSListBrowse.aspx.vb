''' <summary>
''' A paged grid of the report PrepareTasks left in Session("GetSMSListDS"), with the page and
''' selection kept in SMSListGridIndex / SMSListPageNumber, and a button back to the criteria page.
''' SMSReplyListBrowse shows the reply report the same way under its own names.
''' </summary>
Public Class SMSListBrowse
    Inherits System.Web.UI.Page

    Protected WithEvents grdSMSList As System.Web.UI.WebControls.DataGrid
    Protected WithEvents cmdBack As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' SMSReplyListBrowse sets these three fields in its constructor. The Page_Load and handlers
    ''' below use only the fields, so the same code serves both reports.
    ''' </summary>
    Protected sDataSetKey As String = "GetSMSListDS"
    Protected sKeyPrefix As String = "SMSList"
    Protected sCriteriaPage As String = "GetSMSListDetail.aspx"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If

        If Not IsPostBack Then
            ' The saved values are restored only when they are present. GetSMSListDetail sets them
            ' to Nothing, so a new report starts on page 0.
            If Session(sKeyPrefix & "PageNumber") IsNot Nothing Then grdSMSList.CurrentPageIndex = Session(sKeyPrefix & "PageNumber")
            If Session(sKeyPrefix & "GridIndex") IsNot Nothing Then grdSMSList.SelectedIndex = Session(sKeyPrefix & "GridIndex")
            BindGrid()
        End If
    End Sub

    Private Sub grdSMSList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdSMSList.ItemCommand
        If e.CommandName = "Select" Then
            ' The selected row and its page are saved together, because a row index only means
            ' something on its own page.
            Session(sKeyPrefix & "GridIndex") = e.Item.ItemIndex
            Session(sKeyPrefix & "PageNumber") = grdSMSList.CurrentPageIndex
        End If
    End Sub

    Private Sub grdSMSList_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdSMSList.PageIndexChanged
        grdSMSList.CurrentPageIndex = e.NewPageIndex
        ' A new page clears the selection for the same reason.
        grdSMSList.SelectedIndex = -1
        Session(sKeyPrefix & "GridIndex") = -1
        Session(sKeyPrefix & "PageNumber") = e.NewPageIndex
        BindGrid()
    End Sub

    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        ' Goes back to the criteria page, where a new run replaces the report.
        Response.Redirect(sCriteriaPage)
    End Sub

    Private Sub BindGrid()
        ' Binds the DataSet that PrepareTasks left in the session. This page never loads or
        ' refreshes it.
        grdSMSList.DataSource = Session(sDataSetKey)
        grdSMSList.DataBind()
    End Sub

End Class
