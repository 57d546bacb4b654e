<%@ WebService Language="C#" Class="SmsGateway.RequestSMSInfo" %>
