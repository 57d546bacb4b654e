<%@ Application Language="C#" Inherits="SmsGateway.Gateway" %>
