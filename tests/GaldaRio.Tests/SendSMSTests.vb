<Collection("Site")>
Public Class SendSMSTests

    ' A user with one account of the provider, signed in.
    Private Shared Function UserWithAccount(ByVal sUser As String, ByVal sAccount As String) As Browser
        Dim sID As String = Site.AddUser(sUser, "Pass1", True)
        ' The account is added and linked to the user; as the ProviderHolds checks show, the
        ' provider knows it as AccountName@pelrotia.
        Site.Sql("INSERT INTO Account (AccountName) VALUES ('" & sAccount & "'); INSERT INTO SecurityUserAccount (SecurityUserID, AccountName) VALUES (" & sID & ", '" & sAccount & "');")
        Return Browser.SignedIn(sUser, "Pass1")
    End Function

    Private Shared Function ProviderHolds(ByVal sLine As String) As Boolean
        ' This is a plain substring test on the whole file, so callers pass the tab-joined fields
        ' from the account onward to pin down one message.
        Return IO.File.Exists(Site.MessageFile) AndAlso IO.File.ReadAllText(Site.MessageFile).Contains(sLine)
    End Function

    ' Chooses the account on Bulk SMS and uploads the file with the sheet range.
    Private Shared Sub Upload(ByVal oBrowser As Browser, ByVal sAccount As String, ByVal sFile As String, ByVal sSheetRange As String, Optional ByVal sSheetName As String = "Sheet1")
        oBrowser.Get("SendBulkSMS.aspx")
        oBrowser.Post("__EVENTTARGET=lbAvailableAccountList", "lbAvailableAccountList=" & sAccount)
        ' The file goes up in a multipart post along with originator Bulk, the sheet name and the
        ' range.
        oBrowser.PostFile("txtFileName", IO.Path.Combine(Site.Root, sFile), "txtOriginator=Bulk", "txtSheetName=" & sSheetName, "txtSheetRange=" & sSheetRange, "cmdUploadFile=Upload")
    End Sub

    <Fact>
    Public Sub SingleSMSSentWithCreditsShown()
        Dim oBrowser As Browser = UserWithAccount("single", "SingleAcc")
        Assert.Contains(">SingleAcc<", oBrowser.Get("SendSingleSMS.aspx"))
        ' The gateway reports the Credits setting less the account's kept messages, which gives
        ' 100 for a fresh account.
        Assert.Contains("value=""OK: 100""", oBrowser.Post("__EVENTTARGET=lbAvailableAccountList", "lbAvailableAccountList=SingleAcc"))
        oBrowser.Post("txtCellNumber=0821234567", "txtOriginator=Shop", "txtMessage=Hello there", "cmdSendSMS=Send")
        Assert.Contains("value=""OK""", oBrowser.Html)
        Assert.Contains("value=""OK: 99""", oBrowser.Html)
        ' 0821234567 reaches the provider as 27821234567, with the leading 0 replaced by 27.
        Assert.True(ProviderHolds("SingleAcc@pelrotia" & vbTab & "Shop" & vbTab & "27821234567" & vbTab & "Hello there"))

        ' A number already in international form, and a message with characters a URL gives meaning to.
        oBrowser.Post("txtCellNumber=27821234568", "txtOriginator=Shop", "txtMessage=" & Uri.EscapeDataString("Fish & chips #2"), "cmdSendSMS=Send")
        ' The provider must hold the text decoded back to its ampersand, spaces and #.
        Assert.True(ProviderHolds("SingleAcc@pelrotia" & vbTab & "Shop" & vbTab & "27821234568" & vbTab & "Fish & chips #2"))
    End Sub

    <Fact>
    Public Sub SingleSMSWithoutAccountIsStoppedAndWithoutCreditShowsTheProviderError()
        Dim oBrowser As Browser = UserWithAccount("broke", "BrokeAcc")
        oBrowser.Get("SendSingleSMS.aspx")
        ' No account has been chosen yet on this page, so the send is stopped.
        Assert.Contains("Please choose an account", oBrowser.Post("txtCellNumber=0821234567", "txtOriginator=Shop", "txtMessage=Unsent", "cmdSendSMS=Send"))
        Assert.False(ProviderHolds("Unsent"))

        ' One hundred filler lines for BrokeAcc@pelrotia make CreditsLeft 100 - 100 = 0. Send then
        ' answers with its error and keeps nothing.
        IO.File.AppendAllText(Site.MessageFile, String.Concat(Enumerable.Repeat("0" & vbTab & "BrokeAcc@pelrotia" & vbTab & "x" & vbTab & "x" & vbTab & "old" & vbTab & "2020-01-01 00:00:00" & vbLf, 100)))
        oBrowser.Post("__EVENTTARGET=lbAvailableAccountList", "lbAvailableAccountList=BrokeAcc")
        oBrowser.Post("txtCellNumber=0821234567", "txtOriginator=Shop", "txtMessage=No credit", "cmdSendSMS=Send")
        Assert.Contains("no credits left", oBrowser.Html)
        Assert.False(ProviderHolds("No credit"))
    End Sub

    <Fact>
    Public Sub BulkSMSUploadedListedAndSent()
        Dim oBrowser As Browser = UserWithAccount("bulk", "BulkAcc")
        ' A1:B3 limits the read to columns A and B of rows 1 to 3 of Sheet1.
        Upload(oBrowser, "BulkAcc", "tests/GaldaRio.Tests/data/contacts.xls", "A1:B3")
        Assert.Contains("PleaseWait.aspx", oBrowser.Address)
        Assert.Contains("ProgressBarScreen.aspx", oBrowser.Html)
        oBrowser.WaitForTask()
        Assert.Contains("SMSBrowse.aspx?AccountName=BulkAcc", oBrowser.Address)
        Assert.Contains(">0831234567<", oBrowser.Html)
        Assert.Contains(">Hello three<", oBrowser.Html)
        Assert.Contains(">No<", oBrowser.Html)

        oBrowser.Post("cmdSendSMS=Send SMS")
        oBrowser.WaitForTask()
        Assert.Contains("SMSBrowse.aspx?AccountName=BulkAcc", oBrowser.Address)
        Assert.DoesNotContain(">Hello one<", oBrowser.Html)
        ' Every row of the account must now be marked as sent.
        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM SMS WHERE AccountName = 'BulkAcc' AND SMSSentInd = 0;"))
        Assert.True(ProviderHolds("BulkAcc@pelrotia" & vbTab & "Bulk" & vbTab & "27841234567" & vbTab & "Hello three"))
        ' The Cancel answer and the address are joined, so the page name may show up in either
        ' one.
        Assert.Contains("SendBulkSMS.aspx", oBrowser.Post("cmdCancel=Cancel") & oBrowser.Address)
    End Sub

    <Fact>
    Public Sub BulkSMSFromCsvWithARangeThatCutsRows()
        Dim oBrowser As Browser = UserWithAccount("csvbulk", "CsvAcc")
        ' A1:B1 stops the reader after row 1, so only the first contact is listed.
        Upload(oBrowser, "CsvAcc", "tests/GaldaRio.Tests/data/contacts.csv", "A1:B1")
        oBrowser.WaitForTask()
        Assert.Contains(">Csv one<", oBrowser.Html)
        Assert.DoesNotContain(">Csv two<", oBrowser.Html)
    End Sub

    <Fact>
    Public Sub BulkSMSFromTheNamedSheetWithANumberExcelKeptAsNumeric()
        Dim oBrowser As Browser = UserWithAccount("sheetbulk", "SheetAcc")
        ' The reader steps through the workbook's sheets until it reaches the one named Numbers.
        Upload(oBrowser, "SheetAcc", "tests/GaldaRio.Tests/data/sheets.xls", "A1:B1", "Numbers")
        oBrowser.WaitForTask()
        Assert.Contains(">From Numbers<", oBrowser.Html)
        Assert.DoesNotContain("Wrong sheet", oBrowser.Html)
        oBrowser.Post("cmdSendSMS=Send SMS")
        oBrowser.WaitForTask()
        ' Although the cell is numeric, the provider must still get the number in 27 form.
        Assert.True(ProviderHolds("SheetAcc@pelrotia" & vbTab & "Bulk" & vbTab & "27841234568" & vbTab & "From Numbers"))
    End Sub

    <Fact>
    Public Sub BulkSMSRefusesAnotherFileType()
        Dim oBrowser As Browser = UserWithAccount("txtbulk", "TxtAcc")
        ' A Markdown file is refused, and the browser stays on the upload page.
        Upload(oBrowser, "TxtAcc", "README.md", "A1:B3")
        Assert.Contains("Invalid FILE TYPE!", oBrowser.Html)
        Assert.EndsWith("SendBulkSMS.aspx", oBrowser.Address)
    End Sub

End Class
