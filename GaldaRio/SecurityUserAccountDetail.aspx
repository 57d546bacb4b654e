<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SecurityUserAccountDetail" %>
<html>
<head><title>User Account</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmSecurityUserAccountDetail" runat="server">
    <h3>User Account <asp:Label id="lblViewMode" runat="server" /></h3>
    <asp:ValidationSummary id="valSumReport" runat="server" />
    <table>
      <tr><td><asp:Label id="lblSecurityUserAccountID" runat="server" Text="ID" /></td>
        <td><asp:TextBox id="txtSecurityUserAccountID" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblSecurityUserID" runat="server" Text="User" /></td>
        <td><asp:TextBox id="txtSecurityUserID" runat="server" Columns="30" />
          <input type="button" value="..." onclick="OpenSecurityUserLookup('txtSecurityUserID', 0)">
          <asp:RequiredFieldValidator id="reqSecurityUserID" runat="server" ControlToValidate="txtSecurityUserID" ErrorMessage="User is required">*</asp:RequiredFieldValidator></td></tr>
    </table>
    <table>
      <tr><td><asp:Label id="lblAccountList" runat="server" Text="Account List" /><br>
          <asp:ListBox id="lbAccountList" runat="server" Rows="8" Width="180" /></td>
        <td><asp:Button id="cmdSelectAccount" runat="server" Text="&gt;" CausesValidation="False" /><br>
          <asp:Button id="cmdDeselectAccount" runat="server" Text="&lt;" CausesValidation="False" /></td>
        <td>Selected<br><asp:ListBox id="lbSelectedAccountList" runat="server" Rows="8" Width="180" /></td></tr>
    </table>
    <asp:Button id="cmdOk" runat="server" Text="OK" />
    <asp:Button id="cmdCancel" runat="server" Text="Cancel" CausesValidation="False" />
  </form>
</body>
</html>
