<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.BeforeLoginLeft" %>
<html>
<head><title>GaldaRio</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <h3>GaldaRio</h3>
  <p>Please sign in.</p>
</body>
</html>
