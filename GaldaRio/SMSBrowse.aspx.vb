Imports ObriRix

Public Class SMSBrowse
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

    'Form level globals
    Private SMSDS As DataSet
    'Create object references
    Private moSMSBrowse As New ObriRix.SMSBrowse
    Private oGenFunctions As New GaldaRioFunctions

    ''' <summary>
    ''' The sort column is kept in ViewState and read back on later postbacks. Assigning the same
    ''' field twice flips SortAscending: clicking "Name" once leaves it ascending, and clicking
    ''' "Name" again makes it descending. An unset field reads as an empty string.
    ''' </summary>
    Public Property SortField() As String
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
    ''' Defaults to True when ViewState has no entry, so the first sort on any column is ascending.
    ''' </summary>
    Public Property SortAscending() As Boolean
        Get
            Dim o As Object = ViewState("SortAscending")
            If o Is Nothing Then
                Return True
            End If
            Return CType(o, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            ViewState("SortAscending") = Value
        End Set
    End Property

    ''' <summary>
    ''' The login check runs on every request. The account filter is reread from the query string
    ''' each time, but on first load it only reaches PopulateDataset when Session("SMSDS") is empty.
    ''' A dataset cached by an earlier visit is reused as it is.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'If the user is not logged in, return to login
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If

        txtLimitAccountName.Text = Request.QueryString("AccountName")
        'If page initialized, populate fields
        If Not IsPostBack Then
            With oGenFunctions
                .UserName = CStr(Session("UserName"))
                .Password = CStr(Session("Password"))
                .SecurityUserName = CStr(Session("SecurityUserName"))

            End With

            'Get Security User ID
            txtSecurityUserID.Text = oGenFunctions.GetLoggedOnUser

            'Get SMS information
            With moSMSBrowse
                'Populate the dataset
                If Session("SMSDS") Is Nothing Then
                    SMSDS = .PopulateDataset(txtLimitAccountName.Text.Trim)
                    Session("SMSDS") = SMSDS
                End If
            End With

            'Set the current page
            If Session("SMSPageNumber") <> -1 And Session("SMSPageNumber") IsNot Nothing Then
                ' Restores the page and selection saved by the grid event handlers. A stored -1
                ' means there is no saved value.
                Me.grdSMS.CurrentPageIndex = CInt(Session("SMSPageNumber"))
            End If

            'Set selected item
            If Session("SMSGridIndex") <> -1 And Session("SMSGridIndex") IsNot Nothing Then
                Me.grdSMS.SelectedIndex = CInt(Session("SMSGridIndex"))
            End If

            'Bind the SMS grid
            BindGrid()
        End If
    End Sub

    ''' <summary>
    ''' Only session state and grid indexes change here, and the grid is not rebound. "Select"
    ''' remembers the row and its page. "Delete" resets to page 0 with no selection. Any other
    ''' command clears the selection but keeps the current page.
    ''' </summary>
    Protected Sub grdSMS_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdSMS.ItemCommand
        Dim lngSelectedItem As Long
        Select Case e.CommandName
            Case "Select" 'Select
                lngSelectedItem = Val(e.Item.ItemIndex)
                Session("SMSGridIndex") = lngSelectedItem
                Session("SMSPageNumber") = Me.grdSMS.CurrentPageIndex
            Case "Delete"
                Session("SMSGridIndex") = -1
                Session("SMSPageNumber") = 0
                Me.grdSMS.SelectedIndex = -1
                Me.grdSMS.CurrentPageIndex = 0
            Case Else
                Me.grdSMS.SelectedIndex = -1
                Session("SMSGridIndex") = -1
                Session("SMSPageNumber") = Me.grdSMS.CurrentPageIndex
        End Select
    End Sub


    ''' <summary>
    ''' Saves the new page so a later first load returns to it. It then rebinds from the cached
    ''' session dataset, so no data is fetched again.
    ''' </summary>
    Private Sub grdSMS_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdSMS.PageIndexChanged
        Me.grdSMS.CurrentPageIndex = e.NewPageIndex
        Session("SMSPageNumber") = e.NewPageIndex
        BindGrid()
    End Sub

    Private Sub cmdSendSMS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSendSMS.Click
        ' The account filter is URL-encoded so names with spaces or symbols survive the redirect.
        Response.Redirect("PrepareTasks.aspx?Task=SendBulkSMS&AccountName=" & Server.UrlEncode(txtLimitAccountName.Text.Trim))
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Response.Redirect("SendBulkSMS.aspx")
    End Sub

    Private Sub grdSMS_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdSMS.SortCommand
        ' Records the column through the SortField setter, which toggles the direction when the
        ' same column is clicked again.
        SortField = e.SortExpression
    End Sub

    ''' <summary>
    ''' Binds whatever dataset is cached in Session("SMSDS"). Paging therefore works on the data
    ''' loaded on first visit, not on a fresh query.
    ''' </summary>
    Private Sub BindGrid()
        'Set the datagrid datasource and bind the data
        Me.grdSMS.DataSource = Session("SMSDS")
        Me.grdSMS.DataBind()
    End Sub


End Class
