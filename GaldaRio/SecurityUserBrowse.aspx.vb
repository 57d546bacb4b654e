Imports System.Web.UI.WebControls

Public Class SecurityUserBrowse
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents grdSecurityUser As System.Web.UI.WebControls.DataGrid
    Protected WithEvents cmdView As System.Web.UI.WebControls.Button

    Private SecurityUserDS As DataSet
    Private moSecurityUserBrowse As ObriRix.SecurityUserBrowse = New ObriRix.SecurityUserBrowse
    Protected WithEvents cmdAdd As System.Web.UI.WebControls.Button
    Protected WithEvents cmdChangePassword As System.Web.UI.WebControls.Button
    Protected WithEvents cmdChange As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Runs before Load on every request. The designer stub it calls is empty, so the grid and
    ''' buttons are wired only by their Handles clauses.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Sorting Functionality"
    ''' <summary>
    ''' Remembers the grid's sort column in view state across postbacks, with an empty string when
    ''' none is set yet. Setting the same column again flips the direction. For example, clicking
    ''' "SecurityUserName" once stores it with the default ascending order. Clicking it a second
    ''' time finds a match and turns SortAscending from True to False.
    ''' </summary>
    Property SortField() As String
        Get
            Dim o As Object = ViewState("SortField")
            If o Is Nothing Then
                Return String.Empty
            End If
            Return CType(o, String)
        End Get
        Set(ByVal Value As String)
            If Value = SortField Then
                SortAscending = Not SortAscending
            End If
            ViewState("SortField") = Value
        End Set
    End Property

    ''' <summary>
    ''' A missing view state entry counts as ascending, so a column's first sort is always
    ''' ascending.
    ''' </summary>
    Property SortAscending() As Boolean
        Get
            Dim o As Object = ViewState("SortAscending")
            If o Is Nothing Then
                Return True
            End If  ' Default Sort Direction
            Return CType(o, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            ViewState("SortAscending") = Value
        End Set
    End Property
#End Region

#Region " Page Event Procedures"
    ''' <summary>
    ''' Both checks redirect, and Response.Redirect ends the request, so no code below them runs for
    ''' a user who is not logged in or is not the admin account.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        ' The name is upper-cased and trimmed before the comparison, so case and surrounding
        ' spaces in the session value do not matter.
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If

        ' The grid is bound here only on first load. On postbacks the grid keeps its state, and
        ' each event handler rebinds it itself when its data or paging changes.
        If Not (IsPostBack) Then
            With moSecurityUserBrowse
                ' The DataSet cached in session is reused when present. A return from the View
                ' page therefore shows the same list that was on screen, while Add and Change
                ' clear the cache so the list is re-queried.
                If (Session("SecurityUserDS") Is Nothing) Then
                    SecurityUserDS = .PopulateDataset("", "", "", "", "")
                    Session("SecurityUserDS") = SecurityUserDS
                End If
            End With
            ' A value of -1 in session means no page or row was remembered. Otherwise the page and
            ' row saved by a "Select" command are restored, which puts the user back on the row
            ' they last picked.
            If Not (Session("SecurityUserPageNumber") = -1) And Not (Session("SecurityUserPageNumber") Is Nothing) Then
                grdSecurityUser.CurrentPageIndex = CType(Session("SecurityUserPageNumber"), Integer)
            End If
            If Not (Session("SecurityUserGridIndex") = -1) And Not (Session("SecurityUserGridIndex") Is Nothing) Then
                grdSecurityUser.SelectedIndex = CType(Session("SecurityUserGridIndex"), Integer)
            End If
            Call BindGrid()
        End If
    End Sub
#End Region

#Region " Grid Event Procedures and Functions"
    ''' <summary>
    ''' The grid raises this for every command, including "Delete", before the matching
    ''' DeleteCommand handler runs.
    ''' </summary>
    Protected Sub grdSecurityUser_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdSecurityUser.ItemCommand
        Select Case e.CommandName
            Case "Select"
                ' Stores the row position within the current page along with the page number. Both
                ' are needed later to find the row in the full DataSet.
                Dim nIndex As Long = Val(e.Item.ItemIndex)
                Session("SecurityUserGridIndex") = nIndex
                Session("SecurityUserPageNumber") = grdSecurityUser.CurrentPageIndex
            Case "Search"
                Dim sSearchSecurityUserName, sSearchSecurityUserLongName, sSearchSecurityUserEmailAddress, sSearchSecurityUserCellNumber, sSearchIsActive As String
                ' The search boxes are read from the grid item that raised the command, so they
                ' must sit in that same item.
                sSearchSecurityUserName = CType(e.Item.FindControl("txtSearchSecurityUserName"), TextBox).Text.Trim
                sSearchSecurityUserLongName = CType(e.Item.FindControl("txtSearchSecurityUserLongName"), TextBox).Text.Trim
                sSearchSecurityUserEmailAddress = CType(e.Item.FindControl("txtSearchSecurityUserEmailAddress"), TextBox).Text.Trim
                sSearchSecurityUserCellNumber = CType(e.Item.FindControl("txtSearchSecurityUserCellNumber"), TextBox).Text.Trim
                sSearchIsActive = CType(e.Item.FindControl("txtSearchIsActive"), TextBox).Text.Trim
                With moSecurityUserBrowse
                    ' A search replaces the cached DataSet. Paging and selection are reset to the
                    ' first page with no row chosen, because old indexes would point into a
                    ' different result set.
                    SecurityUserDS = .PopulateDataset(sSearchSecurityUserName, sSearchSecurityUserLongName, sSearchSecurityUserEmailAddress, sSearchSecurityUserCellNumber, sSearchIsActive)
                    Session("SecurityUserDS") = SecurityUserDS
                    grdSecurityUser.CurrentPageIndex = 0
                    grdSecurityUser.SelectedIndex = -1
                    Session("SecurityUserGridIndex") = -1
                    Session("SecurityUserPageNumber") = 0
                    Call BindGrid()
                End With
            Case "ClearSearch"
                With moSecurityUserBrowse
                    SecurityUserDS = .PopulateDataset("", "", "", "", "")
                    Session("SecurityUserDS") = SecurityUserDS
                    grdSecurityUser.CurrentPageIndex = 0
                    grdSecurityUser.SelectedIndex = -1
                    Session("SecurityUserGridIndex") = -1
                    Session("SecurityUserPageNumber") = 0
                    Call BindGrid()
                End With
            ' Resetting here means that after DeleteCommand rebinds, the grid shows the first page
            ' with no selection. The deleted row's key comes from DataKeys, not from these values.
            Case "Delete"
                Session("SecurityUserGridIndex") = -1
                Session("SecurityUserPageNumber") = 0
                grdSecurityUser.SelectedIndex = -1
                grdSecurityUser.CurrentPageIndex = 0
            Case Else
                grdSecurityUser.SelectedIndex = -1
                Session("SecurityUserGridIndex") = -1
                Session("SecurityUserPageNumber") = grdSecurityUser.CurrentPageIndex
        End Select
    End Sub

    Private Sub grdSecurityUser_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdSecurityUser.PageIndexChanged
        grdSecurityUser.CurrentPageIndex = e.NewPageIndex
        Session("SecurityUserPageNumber") = e.NewPageIndex
        Call BindGrid()
    End Sub

    Private Sub grdSecurityUser_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdSecurityUser.ItemDataBound
        ' Only data rows carry the delete button, so header, footer and pager items are skipped,
        ' and FindControl would find nothing in them.
        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or _
                e.Item.ItemType = ListItemType.SelectedItem Then
            Dim oDeleteButton As ImageButton = e.Item.FindControl("cmdDelete")
            ' The browser posts the delete back only if the client-side confirm function returns
            ' true.
            oDeleteButton.Attributes.Add("onclick", "return GetConfirmDeleteRecord();")
        End If
    End Sub

    Private Sub cmdView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView.Click
        If Not grdSecurityUser.SelectedIndex = -1 Then
            Dim SecurityUserURL As String = ""
            ' The selected row is resolved to its ID through GetSecurityUserID. The cached DataSet
            ' and position are kept, so coming back restores the same view.
            SecurityUserURL &= "SecurityUserDetail.aspx?SecurityUserID=" & GetSecurityUserID()
            SecurityUserURL &= "&ViewMode=" & "VIEW"
            Response.Redirect(SecurityUserURL)
        Else
            ' With no row selected, the grid is simply redrawn and no navigation happens.
            Call BindGrid()
        End If
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' Clearing the cache makes the next load of this page query fresh data, so the new user
        ' shows up in the list.
        Session("SecurityUserDS") = Nothing
        Session("SecurityUserGridIndex") = -1
        Session("SecurityUserPageNumber") = 0
        grdSecurityUser.SelectedIndex = -1
        grdSecurityUser.CurrentPageIndex = 0
        Dim SecurityUserURL As String = ""
        SecurityUserURL &= "SecurityUserDetail.aspx?ViewMode=" & "ADD"
        Response.Redirect(SecurityUserURL)
    End Sub

    Private Sub cmdChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChange.Click
        If Not grdSecurityUser.SelectedIndex = -1 Then
            Dim SecurityUserURL As String = ""
            SecurityUserURL &= "SecurityUserDetail.aspx?SecurityUserID=" & GetSecurityUserID()
            SecurityUserURL &= "&ViewMode=" & "CHANGE"
            ' The cached list and position are cleared so the edited values are re-read on return.
            ' The ID is read before this point, because GetSecurityUserID needs the cached
            ' DataSet.
            Session("SecurityUserDS") = Nothing
            Session("SecurityUserGridIndex") = -1
            Session("SecurityUserPageNumber") = 0
            Response.Redirect(SecurityUserURL)
        Else
            Call BindGrid()
        End If
    End Sub

    Private Sub cmdChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangePassword.Click
        If Not grdSecurityUser.SelectedIndex = -1 Then
            Dim SecurityUserURL As String = ""
            SecurityUserURL &= "SecurityUserChangePassword.aspx?SecurityUserID=" & GetSecurityUserID()
            Response.Redirect(SecurityUserURL)
        Else
            Call BindGrid()
        End If
    End Sub

    Private Sub grdSecurityUser_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdSecurityUser.CancelCommand
        grdSecurityUser.EditItemIndex = -1
        Call BindGrid()
    End Sub

    Private Sub grdSecurityUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdSecurityUser.DeleteCommand
        ' DataKeys holds the key field of the rows on the current page, indexed by the row's
        ' position on that page.
        Dim nSecurityUserID As Long = Convert.ToInt32(grdSecurityUser.DataKeys(e.Item.ItemIndex))
        With moSecurityUserBrowse
            .DeleteRecord(nSecurityUserID)
            ' After the delete, the full unfiltered list is reloaded, so any active search filter
            ' is dropped.
            SecurityUserDS = .PopulateDataset("", "", "", "", "")
            Session("SecurityUserDS") = SecurityUserDS
        End With
        Call BindGrid()
    End Sub

    Private Sub grdSecurityUser_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdSecurityUser.SortCommand
        SortField = e.SortExpression
    End Sub

    ''' <summary>
    ''' Binds to whatever DataSet the session holds. The sort properties are not applied here, so
    ''' the grid shows rows in the DataSet's order.
    ''' </summary>
    Private Sub BindGrid()
        grdSecurityUser.DataSource = Session("SecurityUserDS")
        grdSecurityUser.DataBind()
    End Sub

    ''' <summary>
    ''' Maps the selection to a DataSet row, assuming the grid pages through the rows in the
    ''' DataSet's order. For example, with PageSize 10 on page index 2 and selected index 3, it
    ''' reads row 3 + 10*2 = 23 of the first table.
    ''' </summary>
    Private Function GetSecurityUserID() As Long
        Dim oDS As DataSet = CType(Session("SecurityUserDS"), DataSet)
        Dim nPageSize As Long = grdSecurityUser.PageSize
        Dim nCurrentPage As Long = grdSecurityUser.CurrentPageIndex
        Dim nIndex As Long = grdSecurityUser.SelectedIndex
        Dim nID As String = oDS.Tables(0).Rows(nIndex + (nPageSize * nCurrentPage)).Item("SecurityUserID")
        Return CType(nID, Long)
    End Function

#End Region

End Class
