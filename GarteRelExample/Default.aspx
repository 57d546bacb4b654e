<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarteRelExample.ExamplePage" %>
<%@ Register TagPrefix="sel" Namespace="GarteRel" Assembly="GarteRel" %>
<html>
<head><title>SELREVOTree example</title></head>
<body>
  <form id="frmExample" runat="server">
    <h3>Explorer</h3>
    <sel:SELREVOTree id="trvExplorer" runat="server" SELREVOTreeStyle="eTreeExplorer" SELREVOTreeSelectStyle="eTreeSelectExpand" SELREVOLoadStyle="eLoadWhenExpand"
      SELREVORootKey="TEAMS" SELREVORootCaption="Teams" />
    <h3>Check-box tree</h3>
    <sel:SELREVOTree id="trvCheck" runat="server" SELREVOTreeStyle="eTreeCheckBox" SELREVORootKey="OPTIONS" SELREVORootCaption="Options" />
    <p><asp:HyperLink id="lnkSubmit" runat="server" Text="Submit" /></p>
    <h3>Changes reported</h3>
    <asp:Label id="lblChanges" runat="server" EnableViewState="False" />
  </form>
</body>
</html>
