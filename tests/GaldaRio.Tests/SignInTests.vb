<Collection("Site")>
Public Class SignInTests

    <Fact>
    Public Sub RightPasswordLandsOnTheMenu()
        Dim oBrowser As New Browser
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
        Assert.Contains("Invalid user name or password", oBrowser.SignIn("sleeper", "Sleep1"))
        Assert.Contains("NotLoggedIn", oBrowser.Get("AfterLoginLeft.aspx"))
    End Sub

    <Fact>
    Public Sub PageAskedForWithoutSigningInGoesToReload()
        Dim oBrowser As New Browser
        oBrowser.Get("AfterLoginLeft.aspx")
        Assert.EndsWith("ReloadLoginForms.aspx?Message=NotLoggedIn", oBrowser.Address)
        Assert.Contains("Login.aspx?Message=NotLoggedIn", oBrowser.Html)
        Assert.Contains("not signed in", oBrowser.Get("Login.aspx?Message=NotLoggedIn"))
    End Sub

    <Fact>
    Public Sub SetupFolderShowsAdminItemsOnlyToAdminUser()
        Site.AddUser("plainuser", "Plain1", True)
        Dim oAdmin As New Browser
        oAdmin.SignIn("adminuser", "Gald@Rio1")
        oAdmin.Get("AfterLoginLeft.aspx")
        Assert.Contains(">Accounts<", oAdmin.Post("__EVENTTARGET=trvRoot1", "__EVENTARGUMENT=Setup%40cae"))
        Assert.Contains(">Users<", oAdmin.Html)
        Dim oPlain As New Browser
        oPlain.SignIn("plainuser", "Plain1")
        oPlain.Get("AfterLoginLeft.aspx")
        Assert.Contains(">Change Password<", oPlain.Post("__EVENTTARGET=trvRoot1", "__EVENTARGUMENT=Setup%40cae"))
        Assert.DoesNotContain(">Accounts<", oPlain.Html)
        Assert.DoesNotContain(">Users<", oPlain.Html)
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
        IO.File.Delete(sLog)
        Dim oBrowser As New Browser
        oBrowser.SignIn("ADMINUSER", "Gald@Rio1")
        oBrowser.Get("PrepareTasks.aspx")
        Dim sText As String = IO.File.ReadAllText(sLog)
        Assert.Contains("page=/PrepareTasks.aspx user=ADMINUSER", sText)
        Assert.Contains("NullReferenceException", sText)
    End Sub

End Class
