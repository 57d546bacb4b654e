<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SMSListBrowse" %>
<html>
<head><title>SMS List</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmSMSListBrowse" runat="server">
    <h3>SMS List</h3>
    <asp:DataGrid id="grdSMSList" runat="server" AllowPaging="True" PageSize="10" AllowSorting="False"
      SelectedItemStyle-BackColor="#FFFF99" PagerStyle-Mode="NumericPages">
      <Columns><asp:ButtonColumn CommandName="Select" Text="Select" /></Columns>
    </asp:DataGrid>
    <asp:Button id="cmdBack" runat="server" Text="Back" />
  </form>
</body>
</html>
