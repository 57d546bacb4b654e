' A SOAP client built on SoapHttpClientProtocol calls a remote web service with two operations: a
' user's SMS list for a date range, and a user's credits. Each operation has a blocking method and
' a Begin/End pair. The Begin method starts the call and returns an IAsyncResult, which must be
' passed to the matching End method to obtain the DataSet. Arguments go to Invoke or BeginInvoke
' as an object array in parameter order. The response comes back as an object array whose first
' element is the result.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RequestSMSInfoLive

    ''' <summary>
    ''' The binding attribute names the SOAP binding whose namespace the method attributes' actions
    ''' share.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="RequestSMSInfoSoap", [Namespace]:="http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo")> _
    Public Class RequestSMSInfo
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            ' Every new instance starts at this endpoint; a caller can assign Url afterwards to
            ' target another server.
            Me.Url = "http://203.0.113.10/Pelrotia/RequestSMSInfo.asmx"
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo/GetUserSMSList", RequestNamespace:="http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo", ResponseNamespace:="http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GetUserSMSList(ByVal sUserID As String, ByVal sFromDate As String, ByVal sToDate As String) As System.Data.DataSet
            ' Invoke uses the name to locate this method's SOAP attribute, and the array order
            ' must match the parameters. A null result casts to Nothing; any other type fails the
            ' CType.
            Dim results() As Object = Me.Invoke("GetUserSMSList", New Object() {sUserID, sFromDate, sToDate})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginGetUserSMSList(ByVal sUserID As String, ByVal sFromDate As String, ByVal sToDate As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Returns at once; the callback runs when the response arrives, and asyncState is
            ' handed back through the IAsyncResult.
            Return Me.BeginInvoke("GetUserSMSList", New Object() {sUserID, sFromDate, sToDate}, callback, asyncState)
        End Function

        Public Function EndGetUserSMSList(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke waits for completion and raises any error from the call here rather than
            ' in BeginGetUserSMSList.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo/GetUserCredits", RequestNamespace:="http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo", ResponseNamespace:="http://tempuri.org/RequestSMSInfoWS/RequestSMSInfo", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GetUserCredits(ByVal sUserID As String) As System.Data.DataSet
            ' Same pattern as GetUserSMSList with one argument, and results(0) is again the
            ' DataSet.
            Dim results() As Object = Me.Invoke("GetUserCredits", New Object() {sUserID})
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginGetUserCredits(ByVal sUserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetUserCredits", New Object() {sUserID}, callback, asyncState)
        End Function

        Public Function EndGetUserCredits(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function
    End Class
End Namespace
