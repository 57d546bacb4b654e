<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SendSingleSMS" %>
<html>
<head><title>Single SMS</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmSendSingleSMS" runat="server">
    <h3>Single SMS</h3>
    <asp:ValidationSummary id="valSumReport" runat="server" />
    <table>
      <tr><td><asp:Label id="lblSecurityUserID" runat="server" Text="User" /></td>
        <td><asp:TextBox id="txtSecurityUserID" runat="server" Columns="30" />
          <asp:RequiredFieldValidator id="reqSecurityUserID" runat="server" ControlToValidate="txtSecurityUserID" ErrorMessage="User is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblAvailableAccountList" runat="server" Text="Available accounts" /></td>
        <td><asp:ListBox id="lbAvailableAccountList" runat="server" Rows="5" Width="180" AutoPostBack="True" /></td></tr>
      <tr><td><asp:Label id="lblSelectedAccountName" runat="server" Text="Account" /></td>
        <td><asp:TextBox id="txtSelectedAccountName" runat="server" ReadOnly="True" />
          <asp:RequiredFieldValidator id="reqSelectedAccountName" runat="server" ControlToValidate="txtSelectedAccountName" ErrorMessage="Please choose an account">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblAccountCredits" runat="server" Text="Credits" /></td>
        <td><asp:TextBox id="txtAccountCredits" runat="server" ReadOnly="True" /></td></tr>
      <tr><td><asp:Label id="lblCellNumber" runat="server" Text="Cell number" /></td>
        <td><asp:TextBox id="txtCellNumber" runat="server" MaxLength="10" />
          <asp:RequiredFieldValidator id="reqCellNumber" runat="server" ControlToValidate="txtCellNumber" ErrorMessage="Cell number is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblOriginator" runat="server" Text="Originator" /></td>
        <td><asp:TextBox id="txtOriginator" runat="server" MaxLength="11" />
          <asp:RequiredFieldValidator id="reqOriginator" runat="server" ControlToValidate="txtOriginator" ErrorMessage="Originator is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblMessage" runat="server" Text="Message" /></td>
        <td><asp:TextBox id="txtMessage" runat="server" TextMode="MultiLine" Rows="4" Columns="40" />
          <asp:RequiredFieldValidator id="reqMessage" runat="server" ControlToValidate="txtMessage" ErrorMessage="Message is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td></td><td><asp:Button id="cmdSendSMS" runat="server" Text="Send" /></td></tr>
      <tr><td><asp:Label id="lblResult" runat="server" Text="Result" /></td>
        <td><asp:TextBox id="txtResult" runat="server" ReadOnly="True" Columns="40" /></td></tr>
    </table>
  </form>
</body>
</html>
