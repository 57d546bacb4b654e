Option Strict On
Option Explicit On


Partial Public Class SecurityUserAccountBrowse

    '''<summary>
    '''cmdAdd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdAdd As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''chkBindGrid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkBindGrid As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''grdSecurityUserAccountAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdSecurityUserAccountAccount As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''lblSearchSecurityUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSearchSecurityUserID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''grdSecurityUserAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdSecurityUserAccount As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''txtSearchSecurityUserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSearchSecurityUserID As Global.System.Web.UI.WebControls.TextBox
End Class
