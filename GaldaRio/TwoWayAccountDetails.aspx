<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.TwoWayAccountDetails" %>
<html>
<head><title>Two-Way Account Setup</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmTwoWayAccountDetails" runat="server">
    <h3>Two-Way Account Setup</h3>
    <table>
      <tr><td><asp:Label id="lblSecurityUserID" runat="server" Text="User" /></td>
        <td><asp:TextBox id="txtSecurityUserID" runat="server" Columns="30" /></td></tr>
      <tr><td><asp:Label id="lblAvailableAccountList" runat="server" Text="Two-way accounts" /></td>
        <td><asp:ListBox id="lbAvailableAccountList" runat="server" Rows="5" Width="180" AutoPostBack="True" /></td></tr>
      <tr><td><asp:Label id="lblSelectedAccountName" runat="server" Text="Account" /></td>
        <td><asp:TextBox id="txtSelectedAccountName" runat="server" ReadOnly="True" /></td></tr>
      <tr><td><asp:Label id="lblVodacomNumber" runat="server" Text="Vodacom number" /></td>
        <td><asp:TextBox id="txtVodacomNumber" runat="server" ReadOnly="True" /></td></tr>
      <tr><td><asp:Label id="lblMTNNumber" runat="server" Text="MTN number" /></td>
        <td><asp:TextBox id="txtMTNNumber" runat="server" ReadOnly="True" /></td></tr>
      <tr><td><asp:Label id="lblCellCNumber" runat="server" Text="Cell C number" /></td>
        <td><asp:TextBox id="txtCellCNumber" runat="server" ReadOnly="True" /></td></tr>
      <tr><td><asp:Label id="lblOutboundURL" runat="server" Text="Outbound URL" /></td>
        <td><asp:TextBox id="txtOutboundURL" runat="server" ReadOnly="True" /></td></tr>
      <tr><td><asp:Label id="lblOutboundEmail" runat="server" Text="Outbound email" /></td>
        <td><asp:TextBox id="txtOutboundEmail" runat="server" ReadOnly="True" /></td></tr>
    </table>
  </form>
</body>
</html>
