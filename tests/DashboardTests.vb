''' <summary>
''' Checks the dashboard end to end by driving the running site through Site, which acts as a
''' browser and also reaches the database. The tests cover the sign-in redirect, the user's details
''' and item rows, paging, the turning away of unknown users, and what each button does to the
''' Profiles and CartItems tables. Each test adds a user under its own login name, so the tests can
''' share one database. Assertions read the returned URL and HTML, and they query tables directly
''' through Site.Sql, whose sqlite3 output separates columns with "|" and rows with newlines.
''' </summary>
Public Class DashboardTests
    Private ReadOnly site As New Site

    <Fact>
    Public Sub AnonymousUsersSignInFirst()
        site.AddUser("start", 1)
        site.Get("CydeTec/User/Dashboard.aspx")
        Assert.Equal("/CydeTec/Login.aspx", site.Url.AbsolutePath)

        site.SignIn("start")
        Assert.Equal("/CydeTec/User/Dashboard.aspx", site.Url.AbsolutePath)
        Assert.Matches("<title>\s*CydeTec - Dashboard\s*</title>", site.Html)
    End Sub

    <Fact>
    Public Sub ShowsTheUserAndTheItems()
        site.AddUser("view", 7, "(2, '2026-11-03', NULL, NULL), (3, NULL, NULL, NULL), (1, '2026-10-01', 5001, '2026-10-02')")
        site.SignIn("view")

        ' The apostrophe and ampersand in the stored last name must come out HTML-encoded.
        Assert.Contains("<b>Ann O&#39;Hara &amp; Co</b><br />1 Main St <br />Springfield, IL 62701<br />555-0100", site.Html)
        Assert.Equal({"row", "alternateRow", "row"}, Regex.Matches(site.Html, "<tr class=""(\w+)""").Select(Function(m) m.Groups(1).Value))
        ' Four matches across three rows fit two cart items with an Edit and a Delete button each,
        ' while the submitted item has neither.
        Assert.Equal(4, Regex.Matches(site.Html, "name=""gvDashboard\$ctl\d+\$btn(Edit|Delete)""").Count)
        ' The second item has no purchase date, so both of its date labels render empty rather
        ' than showing the 1900 placeholder.
        Assert.Matches("lblPurchaseDate_1""></span>.*lblSubmissionDate_1""></span>", site.Html)
        ' The ctl prefix counts from ctl02 for the first data row, so ctl04 is the third row, the
        ' submitted item with its receipt button.
        Assert.Matches("(?s)lblSubmissionID_2"">5001</span>.*lblSubmissionDate_2"">10/02/2026<.*gvDashboard\$ctl04\$btnViewReceipt", site.Html)
    End Sub

    <Fact>
    Public Sub AUserWithNoItemsSeesOneEmptyRow()
        site.AddUser("empty", 7)
        site.SignIn("empty")

        ' With no items the presenter adds one Indicator 2 row, and the page draws it without any
        ' action buttons.
        Assert.Single(Regex.Matches(site.Html, "<tr class="))
        Assert.Contains("lblPurchaseDate_0""></span>", site.Html)
        Assert.DoesNotMatch("btnEdit|btnDelete|btnViewReceipt", site.Html)
    End Sub

    <Fact>
    Public Sub PagesThroughTheItems()
        ' Six items with submission IDs 101 to 106: 105 shows on the first page and 106 only on
        ' the second, so a page holds five rows.
        site.AddUser("paging", 7, "(1, NULL, 101, NULL), (1, NULL, 102, NULL), (1, NULL, 103, NULL), (1, NULL, 104, NULL), (1, NULL, 105, NULL), (1, NULL, 106, NULL)")
        site.SignIn("paging")
        Assert.Contains(">105</span>", site.Html)
        Assert.DoesNotContain(">106</span>", site.Html)

        ' The GridView reads "Page$2" as a request for its second page.
        site.Post("__EVENTTARGET", "gvDashboard", "__EVENTARGUMENT", "Page$2")
        Assert.Contains(">106</span>", site.Html)
        Assert.DoesNotContain(">105</span>", site.Html)
    End Sub

    <Fact>
    Public Sub SignsOutUnknownAndInvalidUsers()
        site.AddUser("invalid", -2)
        site.AddUser("unassigned", -1)

        ' A fresh Site for each login name starts without the cookies of an earlier sign-in. A
        ' name missing from Users and an ID of -2 both go back to the login page with typ=001,
        ' while -1 below still reaches the dashboard.
        For Each loginName In {"nobody", "invalid"}
            Dim browser As New Site
            browser.SignIn(loginName)
            Assert.Equal("/CydeTec/Login.aspx?typ=001", browser.Url.PathAndQuery)
        Next

        site.SignIn("unassigned")
        Assert.Equal("/CydeTec/User/Dashboard.aspx", site.Url.AbsolutePath)
        Assert.Contains("<b>Ann", site.Html)
    End Sub

    <Fact>
    Public Sub SubmitNewClearsTheProfile()
        site.AddUser("submit", 7)
        ' A profile holding 9 and 4 lets the test see that Submit New resets both values to 0.
        Site.Sql("INSERT INTO Profiles VALUES ('submit', 9, 4)")
        site.SignIn("submit")

        site.ClickImage("btnSubmitNew")
        Assert.Equal("/CydeTec/Step1.aspx", site.Url.AbsolutePath)
        Assert.Equal("0|0", Site.Sql("SELECT CartID, SubmissionID FROM Profiles WHERE LoginName = 'submit'"))
    End Sub

    <Fact>
    Public Sub EditGoesToTheClientsFirstStep()
        ' Items for two different clients lead to different first steps. cartIDs lists their keys
        ' in CartID order, which is also the dashboard's row order because the presenter sorts by
        ' CartID.
        site.AddUser("edit", 7, "(3, NULL, NULL, NULL), (9, NULL, NULL, NULL)")
        Dim cartIDs = Site.Sql("SELECT CartID FROM CartItems NATURAL JOIN Users WHERE LoginName = 'edit' ORDER BY CartID").Split(vbLf)
        site.SignIn("edit")

        site.ClickImage("gvDashboard$ctl02$btnEdit")
        Assert.Equal("/Dalvevio/Step1.aspx", site.Url.AbsolutePath)
        Assert.Equal(cartIDs(0), Site.Sql("SELECT CartID FROM Profiles WHERE LoginName = 'edit'"))

        ' Reloading the dashboard supplies fresh hidden fields before the second row's click.
        site.Get("CydeTec/User/Dashboard.aspx")
        site.ClickImage("gvDashboard$ctl03$btnEdit")
        Assert.Equal("/Obsalia/Step1.aspx", site.Url.AbsolutePath)
        Assert.Equal(cartIDs(1), Site.Sql("SELECT CartID FROM Profiles WHERE LoginName = 'edit'"))
    End Sub

    <Fact>
    Public Sub ViewReceiptGoesToTheClientsReceipt()
        site.AddUser("receipt", 7, "(2, NULL, 77, NULL)")
        Site.Sql("INSERT INTO Profiles VALUES ('receipt', 9, 4)")
        site.SignIn("receipt")

        ' This button is fired through __EVENTTARGET rather than image coordinates.
        site.Post("__EVENTTARGET", "gvDashboard$ctl02$btnViewReceipt")
        Assert.Equal("/CydeTec/User/OnlineReceipt.aspx", site.Url.AbsolutePath)
        ' Viewing the receipt stores the item's submission ID, 77, in the profile and sets CartID
        ' to 0.
        Assert.Equal("0|77", Site.Sql("SELECT CartID, SubmissionID FROM Profiles WHERE LoginName = 'receipt'"))
    End Sub

    <Fact>
    Public Sub DeleteAsksFirstAndOnlyYesDeletes()
        site.AddUser("delete", 7, "(2, '2026-01-01', NULL, NULL), (2, '2026-02-02', NULL, NULL)")
        site.SignIn("delete")
        Const Question = "Are you sure you want to delete this redemption?"
        Const Items = "SELECT COUNT(*) FROM CartItems NATURAL JOIN Users WHERE LoginName = 'delete'"

        ' Delete only shows the question; No hides it and both items remain.
        Assert.Contains(Question, site.ClickImage("gvDashboard$ctl02$btnDelete"))
        Assert.DoesNotContain(Question, site.Post("myModalPopup$btnNo", "No"))
        Assert.Equal("2", Site.Sql(Items))

        site.ClickImage("gvDashboard$ctl02$btnDelete")
        ' Yes deletes the first row, and the redrawn page lists only the other item.
        site.Post("myModalPopup$btnYes", "Yes")
        Assert.Equal("1", Site.Sql(Items))
        Assert.DoesNotContain("01/01/2026", site.Html)
        Assert.Contains("02/02/2026", site.Html)
    End Sub

    <Fact>
    Public Sub MailsAPageError()
        ' A purchase date that cannot be converted makes CDate throw InvalidCastException while
        ' the page loads. The page mails that error, and MAIL_LOG names the file the mail is read
        ' back from; a single "Page: " means exactly one mail.
        site.AddUser("broken", 7, "(2, 'not a date', NULL, NULL)")
        site.SignIn("broken")

        Dim mail = IO.File.ReadAllText(Environment.GetEnvironmentVariable("MAIL_LOG"))
        Assert.Single(Regex.Matches(mail, "Page: "))
        Assert.Matches("(?s)Page: CydeTec/User/Dashboard.aspx.*User: broken.*InvalidCastException.*\w+\.LoadPageData", mail)
    End Sub
End Class
