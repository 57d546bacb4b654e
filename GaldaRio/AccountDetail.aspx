<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.AccountDetail" %>
<html>
<head><title>Account</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmAccountDetail" runat="server">
    <h3>Account <asp:Label id="lblViewMode" runat="server" /></h3>
    <asp:ValidationSummary id="valSumReport" runat="server" />
    <asp:Label id="lblRequiredFileName" runat="server" CssClass="error" />
    <table>
      <tr><td><asp:Label id="lblAccountID" runat="server" Text="ID" /></td>
        <td><asp:TextBox id="txtAccountID" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblAccountName" runat="server" Text="Name" /></td>
        <td><asp:TextBox id="txtAccountName" runat="server" />
          <asp:RequiredFieldValidator id="reqAccountName" runat="server" ControlToValidate="txtAccountName" ErrorMessage="Name is required">*</asp:RequiredFieldValidator></td></tr>
    </table>
    <asp:Button id="cmdOk" runat="server" Text="OK" />
    <asp:Button id="cmdCancel" runat="server" Text="Cancel" CausesValidation="False" />
  </form>
</body>
</html>
