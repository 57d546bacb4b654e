''' <summary>
''' Drives the two report pages end to end through a signed-in Browser. Each test makes a user and
''' data with Site.Sql, posts the criteria form, waits on the background task and checks the listed
''' rows. The SMS list test writes into the provider's message file directly. The reply test first
''' feeds replies in through the TwoWayResponse SOAP service. Both tests check that only today's
''' rows appear and that bad or missing dates are refused.
''' </summary>
<Collection("Site")>
Public Class ReportTests

    ''' <summary>
    ''' Both date boxes get this one value, so each report covers today alone, and rows dated in
    ''' 2020 must fall outside it.
    ''' </summary>
    Private Shared ReadOnly Today As String = Date.Today.ToString("dd/MM/yyyy")

    Private Shared Function UserWith(ByVal sUser As String, ByVal sSQL As String) As Browser
        Dim sID As String = Site.AddUser(sUser, "Pass1", True)
        Site.Sql(sSQL.Replace("@ID", sID))
        Return Browser.SignedIn(sUser, "Pass1")
    End Function

    ' Chooses the account and dates on a criteria page and follows PleaseWait to the report.
    Private Shared Function Report(ByVal oBrowser As Browser, ByVal sPage As String, ByVal sAccount As String, ByVal sButton As String) As String
        oBrowser.Get(sPage)
        ' The account is chosen in a postback of its own, with the list named as __EVENTTARGET,
        ' before the dates and the button go in a second post.
        oBrowser.Post("__EVENTTARGET=lbAvailableAccountList", "lbAvailableAccountList=" & sAccount)
        oBrowser.Post("txtFromDate=" & Uri.EscapeDataString(Today), "txtToDate=" & Uri.EscapeDataString(Today), sButton & "=Get list")
        oBrowser.WaitForTask()
        Return oBrowser.Html
    End Function

    ' A reply with no message element when sMessage is Nothing.
    Private Shared Function Reply(ByVal sKey As String, ByVal sMessage As String) As String
        Using oClient As New WebClient
            oClient.Headers("Content-Type") = "text/xml; charset=utf-8"
            oClient.Headers("SOAPAction") = """http://tempuri.org/GaldaRio/TwoWayResponse/ReceiveAccount1Response"""
            ' The envelope is built by concatenation, so sKey and sMessage go in unescaped; the
            ' values these tests pass hold no XML-special characters.
            Dim sAnswer As String = oClient.UploadString(Site.Url & "TwoWayResponse.asmx", "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><ReceiveAccount1Response xmlns=""http://tempuri.org/GaldaRio/TwoWayResponse""><sValidationKey>" & sKey & "</sValidationKey><sCellNumber>27829990000</sCellNumber>" & If(sMessage Is Nothing, "", "<sMessage>" & sMessage & "</sMessage>") & "</ReceiveAccount1Response></soap:Body></soap:Envelope>")
            Return Regex.Match(sAnswer, "<ReceiveAccount1ResponseResult>(.*)</ReceiveAccount1ResponseResult>").Groups(1).Value
        End Using
    End Function

    <Fact>
    Public Sub SMSListShowsWhatTheProviderSentInTheRange()
        Dim oBrowser As Browser = UserWith("reporter", "INSERT INTO SecurityUserAccount (SecurityUserID, AccountName) VALUES (@ID, 'RepAcc');")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Site.MessageFile))
        ' Each line follows the gateway's message layout: tab-separated id, account, originator,
        ' mobile, text and time. The report service compares the part of the account before @ with
        ' RepAcc and keeps only times within the chosen dates, so only row 900 qualifies.
        IO.File.AppendAllText(Site.MessageFile, "900" & vbTab & "RepAcc@pelrotia" & vbTab & "Rep" & vbTab & "27820000001" & vbTab & "Sent today" & vbTab & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbLf &
                                                "901" & vbTab & "RepAcc@pelrotia" & vbTab & "Rep" & vbTab & "27820000002" & vbTab & "Sent long ago" & vbTab & "2020-01-01 10:00:00" & vbLf)
        Dim sReport As String = Report(oBrowser, "GetSMSListDetail.aspx", "RepAcc", "cmdGetSMSList")
        Assert.EndsWith("SMSListBrowse.aspx", oBrowser.Address)
        Assert.Contains(">Sent today<", sReport)
        Assert.DoesNotContain("Sent long ago", sReport)

        oBrowser.Get("GetSMSListDetail.aspx")
        ' Empty dates post straight back to the criteria page, and Post returns that page's HTML,
        ' which must hold both required-field messages.
        Assert.Contains("From date is required", oBrowser.Post("txtFromDate=", "txtToDate=", "cmdGetSMSList=Get list"))
        Assert.Contains("To date is required", oBrowser.Html)
    End Sub

    <Fact>
    Public Sub PhoneRepliesReceivedAndListedInTheRange()
        Dim oBrowser As Browser = UserWith("replier", "INSERT INTO SecurityUserTwoWayAccount (SecurityUserID, TwoWayAccountName) VALUES (@ID, 'Pelrotia1');" &
                                          "INSERT INTO TwoWaySMS (TwoWayAccountName, CellPhone, Message, DateReceived, SMSSentInd) VALUES ('Pelrotia1', '27820000003', 'Replied long ago', '2020-01-01 10:00:00', 0);")
        Dim oKeys As New EncryptDecrypt.cEncryptDecrypt
        ' The validation key is hex text encrypted under a pass phrase. A key made under another
        ' phrase is expected to get Invalid User! and to store nothing.
        Dim sKey As String = oKeys.EncryptStringToHex("YOUR_ACCOUNT_PASSWORD", "YOUR_HASH_KEY")
        Assert.Equal("OK", Reply(sKey, "Yes please"))
        Assert.Equal("Invalid User!", Reply(oKeys.EncryptStringToHex("YOUR_ACCOUNT_PASSWORD", "ANOTHER_KEY"), "Intruder"))
        ' An empty answer from Site.Sql means no row holds the refused message.
        Assert.Equal("", Site.Sql("SELECT SeqNum FROM TwoWaySMS WHERE Message = 'Intruder';"))
        Assert.Contains("Object reference not set", Reply(sKey, Nothing))

        oBrowser.Get("GetSMSReplyListDetail.aspx")
        ' 31/31/2026 has no month 31, so the page must reject it before any report is built.
        Assert.Contains("From date is not a date", oBrowser.Post("txtFromDate=31/31/2026", "txtToDate=" & Uri.EscapeDataString(Today), "cmdGetSMSReplyList=Get list"))

        Dim sReport As String = Report(oBrowser, "GetSMSReplyListDetail.aspx", "Pelrotia1", "cmdGetSMSReplyList")
        Assert.EndsWith("SMSReplyListBrowse.aspx", oBrowser.Address)
        Assert.Matches(">Yes please</td><td>[^<]+</td><td>YES<", sReport)
        Assert.DoesNotContain("Replied long ago", sReport)
    End Sub

End Class
