<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.ThirdPartySMS" %>
<html>
<head><title>Third Party SMS</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmThirdPartySMS" runat="server">
    <h3>Third Party SMS</h3>
    <asp:ValidationSummary id="valSumReport" runat="server" />
    <table>
      <tr><td>API id</td><td><asp:TextBox id="txtApiID" runat="server" />
        <asp:RequiredFieldValidator id="reqApiID" runat="server" ControlToValidate="txtApiID" ErrorMessage="API id is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td>User name</td><td><asp:TextBox id="txtUserName" runat="server" />
        <asp:RequiredFieldValidator id="reqUserName" runat="server" ControlToValidate="txtUserName" ErrorMessage="User name is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td>Cell number</td><td><asp:TextBox id="txtCellNumber" runat="server" MaxLength="10" />
        <asp:RequiredFieldValidator id="reqCellNumber" runat="server" ControlToValidate="txtCellNumber" ErrorMessage="Cell number is required">*</asp:RequiredFieldValidator></td></tr>
      <tr><td>Originator</td><td><asp:TextBox id="txtOriginator" runat="server" MaxLength="11" /></td></tr>
      <tr><td><asp:Label id="lblMessage" runat="server" Text="Message" /></td><td><asp:TextBox id="txtMessage" runat="server" TextMode="MultiLine" Rows="4" Columns="40" /></td></tr>
      <tr><td>Message id</td><td><asp:TextBox id="txtMessageID" runat="server" /></td></tr>
      <tr><td></td><td><asp:Button id="cmdSend" runat="server" Text="Send" />
        <asp:Button id="cmdQuery" runat="server" Text="Query" CausesValidation="False" />
        <asp:Button id="cmdCredits" runat="server" Text="Credits" CausesValidation="False" /></td></tr>
      <tr><td>Result</td><td><asp:Label id="lblResult" runat="server" /></td></tr>
    </table>
  </form>
</body>
</html>
