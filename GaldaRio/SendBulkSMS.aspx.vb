' Code-behind for a page where a logged-in user picks an account and uploads a .csv or .xls file,
' then is sent on to PrepareTasks.aspx. On the first request it fills the read-only user ID box
' and loads the account list into Session "AccountsDS". BindList and IsAvailableAccount both read
' that Session entry, so PopulateAvailableAccountList has to run before either of them. Choosing
' an account from the list fills the name and credits boxes. The upload click checks the file and
' the account, stores the file collection and form values in Session, and redirects.
Imports System.Data.SqlTypes
Imports System
Imports System.Web
Imports System.Data.SqlClient
Imports System.IO
Imports ObriRix


Public Class SendBulkSMS
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the ASP.NET Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents valSumReport As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents lblSecurityUserID As System.Web.UI.WebControls.Label
    Protected WithEvents reqSecurityUserID As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtSecurityUserID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblFileName As System.Web.UI.WebControls.Label
    Protected WithEvents txtFileName As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents lblRequiredFileName As System.Web.UI.WebControls.Label
    Protected WithEvents lblAvailableAccountList As System.Web.UI.WebControls.Label
    Protected WithEvents lbAvailableAccountList As System.Web.UI.WebControls.ListBox
    Protected WithEvents lblSelectedAccountName As System.Web.UI.WebControls.Label
    Protected WithEvents lblOriginator As System.Web.UI.WebControls.Label
    Protected WithEvents reqOriginator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtOriginator As System.Web.UI.WebControls.TextBox
    Protected WithEvents reqFileRange As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents reqSelectedAccountName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lblSheetName As System.Web.UI.WebControls.Label
    Protected WithEvents reqSheetName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtSheetName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSheetRange As System.Web.UI.WebControls.Label
    Protected WithEvents txtSheetRange As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdUploadFile As System.Web.UI.WebControls.Button
    Protected WithEvents lblAccountCredits As System.Web.UI.WebControls.Label
    Protected WithEvents txtAccountCredits As System.Web.UI.WebControls.TextBox

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


    Protected WithEvents txtSelectedAccountName As System.Web.UI.WebControls.TextBox
#End Region

    ' ****************************** Page_Load********************************  
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Check if the Session Variables are there which means that the user is logged in
        If Session.Item("UserName") = "" Or Session.Item("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If

        'ADD the Apostrophe Function
        txtOriginator.Attributes.Add("onKeyPress", "javascript:isApostrophe()")

        ' Only the first request fetches the user and the account list; postbacks do not refresh
        ' Session "AccountsDS".
        If Not IsPostBack Then
            Dim appFuncs As New ObriRix.GaldaRioFunctions
            With appFuncs
                'Pass over the UserName and Password to the object that we created
                .UserName = CStr(Session.Item("UserName"))
                .Password = CStr(Session.Item("Password"))
                .SecurityUserName = CStr(Session.Item("SecurityUserName"))
                'Populate the objects
                txtSecurityUserID.Text = .GetLoggedOnUser
                txtSecurityUserID.ReadOnly = True
            End With

            'Populate the lists on the page
            PopulateAvailableAccountList()
        End If
    End Sub

    Private Sub cmdUploadFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUploadFile.Click
        Dim FileCollection As HttpFileCollection
        Dim strFileExtension As String

        ' IsValid is False when any validator on the page has failed, and then the click does
        ' nothing.
        If IsValid Then

            Dim appFuncs As New ObriRix.GaldaRioFunctions

            'Get the filename of the browsed file.
            Dim strFilePath = System.IO.Path.GetFileName(txtFileName.PostedFile.FileName)

            If strFilePath <> "" Then
                'Initialize the Required File Name Validator
                lblRequiredFileName.Text = ""

                strFileExtension = System.IO.Path.GetExtension(strFilePath)

                With appFuncs
                    'Pass over the UserName and Password to the object that we created
                    .UserName = CStr(Session.Item("UserName"))
                    .Password = CStr(Session.Item("Password"))

                    'Check if the user has selected a .csv or .xls file.
                    If strFileExtension.ToUpper <> ".CSV" And strFileExtension.ToUpper <> ".XLS" Then
                        lblRequiredFileName.Text = "Invalid FILE TYPE! Please select a valid .csv or .xls file."
                    ElseIf Not IsAvailableAccount(txtSelectedAccountName.Text.Trim) Then
                        lblRequiredFileName.Text = "Please select an account from the Available Account List."
                    Else
                        lblRequiredFileName.Text = ""

                        'Store the set of uploaded files and the upload details in the Session
                        FileCollection = HttpContext.Current.Request.Files
                        Session.Item("FileCollection") = FileCollection
                        Session.Item("FileSavePath") = HttpContext.Current.Request.MapPath("_upload/")
                        Session.Item("AccountName") = txtSelectedAccountName.Text.Trim
                        Session.Item("Originator") = txtOriginator.Text.Trim
                        Session.Item("SheetName") = txtSheetName.Text.Trim
                        Session.Item("SheetRange") = txtSheetRange.Text.Trim

                        ' Redirect ends this request, so the Session values set above are all the
                        ' next page receives.
                        Response.Redirect("PrepareTasks.aspx?Task=UploadFile")

                    End If
                End With
            Else
                'File should not be blank
                lblRequiredFileName.Text = "File is Mandatory"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fetches the accounts with the Session credentials, caches them in Session for later
    ''' postbacks, and binds the list from that cache.
    ''' </summary>
    Private Sub PopulateAvailableAccountList()
        'objects
        Dim appFuncs As New ObriRix.GaldaRioFunctions
        Dim DataSetAccount As New DataSet

        With appFuncs
            'Pass over the UserName and Password to the object that we created
            .UserName = CStr(Session.Item("UserName"))
            .Password = CStr(Session.Item("Password"))
            .SecurityUserName = CStr(Session.Item("SecurityUserName"))

            'GET the Data from the Business Layer
            DataSetAccount = .GetAvailableAccountListDS
            Session.Item("AccountsDS") = DataSetAccount

            BindList()

            If Not (DataSetAccount Is Nothing) Then
                ' This only clears the local reference; Session "AccountsDS" still holds the
                ' dataset that BindList just used.
                DataSetAccount = Nothing
            End If
        End With

    End Sub

    ''' <summary>
    ''' Returns False when no dataset is cached, the dataset has no tables, or the name is empty.
    ''' Otherwise it scans the first table's Code column, trimming each value and comparing
    ''' case-sensitively. For example, a Code of "ACME " matches "ACME" but not "acme".
    ''' </summary>
    Private Function IsAvailableAccount(ByVal strAccountName As String) As Boolean
        Dim DataSetAccount As DataSet = CType(Session.Item("AccountsDS"), DataSet)
        If DataSetAccount Is Nothing OrElse DataSetAccount.Tables.Count = 0 OrElse strAccountName = "" Then
            Return False
        End If
        Dim row As DataRow
        For Each row In DataSetAccount.Tables(0).Rows
            If Convert.ToString(row("Code")).Trim = strAccountName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Requires Session "AccountsDS" to hold a dataset with at least one table, because it reads
    ''' Tables(0) without checking.
    ''' </summary>
    Private Sub BindList()

        Dim DataSetAccount As New DataSet

        'Read the Data from the Session
        DataSetAccount = CType(Session.Item("AccountsDS"), DataSet)

        lbAvailableAccountList.DataSource = DataSetAccount.Tables(0)
        ' Code is used as both the shown text and the value, which is why the selection handler
        ' can take SelectedItem.Text as the account name.
        lbAvailableAccountList.DataMember = "Code"
        lbAvailableAccountList.DataTextField = "Code"
        lbAvailableAccountList.DataValueField = "Code"
        lbAvailableAccountList.DataBind()

    End Sub

    Private Sub lbAvailableAccountList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbAvailableAccountList.SelectedIndexChanged
        Dim strAccountName As String
        If Not lbAvailableAccountList.SelectedItem Is Nothing Then
            strAccountName = lbAvailableAccountList.SelectedItem.Text
        End If

        ' The trimmed name goes into the same box that IsAvailableAccount checks when the file is
        ' uploaded.
        txtSelectedAccountName.Text = strAccountName.Trim

        Dim appFuncs As New ObriRix.GaldaRioFunctions
        ' Credits are looked up by the trimmed account name alone; UserName and Password are not
        ' set on this instance.
        txtAccountCredits.Text = appFuncs.GetAccountCreditsNew(txtSelectedAccountName.Text.Trim)

    End Sub

End Class
