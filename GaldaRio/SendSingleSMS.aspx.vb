''' <summary>
''' Lets a logged-in user send one SMS from an account they are allowed to use. On first load it
''' shows the security user ID and caches the account list in Session("AccountsDS"), then binds that
''' list to a list box. Picking an account copies its code into a text box and fetches that
''' account's credits. Sending rechecks the code against the cached list, converts the cell number
''' to international form, calls SendSMS and refreshes the credits. BindList, IsAvailableAccount and
''' GetAccountCredits all read that cached dataset, so PopulateAvailableAccountList must run first.
''' </summary>
Public Class SendSingleSMS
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

    ''' <summary>
    ''' The client-side script attributes sit outside the IsPostBack check, so they are added again
    ''' on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'If the user is not logged in, return to login
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If

        'Add control attributes to execute javascript
        txtMessage.Attributes.Add("onfocus", "javascript:SMSMessageCountDown()")
        txtMessage.Attributes.Add("onKeyPress", "javascript:isCharIllegal()")
        txtOriginator.Attributes.Add("onKeyPress", "javascript:isApostrophe()")

        'If page initialized, populate fields
        If Not IsPostBack Then
            Dim oFunctions As ObriRix.GaldaRioFunctions
            oFunctions = New ObriRix.GaldaRioFunctions
            With oFunctions
                .UserName = CStr(Session("UserName"))
                .Password = CStr(Session("Password"))
                .SecurityUserName = CStr(Session("SecurityUserName"))
                txtSecurityUserID.Text = .GetLoggedOnUser
                ' The user ID is only for display and cannot be edited.
                txtSecurityUserID.ReadOnly = True
            End With

            PopulateAvailableAccountList()

        End If

        'For this user, set maxlength to 20
        If Session("UserName") = "demouser" Then
            Me.txtCellNumber.MaxLength = 20
        End If

    End Sub

    Private Sub cmdSendSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSendSMS.Click
        ' Runs only when the page validators pass. A failed account check blanks the result and
        ' returns before any number conversion or send.
        If IsValid Then
            Dim oFunctions As ObriRix.GaldaRioFunctions
            Dim sSMSMessage As String
            Dim sCellNumber As String
            Dim sAccountName As String
            Dim sOriginator As String
            oFunctions = New ObriRix.GaldaRioFunctions
            sAccountName = txtSelectedAccountName.Text.Trim
            ' Rejects any name not among the cached account codes, for example a typed name that
            ' is not in the list.
            If Not IsAvailableAccount(sAccountName) Then
                txtResult.Text = ""
                Exit Sub
            End If
            sCellNumber = oFunctions.GetInternationalNumber(txtCellNumber.Text)
            sOriginator = txtOriginator.Text.Trim
            sSMSMessage = txtMessage.Text.Trim
            txtResult.Text = oFunctions.SendSMS(sAccountName, sOriginator, sCellNumber, sSMSMessage)
            GetAccountCredits()
        End If
    End Sub

    ''' <summary>
    ''' The dataset is stored in the session before BindList runs, because BindList reads it from
    ''' there rather than taking a parameter.
    ''' </summary>
    Private Sub PopulateAvailableAccountList()
        Dim oFunctions As ObriRix.GaldaRioFunctions
        Dim oDS As DataSet
        oFunctions = New ObriRix.GaldaRioFunctions
        oDS = New DataSet
        With oFunctions
            .UserName = CStr(Session("UserName"))
            .Password = CStr(Session("Password"))
            .SecurityUserName = CStr(Session("SecurityUserName"))
            oDS = .GetAvailableAccountListDS
            Session("AccountsDS") = oDS
            Me.BindList()
            ' Clearing the local reference leaves the session copy in place, and other methods
            ' still use that copy.
            If Not oDS Is Nothing Then
                oDS = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Expects Session("AccountsDS") to hold a dataset with at least one table. The "Code" column
    ''' from the first table supplies both the text and the value of each list item.
    ''' </summary>
    Private Sub BindList()
        Dim oDS As New DataSet
        oDS = CType(Session("AccountsDS"), DataSet)
        'Set the ListBox datasource and bind the data.
        With Me.lbAvailableAccountList
            .DataSource = oDS.Tables(0)
            .DataMember = "Code"
            .DataTextField = "Code"
            .DataValueField = "Code"
            .DataBind()
        End With
    End Sub

    Private Sub GetAccountCredits()
        Dim oFunctions As ObriRix.GaldaRioFunctions
        ' An unknown or empty account blanks the credits box instead of asking for credits.
        If Not IsAvailableAccount(txtSelectedAccountName.Text.Trim) Then
            txtAccountCredits.Text = ""
            Exit Sub
        End If
        oFunctions = New ObriRix.GaldaRioFunctions
        txtAccountCredits.Text = oFunctions.GetAccountCreditsNew(txtSelectedAccountName.Text.Trim)
    End Sub

    ''' <summary>
    ''' Returns False when the cache is missing or has no tables, or when the name is empty.
    ''' Otherwise it compares trimmed Code values with the name, so a row " ACME " matches "ACME".
    ''' </summary>
    Private Function IsAvailableAccount(ByVal sAccountName As String) As Boolean
        Dim oDS As DataSet = TryCast(Session("AccountsDS"), DataSet)
        If oDS Is Nothing OrElse oDS.Tables.Count = 0 OrElse sAccountName = "" Then
            Return False
        End If
        For Each oRow As DataRow In oDS.Tables(0).Rows
            If Convert.ToString(oRow("Code")).Trim = sAccountName Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub lbAvailableAccountList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAvailableAccountList.SelectedIndexChanged
        Dim sAccountName As String = ""
        ' With no selection the name stays empty, so GetAccountCredits clears the credits box.
        If lbAvailableAccountList.SelectedItem Is Nothing Then
            'Do nothing
        Else
            sAccountName = Me.lbAvailableAccountList.SelectedItem.Text
        End If
        Me.txtSelectedAccountName.Text = sAccountName.Trim
        GetAccountCredits()
    End Sub

End Class
