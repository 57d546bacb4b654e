' Starts the site with start.sh on a fresh database, once for all tests, and stops it at the end.
Public Class Site
    Implements IDisposable

    Public Shared ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
    Public Shared ReadOnly SiteFolder As String = IO.Path.Combine(Root, "GaldaRio")
    Public Shared ReadOnly MessageFile As String = IO.Path.Combine(Root, "stubs/SmsGateway/App_Data/messages.txt")
    Public Const Url As String = "http://127.0.0.1:8080/"
    Private ReadOnly _oProcess As Process

    Public Sub New()
        IO.File.Delete(IO.Path.Combine(SiteFolder, "_database/GaldaRio.db"))
        IO.File.Delete(MessageFile)
        _oProcess = Process.Start(New ProcessStartInfo("bash", "start.sh") With {.WorkingDirectory = Root, .UseShellExecute = False})
        Dim dStop As Date = Now.AddMinutes(3)
        Do
            Threading.Thread.Sleep(1000)
            Try
                Using oClient As New WebClient
                    oClient.DownloadString(Url & "Login.aspx")
                    Exit Do
                End Using
            Catch ex As WebException
                If Now > dStop OrElse _oProcess.HasExited Then Throw New Exception("The site did not start", ex)
            End Try
        Loop
    End Sub

    ' Runs SQL on the site's database through the sqlite3 command.
    Public Shared Function Sql(ByVal sSQL As String) As String
        Dim oInfo As New ProcessStartInfo("sqlite3", "_database/GaldaRio.db") With {.WorkingDirectory = SiteFolder, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using oProcess As Process = Process.Start(oInfo)
            oProcess.StandardInput.WriteLine(".timeout 10000")
            oProcess.StandardInput.WriteLine(sSQL)
            oProcess.StandardInput.Close()
            Dim sOutput As String = oProcess.StandardOutput.ReadToEnd()
            oProcess.WaitForExit()
            Return sOutput.Trim()
        End Using
    End Function

    ' Adds a user whose password is stored as SecurityUserDetail stores it, and returns its id.
    Public Shared Function AddUser(ByVal sName As String, ByVal sPassword As String, ByVal bActive As Boolean) As String
        Dim sWord As String = New EncryptDecrypt.cEncryptDecrypt().EncryptStringToHex(sPassword, "YOUR_SECRET_KEY")
        Return Sql("INSERT INTO SecurityUser (SecurityUserName, SecurityUserLongName, SecurityUserWord, SecurityUserEmailAddress, SecurityUserCellNumber, IsActive) VALUES ('" & sName & "', '" & sName & " Long', '" & sWord & "', '', '', " & If(bActive, 1, 0) & "); SELECT last_insert_rowid();")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", "-TERM " & _oProcess.Id).WaitForExit()
        _oProcess.WaitForExit(30000)
    End Sub
End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

' A browser without script: keeps cookies, follows redirects and posts forms back as ASP.NET expects.
Public Class Browser
    Private ReadOnly _oCookies As New CookieContainer
    Public Html As String
    Public Address As String
    ' The charset the last page declared, in which a browser posts the form back.
    Private _oEncoding As Text.Encoding = Text.Encoding.UTF8

    Public Function [Get](ByVal sPage As String) As String
        Return Send(New Uri(New Uri(Site.Url), sPage).ToString(), Nothing, Nothing)
    End Function

    ' A new browser signed in as sUser.
    Public Shared Function SignedIn(Optional ByVal sUser As String = "ADMINUSER", Optional ByVal sPassword As String = "Gald@Rio1") As Browser
        Dim oBrowser As New Browser
        oBrowser.SignIn(sUser, sPassword)
        Return oBrowser
    End Function

    Public Function SignIn(ByVal sUser As String, ByVal sPassword As String) As String
        [Get]("Login.aspx")
        Return Post("cmdLogin=Sign+in", "txtUserName=" & sUser, "txtPassword=" & Uri.EscapeDataString(sPassword))
    End Function

    ' Posts the current page back with the fields a browser would post, each "name=value" given (URL-encoded) replacing or adding one.
    Public Function Post(ParamArray aFields As String()) As String
        Dim sBody As String = String.Join("&", Fields(aFields).Select(Function(f) Web.HttpUtility.UrlEncode(f.Key, _oEncoding) & "=" & Web.HttpUtility.UrlEncode(f.Value, _oEncoding)))
        Return Send(FormAction(), Text.Encoding.ASCII.GetBytes(sBody), "application/x-www-form-urlencoded")
    End Function

    ' Posts the current page back as multipart/form-data, with the file sPath in the input sFileField.
    Public Function PostFile(ByVal sFileField As String, ByVal sPath As String, ParamArray aFields As String()) As String
        Dim sBoundary As String = "----GaldaRioTest" & Guid.NewGuid().ToString("N")
        Dim oBody As New IO.MemoryStream
        Dim Write = Sub(sText As String)
                        Dim aText As Byte() = Text.Encoding.UTF8.GetBytes(sText)
                        oBody.Write(aText, 0, aText.Length)
                    End Sub
        For Each oField As KeyValuePair(Of String, String) In Fields(aFields)
            Write("--" & sBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & oField.Key & """" & vbCrLf & vbCrLf & oField.Value & vbCrLf)
        Next
        Write("--" & sBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & sFileField & """; filename=""" & IO.Path.GetFileName(sPath) & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        Dim aFile As Byte() = IO.File.ReadAllBytes(sPath)
        oBody.Write(aFile, 0, aFile.Length)
        Write(vbCrLf & "--" & sBoundary & "--" & vbCrLf)
        Return Send(FormAction(), oBody.ToArray(), "multipart/form-data; boundary=" & sBoundary)
    End Function

    Private Function Fields(ByVal aFields As String()) As Dictionary(Of String, String)
        Dim oFields As New Dictionary(Of String, String)
        ' As a browser posts them: hidden and text inputs that are not disabled, and selected options.
        For Each oInput As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim sType As String = Regex.Match(oInput.Value, " type=""([^""]*)""").Groups(1).Value
            Dim sName As String = Regex.Match(oInput.Value, " name=""([^""]*)""").Groups(1).Value
            If (sType = "hidden" OrElse sType = "text") AndAlso sName <> "" AndAlso Not oInput.Value.Contains("disabled=") Then
                oFields(sName) = WebUtility.HtmlDecode(Regex.Match(oInput.Value, " value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        For Each oSelect As Match In Regex.Matches(Html, "<select name=""([^""]+)""(?:(?!</select>)[\s\S])*?<option selected=""selected"" value=""([^""]*)""")
            oFields(oSelect.Groups(1).Value) = WebUtility.HtmlDecode(oSelect.Groups(2).Value)
        Next
        For Each sField As String In aFields
            Dim iEquals As Integer = sField.IndexOf("="c)
            oFields(sField.Substring(0, iEquals)) = Uri.UnescapeDataString(sField.Substring(iEquals + 1))
        Next
        Return oFields
    End Function

    Private Function FormAction() As String
        Return New Uri(New Uri(Address), WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)).ToString()
    End Function

    ' Follows PleaseWait's refreshes until it goes on.
    Public Sub WaitForTask()
        For i As Integer = 1 To 30
            If Not Address.Contains("PleaseWait.aspx") Then Exit Sub
            Threading.Thread.Sleep(1000)
            [Get](Address)
        Next
    End Sub

    ' The name of a control on the grid row that shows sText: the Select link's postback target, or an input whose name ends with sEnd.
    Public Function RowControl(ByVal sText As String, Optional ByVal sEnd As String = Nothing) As String
        Dim sRow As String = Html.Split(New String() {"<tr"}, StringSplitOptions.None).First(Function(r) r.Contains(">" & sText & "<"))
        If sEnd Is Nothing Then Return Regex.Match(sRow, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Select<").Groups(1).Value
        Return Regex.Match(sRow, "name=""([^""]+" & Regex.Escape(sEnd) & ")""").Groups(1).Value
    End Function

    ' Posts the Select link of the row that shows sText.
    Public Function SelectRow(ByVal sText As String) As String
        Return Post("__EVENTTARGET=" & RowControl(sText))
    End Function

    Private Function Send(ByVal sUrl As String, ByVal aBody As Byte(), ByVal sContentType As String) As String
        Dim oRequest As HttpWebRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
        oRequest.CookieContainer = _oCookies
        oRequest.Proxy = Nothing
        If aBody IsNot Nothing Then
            oRequest.Method = "POST"
            oRequest.ContentType = sContentType
            oRequest.GetRequestStream().Write(aBody, 0, aBody.Length)
        End If
        Dim oResponse As HttpWebResponse
        Try
            oResponse = CType(oRequest.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            oResponse = CType(ex.Response, HttpWebResponse)
        End Try
        Using oReader As New IO.StreamReader(oResponse.GetResponseStream())
            Html = oReader.ReadToEnd()
        End Using
        Address = oResponse.ResponseUri.ToString()
        _oEncoding = Text.Encoding.GetEncoding(oResponse.CharacterSet)
        Return Html
    End Function
End Class
