''' <summary>
''' Checks sign-in, sign-out, menu contents and access rules by driving Browser through the login
''' pages and reading the final address and HTML. Refused or missing sessions are expected to end,
''' after redirects, on ReloadLoginForms.aspx with a Message value.
''' </summary>
<Collection("Site")>
Public Class SignInTests

    <Fact>
    Public Sub RightPasswordLandsOnTheMenu()
        Dim oBrowser As New Browser
        ' The page reached after a right sign-in refers to AfterLoginLeft.aspx, which the test
        ' then loads to read the menu.
        Assert.Contains("AfterLoginLeft.aspx", oBrowser.SignIn("ADMINUSER", "Gald@Rio1"))
        Dim sMenu As String = oBrowser.Get("AfterLoginLeft.aspx")
        Assert.Contains("Administrator", sMenu)
        Assert.Contains(">Setup<", sMenu)
        Assert.Contains(">Reports<", sMenu)
        Assert.Contains("Welcome to GaldaRio", oBrowser.Get("Welcome.aspx"))
    End Sub

    <Fact>
    Public Sub WrongPasswordAndInactiveUserAreRefused()
        Site.AddUser("sleeper", "Sleep1", False)
        Dim oBrowser As New Browser
        Assert.Contains("Invalid user name or password", oBrowser.SignIn("ADMINUSER", "wrong"))
        ' An inactive user gets the same message as a wrong password, and neither attempt leaves a
        ' session, so the menu is refused.
        Assert.Contains("Invalid user name or password", oBrowser.SignIn("sleeper", "Sleep1"))
        Assert.Contains("NotLoggedIn", oBrowser.Get("AfterLoginLeft.aspx"))
    End Sub

    <Fact>
    Public Sub PageAskedForWithoutSigningInGoesToReload()
        Dim oBrowser As New Browser
        oBrowser.Get("AfterLoginLeft.aspx")
        Assert.EndsWith("ReloadLoginForms.aspx?Message=NotLoggedIn", oBrowser.Address)
        ' Browser runs no script, so it stops on the reload page; the login page it points to is
        ' fetched by hand below.
        Assert.Contains("Login.aspx?Message=NotLoggedIn", oBrowser.Html)
        Assert.Contains("not signed in", oBrowser.Get("Login.aspx?Message=NotLoggedIn"))
    End Sub

    <Fact>
    Public Sub SetupFolderShowsAdminItemsOnlyToAdminUser()
        Site.AddUser("plainuser", "Plain1", True)
        Dim oAdmin As New Browser
        ' Lower case here, while other tests use ADMINUSER: the user name match is expected to
        ' ignore case.
        oAdmin.SignIn("adminuser", "Gald@Rio1")
        oAdmin.Get("AfterLoginLeft.aspx")
        ' These two fields reproduce the tree view's postback for the Setup node; Fields unescapes
        ' %40 before posting.
        Assert.Contains(">Accounts<", oAdmin.Post("__EVENTTARGET=trvRoot1", "__EVENTARGUMENT=Setup%40cae"))
        Assert.Contains(">Users<", oAdmin.Html)
        Dim oPlain As New Browser
        oPlain.SignIn("plainuser", "Plain1")
        oPlain.Get("AfterLoginLeft.aspx")
        Assert.Contains(">Change Password<", oPlain.Post("__EVENTTARGET=trvRoot1", "__EVENTARGUMENT=Setup%40cae"))
        Assert.DoesNotContain(">Accounts<", oPlain.Html)
        Assert.DoesNotContain(">Users<", oPlain.Html)
        ' Each admin page, asked for directly by the plain user, must redirect to Welcome.aspx.
        For Each sPage As String In {"AccountBrowse.aspx", "AccountDetail.aspx?AccountID=1&ViewMode=CHANGE", "TwoWayAccountBrowse.aspx", "TwoWayAccountDetail.aspx?TwoWayAccountID=1&ViewMode=CHANGE",
                                     "SecurityUserBrowse.aspx", "SecurityUserDetail.aspx?SecurityUserID=1&ViewMode=CHANGE", "SecurityUserAccountBrowse.aspx", "SecurityUserAccountDetail.aspx?ViewMode=ADD",
                                     "SecurityUserTwoWayAccountBrowse.aspx", "SecurityUserTwoWayAccountDetail.aspx?ViewMode=ADD", "ThirdPartySMS.aspx"}
            oPlain.Get(sPage)
            Assert.EndsWith("Welcome.aspx", oPlain.Address)
        Next
    End Sub

    <Fact>
    Public Sub LogoutEndsTheSession()
        Dim oBrowser As New Browser
        oBrowser.SignIn("ADMINUSER", "Gald@Rio1")
        Assert.Contains("Login.aspx?Message=Logout", oBrowser.Get("ReloadLoginForms.aspx?Message=Logout"))
        oBrowser.Get("AfterLoginLeft.aspx")
        Assert.EndsWith("Message=NotLoggedIn", oBrowser.Address)
    End Sub

    <Fact>
    Public Sub FailingPageWritesTheErrorLog()
        Dim sLog As String = IO.Path.Combine(Site.SiteFolder, "_logs/error.log")
        ' Removing the log first means what is read comes from this test alone.
        IO.File.Delete(sLog)
        Dim oBrowser As New Browser
        oBrowser.SignIn("ADMINUSER", "Gald@Rio1")
        oBrowser.Get("PrepareTasks.aspx")
        Dim sText As String = IO.File.ReadAllText(sLog)
        Assert.Contains("page=/PrepareTasks.aspx user=ADMINUSER", sText)
        Assert.Contains("NullReferenceException", sText)

        ' A page that is not there fails before the session is read.
        oBrowser.Get("Missing.aspx")
        ' The user field is written empty, so the entry ends right after user=.
        Assert.Contains("page=/Missing.aspx user=" & vbCrLf, IO.File.ReadAllText(sLog))
    End Sub

End Class
