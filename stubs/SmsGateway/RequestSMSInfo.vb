Imports System.Web.Services

' The SMS provider stand-in's report web service (Service/RequestSMSInfo.asmx): the operation the
' site's RequestSMSInfoLive client calls, on the namespace and SOAP action that client uses.
<WebService(Namespace:="http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo")>
<WebServiceBinding(Name:="RequestSMSInfoSoap", [Namespace]:="http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo")>
Public Class RequestSMSInfo
    Inherits WebService

    ' The messages the gateway kept for the account sUserID sent from sFromDate up to sToDate (dates
    ' as the caller's strings arrive, such as "16 December 2026").
    <WebMethod()>
    Public Function GetUserSMSList(ByVal sUserID As String, ByVal sFromDate As String, ByVal sToDate As String) As DataSet
        Dim dFrom As Date = Date.Parse(sFromDate, Globalization.CultureInfo.InvariantCulture)
        Dim dTo As Date = Date.Parse(sToDate, Globalization.CultureInfo.InvariantCulture)
        Dim oTable As New DataTable("SMS")
        For Each sColumn As String In {"MessageID", "Mobile", "Originator", "Message", "DateSent"}
            oTable.Columns.Add(sColumn)
        Next
        For Each aMessage As String() In Gateway.Messages()
            Dim dSent As Date = Date.Parse(aMessage(5), Globalization.CultureInfo.InvariantCulture)
            If aMessage(1).Split("@"c)(0) = sUserID AndAlso dSent >= dFrom AndAlso dSent < dTo Then
                oTable.Rows.Add(aMessage(0), aMessage(3), aMessage(2), aMessage(4), aMessage(5))
            End If
        Next
        Dim oDataSet As New DataSet("SMSList")
        oDataSet.Tables.Add(oTable)
        Return oDataSet
    End Function
End Class
