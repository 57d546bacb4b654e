' Starts the site with start.sh on a fresh database, once for all tests, and stops it at the end.
Public Class Site
    Implements IDisposable

    Public Shared ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
    Public Shared ReadOnly SiteFolder As String = IO.Path.Combine(Root, "002_GaldaRio/src")
    Public Const Url As String = "http://127.0.0.1:8080/"
    Private ReadOnly _oProcess As Process

    Public Sub New()
        IO.File.Delete(IO.Path.Combine(SiteFolder, "_database/GaldaRio.db"))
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

    Public Function [Get](ByVal sPage As String) As String
        Return Send(New Uri(New Uri(Site.Url), sPage).ToString(), Nothing)
    End Function

    Public Function SignIn(ByVal sUser As String, ByVal sPassword As String) As String
        [Get]("Login.aspx")
        Return Post("cmdLogin=Sign+in", "txtUserName=" & sUser, "txtPassword=" & Uri.EscapeDataString(sPassword))
    End Function

    ' Posts the current page back with its hidden fields, each "name=value" given replacing or adding one.
    Public Function Post(ParamArray aFields As String()) As String
        Dim oFields As New Dictionary(Of String, String)
        For Each oMatch As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)""[^>]*? value=""([^""]*)""")
            oFields(oMatch.Groups(1).Value) = Uri.EscapeDataString(WebUtility.HtmlDecode(oMatch.Groups(2).Value))
        Next
        For Each sField As String In aFields
            Dim iEquals As Integer = sField.IndexOf("="c)
            oFields(Uri.EscapeDataString(sField.Substring(0, iEquals))) = sField.Substring(iEquals + 1)
        Next
        Dim sAction As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Send(New Uri(New Uri(Address), sAction).ToString(), String.Join("&", oFields.Select(Function(f) f.Key & "=" & f.Value)))
    End Function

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

    Private Function Send(ByVal sUrl As String, ByVal sBody As String) As String
        Dim oRequest As HttpWebRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
        oRequest.CookieContainer = _oCookies
        oRequest.Proxy = Nothing
        If sBody IsNot Nothing Then
            oRequest.Method = "POST"
            oRequest.ContentType = "application/x-www-form-urlencoded"
            Dim aBody As Byte() = Text.Encoding.UTF8.GetBytes(sBody)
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
        Return Html
    End Function
End Class
