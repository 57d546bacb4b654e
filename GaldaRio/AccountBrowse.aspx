<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.AccountBrowse" %>
<html>
<head><title>Accounts</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmAccountBrowse" runat="server">
    <h3>Accounts</h3>
    <asp:DataGrid id="grdAccount" runat="server" AutoGenerateColumns="False" DataKeyField="AccountID"
      AllowPaging="True" PageSize="10" AllowSorting="False" SelectedItemStyle-BackColor="#FFFF99" PagerStyle-Mode="NumericPages">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="AccountID" HeaderText="ID" />
        <asp:TemplateColumn>
          <HeaderTemplate>Name<br><asp:TextBox id="txtSearchAccountName" runat="server" Columns="15" /></HeaderTemplate>
          <ItemTemplate><%# Eval("AccountName") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate><asp:Button id="cmdSearch" runat="server" CommandName="Search" Text="Search" />
            <asp:Button id="cmdClearSearch" runat="server" CommandName="ClearSearch" Text="Clear" /></HeaderTemplate>
          <ItemTemplate><asp:ImageButton id="cmdDelete" runat="server" CommandName="Delete" ImageUrl="images/delete.gif" AlternateText="Delete" CssClass="delete" /></ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Button id="cmdView" runat="server" Text="View" />
    <asp:Button id="cmdAdd" runat="server" Text="Add" />
    <asp:Button id="cmdChange" runat="server" Text="Change" />
  </form>
</body>
</html>
