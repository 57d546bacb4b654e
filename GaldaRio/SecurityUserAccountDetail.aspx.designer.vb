Option Strict On
Option Explicit On


Partial Public Class SecurityUserAccountDetail

    '''<summary>
    '''cmdOk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdOk As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''cmdCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblViewMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblViewMode As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''valSumReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents valSumReport As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''lblSecurityUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSecurityUserID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''reqSecurityUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents reqSecurityUserID As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''txtSecurityUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSecurityUserID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblAccountList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountList As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbAccountList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbAccountList As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''cmdSelectAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSelectAccount As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''cmdDeselectAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdDeselectAccount As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblSecurityUserAccountID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSecurityUserAccountID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtSecurityUserAccountID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSecurityUserAccountID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbSelectedAccountList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbSelectedAccountList As Global.System.Web.UI.WebControls.ListBox
End Class
