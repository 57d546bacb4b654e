<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SecurityUserLookup" %>
<html>
<head><title>Choose a user</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmSecurityUserLookup" runat="server">
    <asp:TextBox id="txtSearchDescription" runat="server" />
    <asp:Button id="cmdSearch" runat="server" Text="Search" />
    <asp:DataGrid id="grdSecurityUser" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn HeaderText="User">
          <ItemTemplate><asp:HyperLink id="lnkChoose" runat="server" /></ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
