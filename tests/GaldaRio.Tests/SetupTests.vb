''' <summary>
''' Drives the account, two-way account and user setup pages through a signed-in Browser, checking
''' results in the returned HTML and, through Site.Sql, in the database. Each flow follows the
''' pages' order: a browse page, a button post to reach its detail page, a post of fields with OK,
''' then back on the browse page, where rows are reached by SelectRow and RowControl. All tests
''' share the collection's one database, so rows added here remain for later tests.
''' </summary>
<Collection("Site")>
Public Class SetupTests

    ''' <summary>
    ''' Each call starts from a fresh AccountBrowse.aspx, so it works whatever page the browser was
    ''' left on.
    ''' </summary>
    Private Shared Sub AddAccount(ByVal oBrowser As Browser, ByVal sName As String)
        oBrowser.Get("AccountBrowse.aspx")
        oBrowser.Post("cmdAdd=Add")
        oBrowser.Post("txtAccountName=" & sName, "cmdOk=OK")
    End Sub

    <Fact>
    Public Sub AccountsListSearchPageViewChangeAddDelete()
        Dim oBrowser As Browser = Browser.SignedIn()
        For i As Integer = 1 To 11
            AddAccount(oBrowser, "Acc" & i.ToString("00"))
        Next
        Assert.EndsWith("AccountBrowse.aspx", oBrowser.Address)
        oBrowser.Post("grdAccount$ctl01$txtSearchAccountName=Acc", "grdAccount$ctl01$cmdSearch=Search")
        Assert.Contains(">Acc10<", oBrowser.Html)
        Assert.DoesNotContain(">Acc11<", oBrowser.Html)
        ' The page-2 pager link is a __doPostBack call with HTML-encoded quotes; its captured
        ' target, posted as __EVENTTARGET, acts as the click, since Browser runs no script.
        Dim sPage2 As String = Regex.Match(oBrowser.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">2<").Groups(1).Value
        Assert.Contains(">Acc11<", oBrowser.Post("__EVENTTARGET=" & sPage2))
        Assert.DoesNotContain(">Acc01<", oBrowser.Html)

        ' The search matches text inside the name: Acc10 and Acc11 contain Acc1, while Acc09 and
        ' Acc01 do not.
        oBrowser.Post("grdAccount$ctl01$txtSearchAccountName=Acc1", "grdAccount$ctl01$cmdSearch=Search")
        Assert.Contains(">Acc10<", oBrowser.Html)
        Assert.DoesNotContain(">Acc09<", oBrowser.Html)
        Assert.Contains(">Acc01<", oBrowser.Post("grdAccount$ctl01$cmdClearSearch=Clear"))

        oBrowser.SelectRow("Acc02")
        Assert.Contains("disabled=""disabled"" id=""txtAccountName""", oBrowser.Post("cmdView=View"))
        Assert.Contains("value=""Acc02""", oBrowser.Html)
        oBrowser.Get("AccountBrowse.aspx")
        oBrowser.SelectRow("Acc03")
        Assert.Contains(">CHANGE<", oBrowser.Post("cmdChange=Change"))
        Assert.Contains(">Acc03b<", oBrowser.Post("txtAccountName=Acc03b", "cmdOk=OK"))

        ' The delete control is an image input, whose click a browser posts as name.x and name.y
        ' coordinates.
        Dim sDelete As String = oBrowser.RowControl("Acc03b", "cmdDelete")
        ' Browser runs no script, so the confirm prompt is only checked to be wired, never
        ' answered.
        Assert.Contains("onclick=""return GetConfirmDeleteRecord();""", oBrowser.Html)
        Assert.DoesNotContain(">Acc03b<", oBrowser.Post(sDelete & ".x=1", sDelete & ".y=1"))
        ' Site.Sql trims sqlite3's output, so a query finding no row gives the empty string.
        Assert.Equal("", Site.Sql("SELECT AccountID FROM Account WHERE AccountName = 'Acc03b';"))
    End Sub

    <Fact>
    Public Sub AccountWithEmptyNameIsStoppedByTheValidator()
        Dim oBrowser As Browser = Browser.SignedIn()
        Dim sCount As String = Site.Sql("SELECT COUNT(*) FROM Account;")
        oBrowser.Get("AccountBrowse.aspx")
        oBrowser.Post("cmdAdd=Add")
        Assert.Contains("Name is required", oBrowser.Post("txtAccountName=", "cmdOk=OK"))
        Assert.Equal(sCount, Site.Sql("SELECT COUNT(*) FROM Account;"))
    End Sub

    <Fact>
    Public Sub TwoWayAccountsSavedShownAndSearchedByEachBox()
        Dim oBrowser As Browser = Browser.SignedIn()
        oBrowser.Get("TwoWayAccountBrowse.aspx")
        oBrowser.Post("cmdAdd=Add")
        oBrowser.Post("txtTwoWayAccountName=TwoA", "txtInboundURL=in.example", "txtVodacomNumber=0821110000", "txtMTNNumber=0832220000", "txtCellCNumber=0843330000", "txtOutboundURL=out.example", "txtOutboundEmail=a@out.example", "cmdOk=OK")
        Assert.Contains(">TwoA<", oBrowser.Html)
        For Each sSearch As String In {"TwoWayAccountName=Tw", "InboundURL=in.", "VodacomNumber=08211", "MTNNumber=08322", "CellCNumber=08433"}
            ' Each pass sets one search box; Fields sends the other boxes with whatever the page
            ' rendered in them, so earlier filters can still be in force.
            oBrowser.Post("grdTwoWayAccount$ctl01$txtSearch" & sSearch, "grdTwoWayAccount$ctl01$cmdSearch=Search")
            Assert.Contains(">TwoA<", oBrowser.Html)
            Assert.DoesNotContain(">ZZZ<", oBrowser.Html)
        Next
        oBrowser.Post("grdTwoWayAccount$ctl01$txtSearchMTNNumber=999", "grdTwoWayAccount$ctl01$cmdSearch=Search")
        Assert.DoesNotContain(">TwoA<", oBrowser.Html)
        oBrowser.Post("grdTwoWayAccount$ctl01$cmdClearSearch=Clear")
        oBrowser.SelectRow("TwoA")
        oBrowser.Post("cmdView=View")
        For Each sValue As String In {"TwoA", "in.example", "0821110000", "0832220000", "0843330000", "out.example", "a@out.example"}
            Assert.Contains("value=""" & sValue & """", oBrowser.Html)
        Next

        ' A row chosen from a search and changed: back on the whole list, no other row is taken for it.
        Site.Sql("INSERT INTO TwoWayAccount (TwoWayAccountName, InboundURL, VodacomNumber, MTNNumber, CellCNumber, OutboundURL, OutboundEmail) VALUES ('TwoB', '', '', '', '', '', '');")
        oBrowser.Get("TwoWayAccountBrowse.aspx")
        oBrowser.Post("grdTwoWayAccount$ctl01$txtSearchTwoWayAccountName=TwoB", "grdTwoWayAccount$ctl01$cmdSearch=Search")
        oBrowser.SelectRow("TwoB")
        oBrowser.Post("cmdChange=Change")
        oBrowser.Post("cmdCancel=Cancel")
        ' Staying on TwoWayAccountBrowse.aspx shows View found no selected row; opening any detail
        ' page would change the address.
        oBrowser.Post("cmdView=View")
        Assert.EndsWith("TwoWayAccountBrowse.aspx", oBrowser.Address)
    End Sub

    <Fact>
    Public Sub UserAddedSignsInAndNotOnceInactive()
        Dim oBrowser As Browser = Browser.SignedIn()
        oBrowser.Get("SecurityUserBrowse.aspx")
        oBrowser.Post("cmdAdd=Add")
        ' Fields collects only hidden and text inputs, so a checkbox is sent only when named here.
        oBrowser.Post("txtSecurityUserName=newbie", "txtSecurityUserLongName=New Bie", "txtSecurityUserWord=Newbie1", "txtSecurityUserEmailAddress=n@b.example", "txtSecurityUserCellNumber=0820000000", "chkIsActive=on", "cmdOk=OK")
        Assert.Contains(">New Bie<", oBrowser.Html)
        ' A new Browser has its own cookies, so this sign-in leaves the admin session alone.
        Assert.Contains("AfterLoginLeft.aspx", New Browser().SignIn("newbie", "Newbie1"))

        oBrowser.SelectRow("New Bie")
        oBrowser.Post("cmdChange=Change")
        ' chkIsActive is not posted, so it goes back unticked: the user becomes inactive, listed
        ' as NO, and can no longer sign in.
        oBrowser.Post("txtSecurityUserLongName=New Bie", "cmdOk=OK")
        Assert.Contains(">NO<", oBrowser.Html)
        Assert.Contains("Invalid user name or password", New Browser().SignIn("newbie", "Newbie1"))

        oBrowser.SelectRow("New Bie")
        Assert.Contains("value=""newbie""", oBrowser.Post("cmdChangePassword=Change Password"))
        Assert.Contains("txtSecurityUserOldWord", oBrowser.Html)
    End Sub

    <Fact>
    Public Sub ChangeOwnPasswordNeedsTheRightOldOne()
        Site.AddUser("changer", "Old1", True)
        Dim oBrowser As Browser = Browser.SignedIn("changer", "Old1")
        ' SecurityUserID=0 is expected to open the signed-in user's own record, here changer.
        oBrowser.Get("SecurityUserChangePassword.aspx?SecurityUserID=0")
        Assert.Contains("value=""changer""", oBrowser.Html)
        Assert.Contains("old password is incorrect", oBrowser.Post("txtSecurityUserOldWord=Wrong", "txtSecurityUserNewWord=New1", "cmdOk=OK"))
        Assert.Contains("AfterLoginLeft.aspx", New Browser().SignIn("changer", "Old1"))
        ' A new password equal to the old one is refused as well, and the page does not move on to
        ' Welcome.aspx.
        Assert.Contains("must differ from the old one", oBrowser.Post("txtSecurityUserOldWord=Old1", "txtSecurityUserNewWord=Old1", "cmdOk=OK"))
        Assert.EndsWith("SecurityUserChangePassword.aspx?SecurityUserID=0", oBrowser.Address)

        oBrowser.Post("txtSecurityUserOldWord=Old1", "txtSecurityUserNewWord=New1", "cmdOk=OK")
        Assert.EndsWith("Welcome.aspx", oBrowser.Address)
        Assert.Contains("Invalid user name or password", New Browser().SignIn("changer", "Old1"))
        Assert.Contains("AfterLoginLeft.aspx", New Browser().SignIn("changer", "New1"))
    End Sub

End Class
