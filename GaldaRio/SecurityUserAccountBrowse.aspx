<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SecurityUserAccountBrowse" %>
<html>
<head><title>User Accounts</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmSecurityUserAccountBrowse" runat="server">
    <h3>User Accounts</h3>
    <asp:Label id="lblSearchSecurityUserID" runat="server" Text="User" />
    <asp:TextBox id="txtSearchSecurityUserID" runat="server" Columns="30" />
    <input type="button" value="..." onclick="OpenSecurityUserLookup('txtSearchSecurityUserID', 1)">
    <asp:CheckBox id="chkBindGrid" runat="server" style="display:none" />
    <asp:DataGrid id="grdSecurityUserAccount" runat="server" AutoGenerateColumns="False" DataKeyField="SecurityUserAccountID"
      AllowPaging="True" PageSize="10" AllowSorting="False" SelectedItemStyle-BackColor="#FFFF99" PagerStyle-Mode="NumericPages">
      <Columns>
        <asp:BoundColumn DataField="SecurityUserID" HeaderText="User ID" />
        <asp:TemplateColumn>
          <HeaderTemplate>Account<br><asp:TextBox id="txtSearchAccountName" runat="server" Columns="15" /></HeaderTemplate>
          <ItemTemplate><%# Eval("AccountName") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate><asp:Button id="cmdSearch" runat="server" CommandName="Search" Text="Search" />
            <asp:Button id="cmdClearSearch" runat="server" CommandName="ClearSearch" Text="Clear" /></HeaderTemplate>
          <ItemTemplate><asp:ImageButton id="cmdDelete" runat="server" CommandName="Delete" ImageUrl="images/delete.gif" AlternateText="Delete" CssClass="delete" /></ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:DataGrid id="grdSecurityUserAccountAccount" runat="server" Visible="False" />
    <asp:Button id="cmdAdd" runat="server" Text="Add" />
  </form>
</body>
</html>
