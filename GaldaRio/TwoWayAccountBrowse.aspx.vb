Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ObriRix
Imports EncryptDecrypt

Public Class TwoWayAccountBrowse
    Inherits System.Web.UI.Page

    Private TwoWayAccountDS As DataSet

    Private moTwoWayAccountBrowse As New ObriRix.TwoWayAccountBrowse()

    Protected WithEvents cmdView As System.Web.UI.WebControls.Button
    Protected WithEvents cmdAdd As System.Web.UI.WebControls.Button
    Protected WithEvents grdTwoWayAccount As System.Web.UI.WebControls.DataGrid

    Protected WithEvents cmdChange As System.Web.UI.WebControls.Button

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
            Else
                Return CStr(o)
            End If

        End Get
        Set(ByVal Value As String)

            ' The old value is read before it is overwritten, so clicking the same header twice
            ' flips the direction, while a new field keeps the current direction.
            If Value = SortField Then
                SortAscending = Not SortAscending
            End If
            ViewState("SortField") = Value

        End Set
    End Property

    Public Property SortAscending() As Boolean
        Get

            Dim b As Object = ViewState("SortAscending")
            ' Ascending is the default until a sort has been stored in view state.
            If b Is Nothing Then
                Return True
            Else
                Return CBool(b)
            End If

        End Get
        Set(ByVal Value As Boolean)

            ViewState("SortAscending") = Value

        End Set
    End Property


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        ' Need to check that the user has logged in to the system
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            ' Redirect ends the response here, so nothing below runs for a user who is not logged
            ' in.
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If

        If Not IsPostBack Then

            'Fill DS with the account records
            With moTwoWayAccountBrowse
                ' A dataset kept in the session is reused, so a search result survives a return to
                ' this page; Add and Change clear it to force a fresh load.
                If Session("TwoWayAccountDS") Is Nothing Then
                    TwoWayAccountDS = .PopulateDataset("", "", "", "", "")
                    Session("TwoWayAccountDS") = TwoWayAccountDS
                End If
            End With

            'SET THE PAGE AND GRID TO THE LAST POSITION THE USER WAS IN
            'CONDITION CHECKS TO SEE IF a BACK/FORWARD BUTTON ACTION HAS OCCURED THEN IS SO
            'IT PUTS THE USER BACK TO THE PAGE HE WAS PREVIOUSLY ON ON THAT PAGE
            If Session("TwoWayAccountPageNumber") <> -1 And Session("TwoWayAccountPageNumber") IsNot Nothing Then grdTwoWayAccount.CurrentPageIndex = Session("TwoWayAccountPageNumber")
            ' -1 marks no saved selection or page, so the grid keeps its defaults.
            If Session("TwoWayAccountGridIndex") <> -1 And Session("TwoWayAccountGridIndex") IsNot Nothing Then grdTwoWayAccount.SelectedIndex = Session("TwoWayAccountGridIndex")
            BindGrid()

        End If
    End Sub

    Protected Sub grdTwoWayAccount_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdTwoWayAccount.ItemCommand
        'WHEN A BUTTON IS CLICKED  IN A ROW IN THE DATAGRID THIS SUB IS EXECUTED

        Dim pintCurrentRow As Long
        Dim lsSearch_TwoWayAccountName, lsSearch_InboundURL, lsSearch_VodacomNumber, lsSearch_MTNNumber, lsSearch_CellCNumber As String

        Select Case CType(e, CommandEventArgs).CommandName.ToString
            Case "Select"
                'GET CURRENT ROW ID  *****
                pintCurrentRow = Val(e.Item.ItemIndex)

                'SET CURRENT GRID INDEX SO IT IS CAN BE REDISPLAYED IF necessary *****
                Session("TwoWayAccountGridIndex") = pintCurrentRow
                Session("TwoWayAccountPageNumber") = grdTwoWayAccount.CurrentPageIndex

            Case "Search"
                With e.Item
                    lsSearch_TwoWayAccountName = CType(.FindControl("txtSearchTwoWayAccountName"), TextBox).Text.Trim()
                    lsSearch_InboundURL = CType(.FindControl("txtSearchInboundURL"), TextBox).Text.Trim()
                    lsSearch_VodacomNumber = CType(.FindControl("txtSearchVodacomNumber"), TextBox).Text.Trim()
                    lsSearch_MTNNumber = CType(.FindControl("txtSearchMTNNumber"), TextBox).Text.Trim()
                    lsSearch_CellCNumber = CType(.FindControl("txtSearchCellCNumber"), TextBox).Text.Trim()
                End With

                With moTwoWayAccountBrowse
                    TwoWayAccountDS = .PopulateDataset(lsSearch_TwoWayAccountName, lsSearch_InboundURL, lsSearch_VodacomNumber, lsSearch_MTNNumber, lsSearch_CellCNumber)
                    Session("TwoWayAccountDS") = TwoWayAccountDS
                    ' The page and selection are reset because the new result may have fewer pages
                    ' than the old page index, and the old selection would point at a different
                    ' row.
                    grdTwoWayAccount.CurrentPageIndex = 0
                    grdTwoWayAccount.SelectedIndex = -1
                    Session("TwoWayAccountGridIndex") = -1
                    Session("TwoWayAccountPageNumber") = 0
                    BindGrid()
                End With

            Case "ClearSearch"
                'CLEARS THE DS ENSURES ALL RECORDS ARE DISPLAYED
                With moTwoWayAccountBrowse
                    TwoWayAccountDS = .PopulateDataset("", "", "", "", "")
                    Session("TwoWayAccountDS") = TwoWayAccountDS
                    grdTwoWayAccount.CurrentPageIndex = 0
                    grdTwoWayAccount.SelectedIndex = -1
                    Session("TwoWayAccountGridIndex") = -1
                    Session("TwoWayAccountPageNumber") = 0
                    BindGrid()
                End With

            ' The grid raises this general command before DeleteCommand, so the page and selection
            ' are reset before the delete handler rebinds.
            Case "Delete"
                Session("TwoWayAccountGridIndex") = -1
                Session("TwoWayAccountPageNumber") = 0
                grdTwoWayAccount.SelectedIndex = -1
                grdTwoWayAccount.CurrentPageIndex = 0

            ' Other commands such as paging and sorting clear the selection but keep the page
            ' number.
            Case Else
                grdTwoWayAccount.SelectedIndex = -1
                Session("TwoWayAccountGridIndex") = -1
                Session("TwoWayAccountPageNumber") = grdTwoWayAccount.CurrentPageIndex

        End Select



    End Sub

    Private Sub grdTwoWayAccount_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdTwoWayAccount.PageIndexChanged
        'WHEN THE DATAGRID PAGE IS CHANGED BY SELECTING DIFFERENT PAGE NUMBERS IN THE DATAGRID FOOTER
        grdTwoWayAccount.CurrentPageIndex = e.NewPageIndex
        Session("TwoWayAccountPageNumber") = e.NewPageIndex
        BindGrid()
    End Sub

    Private Sub grdTwoWayAccount_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdTwoWayAccount.ItemDataBound
        'ADDS JAVASCRIPT TO THE DELETE buttonS ON THE DATAGRID
        'IF NOT AND ITEM type THEN DONT HANDLE
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            'GETS REFERENCE TO delete buttonS  **
            Dim lcmdDelete As ImageButton
            lcmdDelete = CType(e.Item.FindControl("cmdDelete"), ImageButton)
            ' Returning false from the confirm script cancels the postback, so the delete runs
            ' only after the user agrees.
            lcmdDelete.Attributes.Add("onclick", "return GetConfirmDeleteRecord();")
        End If

    End Sub

    Private Sub cmdView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdView.Click
        'WHEN THE VIEW BUTTON IS CLICKED THIS SUB IS EXECUTED

        Dim lQueryString As String = ""  'STORES THE QUERY STRING
        ' Without a selection nothing is opened and the grid is just shown again.
        If Not grdTwoWayAccount.SelectedIndex = -1 Then

            'STORES QUERY STRING PAIRS THAT CONTAINS THE INFOMATION NEEDED BY THE TwoWayAccountDetail PAGE  **
            lQueryString = ""
            lQueryString += "TwoWayAccountDetail.aspx?TwoWayAccountID=" & GetTwoWayAccountID()
            lQueryString += "&ViewMode=VIEW"

            'CALLS THE TwoWayAccountDetail PAGE WITH THE QUERY STRING AVAILABLE TO IT
            Response.Redirect(lQueryString)
        Else
            BindGrid()
        End If
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        'WHEN THE ADD BUTTON IS CLICKED THIS SUB IS EXECUTED

        'CLEARS SESSION VARIABLES  **
        Session("TwoWayAccountDS") = Nothing
        Session("TwoWayAccountGridIndex") = -1
        Session("TwoWayAccountPageNumber") = 0
        grdTwoWayAccount.SelectedIndex = -1
        grdTwoWayAccount.CurrentPageIndex = 0

        Dim lQueryString As String = ""  'STORES THE QUERY STRING

        'STORES QUERY STRING PAIRS THAT CONTAINS THE INFOMATION NEEDED BY THE TwoWayAccountDetail PAGE  **
        lQueryString += "TwoWayAccountDetail.aspx?ViewMode=ADD"

        'CALLS THE TwoWayAccountDetail PAGE WITH THE QUERY STRING AVAILABLE TO IT
        Response.Redirect(lQueryString)

    End Sub

    Private Sub cmdChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdChange.Click
        'WHEN THE EDIT BUTTON IS CLICKED THIS SUB IS EXECUTED

        Dim lQueryString As String = ""  'STORES THE QUERY STRING
        If Not grdTwoWayAccount.SelectedIndex = -1 Then

            'STORES QUERY STRING PAIRS THAT CONTAINS THE INFOMATION NEEDED BY THE TwoWayAccountDetail PAGE  **
            lQueryString = ""
            lQueryString += "TwoWayAccountDetail.aspx?TwoWayAccountID=" & GetTwoWayAccountID()
            lQueryString += "&ViewMode=CHANGE"

            ' Cleared so the changed values are loaded from the store on return. The whole list
            ' comes back, so the page and row kept from this one are cleared too.
            Session("TwoWayAccountDS") = Nothing
            Session("TwoWayAccountGridIndex") = -1
            Session("TwoWayAccountPageNumber") = 0

            'CALLS THE TwoWayAccountDetail PAGE WITH THE QUERY STRING AVAILABLE TO IT
            Response.Redirect(lQueryString)
        Else
            BindGrid()
        End If
    End Sub

    Private Sub grdTwoWayAccount_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdTwoWayAccount.CancelCommand
        'WHEN THE UPDATE RECORD IS IN PROGRESS AND THE CANCEL BUTTON IS CLICKED THIS SUB IS EXECUTED
        'ALLOWS USER TO ABORT AN UPDATE IN PROGRESS  **
        grdTwoWayAccount.EditItemIndex = -1
        BindGrid()
    End Sub

    Private Sub grdTwoWayAccount_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdTwoWayAccount.DeleteCommand
        'WHEN THE DELETE LINK IS CLICKED IN A ROW IN THE GRID.  THIS SUBROUTINE IS EXECUTED

        'Get the ID of the row to be deleted.  The TwoWayAccountID isn't displayed in the grid but is part
        'of the DataKeys collection of the BaseDataList that is bound
        Dim lTwoWayAccountID As Long = Convert.ToInt32(grdTwoWayAccount.DataKeys(e.Item.ItemIndex))

        'Pass the TwoWayAccount to be deleted and display the remaining TwoWayAccounts
        With moTwoWayAccountBrowse
            .DeleteRecord(lTwoWayAccountID)
            ' The full list is reloaded after a delete, so any active search filter is dropped.
            TwoWayAccountDS = .PopulateDataset("", "", "", "", "")
            Session("TwoWayAccountDS") = TwoWayAccountDS
        End With

        'Rebind TwoWayAccounts to grid after record deleted
        BindGrid()

    End Sub

    Private Sub grdTwoWayAccount_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdTwoWayAccount.SortCommand
        'WHEN THE HEADER IN THE GRID IS CLICKED THEN THE SORTEXPRESSION OF THAT HEADER IS SET

        'Set SortField.  When property is set, if new field = old field, it automatically
        'reverses the order of the sort so descending is ascending.
        SortField = e.SortExpression

    End Sub

    Private Sub BindGrid()
        'BIND RECORDS TO GRID  **
        grdTwoWayAccount.DataSource = Session("TwoWayAccountDS")
        grdTwoWayAccount.DataBind()
    End Sub

    ''' <summary>
    ''' Must be called only when a row is selected, since SelectedIndex -1 gives a wrong row number.
    ''' </summary>
    Private Function GetTwoWayAccountID() As Long
        'RETURNS THE TwoWayAccountID OF THE TwoWayAccount

        Dim lcurrentTwoWayAccountDS As DataSet = Session("TwoWayAccountDS")
        Dim lRowID, lPageSize, lCurrentPage As Long
        Dim lTwoWayAccountID As String
        lPageSize = grdTwoWayAccount.PageSize
        lCurrentPage = grdTwoWayAccount.CurrentPageIndex
        lRowID = grdTwoWayAccount.SelectedIndex
        ' The selected index counts rows on the current page only, so it is turned into a row of
        ' the whole table; for example, with PageSize 10, page 2 and row 3 selected, table row 23
        ' is read. This holds only while the grid shows the table rows in their stored order.
        lTwoWayAccountID = lcurrentTwoWayAccountDS.Tables(0).Rows((lRowID) + (lPageSize * lCurrentPage)).Item("TwoWayAccountID")

        Return CLng(lTwoWayAccountID)

    End Function

End Class
