<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.Welcome" %>
<html>
<head><title>Welcome</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmWelcome" runat="server">
    <asp:Label id="lblWelcomeMsg" runat="server" />
  </form>
</body>
</html>
