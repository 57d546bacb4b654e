<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.AfterLoginLeft" %>
<%@ Register TagPrefix="sel" Namespace="GarteRel" Assembly="GarteRel" %>
<%@ Register TagPrefix="iewc" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<html>
<head><title>Menu</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <form id="frmAfterLoginLeft" runat="server">
    <asp:Label id="lblLogonMessage" runat="server" /><br>
    <asp:Label id="lblUserName" runat="server" /><br><br>
    <sel:SELREVOTree id="trvRoot1" runat="server" SELREVORootKey="MENU" SELREVORootCaption="Menu"
      SELREVORootOpenImage="images/i3htree_open.gif" SELREVORootCloseImage="images/i3htree_close.gif"
      SELREVOFolderOpenImage="images/i3htree_open.gif" SELREVOFolderCloseImage="images/i3htree_close.gif"
      SELREVOFolderEmptyImage="images/i3htree_empty.gif" SELREVOItemDefaultImage="images/i3htree_item.gif" />
    <iewc:TreeView id="trvRoot" runat="server" Visible="False" />
  </form>
</body>
</html>
