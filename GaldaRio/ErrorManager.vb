Imports System.Configuration
Imports System.Web.SessionState

Namespace ErrorManager

    ''' <summary>
    ''' Writes an unhandled error, the page it came from and the signed-in user to the log file that
    ''' web.config names in ErrorLogFile.
    ''' </summary>
    Public Class CLogError
        Private ReadOnly _oError As Exception
        Private ReadOnly _oSession As HttpSessionState
        Private ReadOnly _oRequest As HttpRequest

        Public Sub New(ByVal oError As Exception, ByVal oSession As HttpSessionState, ByVal oRequest As HttpRequest)
            _oError = oError
            _oSession = oSession
            _oRequest = oRequest
        End Sub

        Public Sub LogError()
            Dim sUser As String = ""
            If _oSession IsNot Nothing Then sUser = CStr(_oSession("SecurityUserName"))
            Dim sFile As String = IO.Path.Combine(HttpRuntime.AppDomainAppPath, ConfigurationManager.AppSettings("ErrorLogFile"))
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sFile))
            IO.File.AppendAllText(sFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " page=" & _oRequest.Url.PathAndQuery & " user=" & sUser & vbCrLf & _oError.ToString() & vbCrLf & vbCrLf)
        End Sub
    End Class

End Namespace
