<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SecurityUserChangePassword" %>
<html>
<head><title>Change Password</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmSecurityUserChangePassword" runat="server">
    <h3>Change Password</h3>
    <asp:Label id="lblWrongOldPassword" runat="server" CssClass="error" />
    <asp:Label id="lblIsAdminCall" runat="server" Visible="False" />
    <table>
      <tr><td><asp:Label id="lblSecurityUserID" runat="server" Text="ID" /></td>
        <td><asp:TextBox id="txtSecurityUserID" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblSecurityUserName" runat="server" Text="User name" /></td>
        <td><asp:TextBox id="txtSecurityUserName" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblSecurityUserLongName" runat="server" Text="Long name" /></td>
        <td><asp:TextBox id="txtSecurityUserLongName" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblSecurityUserOldWord" runat="server" Text="Old password" /></td>
        <td><asp:TextBox id="txtSecurityUserOldWord" runat="server" TextMode="Password" /></td></tr>
      <tr><td><asp:Label id="lblSecurityUserNewWord" runat="server" Text="New password" /></td>
        <td><asp:TextBox id="txtSecurityUserNewWord" runat="server" TextMode="Password" /></td></tr>
    </table>
    <asp:CompareValidator id="comPassword" runat="server" ControlToValidate="txtSecurityUserNewWord" ControlToCompare="txtSecurityUserOldWord"
      Operator="NotEqual" ErrorMessage="The new password must differ from the old one." />
    <br>
    <asp:Button id="cmdOk" runat="server" Text="OK" />
    <asp:Button id="cmdCancel" runat="server" Text="Cancel" CausesValidation="False" />
  </form>
</body>
</html>
