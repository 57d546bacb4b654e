''' <summary>
''' Links users to accounts and two-way accounts through the link pages, then checks the links in
''' the database, in the filtered grid and on the pages the linked user sees. Users are created
''' through Site.AddUser and moved to fixed ids, and the user box takes the "ID - long name" text
''' that the local AddUser returns.
''' </summary>
<Collection("Site")>
Public Class UserAccountTests

    ' A user with a two-digit id, so StripHyphen's reading of "ID - Name" is seen whole.
    Private Shared Function AddUser(ByVal sName As String, ByVal nID As Integer) As String
        ' Site.AddUser returns the new row's id from last_insert_rowid, which is then moved to
        ' nID; the text returned, for example "42 - uauser Long", matches the long name
        ' Site.AddUser stores.
        Site.Sql("UPDATE SecurityUser SET SecurityUserID = " & nID & " WHERE SecurityUserID = " & Site.AddUser(sName, "Pass1", True) & ";")
        Return nID & " - " & sName & " Long"
    End Function

    <Fact>
    Public Sub UserAccountsLinkedThroughTheLookupListedAndDeleted()
        Site.Sql("INSERT INTO Account (AccountName) VALUES ('UaOne'); INSERT INTO Account (AccountName) VALUES ('UaTwo');")
        Dim sUser As String = AddUser("uauser", 42)
        Dim oBrowser As Browser = Browser.SignedIn()
        oBrowser.Get("SecurityUserAccountBrowse.aspx")
        oBrowser.Post("cmdAdd=Add")
        ' Fields unescapes %3E to >, the caption of the button that moves the chosen account to
        ' the selected list.
        oBrowser.Post("lbAccountList=UaOne", "cmdSelectAccount=%3E")
        oBrowser.Post("lbAccountList=UaTwo", "cmdSelectAccount=%3E")
        ' Deselecting puts UaTwo back among the available options, so only UaOne is saved.
        Assert.Contains("UaTwo</option>", oBrowser.Post("lbSelectedAccountList=UaTwo", "cmdDeselectAccount=%3C"))
        oBrowser.Post("txtSecurityUserID=" & Uri.EscapeDataString(sUser), "cmdOk=OK")
        Assert.EndsWith("SecurityUserAccountBrowse.aspx", oBrowser.Address)
        ' sqlite3 separates columns with |, so one saved link reads 42|UaOne.
        Assert.Equal("42|UaOne", Site.Sql("SELECT SecurityUserID, AccountName FROM SecurityUserAccount WHERE AccountName LIKE 'Ua%';"))

        ' What the lookup window does: the box filled in and chkBindGrid ticked, then the form submitted.
        oBrowser.Post("txtSearchSecurityUserID=" & Uri.EscapeDataString(sUser), "chkBindGrid=on")
        Assert.Contains(">UaOne<", oBrowser.Html)
        Assert.DoesNotContain(">UaTwo<", oBrowser.Html)

        Dim oUser As New Browser
        oUser.SignIn("uauser", "Pass1")
        ' Signed in as the linked user, the single-SMS page must offer UaOne.
        Assert.Contains(">UaOne<", oUser.Get("SendSingleSMS.aspx"))

        Dim sDelete As String = oBrowser.RowControl("UaOne", "cmdDelete")
        oBrowser.Post(sDelete & ".x=1", sDelete & ".y=1")
        ' Deleting the grid row removes user 42's only link.
        Assert.Equal("", Site.Sql("SELECT AccountName FROM SecurityUserAccount WHERE SecurityUserID = 42;"))
    End Sub

    <Fact>
    Public Sub UserAccountWithoutUserIsStoppedByTheValidator()
        Site.Sql("INSERT INTO Account (AccountName) VALUES ('UaLone');")
        Dim oBrowser As Browser = Browser.SignedIn()
        oBrowser.Get("SecurityUserAccountBrowse.aspx")
        oBrowser.Post("cmdAdd=Add")
        oBrowser.Post("lbAccountList=UaLone", "cmdSelectAccount=%3E")
        Assert.Contains("User is required", oBrowser.Post("txtSecurityUserID=", "cmdOk=OK"))
        Assert.Equal("", Site.Sql("SELECT * FROM SecurityUserAccount WHERE AccountName = 'UaLone';"))
    End Sub

    <Fact>
    Public Sub TwoWayUserAccountsShownInTheUsersTwoWayAccountSetup()
        Site.Sql("INSERT INTO TwoWayAccount (TwoWayAccountName, InboundURL, VodacomNumber, MTNNumber, CellCNumber, OutboundURL, OutboundEmail) VALUES ('TwSetup', 'in', '0821', '0832', '0843', 'http://out.example', 'o@out.example');")
        Dim sUser As String = AddUser("twuser", 43)
        Dim oBrowser As Browser = Browser.SignedIn()
        oBrowser.Get("SecurityUserTwoWayAccountBrowse.aspx")
        oBrowser.Post("cmdAdd=Add")
        oBrowser.Post("lbAccountList=TwSetup", "cmdSelectAccount=%3E")
        oBrowser.Post("txtSecurityUserID=" & Uri.EscapeDataString(sUser), "cmdOk=OK")
        oBrowser.Post("txtSearchSecurityUserID=" & Uri.EscapeDataString(sUser), "chkBindGrid=on")
        Assert.Contains(">TwSetup<", oBrowser.Html)

        Dim oUser As New Browser
        oUser.SignIn("twuser", "Pass1")
        ' The signed-in user's own id and long name are expected on the page.
        Assert.Contains("43 - twuser Long", oUser.Get("TwoWayAccountDetails.aspx"))
        ' Posting the list as __EVENTTARGET with TwSetup chosen stands in for the list's automatic
        ' postback, which fills the account's fields.
        oUser.Post("__EVENTTARGET=lbAvailableAccountList", "lbAvailableAccountList=TwSetup")
        For Each sValue As String In {"0821", "0832", "0843", "http://out.example", "o@out.example"}
            Assert.Contains("value=""" & sValue & """", oUser.Html)
        Next
    End Sub

End Class
