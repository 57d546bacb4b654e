<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.PleaseWait" %>
<html>
<head><title>Please wait</title><link rel="stylesheet" href="Styles.css"></head>
<body>
  <h3>Please wait...</h3>
  <iframe src="ProgressBarScreen.aspx" width="100%" height="300" frameborder="0"></iframe>
</body>
</html>
