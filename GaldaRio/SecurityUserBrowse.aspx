<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SecurityUserBrowse" %>
<html>
<head><title>Users</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmSecurityUserBrowse" runat="server">
    <h3>Users</h3>
    <asp:DataGrid id="grdSecurityUser" runat="server" AutoGenerateColumns="False" DataKeyField="SecurityUserID"
      AllowPaging="True" PageSize="10" AllowSorting="False" SelectedItemStyle-BackColor="#FFFF99" PagerStyle-Mode="NumericPages">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:TemplateColumn>
          <HeaderTemplate>User name<br><asp:TextBox id="txtSearchSecurityUserName" runat="server" Columns="10" /></HeaderTemplate>
          <ItemTemplate><%# Eval("SecurityUserName") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate>Long name<br><asp:TextBox id="txtSearchSecurityUserLongName" runat="server" Columns="10" /></HeaderTemplate>
          <ItemTemplate><%# Eval("SecurityUserLongName") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate>Email<br><asp:TextBox id="txtSearchSecurityUserEmailAddress" runat="server" Columns="10" /></HeaderTemplate>
          <ItemTemplate><%# Eval("SecurityUserEmailAddress") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate>Cell number<br><asp:TextBox id="txtSearchSecurityUserCellNumber" runat="server" Columns="10" /></HeaderTemplate>
          <ItemTemplate><%# Eval("SecurityUserCellNumber") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate>Active<br><asp:TextBox id="txtSearchIsActive" runat="server" Columns="10" /></HeaderTemplate>
          <ItemTemplate><%# Eval("IsActiveInd") %></ItemTemplate>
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
    <asp:Button id="cmdChangePassword" runat="server" Text="Change Password" />
  </form>
</body>
</html>
