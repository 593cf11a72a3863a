''' <summary>
''' Checks signing in and out through the master page. The title must show the chosen company in
''' upper case, a wrong password must leave the plain title, and a user without a default company
''' must be sent to choose one. The visit count and the stored default are read back from the
''' database through Site.Scalar.
''' </summary>
<Collection("Site")>
Public Class SignInTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub HelpComesThroughTheMaster()
        Dim browser As New Browser()
        browser.Open("Help.aspx")
        Assert.Equal("MyInventory", browser.Title())
        Assert.Contains("<h2>Help</h2>", browser.Page)
    End Sub

    <Fact>
    Public Sub SignInShowsTheCompanyAndCountsTheVisit()
        ' The visit count on the member row the test takes as bob's is read before and after
        ' signing in, and must rise by exactly one.
        Dim before As Long = CLng(Site.Scalar("SELECT LogginCount FROM aspnet_Membership WHERE UserId LIKE '0B0B%'"))
        Dim browser As Browser = Browser.SignedIn("bob")
        Assert.Equal("MyInventory :: BOLT SUPPLY", browser.Title())
        Assert.Equal(before + 1, CLng(Site.Scalar("SELECT LogginCount FROM aspnet_Membership WHERE UserId LIKE '0B0B%'")))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim browser As Browser = Browser.SignedIn("alice", "wrong")
        Assert.Contains("Your login attempt was not successful", browser.Page)
        Assert.Equal("MyInventory", browser.Title())
    End Sub

    <Fact>
    Public Sub SignOutClearsTheSession()
        Dim browser As Browser = Browser.SignedIn("alice")
        browser.PostBack(browser.Link("Sign out"))
        Assert.Equal("MyInventory", browser.Title())
        Assert.Contains(">Sign in</a>", browser.Page)
    End Sub

    <Fact>
    Public Sub UserWithoutDefaultCompanyChoosesOne()
        ' carol has no default company, so she lands on Companies.aspx, where only active
        ' companies are offered. Choosing company 3 must set the title and store 3 as her default.
        Dim browser As Browser = Browser.SignedIn("carol")
        Assert.EndsWith("/Companies/Companies.aspx", browser.Url.AbsolutePath)
        Assert.DoesNotContain("Closed Carol Co", browser.Page)
        browser.Click("btnChoose", New Dictionary(Of String, String) From {{browser.Name("lstCompanies"), "3"}})
        Assert.Equal("MyInventory :: CEDAR CRAFTS", browser.Title())
        Assert.Equal(3L, CLng(Site.Scalar("SELECT DefaultCompanyID FROM aspnet_Membership WHERE UserId LIKE '0CA2%'")))
    End Sub
End Class
