<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SMSReplyListBrowse" %>
<html>
<head><title>SMS Reply List</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmSMSReplyListBrowse" runat="server">
    <h3>SMS Reply List</h3>
    <asp:DataGrid id="grdSMSList" runat="server" AllowPaging="True" PageSize="10" AllowSorting="False"
      SelectedItemStyle-BackColor="#FFFF99" PagerStyle-Mode="NumericPages">
      <Columns><asp:ButtonColumn CommandName="Select" Text="Select" /></Columns>
    </asp:DataGrid>
    <asp:Button id="cmdBack" runat="server" Text="Back" />
  </form>
</body>
</html>
