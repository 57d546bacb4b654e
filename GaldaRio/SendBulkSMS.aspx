<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SendBulkSMS" %>
<html>
<head><title>Bulk SMS</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmSendBulkSMS" runat="server" enctype="multipart/form-data">
    <h3>Bulk SMS</h3>
    <asp:ValidationSummary id="valSumReport" runat="server" />
    <asp:Label id="lblRequiredFileName" runat="server" CssClass="error" />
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
      <tr><td><asp:Label id="lblOriginator" runat="server" Text="Originator" /></td>
        <td><asp:TextBox id="txtOriginator" runat="server" MaxLength="11" />
          <asp:RequiredFieldValidator id="reqOriginator" runat="server" ControlToValidate="txtOriginator" ErrorMessage="Originator is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblSheetName" runat="server" Text="Sheet name" /></td>
        <td><asp:TextBox id="txtSheetName" runat="server" Text="Sheet1" />
          <asp:RequiredFieldValidator id="reqSheetName" runat="server" ControlToValidate="txtSheetName" ErrorMessage="Sheet name is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblSheetRange" runat="server" Text="Sheet range (A1:B20)" /></td>
        <td><asp:TextBox id="txtSheetRange" runat="server" />
          <asp:RequiredFieldValidator id="reqFileRange" runat="server" ControlToValidate="txtSheetRange" ErrorMessage="Sheet range is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td><asp:Label id="lblFileName" runat="server" Text="File (.xls or .csv)" /></td>
        <td><input type="file" id="txtFileName" runat="server" /></td></tr>
      <tr><td></td><td><asp:Button id="cmdUploadFile" runat="server" Text="Upload" /></td></tr>
    </table>
  </form>
</body>
</html>
