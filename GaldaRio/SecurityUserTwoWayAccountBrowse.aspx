<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SecurityUserTwoWayAccountBrowse" %>
<html>
<head><title>Two-Way User Accounts</title><link rel="stylesheet" href="Styles.css"><script src="Scripts.js"></script></head>
<body>
  <form id="frmSecurityUserTwoWayAccountBrowse" runat="server">
    <h3>Two-Way User Accounts</h3>
    <asp:Label id="lblSearchSecurityUserID" runat="server" Text="User" />
    <asp:TextBox id="txtSearchSecurityUserID" runat="server" Columns="30" />
    <input type="button" value="..." onclick="OpenSecurityUserLookup('txtSearchSecurityUserID', 1)">
    <asp:CheckBox id="chkBindGrid" runat="server" style="display:none" />
    <asp:DataGrid id="grdSecurityUserTwoWayAccount" runat="server" AutoGenerateColumns="False" DataKeyField="SecurityUserTwoWayAccountID"
      AllowPaging="True" PageSize="10" AllowSorting="False" SelectedItemStyle-BackColor="#FFFF99" PagerStyle-Mode="NumericPages">
      <Columns>
        <asp:BoundColumn DataField="SecurityUserID" HeaderText="User ID" />
        <asp:TemplateColumn>
          <HeaderTemplate>Account<br><asp:TextBox id="txtSearchTwoWayAccountName" runat="server" Columns="15" /></HeaderTemplate>
          <ItemTemplate><%# Eval("TwoWayAccountName") %></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate><asp:Button id="cmdSearch" runat="server" CommandName="Search" Text="Search" />
            <asp:Button id="cmdClearSearch" runat="server" CommandName="ClearSearch" Text="Clear" /></HeaderTemplate>
          <ItemTemplate><asp:ImageButton id="cmdDelete" runat="server" CommandName="Delete" ImageUrl="images/delete.gif" AlternateText="Delete" CssClass="delete" /></ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Button id="cmdAdd" runat="server" Text="Add" />
  </form>
</body>
</html>
