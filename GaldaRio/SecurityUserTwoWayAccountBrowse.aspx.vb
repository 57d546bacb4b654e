' An admin-only page that lists security-user two-way account records in a paged DataGrid, with
' search, select, add and delete. Rows come from the ObriRix browse object's PopulateDataset,
' which takes a user ID filter and an account name filter. The resulting DataSet is cached in
' Session, so postbacks rebind without querying again. Session also keeps the selected row index
' and page number, with -1 meaning no selection, so both survive a trip to another page and back.
' BindGrid always reads the DataSet from Session, so each reload path writes the DataSet there
' before binding.
Option Explicit On 

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Mail

Imports ObriRix


Public Class SecurityUserTwoWayAccountBrowse
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the most recently loaded DataSet, but binding reads Session, so this value reaches the
    ''' grid only through the Session write that follows it.
    ''' </summary>
    Dim SecurityUserTwoWayAccountDS As DataSet
    ''' <summary>
    ''' Created for each request and supplies PopulateDataset and DeleteRecord.
    ''' </summary>
    Dim moSecurityUserTwoWayAccountBrowse As New ObriRix.SecurityUserTwoWayAccountBrowse

    Protected WithEvents cmdAdd As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' On a postback with this box checked, Page_Load reloads the data using the user ID filter.
    ''' The box is unchecked at the end of every load, so each check causes one reload.
    ''' </summary>
    Protected WithEvents chkBindGrid As System.Web.UI.WebControls.CheckBox
    Protected WithEvents grdSecurityUserTwoWayAccount As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSearchSecurityUserID As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Made read-only in the browser on every load. Its trimmed text is the first PopulateDataset
    ''' argument on every postback reload.
    ''' </summary>
    Protected WithEvents txtSearchSecurityUserID As System.Web.UI.WebControls.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Kept in ViewState and empty when unset. Assigning the value already stored flips
    ''' SortAscending: setting "Name" twice leaves the field as "Name" and SortAscending as False.
    ''' </summary>
    Public Property SortField() As String
        Get
            Dim o As Object = ViewState("SortField")
            If o Is Nothing Then
                Return String.Empty
            End If
            Return CType(o, String)
        End Get
        Set(Value As String)
            ' Reads the getter before the new value is written, so the comparison is against the
            ' previous field.
            If Value = SortField Then
                SortAscending = Not SortAscending
            End If
            ViewState("SortField") = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True when ViewState has no entry.
    ''' </summary>
    Public Property SortAscending() As Boolean
        Get
            Dim o As Object = ViewState("SortAscending")
            If o Is Nothing Then
                Return True
            End If
            Return CType(o, Boolean)
        End Get
        Set(Value As Boolean)
            ViewState("SortAscending") = Value
        End Set
    End Property

#Region " Web Form Designer Generated Code "

#End Region


    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If (Session.Item("UserName") = "" Or Session.Item("UserName") Is Nothing) Then
            ' Response.Redirect ends the response by default, so the admin check below does not
            ' run for visitors who are not logged in.
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        ' Only a SecurityUserName that trims and upper-cases to ADMINUSER stays on the page; "
        ' adminuser " passes.
        If Session.Item("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If

        If Not (Page.IsPostBack) Then

            With moSecurityUserTwoWayAccountBrowse
                ' On first load a cached DataSet is reused, so returning from another page keeps
                ' earlier filtered results. Only when nothing is cached are both filters passed
                ' empty.
                If Session.Item("SecurityUserTwoWayAccountDS") Is Nothing Then
                    SecurityUserTwoWayAccountDS = .PopulateDataset("", "")
                    Session.Item("SecurityUserTwoWayAccountDS") = SecurityUserTwoWayAccountDS
                End If
            End With

            ' Restores the page and selection stored in Session. -1 or a missing entry leaves the
            ' grid's defaults.
            If Not (Session.Item("SecurityUserTwoWayAccountPageNumber") = -1) And Not (Session.Item("SecurityUserTwoWayAccountPageNumber") Is Nothing) Then
                grdSecurityUserTwoWayAccount.CurrentPageIndex = CInt(Session.Item("SecurityUserTwoWayAccountPageNumber"))
            End If

            If Not (Session.Item("SecurityUserTwoWayAccountGridIndex") = -1) And Not (Session.Item("SecurityUserTwoWayAccountGridIndex") Is Nothing) Then
                grdSecurityUserTwoWayAccount.SelectedIndex = CInt(Session.Item("SecurityUserTwoWayAccountGridIndex"))
            End If

            BindGrid()

        Else
            If (chkBindGrid.Checked = True) Then
                With moSecurityUserTwoWayAccountBrowse
                    ' Reloads using only the user ID filter, then returns to the first page with
                    ' no selection.
                    SecurityUserTwoWayAccountDS = .PopulateDataset(Trim(txtSearchSecurityUserID.Text), "")
                    Session.Item("SecurityUserTwoWayAccountDS") = SecurityUserTwoWayAccountDS
                End With

                grdSecurityUserTwoWayAccount.CurrentPageIndex = 0
                grdSecurityUserTwoWayAccount.SelectedIndex = -1
                Session.Item("SecurityUserTwoWayAccountGridIndex") = -1
                Session.Item("SecurityUserTwoWayAccountPageNumber") = 0
                BindGrid()
            End If

        End If

        ' Clearing the box here stops the next postback from reloading unless the box is checked
        ' again.
        chkBindGrid.Checked = False
        txtSearchSecurityUserID.Attributes.Add("readonly", "True")


    End Sub ' Page_Load

    Protected Sub grdSecurityUserTwoWayAccount_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles grdSecurityUserTwoWayAccount.ItemCommand
        Dim lnId As Long
        Dim lsSearch As String
        Dim lsCommandName As String
        lsCommandName = e.CommandName

        Select Case lsCommandName
            Case "Select"
                ' ItemIndex is the row's position within the current page, so the page number is
                ' stored with it. GetSecurityUserTwoWayAccountID needs both to find the absolute
                ' row.
                lnId = Val(e.Item.ItemIndex)
                Session.Item("SecurityUserTwoWayAccountGridIndex") = lnId
                Session.Item("SecurityUserTwoWayAccountPageNumber") = grdSecurityUserTwoWayAccount.CurrentPageIndex
            Case "Search"
                ' Reads the name filter from a text box inside the grid item that raised the
                ' command, then queries with both filters.
                lsSearch = CType(e.Item.FindControl("txtSearchTwoWayAccountName"), TextBox).Text.Trim

                With moSecurityUserTwoWayAccountBrowse
                    SecurityUserTwoWayAccountDS = .PopulateDataset(Trim(txtSearchSecurityUserID.Text), lsSearch)
                    Session.Item("SecurityUserTwoWayAccountDS") = SecurityUserTwoWayAccountDS
                End With

                grdSecurityUserTwoWayAccount.CurrentPageIndex = 0
                grdSecurityUserTwoWayAccount.SelectedIndex = -1
                Session.Item("SecurityUserTwoWayAccountGridIndex") = -1
                Session.Item("SecurityUserTwoWayAccountPageNumber") = 0
                BindGrid()

            ' Keeps the user ID filter but drops the name filter.
            Case "ClearSearch"


                With moSecurityUserTwoWayAccountBrowse
                    SecurityUserTwoWayAccountDS = .PopulateDataset(Trim(txtSearchSecurityUserID.Text), "")
                    Session.Item("SecurityUserTwoWayAccountDS") = SecurityUserTwoWayAccountDS
                End With

                grdSecurityUserTwoWayAccount.CurrentPageIndex = 0
                grdSecurityUserTwoWayAccount.SelectedIndex = -1
                Session.Item("SecurityUserTwoWayAccountGridIndex") = -1
                Session.Item("SecurityUserTwoWayAccountPageNumber") = 0
                BindGrid()

            ' Only resets paging and selection; the record itself is removed in the DeleteCommand
            ' handler.
            Case "Delete"
                Session.Item("SecurityUserTwoWayAccountGridIndex") = -1
                Session.Item("SecurityUserTwoWayAccountPageNumber") = 0
                grdSecurityUserTwoWayAccount.SelectedIndex = -1
                grdSecurityUserTwoWayAccount.CurrentPageIndex = 0


            ' Any other command keeps the current page but clears the selection.
            Case Else
                grdSecurityUserTwoWayAccount.SelectedIndex = -1
                Session.Item("SecurityUserTwoWayAccountGridIndex") = -1
                Session.Item("SecurityUserTwoWayAccountPageNumber") = grdSecurityUserTwoWayAccount.CurrentPageIndex

        End Select

    End Sub

    Private Sub grdSecurityUserTwoWayAccount_PageIndexChanged(source As Object, e As DataGridPageChangedEventArgs) Handles grdSecurityUserTwoWayAccount.PageIndexChanged
        ' set the datagrid to the new page number
        grdSecurityUserTwoWayAccount.CurrentPageIndex = e.NewPageIndex
        ' Stored so the page is restored when the user returns to this screen.
        Session.Item("SecurityUserTwoWayAccountPageNumber") = e.NewPageIndex
        BindGrid()
    End Sub

    ''' <summary>
    ''' Attaches a client-side confirmation to each data row's delete button; a false return from
    ''' the script stops the postback. Header and footer rows are skipped.
    ''' </summary>
    Private Sub grdSecurityUserTwoWayAccount_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles grdSecurityUserTwoWayAccount.ItemDataBound
        Dim lImgDelete As ImageButton
        If e.Item.ItemType = ListItemType.Item _
                Or e.Item.ItemType = ListItemType.AlternatingItem _
            Or e.Item.ItemType = ListItemType.SelectedItem Then

            lImgDelete = CType(e.Item.FindControl("cmdDelete"), ImageButton)
            lImgDelete.Attributes.Add("onclick", "return GetConfirmDeleteRecord();")
        End If
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        ' Dropping the cached DataSet makes the next first load of this page query again with
        ' empty filters.
        Session.Item("SecurityUserTwoWayAccountDS") = Nothing

        Session.Item("SecurityUserTwoWayAccountGridIndex") = -1

        Session.Item("SecurityUserTwoWayAccountPageNumber") = 0
        grdSecurityUserTwoWayAccount.SelectedIndex = -1
        grdSecurityUserTwoWayAccount.CurrentPageIndex = 0

        Dim lsNavigate As String = ""
        lsNavigate += "SecurityUserTwoWayAccountDetail.aspx?ViewMode=ADD"
        Response.Redirect(lsNavigate)
    End Sub

    Private Sub grdSecurityUserTwoWayAccount_CancelCommand(source As Object, e As DataGridCommandEventArgs) Handles grdSecurityUserTwoWayAccount.CancelCommand
        ' Leaves edit mode and rebinds from the cached DataSet.
        grdSecurityUserTwoWayAccount.EditItemIndex = -1
        BindGrid()
    End Sub

    Private Sub grdSecurityUserTwoWayAccount_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles grdSecurityUserTwoWayAccount.DeleteCommand
        ' DataKeys is indexed by the row's position on the current page, which matches ItemIndex.
        ' The key passes through Int32 before widening to Long.
        Dim mnTwoWayAccountID As Long = Convert.ToInt32(grdSecurityUserTwoWayAccount.DataKeys(e.Item.ItemIndex))

        With moSecurityUserTwoWayAccountBrowse
            .DeleteRecord(mnTwoWayAccountID)
            ' After the delete, the data is reloaded with the user ID filter only, so any name
            ' search is dropped.
            SecurityUserTwoWayAccountDS = .PopulateDataset(Trim(txtSearchSecurityUserID.Text), "")
            Session.Item("SecurityUserTwoWayAccountDS") = SecurityUserTwoWayAccountDS
        End With
        BindGrid()
    End Sub

    Private Sub grdSecurityUserTwoWayAccount_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles grdSecurityUserTwoWayAccount.SortCommand
        ' Only records the sort column and direction; nothing here reorders the rows.
        SortField = e.SortExpression
    End Sub

    Private Sub BindGrid()
        ' With no DataMember set, the DataGrid binds the first table of the DataSet.
        grdSecurityUserTwoWayAccount.DataSource = Session.Item("SecurityUserTwoWayAccountDS")
        grdSecurityUserTwoWayAccount.DataBind()
    End Sub

    Private Function GetSecurityUserTwoWayAccountID() As Long
        Dim lnPageSize As Long
        Dim lnCurrentPageIndex As Long
        Dim lnItemIndex As Long
        Dim laMyDataSet As DataSet
        Dim lsId As String

        laMyDataSet = CType(Session.Item("SecurityUserTwoWayAccountDS"), DataSet)
        lnPageSize = grdSecurityUserTwoWayAccount.PageSize
        lnCurrentPageIndex = grdSecurityUserTwoWayAccount.CurrentPageIndex
        lnItemIndex = grdSecurityUserTwoWayAccount.SelectedIndex
        ' The absolute row is the selected index plus page size times page index. With a page size
        ' of 10, page index 2 and selected index 3, this reads row 23 of the first table.
        lsId = CStr(laMyDataSet.Tables(0).Rows((lnItemIndex + lnPageSize * lnCurrentPageIndex))("SecurityUserTwoWayAccountID"))
        Return CLng(lsId)
    End Function
End Class
