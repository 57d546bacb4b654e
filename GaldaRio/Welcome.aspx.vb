Imports ObriRix
''' <summary>
''' Landing page, showing only a fixed greeting.
''' </summary>
Public Class Welcome
    Inherits System.Web.UI.Page

    Protected WithEvents lblWelcomeMsg As System.Web.UI.WebControls.Label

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Label text is not HTML-encoded, so the <BR> renders as a line break.
        lblWelcomeMsg.Text = "Welcome to GaldaRio. <BR>Please use the menu on the left to navigate through the application."
    End Sub

End Class
