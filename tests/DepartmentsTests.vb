''' <summary>
''' Drives the Departments page the same way, signed in as alice or bob against the shared site. It
''' checks that each company sees only its own departments, that sorting, adding, editing and
''' deleting work, and that a failing insert shows the database's message. Everything changed here,
''' including the trigger one test creates, stays in the shared database for the later tests of the
''' collection.
''' </summary>
<Collection("Site")>
Public Class DepartmentsTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    Private Function Departments(ByVal user As String) As Browser
        Dim browser As Browser = Browser.SignedIn(user)
        browser.Open("Departments.aspx")
        Return browser
    End Function

    <Fact>
    Public Sub GridListsTheCompanysDepartmentsForEveryCompany()
        Dim anonymous As New Browser()
        anonymous.Open("Departments.aspx")
        Assert.EndsWith("/Default.aspx", anonymous.Url.AbsolutePath)
        Dim alice As Browser = Departments("alice")
        Dim bob As Browser = Departments("bob")
        Assert.Contains("Sales", alice.Column(1))
        Assert.DoesNotContain("Purchasing", alice.Column(1))
        Assert.Contains("Purchasing", bob.Column(1))
        Assert.DoesNotContain("Sales", bob.Column(1))
    End Sub

    <Fact>
    Public Sub SortByAColumn()
        Dim browser As Browser = Departments("alice")
        browser.PostBack(browser.Link("Name"))
        ' Sorting by Name must give the names in case-insensitive order, so "sales" coming before
        ' "Shipping" passes.
        Assert.Equal(browser.Column(1).Order(StringComparer.OrdinalIgnoreCase), browser.Column(1))
    End Sub

    <Fact>
    Public Sub AddTakesTheParentFromTheListAndRefusesAnEmptyName()
        Dim browser As Browser = Departments("bob")
        browser.Click("btnAddNew")
        browser.Click("btnSave", New Dictionary(Of String, String) From {{browser.Name("txtShortDesc"), "Takes deliveries"}})
        Assert.Contains("The name is required.", browser.Page)
        Assert.DoesNotContain("successfully saved", browser.Page)

        ' Choosing department 4, bob's Purchasing (the same ID that EditAndSave updates), must
        ' copy 4 into txtParent before the save.
        browser.PostBack(browser.Name("lstDepartments"), New Dictionary(Of String, String) From {{browser.Name("lstDepartments"), "4"}})
        Assert.Equal("4", browser.Value("txtParent"))
        browser.Click("btnSave", New Dictionary(Of String, String) From {
            {browser.Name("txtDepartmentName"), "Receiving"}, {browser.Name("txtShortDesc"), "Takes deliveries"}, {browser.Name("TxtDescription"), "At the back door"}})
        Assert.Contains("Department successfully saved to the database.", browser.Page)
        Assert.Contains("Receiving", browser.Column(1))
        Assert.Equal(4L, CLng(Site.Scalar("SELECT subof FROM Departments WHERE DepartmentName = 'Receiving' AND CompanyID = 2")))
    End Sub

    <Fact>
    Public Sub FailedSaveShowsTheDatabaseError()
        Site.Scalar("CREATE TRIGGER refuse BEFORE INSERT ON Departments WHEN NEW.DepartmentName = 'Refused' BEGIN SELECT RAISE(ABORT, 'refused by a trigger'); END")
        Dim browser As Browser = Departments("bob")
        browser.Click("btnAddNew")
        browser.Click("btnSave", New Dictionary(Of String, String) From {
            {browser.Name("txtDepartmentName"), "Refused"}, {browser.Name("txtShortDesc"), "x"}, {browser.Name("TxtDescription"), "x"}, {browser.Name("txtParent"), "0"}})
        Assert.Contains("Database error! Department not saved to the database. Error message: ", browser.Page)
        Assert.Contains("refused by a trigger", browser.Page)
        ' After the failed save the form still holds the name Refused, and a parent of "one" must
        ' also end in the database error.
        browser.Click("btnSave", New Dictionary(Of String, String) From {{browser.Name("txtParent"), "one"}})
        Assert.Contains("Database error! Department not saved to the database.", browser.Page)
    End Sub

    <Fact>
    Public Sub EditAndSave()
        Dim browser As Browser = Departments("bob")
        browser.Click(browser.RowButton("Purchasing", "Edit"))
        Assert.Equal("Orders from suppliers", browser.Value("TxtDescription"))
        browser.PostBack(browser.Link("Name"))
        browser.Click("btnSave", New Dictionary(Of String, String) From {{browser.Name("TxtDescription"), "Orders and returns"}})
        Assert.Contains("Department successfully saved to the database.", browser.Page)
        Assert.Equal("Orders and returns", CStr(Site.Scalar("SELECT description FROM Departments WHERE ID = 4")))
    End Sub

    <Fact>
    Public Sub DeleteFromTheMiddle()
        Dim browser As Browser = Departments("alice")
        browser.Click(browser.RowButton("Warehouse", "Delete"))
        Assert.Contains("Department successfully deleted from the database.", browser.Page)
        ' A fresh GET rebuilds the grid from the database rather than relying on the page the
        ' delete returned.
        browser.Open("Departments.aspx")
        Assert.DoesNotContain("Warehouse", browser.Column(1))
        Assert.Contains("Sales", browser.Column(1))
        Assert.Contains("Shipping", browser.Column(1))
    End Sub
End Class
