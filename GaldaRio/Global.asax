<%@ Application Language="C#" Inherits="GaldaRio.Global" %>
