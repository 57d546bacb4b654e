<%@ Page Language="C#" AutoEventWireup="false" Inherits="GaldaRio.ProgressBarScreen" %>
