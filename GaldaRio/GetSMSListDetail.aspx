<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.GetSMSListDetail" %>
<html>
<head><title>SMS List</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmGetSMSListDetail" runat="server">
    <h3>SMS List</h3>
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
      <tr><td><asp:Label id="lblFromDate" runat="server" Text="From (dd/MM/yyyy)" /></td>
        <td><asp:TextBox id="txtFromDate" runat="server" />
          <asp:RequiredFieldValidator id="reqFromDate" runat="server" ControlToValidate="txtFromDate" ErrorMessage="From date is required">*</asp:RequiredFieldValidator>
          <asp:CompareValidator id="comFromDate" runat="server" ControlToValidate="txtFromDate" Operator="DataTypeCheck" Type="Date" ErrorMessage="From date is not a date">*</asp:CompareValidator></td></tr>
      <tr><td><asp:Label id="lblToDate" runat="server" Text="To (dd/MM/yyyy)" /></td>
        <td><asp:TextBox id="txtToDate" runat="server" />
          <asp:RequiredFieldValidator id="reqToDate" runat="server" ControlToValidate="txtToDate" ErrorMessage="To date is required">*</asp:RequiredFieldValidator>
          <asp:CompareValidator id="comToDate" runat="server" ControlToValidate="txtToDate" Operator="DataTypeCheck" Type="Date" ErrorMessage="To date is not a date">*</asp:CompareValidator></td></tr>
      <tr><td></td><td><asp:Button id="cmdGetSMSList" runat="server" Text="Get list" /></td></tr>
    </table>
  </form>
</body>
</html>
