<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.TwoWayAccountDetail" %>
<html>
<head><title>Two-Way Account</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmTwoWayAccountDetail" runat="server">
    <h3>Two-Way Account <asp:Label id="lblViewMode" runat="server" /></h3>
    <asp:ValidationSummary id="valSumReport" runat="server" />
    <asp:Label id="lblRequiredFileName" runat="server" CssClass="error" />
    <table>
      <tr><td><asp:Label id="lblTwoWayAccountID" runat="server" Text="ID" /></td>
        <td><asp:TextBox id="txtTwoWayAccountID" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblTwoWayAccountName" runat="server" Text="Name" /></td>
        <td><asp:TextBox id="txtTwoWayAccountName" runat="server" />
          <asp:RequiredFieldValidator id="reqTwoWayAccountName" runat="server" ControlToValidate="txtTwoWayAccountName" ErrorMessage="Name is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblInboundURL" runat="server" Text="Inbound URL" /></td>
        <td><asp:TextBox id="txtInboundURL" runat="server" />
          <asp:RequiredFieldValidator id="reqInboundURL" runat="server" ControlToValidate="txtInboundURL" ErrorMessage="Inbound URL is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblVodacomNumber" runat="server" Text="Vodacom number" /></td>
        <td><asp:TextBox id="txtVodacomNumber" runat="server" />
          <asp:RequiredFieldValidator id="reqVodacomNumber" runat="server" ControlToValidate="txtVodacomNumber" ErrorMessage="Vodacom number is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblMTNNumber" runat="server" Text="MTN number" /></td>
        <td><asp:TextBox id="txtMTNNumber" runat="server" />
          <asp:RequiredFieldValidator id="reqMTNNumber" runat="server" ControlToValidate="txtMTNNumber" ErrorMessage="MTN number is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblCellCNumber" runat="server" Text="Cell C number" /></td>
        <td><asp:TextBox id="txtCellCNumber" runat="server" />
          <asp:RequiredFieldValidator id="reqCellCNumber" runat="server" ControlToValidate="txtCellCNumber" ErrorMessage="Cell C number is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblOutboundURL" runat="server" Text="Outbound URL" /></td>
        <td><asp:TextBox id="txtOutboundURL" runat="server" /></td></tr>
      <tr><td><asp:Label id="lblOutboundEmail" runat="server" Text="Outbound email" /></td>
        <td><asp:TextBox id="txtOutboundEmail" runat="server" /></td></tr>
    </table>
    <asp:Button id="cmdOk" runat="server" Text="OK" />
    <asp:Button id="cmdCancel" runat="server" Text="Cancel" CausesValidation="False" />
  </form>
</body>
</html>
