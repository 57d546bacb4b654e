<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.SMSBrowse" %>
<html>
<head><title>SMS</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmSMSBrowse" runat="server">
    <h3>SMS to send</h3>
    <asp:Label id="lblSecurityUserID" runat="server" Text="User" /> <asp:TextBox id="txtSecurityUserID" runat="server" ReadOnly="True" Columns="30" />
    <asp:Label id="lblLimitAccountName" runat="server" Text="Account" /> <asp:TextBox id="txtLimitAccountName" runat="server" ReadOnly="True" />
    <asp:Label id="lblAccountName" runat="server" Visible="False" /><asp:TextBox id="txtAccountName" runat="server" Visible="False" />
    <asp:DataGrid id="grdSMS" runat="server" AutoGenerateColumns="False" DataKeyField="SeqNum"
      AllowPaging="True" PageSize="10" AllowSorting="False" SelectedItemStyle-BackColor="#FFFF99" PagerStyle-Mode="NumericPages">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="SeqNum" HeaderText="No" />
        <asp:BoundColumn DataField="AccountName" HeaderText="Account" />
        <asp:BoundColumn DataField="Originator" HeaderText="Originator" />
        <asp:BoundColumn DataField="CellPhone" HeaderText="Cell number" />
        <asp:BoundColumn DataField="Message" HeaderText="Message" />
        <asp:BoundColumn DataField="SMSSent" HeaderText="Sent" />
      </Columns>
    </asp:DataGrid>
    <asp:Button id="cmdSendSMS" runat="server" Text="Send SMS" />
    <asp:Button id="cmdCancel" runat="server" Text="Cancel" />
  </form>
</body>
</html>
