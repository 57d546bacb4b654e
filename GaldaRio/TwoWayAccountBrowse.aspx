<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.TwoWayAccountBrowse" %>
<html>
<head><title>Two-Way Accounts</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmTwoWayAccountBrowse" runat="server">
    <h3>Two-Way Accounts</h3>
    <asp:DataGrid id="grdTwoWayAccount" runat="server" AutoGenerateColumns="False" DataKeyField="TwoWayAccountID"
      AllowPaging="True" PageSize="10" AllowSorting="False" SelectedItemStyle-BackColor="#FFFF99" PagerStyle-Mode="NumericPages">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:TemplateColumn>
          <HeaderTemplate>Name<br><asp:TextBox id="txtSearchTwoWayAccountName" runat="server" Columns="12" /></HeaderTemplate>
          <ItemTemplate><%# Eval("TwoWayAccountName") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate>Inbound URL<br><asp:TextBox id="txtSearchInboundURL" runat="server" Columns="12" /></HeaderTemplate>
          <ItemTemplate><%# Eval("InboundURL") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate>Vodacom<br><asp:TextBox id="txtSearchVodacomNumber" runat="server" Columns="10" /></HeaderTemplate>
          <ItemTemplate><%# Eval("VodacomNumber") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate>MTN<br><asp:TextBox id="txtSearchMTNNumber" runat="server" Columns="10" /></HeaderTemplate>
          <ItemTemplate><%# Eval("MTNNumber") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate>Cell C<br><asp:TextBox id="txtSearchCellCNumber" runat="server" Columns="10" /></HeaderTemplate>
          <ItemTemplate><%# Eval("CellCNumber") %></ItemTemplate>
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
