Option Strict Off
Option Explicit On

Imports System.Web.HttpServerUtility
Imports System.Web.UI.WebControls
Imports ObriRix.GaldaRioFunctions
Imports ObriRix.SecurityUserAccountBrowse


''' <summary>
''' Grid of user-to-account links. The data comes from the DataSet cached in
''' Session("SecurityUserAccountDS"). The page number and selected row are kept in Session, so they
''' survive a trip to another page and back.
''' </summary>
Public Class SecurityUserAccountBrowse
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds only the last fetched DataSet. BindGrid reads Session, not this field, so every fetch
    ''' must also be stored in Session.
    ''' </summary>
    Dim SecurityUserAccountDS As DataSet
    Dim moSecurityUserAccountBrowse As New ObriRix.SecurityUserAccountBrowse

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

    Public Property SortField() As String
        Get
            Dim o As Object = ViewState("SortField")
            If o Is Nothing Then
                Return String.Empty
            End If
            Return CType(o, String)
        End Get

        Set(ByVal Value As String)
            ' The new value is compared with the stored one before it is saved. Choosing the same
            ' field again flips the direction instead of resetting it.
            If Value = SortField Then
                SortAscending = Not SortAscending
            End If
            ViewState("SortField") = Value
        End Set
    End Property

    Public Property SortAscending() As Boolean
        Get
            Dim o As Object = ViewState("SortAscending")
            If o Is Nothing Then
                ' No stored value means ascending.
                Return True
            End If
            Return CType(o, Boolean)
        End Get

        Set(ByVal Value As Boolean)
            ViewState("SortAscending") = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' *******************************************************************
        ' To force a user to log on before using this page
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            ' Redirect ends the response here, so nothing below runs for a user who is not signed
            ' in.
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If
        ' *******************************************************************
        If Not IsPostBack Then
            ' Get the data from the database and bind the grid
            With moSecurityUserAccountBrowse
                ' Use the Dataset in the session, if one exists
                If Session("SecurityUserAccountDS") Is Nothing Then
                    ' Fetch without filters only when nothing is cached. A cached DataSet,
                    ' possibly from an earlier search, is reused as it is.
                    SecurityUserAccountDS = .PopulateDataset("", "")
                    Session("SecurityUserAccountDS") = SecurityUserAccountDS
                End If
            End With
            ' Reload the page number from Session
            If Session("SecurityUserAccountPageNumber") <> -1 And Session("SecurityUserAccountPageNumber") IsNot Nothing Then
                ' A value of -1 means no page or row was saved.
                grdSecurityUserAccount.CurrentPageIndex = CType(Session("SecurityUserAccountPageNumber"), Integer)
            End If
            ' Reload the Grid Index from Session
            If Session("SecurityUserAccountGridIndex") <> -1 And Session("SecurityUserAccountGridIndex") IsNot Nothing Then
                grdSecurityUserAccount.SelectedIndex = CType(Session("SecurityUserAccountGridIndex"), Integer)
            End If
            BindGrid()
        Else
            ' A checked chkBindGrid on postback asks for a reload filtered by the user ID. Page
            ' and selection go back to the start because the new result may have fewer rows.
            If Me.chkBindGrid.Checked Then
                With moSecurityUserAccountBrowse
                    SecurityUserAccountDS = .PopulateDataset(Me.txtSearchSecurityUserID.Text.Trim(), "")
                    Session("SecurityUserAccountDS") = SecurityUserAccountDS
                    grdSecurityUserAccount.CurrentPageIndex = 0
                    grdSecurityUserAccount.SelectedIndex = -1
                    Session("SecurityUserAccountGridIndex") = -1
                    Session("SecurityUserAccountPageNumber") = 0
                    BindGrid()
                End With
            End If
        End If
        ' Cleared on every request, so a checked box triggers only one reload.
        Me.chkBindGrid.Checked = False
        ' Set as an HTML attribute rather than the ReadOnly property, so the posted value is still
        ' loaded into Text on postback.
        txtSearchSecurityUserID.Attributes.Add("readonly", "True")

    End Sub

    ''' <summary>
    ''' The grid raises ItemCommand before the specific Delete and Cancel events, so the resets
    ''' below run before those handlers bind.
    ''' </summary>
    Protected Sub grdSecurityUserAccount_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdSecurityUserAccount.ItemCommand
        ' Handle the Search Description AND Refresh Commands
        Select Case CType(e.CommandName, String)
            Case "Select"
                Dim liRowID As Long
                ' Get the Row ID
                liRowID = Val(e.Item.ItemIndex())
                ' Store the grid index in Session
                Session("SecurityUserAccountGridIndex") = liRowID
                Session("SecurityUserAccountPageNumber") = grdSecurityUserAccount.CurrentPageIndex
            Case "Search"
                ' The search box sits in the grid row that raised the command, so it is found
                ' through e.Item.
                Dim lsAccountName As String = (CType(e.Item.FindControl("txtSearchAccountName"), TextBox)).Text.Trim()
                With moSecurityUserAccountBrowse
                    SecurityUserAccountDS = .PopulateDataset(Me.txtSearchSecurityUserID.Text.Trim(), lsAccountName)
                    Session("SecurityUserAccountDS") = SecurityUserAccountDS
                    grdSecurityUserAccount.CurrentPageIndex = 0
                    grdSecurityUserAccount.SelectedIndex = -1
                    Session("SecurityUserAccountGridIndex") = -1
                    Session("SecurityUserAccountPageNumber") = 0
                    BindGrid()
                End With
            Case "ClearSearch"
                With moSecurityUserAccountBrowse
                    SecurityUserAccountDS = .PopulateDataset(Me.txtSearchSecurityUserID.Text.Trim(), "")
                    Session("SecurityUserAccountDS") = SecurityUserAccountDS
                    grdSecurityUserAccount.CurrentPageIndex = 0
                    grdSecurityUserAccount.SelectedIndex = -1
                    Session("SecurityUserAccountGridIndex") = -1
                    Session("SecurityUserAccountPageNumber") = 0
                    BindGrid()
                End With
            Case "Delete"
                Session("SecurityUserAccountGridIndex") = -1
                Session("SecurityUserAccountPageNumber") = 0
                grdSecurityUserAccount.SelectedIndex = -1
                ' Reset here, so the rebind in grdSecurityUserAccount_DeleteCommand shows page 0.
                grdSecurityUserAccount.CurrentPageIndex = 0
                ' BindGrid will take place in the grdSecurityUserAccount_DeleteCommand routine
            Case Else
                'Refresh
                grdSecurityUserAccount.SelectedIndex = -1
                Session("SecurityUserAccountGridIndex") = -1
                Session("SecurityUserAccountPageNumber") = grdSecurityUserAccount.CurrentPageIndex
        End Select

    End Sub
    Private Sub grdSecurityUserAccount_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdSecurityUserAccount.PageIndexChanged
        ' Set CurrentPageIndex to the page the user clicked.
        grdSecurityUserAccount.CurrentPageIndex = e.NewPageIndex
        Session("SecurityUserAccountPageNumber") = e.NewPageIndex
        ' Rebind the data to the DataGrid control.
        BindGrid()
    End Sub
    Private Sub grdSecurityUserAccount_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdSecurityUserAccount.ItemDataBound

        ' Only data rows carry cmdDelete. Header, footer and edit rows are skipped.
        If e.Item.ItemType = ListItemType.Item _
        Or e.Item.ItemType = ListItemType.AlternatingItem _
        Or e.Item.ItemType = ListItemType.SelectedItem Then

            Dim cmdDelete As ImageButton
            cmdDelete = CType(e.Item.FindControl("cmdDelete"), ImageButton)
            ' If GetConfirmDeleteRecord returns false, the click does not post back and no delete
            ' command is raised.
            cmdDelete.Attributes.Add("onclick", "return GetConfirmDeleteRecord();")
        End If

    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim lsURL As String

        ' The DATASET needs to be refreshed so set it to NOTHING
        Session("SecurityUserAccountDS") = Nothing
        Session("SecurityUserAccountGridIndex") = -1
        Session("SecurityUserAccountPageNumber") = 0
        grdSecurityUserAccount.SelectedIndex = -1
        grdSecurityUserAccount.CurrentPageIndex = 0
        lsURL = ""
        lsURL = lsURL & "SecurityUserAccountDetail.aspx?ViewMode=ADD"
        Response.Redirect(lsURL)

    End Sub

    Private Sub grdSecurityUserAccount_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdSecurityUserAccount.CancelCommand

        grdSecurityUserAccount.EditItemIndex = -1
        BindGrid()

    End Sub

    Private Sub grdSecurityUserAccount_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdSecurityUserAccount.DeleteCommand
        Dim liSecurityUserAccountID As Long

        ' First get the Security User ID key of the row to delete
        liSecurityUserAccountID = Convert.ToInt32(grdSecurityUserAccount.DataKeys(e.Item.ItemIndex))

        With moSecurityUserAccountBrowse
            .DeleteRecord(liSecurityUserAccountID)

            ' Get the latest version of the DataSet from the database to update the grid
            ' so refresh the DATASET
            SecurityUserAccountDS = .PopulateDataset(Me.txtSearchSecurityUserID.Text.Trim(), "")
            Session("SecurityUserAccountDS") = SecurityUserAccountDS
        End With

        ' Rebind the grid to reflect the changes in the datastore
        BindGrid()
    End Sub

    Private Sub grdSecurityUserAccount_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdSecurityUserAccount.SortCommand
        ' This event handler gets executed each time
        ' the user clicks on a column header of our DataGrid.
        ' Set the SortField. The property will automatically toggle
        ' the SortAscending property if required.
        SortField = e.SortExpression
    End Sub

    ' Bind the grid Sub
    Private Sub BindGrid()

        ' Always binds the Session copy, so Session must be updated before this call.
        grdSecurityUserAccount.DataSource = Session("SecurityUserAccountDS")
        grdSecurityUserAccount.DataBind()

    End Sub
    ''' <summary>
    ''' Maps the grid selection to a row in the cached DataSet. The absolute row is SelectedIndex +
    ''' PageSize * CurrentPageIndex: page size 10, page 2, selected 3 gives row 23. This requires a
    ''' selection of 0 or more and a DataSet in the same order as the grid.
    ''' </summary>
    Private Function GetSecurityUserAccountID() As Long

        Dim loDataSet As DataSet
        Dim lsKey As String
        Dim liPageSize, liPageIndex, liSelectedIndex As Long

        ' Get the updated dataset
        loDataSet = Session("SecurityUserAccountDS")

        ' Get the page size from the datagrid
        liPageSize = grdSecurityUserAccount.PageSize

        ' Get the current page index from the datagrid
        liPageIndex = grdSecurityUserAccount.CurrentPageIndex

        ' Get the selected index from the datagrid
        liSelectedIndex = grdSecurityUserAccount.SelectedIndex

        lsKey = loDataSet.Tables(0).Rows(liSelectedIndex + (liPageSize * liPageIndex))("SecurityUserAccountID")

        Return CLng(lsKey)

    End Function

End Class
