Option Strict Off
Option Explicit On
Imports System.Web.Services
Imports System.ComponentModel
Imports ObriRix

''' <summary>
''' Receives phone replies and stores each one for the account.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/GaldaRio/TwoWayResponse")> Public Class TwoWayResponse
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Returns "OK" when the reply is stored, "Invalid User!" when the key fails, or the exception
    ''' message.
    ''' </summary>
    <WebMethod()> Public Function ReceiveAccount1Response(ByVal sValidationKey As String, ByVal sCellNumber As String, ByVal sMessage As String) As String
        Dim vRetMessage As String
        Dim vStatusMsg As String
        Dim vsPassword As String
        Dim vIsAuthorised As Boolean = False

        Dim vHashKey As String
        Dim vEncrypt As New EncryptDecrypt.cEncryptDecrypt()
        Dim vGaldaRioFunctions As New GaldaRioFunctions
        Try
            vHashKey = "YOUR_HASH_KEY"
            With vEncrypt
                ' The caller sends the account password encrypted and hex-encoded. It must decrypt
                ' to exactly the expected password.
                vsPassword = .DecryptStringFromHex(sValidationKey, vHashKey)

                If StrComp(vsPassword, "YOUR_ACCOUNT_PASSWORD") <> 0 Then
                    'Not authorised user
                    vRetMessage = "Invalid User!"

                    Return vRetMessage
                End If
            End With

            ' Set only after the key check, so the Catch block stores failed replies only for
            ' authorised callers.
            vIsAuthorised = True

            vStatusMsg = "OK"
            If InStr(vStatusMsg, "OK") > 0 Then
                '1 is success on opt client
                vRetMessage = vStatusMsg
                vGaldaRioFunctions.InsertResponseIntoDB("Pelrotia1", sCellNumber.Trim, sMessage.Trim, 1)
            Else
                'unsuccessful on opt client - success 0
                vRetMessage = vStatusMsg
                vGaldaRioFunctions.InsertResponseIntoDB("Pelrotia1", sCellNumber.Trim, sMessage.Trim, 0)
            End If

            vEncrypt = Nothing
        Catch vEx As Exception
            ' Errors reach the caller as return text, not as a SOAP fault.
            vRetMessage = vEx.Message
            If vIsAuthorised Then
                ' Stored with success flag 0 where it can be; the message above is returned either way.
                Try
                    vGaldaRioFunctions.InsertResponseIntoDB("Pelrotia1", sCellNumber.Trim, sMessage.Trim, 0)
                Catch
                End Try
            End If
        End Try

        Return vRetMessage
    End Function

End Class
