''' <summary>
''' Checks the third-party SMS page against the stub gateway, whose message file Site clears at
''' start, and the feedback page against a local mail server, read through its log file.
''' </summary>
<Collection("Site")>
Public Class ThirdPartyAndFeedbackTests

    <Fact>
    Public Sub ThirdPartySMSSentQueriedAndCounted()
        Dim oBrowser As Browser = Browser.SignedIn()
        oBrowser.Get("ThirdPartySMS.aspx")
        oBrowser.Post("txtApiID=3456", "txtUserName=third", "cmdCredits=Credits")
        Assert.Matches("<span id=""lblResult"">100</span>", oBrowser.Html)

        ' The accented message is unescaped by Fields and re-encoded in the charset the page
        ' declared, then must appear unchanged in the gateway's file.
        oBrowser.Post("txtCellNumber=0821234567", "txtOriginator=Third", "txtMessage=" & Uri.EscapeDataString("Café très bien"), "cmdSend=Send")
        Dim sID As String = Regex.Match(oBrowser.Html, "value=""(\d+)"" name=""txtMessageID""").Groups(1).Value
        Assert.NotEqual("", sID)
        ' The stored number drops the leading 0 and gains 27: 0821234567 becomes 27821234567.
        Assert.Contains(sID & vbTab & "third@3456" & vbTab & "Third" & vbTab & "27821234567" & vbTab & "Café très bien", IO.File.ReadAllText(Site.MessageFile))

        Assert.Contains(">" & sID & " Status: 004<", oBrowser.Post("cmdQuery=Query"))
        ' One send takes the credits from 100 to 99.
        Assert.Contains("<span id=""lblResult"">99</span>", oBrowser.Post("cmdCredits=Credits"))

        Assert.Contains("Cell number is required", oBrowser.Post("txtCellNumber=", "txtMessage=Nowhere", "cmdSend=Send"))
        Assert.DoesNotContain("Nowhere", IO.File.ReadAllText(Site.MessageFile))
    End Sub

    <Fact>
    Public Sub FeedbackMailedWithTheUsersNameAndFailsWithMailDown()
        Dim sMailLog As String = IO.Path.Combine(Site.Root, ".run/mail.log")
        Dim oBrowser As Browser = Browser.SignedIn()
        oBrowser.Get("Feedback.aspx?EmailResult=0")
        oBrowser.Post("txtMessage=Lovely site", "cmdSend=Send")
        Assert.EndsWith("EmailResult=1", oBrowser.Address)
        Assert.Contains("your feedback was sent", oBrowser.Html)
        Threading.Thread.Sleep(500)
        Dim sMail As String = IO.File.ReadAllText(sMailLog)
        Assert.Contains("From: ADMINUSER", sMail)
        Assert.Contains("Lovely site", sMail)

        ' Stopping the mail server leaves it down for the rest of the run, so the next send must
        ' fail with EmailResult=2.
        Process.Start("pkill", "-f ""smtpd -n -c DebuggingServer""").WaitForExit()
        Threading.Thread.Sleep(500)
        oBrowser.Post("txtMessage=Nobody hears", "cmdSend=Send")
        Assert.EndsWith("EmailResult=2", oBrowser.Address)
        Assert.Contains("could not be sent", oBrowser.Html)
    End Sub

End Class
