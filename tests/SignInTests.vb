Imports ClsWebInventory

' Sign in, open the page, keep strangers out, sign out, and the rules under them.
<TestFixture>
Public Class SignInTests

    <Test>
    Public Sub OpensInTheAskedLanguageWithTodayAndNoBatch()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        ' langID=2 is asked for, and the label text is compared with the language 1 text at the
        ' end.
        Dim html As String = browser.Open(Site.PageUrl(staff, langID:=2))
        StringAssert.Contains("<span id=""lb1"">สถานะ</span>", html)
        ' With no batch, the status shows "-".
        StringAssert.Contains("<span id=""lbDocumentStatus"">-</span>", html)
        StringAssert.Contains("<option selected=""selected"" value=""" & Today.Day & """>", html)
        ' The selected year option keeps the plain year as its value, but its text is that year
        ' plus 543.
        StringAssert.Contains("<option selected=""selected"" value=""" & Today.Year & """>" & (Today.Year + 543) & "</option>", html)
        StringAssert.IsMatch("id=""btnCreateDocument"" onclick=", html)
        ' Save stays disabled until a batch exists, while Create is clickable.
        StringAssert.IsMatch("id=""btnSave""[^>]*disabled=""disabled""", html)
        StringAssert.Contains("<span id=""lb1"">Status</span>", browser.Open(Site.PageUrl(staff, langID:=1)))
    End Sub

    <Test>
    Public Sub ShowsTheStaffsWorkingBatchWithItsRequestDocuments()
        Dim browser As New Site()
        Dim staff As Integer = Site.NewStaff()
        Dim request As Integer = Site.NewRequest(Site.NewBranch(), Site.NewMaterial(), 2)
        browser.NewBatch(staff, request)
        ' The page is opened without a DocumentID, yet it is expected to show the staff's working
        ' batch and its request.
        Dim html As String = browser.Open(Site.PageUrl(staff))
        StringAssert.Contains("<span id=""lbDocumentStatus"">Working</span>", html)
        StringAssert.Contains(">RQ" & request & "</a>", html)
        StringAssert.Contains("Found 1  record(s)", html)
    End Sub

    <Test>
    Public Sub KeepsStrangersOut()
        ' Without signing in, the page redirects to login with a ReturnUrl.
        Dim stranger As New Site(signIn:=False)
        stranger.Open(Site.PageUrl(1))
        StringAssert.Contains("/login.aspx?ReturnUrl=", stranger.Location)
        Dim browser As New Site()
        ' A signed-in user whose URL lacks LangID is also sent to login.
        browser.Open(Site.PageUrl(1).Replace("LangID=1&", ""))
        StringAssert.Contains("/login.aspx", browser.Location)
        browser.Open(Site.PageUrl(1))
        ' The earlier redirect passed through logout.aspx, so even a complete URL now lands on
        ' login.
        StringAssert.Contains("/login.aspx", browser.Location, "logout.aspx signed the user out")
        browser = New Site()
        ' A fresh session is used so that a non-numeric StaffID is the only reason for the
        ' redirect.
        browser.Open(Site.PageUrl(1).Replace("StaffID=1", "StaffID=x"))
        StringAssert.Contains("/login.aspx", browser.Location)
    End Sub

    <Test>
    Public Sub SignsOut()
        Dim browser As New Site()
        browser.Open("/logout.aspx")
        StringAssert.Contains("/login.aspx", browser.Location)
        browser.Open(Site.PageUrl(1))
        StringAssert.Contains("/login.aspx?ReturnUrl=", browser.Location)
    End Sub

    <Test>
    Public Sub DateListsStartWithNoDateAndCoverNextYear()
        ' With these arguments the list starts with -1 for "no date", then holds last, this and
        ' next year; the text of this year is the year plus 543.
        Dim years As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(2, 3)
        Assert.That(years.Select(Function(y) y.Value), [Is].EqualTo({-1, Today.Year - 1, Today.Year, Today.Year + 1}))
        Assert.That(years(2).Text, [Is].EqualTo((Today.Year + 543).ToString()))
        ' Months start with -1, then run from 1 to 12, so index 2 is February.
        Assert.That(Shops.DropDownListDate.Month(1).Select(Function(m) m.Value), [Is].EqualTo({-1}.Concat(Enumerable.Range(1, 12))))
        Assert.That(Shops.DropDownListDate.Month(1)(2).Text, [Is].EqualTo("February"))
        ' Days start with -1, then run from 1 to 31 whatever the month.
        Assert.That(Shops.DropDownListDate.Day(1).Select(Function(d) d.Value), [Is].EqualTo({-1}.Concat(Enumerable.Range(1, 31))))
    End Sub

    <Test>
    Public Sub LanguageFileHoldsEveryItemThePageReads()
        Dim file As String = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../src/Resources/Language02.xml")
        For Each lang As Integer In {1, 2}
            Dim counts As New List(Of Integer)
            For Each section As Integer In {1, 2, 3, 5}
                ' With -1 in the item slot, ListLangInfo lists every item of a section of page
                ' 10006.
                counts.Add(pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, section, -1, lang, file).Count)
            Next
            ' Both languages must hold the same number of items in each section the page reads:
            ' 14, 8, 11 and 6.
            Assert.That(counts, [Is].EqualTo({14, 8, 11, 6}), "language " & lang)
        Next
        ' With 13 in the item slot, exactly one entry comes back.
        Assert.That(pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, 1, 13, 1, file).Single().Lang, [Is].EqualTo("Save all materials"))
    End Sub

    <Test>
    Public Sub StatusesInTheLanguage()
        Assert.That(Documents.Status(1).Select(Function(s) s.Value & " " & s.Text), [Is].EqualTo({"1 Working", "2 Approved", "99 Cancelled"}))
        ' Language 2 gives status 99 its own text.
        Assert.That(Documents.Status(2).Single(Function(s) s.Value = 99).Text, [Is].EqualTo("ยกเลิก"))
    End Sub

    <Test>
    Public Sub CurrentStockSumsTheMovementsUpToTheDay()
        Dim material As Integer = Site.NewMaterial()
        Dim branch As Integer = Site.NewBranch()
        ' The movements are +10 three days back, -4 today and +100 tomorrow.
        Site.Query("INSERT INTO stockmovement (InventoryID, MaterialID, MovementDate, Amount) VALUES (@p0, @p1, @p2, 10), (@p0, @p1, @p3, -4), (@p0, @p1, @p4, 100)", branch, material, Today.AddDays(-3), Today, Today.AddDays(1))
        Using conn As MySqlConnection = Site.Connect()
            ' With today as both dates, only the past and today's movements count, so qty is 10 -
            ' 4 = 6 and tomorrow's 100 is left out.
            Dim stock As DataTable = Documents.CurrentStock(New POSMySQL.POSControl.CDBUtil, conn, Today, Today, branch)
            Assert.That(stock.Rows.Count, [Is].EqualTo(1))
            Assert.That(stock.Rows(0)("productid"), [Is].EqualTo(material))
            Assert.That(stock.Rows(0)("qty"), [Is].EqualTo(6D))
        End Using
    End Sub

End Class
