<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.Feedback" %>
<html>
<head><title>Feedback</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmFeedback" runat="server">
    <h3>Feedback</h3>
    <asp:Label id="lblResult" runat="server" CssClass="message" /><br>
    <asp:TextBox id="txtMessage" runat="server" TextMode="MultiLine" Rows="8" Columns="60" />
    <asp:RequiredFieldValidator id="reqMessage" runat="server" ControlToValidate="txtMessage" ErrorMessage="Please type your feedback">*</asp:RequiredFieldValidator><br>
    <asp:Button id="cmdSend" runat="server" Text="Send" />
  </form>
</body>
</html>
