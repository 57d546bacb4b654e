<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.Login" %>
<html>
<head><title>Sign in</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmLogin" runat="server">
    <h3>Sign in</h3>
    <asp:Label id="lblMessage" runat="server" CssClass="message" /><br>
    <table>
      <tr><td>User name</td><td><asp:TextBox id="txtUserName" runat="server" />
        <asp:RequiredFieldValidator id="reqUserName" runat="server" ControlToValidate="txtUserName" ErrorMessage="User name is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td>Password</td><td><asp:TextBox id="txtPassword" runat="server" TextMode="Password" />
        <asp:RequiredFieldValidator id="reqPassword" runat="server" ControlToValidate="txtPassword" ErrorMessage="Password is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td></td><td><asp:Button id="cmdLogin" runat="server" Text="Sign in" /></td></tr>
    </table>
    <asp:ValidationSummary id="valSumLogin" runat="server" />
  </form>
</body>
</html>
