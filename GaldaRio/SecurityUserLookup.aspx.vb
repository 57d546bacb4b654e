Imports ObriRix

''' <summary>
''' The small window beside a read-only user box: lists the users from GetSecurityUserComboDS, with
''' a search on the long name. Choosing one writes "Code - Description" into the opener's box
''' named by the Control query string and, when BindGrid is 1, has the opener reload its grid.
''' </summary>
Public Class SecurityUserLookup
    Inherits System.Web.UI.Page

    Protected WithEvents txtSearchDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdSearch As System.Web.UI.WebControls.Button
    Protected WithEvents grdSecurityUser As System.Web.UI.WebControls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        If Not IsPostBack Then BindGrid()
    End Sub

    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        BindGrid()
    End Sub

    Private Sub BindGrid()
        grdSecurityUser.DataSource = New GaldaRioFunctions().GetSecurityUserComboDS(txtSearchDescription.Text.Trim())
        grdSecurityUser.DataBind()
    End Sub

    Private Sub grdSecurityUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdSecurityUser.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim oRow As DataRowView = CType(e.Item.DataItem, DataRowView)
            Dim sValue As String = oRow("Code") & " - " & oRow("Description")
            Dim lnkChoose As HyperLink = CType(e.Item.FindControl("lnkChoose"), HyperLink)
            lnkChoose.Text = HttpUtility.HtmlEncode(sValue)
            lnkChoose.NavigateUrl = "javascript:ChooseSecurityUser('" & HttpUtility.JavaScriptStringEncode(Request.QueryString("Control")) & "', '" & HttpUtility.JavaScriptStringEncode(sValue) & "', " & Val(Request.QueryString("BindGrid")) & ")"
        End If
    End Sub

End Class
