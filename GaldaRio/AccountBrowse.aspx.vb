Imports ObriRix

''' <summary>
''' Lists the accounts, made as TwoWayAccountBrowse is: search by name, paging, View / Add / Change
''' through AccountDetail, and Delete after a confirm.
''' </summary>
Public Class AccountBrowse
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the accounts DataSet only for this request. The copy that lasts across postbacks is
    ''' Session("AccountDS"), which BindGrid binds and GetAccountID reads, so each place that
    ''' refills this field also stores it back into the session.
    ''' </summary>
    Private AccountDS As DataSet

    ''' <summary>
    ''' The data object used for loading (PopulateDataset, with a name filter) and for removing rows
    ''' (DeleteRecord, by account id).
    ''' </summary>
    Private moAccountBrowse As New ObriRix.AccountBrowse()

    Protected WithEvents cmdView As System.Web.UI.WebControls.Button
    Protected WithEvents cmdAdd As System.Web.UI.WebControls.Button
    Protected WithEvents cmdChange As System.Web.UI.WebControls.Button
    Protected WithEvents grdAccount As System.Web.UI.WebControls.DataGrid

    ''' <summary>
    ''' Response.Redirect ends the request, so a user who is not signed in or is not ADMINUSER never
    ''' reaches the grid code below.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        ' The name is upper-cased and trimmed first, so " adminuser " also passes.
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If

        If Not IsPostBack Then
            ' The cached DataSet is reused when there is one, so coming back from AccountDetail
            ' after a View keeps the last search. Add and Change clear the cache, so the list is
            ' read again after an edit.
            If Session("AccountDS") Is Nothing Then
                AccountDS = moAccountBrowse.PopulateDataset("")
                Session("AccountDS") = AccountDS
            End If

            ' A value of -1 or a missing value means nothing was saved. The page index is restored
            ' before the selection, and both are restored before binding.
            If Session("AccountPageNumber") <> -1 And Session("AccountPageNumber") IsNot Nothing Then grdAccount.CurrentPageIndex = Session("AccountPageNumber")
            If Session("AccountGridIndex") <> -1 And Session("AccountGridIndex") IsNot Nothing Then grdAccount.SelectedIndex = Session("AccountGridIndex")
            BindGrid()
        End If
    End Sub

    ''' <summary>
    ''' DataGrid raises ItemCommand before its specific events. A "Delete" click therefore passes
    ''' through here before grdAccount_DeleteCommand runs, and a pager click (command "Page")
    ''' reaches Case Else before grdAccount_PageIndexChanged runs.
    ''' </summary>
    Protected Sub grdAccount_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdAccount.ItemCommand
        Select Case e.CommandName
            Case "Select"
                Session("AccountGridIndex") = e.Item.ItemIndex
                Session("AccountPageNumber") = grdAccount.CurrentPageIndex

            Case "Search", "ClearSearch"
                Dim sSearchAccountName As String = ""
                ' The search box sits inside a grid item, so it is found through FindControl on
                ' the clicked item. For "ClearSearch" the filter stays empty, which is the same
                ' call the first load makes.
                If e.CommandName = "Search" Then sSearchAccountName = CType(e.Item.FindControl("txtSearchAccountName"), TextBox).Text.Trim()
                AccountDS = moAccountBrowse.PopulateDataset(sSearchAccountName)
                Session("AccountDS") = AccountDS
                ' A new result set can be shorter than the old one. For example, staying on page
                ' index 2 after a search returns 5 rows with a page size of 10 would be an invalid
                ' CurrentPageIndex, so the grid goes back to the first page with no row selected.
                grdAccount.CurrentPageIndex = 0
                grdAccount.SelectedIndex = -1
                Session("AccountGridIndex") = -1
                Session("AccountPageNumber") = 0
                BindGrid()

            Case "Delete"
                ' Resets paging before grdAccount_DeleteCommand reloads the list. No rebind
                ' happens in between, so the DataKeys that the delete handler reads are still
                ' those of the page that was posted.
                Session("AccountGridIndex") = -1
                Session("AccountPageNumber") = 0
                grdAccount.SelectedIndex = -1
                grdAccount.CurrentPageIndex = 0

            Case Else
                ' A pager click lands here. The selection is cleared because a row index only
                ' means something on its own page. grdAccount_PageIndexChanged then saves the new
                ' page.
                grdAccount.SelectedIndex = -1
                Session("AccountGridIndex") = -1
                Session("AccountPageNumber") = grdAccount.CurrentPageIndex
        End Select
    End Sub

    Private Sub grdAccount_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdAccount.PageIndexChanged
        grdAccount.CurrentPageIndex = e.NewPageIndex
        Session("AccountPageNumber") = e.NewPageIndex
        BindGrid()
    End Sub

    ''' <summary>
    ''' The header, footer and pager items have no cmdDelete, so they are skipped. SelectedItem is
    ''' included because a selected row is rendered with that type instead of Item.
    ''' </summary>
    Private Sub grdAccount_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdAccount.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' If the confirm function returns false, the click is cancelled in the browser, so no
            ' postback reaches grdAccount_DeleteCommand.
            CType(e.Item.FindControl("cmdDelete"), ImageButton).Attributes.Add("onclick", "return GetConfirmDeleteRecord();")
        End If
    End Sub

    Private Sub cmdView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdView.Click
        ' With no row selected, the click only rebinds the list from the cached DataSet and stays
        ' on this page.
        If Not grdAccount.SelectedIndex = -1 Then
            Response.Redirect("AccountDetail.aspx?AccountID=" & GetAccountID() & "&ViewMode=VIEW")
        Else
            BindGrid()
        End If
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' Clears the cache and the saved position, so the list is read again, starting at the
        ' first page, when the user comes back after adding.
        Session("AccountDS") = Nothing
        Session("AccountGridIndex") = -1
        Session("AccountPageNumber") = 0
        Response.Redirect("AccountDetail.aspx?ViewMode=ADD")
    End Sub

    Private Sub cmdChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdChange.Click
        If Not grdAccount.SelectedIndex = -1 Then
            ' The query string is built before Session("AccountDS") is cleared, because
            ' GetAccountID reads that DataSet.
            Dim sQueryString As String = "AccountDetail.aspx?AccountID=" & GetAccountID() & "&ViewMode=CHANGE"
            Session("AccountDS") = Nothing
            Session("AccountGridIndex") = -1
            Session("AccountPageNumber") = 0
            Response.Redirect(sQueryString)
        Else
            BindGrid()
        End If
    End Sub

    Private Sub grdAccount_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdAccount.DeleteCommand
        ' The id comes from the grid's DataKeys for the clicked row, not from the DataSet, so it
        ' matches the row shown on the posted page.
        moAccountBrowse.DeleteRecord(Convert.ToInt32(grdAccount.DataKeys(e.Item.ItemIndex)))
        ' Reloads with an empty filter, so any active search is dropped after a delete.
        AccountDS = moAccountBrowse.PopulateDataset("")
        Session("AccountDS") = AccountDS
        BindGrid()
    End Sub

    Private Sub BindGrid()
        ' Binds the session copy rather than the AccountDS field, which is Nothing on postbacks
        ' that did not fill it.
        grdAccount.DataSource = Session("AccountDS")
        grdAccount.DataBind()
    End Sub

    ''' <summary>
    ''' The selected row of the current page as a row of the whole table, which holds while the
    ''' grid shows the rows in their stored order. Call only with a row selected.
    ''' </summary>
    Private Function GetAccountID() As Long
        Dim oDS As DataSet = Session("AccountDS")
        ' Converts a row on the page into a row of the whole table. For example, with PageSize 10,
        ' CurrentPageIndex 2 and SelectedIndex 4, the code reads row 4 + 10 * 2 = 24.
        Return CLng(oDS.Tables(0).Rows(grdAccount.SelectedIndex + grdAccount.PageSize * grdAccount.CurrentPageIndex).Item("AccountID"))
    End Function

End Class
