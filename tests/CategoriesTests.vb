''' <summary>
''' Drives the Categories page over HTTP through Browser against the one site and database that
''' SiteFixture starts for the whole "Site" collection, so changes one test makes stay in the
''' database for the others. Each test signs in afresh, opens the page, posts forms back as a
''' browser would and checks the returned HTML. Some tests also read the SQLite file through
''' Site.Scalar to confirm what was stored. The names they expect assume the seeded data: alice's
''' company holds Hand Tools, Power Tools and Hammers, and bob's holds Fasteners.
''' </summary>
<Collection("Site")>
Public Class CategoriesTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Each call builds a new Browser with its own cookie container, so alice and bob hold separate
    ''' sessions within one test.
    ''' </summary>
    Private Function Categories(ByVal user As String) As Browser
        Dim browser As Browser = Browser.SignedIn(user)
        browser.Open("Categories.aspx")
        Return browser
    End Function

    <Fact>
    Public Sub AnonymousVisitGoesBackToDefault()
        Dim browser As New Browser()
        browser.Open("Categories.aspx")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub GridListsOnlyTheCompanysCategories()
        Dim alice As Browser = Categories("alice")
        Dim bob As Browser = Categories("bob")
        Assert.Contains("Hand Tools", alice.Column(1))
        Assert.DoesNotContain("Fasteners", alice.Column(1))
        Assert.Contains("Fasteners", bob.Column(1))
        Assert.DoesNotContain("Hand Tools", bob.Column(1))
    End Sub

    <Fact>
    Public Sub SortByAColumn()
        Dim browser As Browser = Categories("alice")
        browser.PostBack(browser.Link("Parent"))
        ' Column 4 must hold only integers after the sort, because Integer.Parse throws on any
        ' other text. The sequence must also equal its ascending order: 0, 0, 1 passes, while 1, 0
        ' fails.
        Dim parents As List(Of Integer) = browser.Column(4).Select(AddressOf Integer.Parse).ToList()
        Assert.Equal(parents.Order(), parents)
    End Sub

    <Fact>
    Public Sub AddTakesTheParentFromTheListAndRefusesAnEmptyName()
        Dim browser As Browser = Categories("alice")
        browser.Click("btnAddNew")
        ' Only the short description is filled in, so the save must stop at the name check and
        ' show no success message.
        browser.Click("btnSave", New Dictionary(Of String, String) From {{browser.Name("txtShortDesc"), "Heavy"}})
        Assert.Contains("The name is required.", browser.Page)
        Assert.DoesNotContain("successfully saved", browser.Page)
        ' This time the name is given but txtParent is "one", so the save gets as far as the
        ' database and the page must show the database error instead.
        browser.Click("btnSave", New Dictionary(Of String, String) From {
            {browser.Name("txtCategoryName"), "Anvils"}, {browser.Name("txtShortDesc"), "Heavy"}, {browser.Name("txtDescription"), "For the smith"}, {browser.Name("txtParent"), "one"}})
        Assert.Contains("Database error! Category not saved to the database.", browser.Page)

        ' Picking category 1 in lstCategories posts back and fills txtParent with 1. The next save
        ' sends no change to txtParent, so that copied 1 is the value stored.
        browser.PostBack(browser.Name("lstCategories"), New Dictionary(Of String, String) From {{browser.Name("lstCategories"), "1"}})
        Assert.Equal("1", browser.Value("txtParent"))
        browser.Click("btnSave", New Dictionary(Of String, String) From {
            {browser.Name("txtCategoryName"), "Anvils"}, {browser.Name("txtShortDesc"), "Heavy"}, {browser.Name("txtDescription"), "For the smith"}})
        Assert.Contains("Category successfully saved to the database.", browser.Page)
        Assert.Contains("Anvils", browser.Column(1))
        ' The subof of the row stored under CompanyID 1, the company the test takes to be alice's,
        ' must be the 1 picked above.
        Assert.Equal(1L, CLng(Site.Scalar("SELECT subof FROM Categories WHERE CategoryName = 'Anvils' AND CompanyID = 1")))
    End Sub

    <Fact>
    Public Sub EditAndSave()
        Dim browser As Browser = Categories("alice")
        browser.Click(browser.RowButton("Power Tools", "Edit"))
        Assert.Equal("Tools with a motor", browser.Value("txtShortDesc"))
        Assert.Equal("", browser.Value("txtImage"))
        ' A sort posted while editing must keep the edit open, because the save after it still has
        ' to update row 2.
        browser.PostBack(browser.Link("Description"))
        browser.Click("btnSave", New Dictionary(Of String, String) From {{browser.Name("txtShortDesc"), "Corded and cordless"}})
        Assert.Contains("Category successfully saved to the database.", browser.Page)
        Assert.Equal("Corded and cordless", CStr(Site.Scalar("SELECT shortdesc FROM Categories WHERE ID = 2")))
    End Sub

    <Fact>
    Public Sub Delete()
        Dim browser As Browser = Categories("alice")
        browser.Click(browser.RowButton("Hammers", "Delete"))
        Assert.Contains("Category successfully deleted from the database.", browser.Page)
        Assert.DoesNotContain("Hammers", browser.Column(1))
        Assert.Contains("Hand Tools", browser.Column(1))
    End Sub

    <Fact>
    Public Sub UploadAnImage()
        Dim browser As Browser = Categories("alice")
        browser.Click("btnAddNew")
        Dim png As Byte() = File.ReadAllBytes(Path.Combine(Site.Root, "src", "Images", "button4.png"))
        ' A fresh name keeps this upload from clashing with files left by earlier runs. The
        ' upper-case name and .PNG extension check two things: txtImage keeps the name as it was
        ' sent, while the served URL uses it in lower case.
        Dim fileName As String = "Logo-" & Guid.NewGuid().ToString("N") & ".PNG"
        browser.Click("btnUploadButton", fileName:=fileName, fileBytes:=png)
        Assert.Equal(fileName, browser.Value("txtImage"))
        Dim url As String = Regex.Match(browser.Page, "id=""ctl00_MainContent_Image1"" src=""([^""]*)""").Groups(1).Value
        Assert.Equal(SiteFixture.Address & "uploads/alice/categories/" & fileName.ToLower, url)
        Using client As New HttpClient()
            Assert.Equal(png, client.GetByteArrayAsync(url).Result)
        End Using

        ' The same PNG bytes sent under a .txt name must be refused, so the image check goes by
        ' the file name.
        browser.Click("btnUploadButton", fileName:="notes.txt", fileBytes:=png)
        Assert.Contains("The file you specified is not an image.", browser.Page)
        ' Without a fileName, Post adds no file part at all.
        browser.Click("btnUploadButton")
        Assert.Contains("You did not specify a file to upload.", browser.Page)
    End Sub
End Class
