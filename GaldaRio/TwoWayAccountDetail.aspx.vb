''' <summary>
''' An ASP.NET page that shows, adds or changes one two-way account record. On the first request,
''' Page_Load checks that the session belongs to the admin user, reads the record ID and mode from
''' the query string, and fills the text boxes from moTwoWayAccountDetail unless the mode is ADD. It
''' then sets which controls can be edited. The mode is kept in lblViewMode, because the private
''' fields are set only on that first request. cmdOk copies the boxes back into the object, calls
''' AddRecord or UpdateRecord depending on the mode, and returns to the browse page.
''' </summary>
Public Class TwoWayAccountDetail
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' A new instance is created for each request, so on a postback it holds no loaded data until
    ''' cmdOk_Click fills it from the text boxes.
    ''' </summary>
    Private moTwoWayAccountDetail As New ObriRix.TwoWayAccountDetail
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents cmdOk As System.Web.UI.WebControls.Button
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lblViewMode As System.Web.UI.WebControls.Label
    Protected WithEvents valSumReport As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents lblTwoWayAccountID As System.Web.UI.WebControls.Label
    Protected WithEvents txtTwoWayAccountID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTwoWayAccountName As System.Web.UI.WebControls.Label
    Protected WithEvents reqTwoWayAccountName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtTwoWayAccountName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblVodacomNumber As System.Web.UI.WebControls.Label
    Protected WithEvents reqVodacomNumber As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtVodacomNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMTNNumber As System.Web.UI.WebControls.Label
    Protected WithEvents reqMTNNumber As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtMTNNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblInboundURL As System.Web.UI.WebControls.Label
    Protected WithEvents reqInboundURL As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lblCellCNumber As System.Web.UI.WebControls.Label
    Protected WithEvents reqCellCNumber As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtCellCNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInboundURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOutboundURL As System.Web.UI.WebControls.Label
    Protected WithEvents txtOutboundURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOutboundEmail As System.Web.UI.WebControls.Label
    Protected WithEvents txtOutboundEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRequiredFileName As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Both fields are assigned only when the page is not a postback, so they are empty during
    ''' cmdOk_Click.
    ''' </summary>
    Private sViewMode As String
    Private nTwoWayAccountID As String
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("UserName") = "" Or Session("UserName") Is Nothing Then
            ' Redirect ends the response here, so an anonymous user never reaches the admin check
            ' or the data load.
            Response.Redirect("ReloadLoginForms.aspx?Message=NotLoggedIn")
        End If
        ' The check ignores case and surrounding spaces, so " adminuser " is let through.
        If Session("SecurityUserName").ToUpper().Trim() <> "ADMINUSER" Then
            Response.Redirect("Welcome.aspx")
        End If


        'Revisar la bandera de llegada
        If Not Page.IsPostBack Then


            'Inicializar las variables y atributos del Form 

            nTwoWayAccountID = Request.QueryString("TwoWayAccountID")
            sViewMode = Request.QueryString("ViewMode")
            ' The label's text survives postbacks, which is why it carries the mode for
            ' cmdOk_Click and EnableDisableControls.
            lblViewMode.Text = sViewMode.Trim



            ' Every mode other than ADD, including VIEW and CHANGE, loads an existing record. CLng
            ' throws if TwoWayAccountID is missing or not numeric.
            If lblViewMode.Text.Trim <> "ADD" Then
                With moTwoWayAccountDetail
                    .LoadData((CLng(nTwoWayAccountID)))
                    txtTwoWayAccountID.Text = .TwoWayAccountID
                    txtTwoWayAccountName.Text = .TwoWayAccountName
                    txtInboundURL.Text = .InboundURL
                    txtVodacomNumber.Text = .VodacomNumber
                    txtMTNNumber.Text = .MTNNumber
                    txtCellCNumber.Text = .CellCNumber
                    txtOutboundURL.Text = .OutboundURL
                    txtOutboundEmail.Text = .OutboundEmail
                End With
            End If

            EnableDisableControls()
        End If
    End Sub
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' This is false when any required-field validator fails, so nothing is saved and the page
        ' redisplays with the validation summary.
        If Me.IsValid Then
            With moTwoWayAccountDetail
                ' Val turns empty text into 0 and reads only the leading digits, so "12abc"
                ' becomes 12.
                .TwoWayAccountID = Val(txtTwoWayAccountID.Text)
                ' Unlike the other fields, the name is stored without trimming.
                .TwoWayAccountName = txtTwoWayAccountName.Text
                .InboundURL = txtInboundURL.Text.Trim
                .VodacomNumber = txtVodacomNumber.Text.Trim
                .MTNNumber = txtMTNNumber.Text.Trim
                .CellCNumber = txtCellCNumber.Text.Trim
                .OutboundURL = txtOutboundURL.Text.Trim
                .OutboundEmail = txtOutboundEmail.Text.Trim


                ' Any mode other than ADD updates the record. VIEW mode never reaches this line,
                ' because it hides the Ok button.
                If lblViewMode.Text.Trim = "ADD" Then
                    .AddRecord()
                Else
                    .UpdateRecord()
                End If
            End With
            Response.Redirect("TwoWayAccountBrowse.aspx")
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Response.Redirect("TwoWayAccountBrowse.aspx")
    End Sub

    ''' <summary>
    ''' This runs only on the first request. The Enabled and Visible settings then persist across
    ''' postbacks, and the label text was already trimmed in Page_Load, so the exact comparisons
    ''' below still match.
    ''' </summary>
    Private Sub EnableDisableControls()
        'Si está en modo VER deshabilita y esconde todo
        If lblViewMode.Text.Trim = "VIEW" Then
            txtTwoWayAccountID.Enabled = False
            txtTwoWayAccountName.Enabled = False
            txtInboundURL.Enabled = False
            txtVodacomNumber.Enabled = False
            txtMTNNumber.Enabled = False
            txtCellCNumber.Enabled = False
            txtOutboundURL.Enabled = False
            txtOutboundEmail.Enabled = False
            cmdOk.Visible = False

            'Si está en modo CAMBIAR deshabilita el ID y el nombre
        ElseIf lblViewMode.Text = "CHANGE" Then
            txtTwoWayAccountID.Enabled = False
            txtTwoWayAccountName.Enabled = False

            'Si está en modo AGREGAR
        ElseIf lblViewMode.Text = "ADD" Then
            ' In ADD mode the user cannot type an ID, so the box stays empty and cmdOk_Click
            ' passes 0 as the ID.
            txtTwoWayAccountID.Enabled = False
        End If


    End Sub
End Class
