<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SecurityUserDetail" %>
<html>
<head><title>User</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmSecurityUserDetail" runat="server">
    <h3>User <asp:Label id="lblViewMode" runat="server" /></h3>
    <asp:ValidationSummary id="valSumReport" runat="server" />
    <asp:Label id="lblRequiredFileName" runat="server" CssClass="error" />
    <table>
      <tr><td><asp:Label id="lblSecurityUserID" runat="server" Text="ID" /></td>
        <td><asp:TextBox id="txtSecurityUserID" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblSecurityUserName" runat="server" Text="User name" /></td>
        <td><asp:TextBox id="txtSecurityUserName" runat="server" />
          <asp:RequiredFieldValidator id="reqSecurityUserName" runat="server" ControlToValidate="txtSecurityUserName" ErrorMessage="User name is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblSecurityUserLongName" runat="server" Text="Long name" /></td>
        <td><asp:TextBox id="txtSecurityUserLongName" runat="server" />
          <asp:RequiredFieldValidator id="reqSecurityUserLongName" runat="server" ControlToValidate="txtSecurityUserLongName" ErrorMessage="Long name is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblSecurityUserWord" runat="server" Text="Password" /></td>
        <td><asp:TextBox id="txtSecurityUserWord" runat="server" TextMode="Password" />
          <asp:RequiredFieldValidator id="reqSecurityUserWord" runat="server" ControlToValidate="txtSecurityUserWord" ErrorMessage="Password is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblSecurityUserEmailAddress" runat="server" Text="Email" /></td>
        <td><asp:TextBox id="txtSecurityUserEmailAddress" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblSecurityUserCellNumber" runat="server" Text="Cell number" /></td>
        <td><asp:TextBox id="txtSecurityUserCellNumber" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblIsActive" runat="server" Text="Active" /></td>
        <td><asp:CheckBox id="chkIsActive" runat="server" /></td></tr>
    </table>
    <asp:Button id="cmdOk" runat="server" Text="OK" />
    <asp:Button id="cmdCancel" runat="server" Text="Cancel" CausesValidation="False" />
  </form>
</body>
</html>
