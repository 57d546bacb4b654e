<%@ WebService Language="C#" Class="GaldaRio.TwoWayResponse" %>
