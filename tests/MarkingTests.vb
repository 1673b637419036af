''' <summary>
''' The page's jobs through the started site. Every test starts from these rows: categories 1 Cash Discount,
''' 3 Senior Citizen and 2 Staff Discount (in name order); hospital H1 has marked 2, hospital H2 has marked 1.
''' </summary>
Public Class MarkingTests
    ''' <summary>
    ''' Resolved four folders above the test run's base directory; the last test reads the day's
    ''' ErrorLog_yyyyMMdd.txt from here to find the failed save's entry.
    ''' </summary>
    Private Shared ReadOnly Logs As String = IO.Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory & "/../../../../src/App_Data/Logs")

    Public Sub New()
        ' Map rows are deleted before the categories and accounts they name, then all three tables
        ' are refilled. H1's mark has a fixed date so the Marked test can check how it is shown,
        ' while H2's is stamped now().
        Site.Sql("DELETE FROM FA_DISCOUNT_CATEGORY_MAP; DELETE FROM FA_DISCOUNT_CATEGORY; DELETE FROM FA_ACCOUNT_MASTER;" &
                 "INSERT INTO FA_ACCOUNT_MASTER VALUES (101, 'Cash Discount Account'), (102, 'Staff Welfare'), (103, 'Discount Allowed');" &
                 "INSERT INTO FA_DISCOUNT_CATEGORY VALUES (1, 'Cash Discount'), (2, 'Staff Discount'), (3, 'Senior Citizen');" &
                 "INSERT INTO FA_DISCOUNT_CATEGORY_MAP VALUES ('H1', 2, 102, '2026-03-05'), ('H2', 1, 101, now())")
    End Sub

    ''' <summary>
    ''' The filter is put into the JSON text as is, so it must hold no quote or backslash; the
    ''' CtrlId comes back inside each SelectAccount call.
    ''' </summary>
    Private Shared Function Lookup(ByVal s As Site, ByVal filter As String) As String
        Return s.LoadAjax("{""paramData"":{""Type"":""Account"",""sFilter"":""" & filter & """,""CtrlId"":""grdMarking_ctl02_txtAccount_0""}}")
    End Function

    <Fact>
    Public Sub Open_ShowsTheHospitalsCounts()
        Dim s = Site.SignIn("H1")
        ' For H1, pending is 2 (categories 1 and 3 have no H1 row), marked is 1 (category 2) and
        ' total is 3.
        Assert.Equal({"2", "1", "3"}, {s.Value("btnMarkPending"), s.Value("btnMarked"), s.Value("btnTotal")})
        Assert.Contains("SetVisibility('A');", s.Html)
    End Sub

    <Fact>
    Public Sub Open_NothingPendingOpensTotal_NoCategoriesShowsOnlyTheNotice()
        ' Marking 1 and 3 for H1 leaves nothing pending, so the page opens the total list instead.
        Site.Sql("INSERT INTO FA_DISCOUNT_CATEGORY_MAP VALUES ('H1', 1, 101, now()), ('H1', 3, 101, now())")
        Dim s = Site.SignIn("H1")
        Assert.Contains("$('#btnTotal').trigger('click');", s.Html)
        Assert.Contains("SetVisibility('T');", s.Html)
        ' With no categories at all, every count is zero and only the notice is shown.
        Site.Sql("DELETE FROM FA_DISCOUNT_CATEGORY_MAP; DELETE FROM FA_DISCOUNT_CATEGORY")
        s.Send("FA_DiscountCategoryMarking.aspx")
        Assert.Contains("SetVisibility('N');", s.Html)
        Assert.DoesNotContain("SetVisibility('A')", s.Html)
    End Sub

    <Fact>
    Public Sub WithoutSignIn_SendsToSignIn_LookupSaysSessionExpired()
        Dim s As New Site
        ' HttpClient follows the redirect, so Send returns the sign-in page's path.
        Assert.Equal("/stubs/SignIn.aspx", s.Send("FA_DiscountCategoryMarking.aspx"))
        Assert.Contains("Session Expired", Lookup(s, "cash"))
    End Sub

    <Fact>
    Public Sub Pending_ListsCategoriesWithNoAccountForTheHospital()
        Dim s = Site.SignIn("H1")
        s.Click("btnMarkPending")
        ' Rows come in name order: Cash Discount (1) before Senior Citizen (3).
        Assert.Equal("1,3", s.Rows())
    End Sub

    <Fact>
    Public Sub Marked_ListsAccountAndDateMarked()
        Dim s = Site.SignIn("H1")
        s.Click("btnMarked")
        Assert.Equal("2", s.Rows())
        Assert.Contains("value=""Staff Welfare""", s.Html)
        Assert.Contains("05/03/2026", s.Html)
    End Sub

    <Fact>
    Public Sub Total_ListsEveryCategory()
        Dim s = Site.SignIn("H1")
        s.Click("btnTotal")
        Assert.Equal("1,3,2", s.Rows())
    End Sub

    <Fact>
    Public Sub Search_NarrowsTheListInAnyCase()
        Dim s = Site.SignIn("H1")
        s.Click("btnTotal")
        s.Click("btnView", New Dictionary(Of String, String) From {{"txtSearch", "DISCOUNT"}})
        ' The search is matched in lower case, so "DISCOUNT" matches Cash Discount and Staff
        ' Discount but not Senior Citizen.
        Assert.Equal("1,2", s.Rows())
    End Sub

    <Fact>
    Public Sub Clear_EmptiesTheSearchAndReloadsTheList()
        Dim s = Site.SignIn("H1")
        s.Click("btnTotal")
        s.Click("btnView", New Dictionary(Of String, String) From {{"txtSearch", "staff"}})
        s.Click("btnClear")
        Assert.Equal("1,3,2", s.Rows())
        Assert.Equal("", s.Value("txtSearch"))
    End Sub

    <Fact>
    Public Sub Paging_KeepsTheListAndTheSearch()
        ' Adds Zone 10 to Zone 20, eleven rows. Their two-digit numbers sort the same by name as
        ' by code, so page 2 holds only Zone 20.
        Site.Sql("INSERT INTO FA_DISCOUNT_CATEGORY SELECT g, 'Zone ' || g FROM generate_series(10, 20) g")
        Dim s = Site.SignIn("H1")
        s.Click("btnTotal")
        s.Click("btnView", New Dictionary(Of String, String) From {{"txtSearch", "zone"}})
        Assert.Equal(10, s.Rows().Split(","c).Length)
        s.Click("grdMarking", argument:="Page$2")
        Assert.Equal("20", s.Rows())
    End Sub

    <Fact>
    Public Sub Lookup_ListsMatchingAccountsToPick()
        Dim r = Lookup(Site.SignIn("H1"), "disc")
        ' "disc" matches accounts 101 and 103 but not Staff Welfare.
        Assert.Contains("SelectAccount('Cash Discount Account',101,'grdMarking_ctl02_txtAccount_0');", r)
        Assert.Contains("SelectAccount('Discount Allowed',103,", r)
        Assert.DoesNotContain("Staff Welfare", r)
    End Sub

    <Fact>
    Public Sub Lookup_HighlightsTheTypedText_NoMatchSaysNoDataFound()
        Dim s = Site.SignIn("H1")
        ' The highlight shows the text as typed, "DISC", in place of the name's own "Disc".
        Assert.Contains("Cash <span style='color:red'>DISC</span>ount Account", Lookup(s, "DISC"))
        Assert.Contains("No Data Found", Lookup(s, "zzz"))
    End Sub

    <Fact>
    Public Sub Save_MapsTheRowAndShowsTheMarkedList()
        Dim s = Site.SignIn("H1")
        s.Click("btnMarkPending")
        ' ctl02 is the grid's first row, category 1; after the save, pending drops to 1, marked
        ' rises to 2 and the marked list is shown in name order.
        s.Click("btSave", New Dictionary(Of String, String) From {{"grdMarking$ctl02$txtAccount", "Discount Allowed"}, {"grdMarking$ctl02$hdnAccCode", "103"}})
        Assert.Contains("ShowError('Info','Data Saved Successfully');", s.Html)
        Assert.Equal({"1", "2"}, {s.Value("btnMarkPending"), s.Value("btnMarked")})
        Assert.Equal("1,2", s.Rows())
        ' Adds Zone 10 to Zone 30 and marks 10 to 20 for H1, leaving eleven pending: Senior
        ' Citizen, then Zone 21 to Zone 30.
        Site.Sql("INSERT INTO FA_DISCOUNT_CATEGORY SELECT g, 'Zone ' || g FROM generate_series(10, 30) g;" &
                 "INSERT INTO FA_DISCOUNT_CATEGORY_MAP SELECT 'H1', g, 101, now() FROM generate_series(10, 20) g")
        s.Click("btnMarkPending")
        s.Click("grdMarking", argument:="Page$2")
        ' On page 2 the first row is Zone 30. Marked then holds 14 categories, and the list
        ' reopens on its first page of ten: 1, 2, then Zone 10 to Zone 17.
        s.Click("btSave", New Dictionary(Of String, String) From {{"grdMarking$ctl02$txtAccount", "Discount Allowed"}, {"grdMarking$ctl02$hdnAccCode", "103"}})
        Assert.Equal("1,2,10,11,12,13,14,15,16,17", s.Rows())
    End Sub

    <Fact>
    Public Sub Save_NeedsTextAndCode_TouchesOnlyTheSignedInHospital()
        Dim s = Site.SignIn("H1")
        s.Click("btnMarkPending")
        ' Row ctl03 (category 3) has only a blank account text, so it is not saved even though it
        ' has a code.
        s.Click("btSave", New Dictionary(Of String, String) From {
            {"grdMarking$ctl02$txtAccount", "Discount Allowed"}, {"grdMarking$ctl02$hdnAccCode", "103"},
            {"grdMarking$ctl03$txtAccount", " "}, {"grdMarking$ctl03$hdnAccCode", "101"}})
        Assert.Equal("1,2", s.Rows())
        ' H2's own mapping of category 1 to account 101 is left as it was.
        Dim other = Site.SignIn("H2")
        other.Click("btnMarked")
        Assert.Equal("1", other.Rows())
        Assert.Contains("value=""Cash Discount Account""", other.Html)
    End Sub

    <Fact>
    Public Sub Messages_EmptyListWarns_FailedSaveShowsErrorAndIsLogged()
        Dim s = Site.SignIn("H1")
        s.Click("btnMarkPending")
        s.Click("btnView", New Dictionary(Of String, String) From {{"txtSearch", "zzz"}})
        Assert.Contains("ShowError('Warning','No data Found');", s.Html)
        s.Click("btnClear")
        ' 999 is no account's code, and the save is expected to fail.
        s.Click("btSave", New Dictionary(Of String, String) From {{"grdMarking$ctl02$txtAccount", "Gone"}, {"grdMarking$ctl02$hdnAccCode", "999"}})
        Assert.Contains("ShowError('Error','There is an Error');", s.Html)
        ' The logged line carries the class and method name that the failing save writes into its
        ' message.
        Assert.Contains("SaveDiscountCategoryMapping", IO.File.ReadAllText(IO.Path.Combine(Logs, "ErrorLog_" & Now.ToString("yyyyMMdd") & ".txt")))
    End Sub
End Class
