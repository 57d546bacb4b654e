<%@ Page Language="C#" %>
<html>
<head><title>GaldaRio</title></head>
<frameset cols="220,*">
  <frame name="LeftFrame" src="BeforeLoginLeft.aspx">
  <frame name="ContentFrame" src="Login.aspx">
</frameset>
</html>
