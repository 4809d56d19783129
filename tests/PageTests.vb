''' <summary>
''' The jobs of both pages, driven over HTTP through the host and the SQL Server stand-in that
''' host/site test starts, against the rows of src/App_Data/Sample.sql.
''' </summary>
Public Class PageTests
    ''' <summary>
    ''' Every MemberData theory below runs once per page name, so both pages must behave alike. The
    ''' shared constructor also builds CreditCustomers and BusinessTypes from this list.
    ''' </summary>
    Shared ReadOnly PageNames As String() = {"INVOICE.aspx", "INVOICE_EVVENEX.aspx"}
    Public Shared ReadOnly Pages As New TheoryData(Of String)(PageNames)

    ''' <summary>
    ''' When credit is False, Nothing drops CheckBox1 from the post even if the served HTML had it
    ''' checked, just as a browser sends no unchecked box.
    ''' </summary>
    Shared Function Search(page As String, code As String, Optional credit As Boolean = False) As WebPage
        Return WebPage.Open(page).Post("txt_cust_code", code, "CheckBox1", If(credit, "on", Nothing), "btn_search", "Search")
    End Function

    Shared Function PickProduct(page As String, code As String) As WebPage
        ' Setting __EVENTTARGET to the list is what the WebForms postback script sends when an
        ' auto-postback drop-down changes. This makes the page raise the list's change handler
        ' rather than a button click.
        Return WebPage.Open(page).Post("__EVENTTARGET", "dd_product", "dd_product", code)
    End Function

    <Theory, MemberData(NameOf(Pages))>
    Sub OpeningShowsTheDatesAndEveryProduct(page As String)
        Dim p As WebPage = WebPage.Open(page)
        ' The dates are parsed with the invariant culture, so the page must write them month
        ' first.
        Assert.Equal(Date.Today, Date.Parse(p.Value("txt_date1"), CultureInfo.InvariantCulture))
        Assert.Equal(Date.Today.AddDays(1), Date.Parse(p.Value("txt_date2"), CultureInfo.InvariantCulture))
        Assert.Equal({"0=Select Product", "P001=Acebrox 30mg", "P002=Bexitol 500mg", "P003=Cardiflo 5mg"}, p.Options("dd_product"))
        Assert.Equal({"0=Select Customer"}, p.Options("dd_customer"))
        Assert.Empty(p.GridRows())
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub PickingAProductShowsItsDepotStockAndPackSize(page As String)
        Dim p As WebPage = PickProduct(page, "P002")
        Assert.Equal("45", p.Value("txt_stock"))
        Assert.Equal("20x10", p.Value("txt_pack_size"))
        Assert.Empty(p.Alerts())
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub AProductWithoutDepotStockKeepsItsCodeAndSaysSo(page As String)
        Dim p As WebPage = PickProduct(page, "P003")
        Assert.Equal("P003", p.Value("txt_stock"))
        Assert.Equal("", p.Value("txt_pack_size"))
        Assert.Equal({"No Record Found"}, p.Alerts())
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub SearchListsTheCustomersWhoseNameStartsWithTheText(page As String)
        ' A search with text shows each customer's code in parentheses after the name. The empty
        ' search below lists names alone.
        Assert.Equal({"0=Select Customer", "C003=City Doctors Chamber (C003)", "C007=City Xpress Mart (C007)"}, Search(page, "City").Options("dd_customer"))
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub AnEmptySearchListsEveryCustomerByName(page As String)
        ' The list is in name order, not code order: C007 "City Xpress Mart" comes before C004
        ' "General Hospital".
        Assert.Equal({"0=Select Customer", "C001=Apex Medicine Corner", "C002=Bright Clinic", "C003=City Doctors Chamber", "C007=City Xpress Mart",
                      "C004=General Hospital", "C005=Institute of Health", "C006=Wholesale Drug House"}, Search(page, "").Options("dd_customer"))
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub ACashLookUpFillsTheCustomer(page As String)
        Dim p As WebPage = Search(page, "C001")
        Assert.Equal({"Apex Medicine Corner", "12 Lake Road, Dhaka", "M01", "MIO1", "R01", "Retail", "Cash", "", ""},
                     {"txt_name", "txt_address", "txt_market", "txt_mpo_code", "txt_route", "txt_busi_type", "txt_inv_type", "txt_credit_limit", "txt_credit_dues"}.Select(AddressOf p.Value))
        Assert.Empty(p.Alerts())
    End Sub

    Public Shared ReadOnly CreditCustomers As New TheoryData(Of String, String, String, String, String, String)
    ''' <summary>
    ''' In VB the shared field initializers run before this body, and that includes BusinessTypes,
    ''' declared further down. So both lists already exist when they are filled here.
    ''' </summary>
    Shared Sub New()
        ' C002: 15000 + 10000 of credit sales less 18000 approved; C003 has no invoices at all.
        For Each page As String In PageNames
            ' The columns are limit, days, dues and available. Available is limit less dues: 40000
            ' − 7000 = 33000 for C002, and 10000 − 0 = 10000 for C003.
            CreditCustomers.Add(page, "C002", "40000", "45", "7000", "33000")
            CreditCustomers.Add(page, "C003", "10000", "15", "0", "10000")
        Next
        For Each page As String In PageNames
            For Each row As String() In {({"C001", "Retail"}), ({"C002", "Clinic"}), ({"C003", "Doctor Cum Chemist"}), ({"C004", "Hospital"}),
                                         ({"C005", "Institution"}), ({"C006", "Whole Sale"}), ({"C007", "X"})}
                BusinessTypes.Add(page, row(0), row(1))
            Next
        Next
    End Sub

    <Theory, MemberData(NameOf(CreditCustomers))>
    Sub ACreditLookUpFillsDuesAndAvailableLimit(page As String, code As String, limit As String, days As String, dues As String, available As String)
        Dim p As WebPage = Search(page, code, credit:=True)
        Assert.Equal({"Credit", limit, days, dues, available},
                     {"txt_inv_type", "txt_credit_limit", "txt_credit_days", "txt_credit_dues", "txt_avai_limit"}.Select(AddressOf p.Value))
        Assert.Empty(p.Alerts())
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub ALookUpOverTheLimitHoldsTheAvailableLimitAtZeroAndTellsTheUser(page As String)
        ' C001: 12000 + 30000 + 20000 of credit sales since 2013-08-01; its only collection is not approved.
        Dim p As WebPage = Search(page, "C001", credit:=True)
        Assert.Equal("62000", p.Value("txt_credit_dues"))
        ' A plain difference would be 50000 − 62000 = −12000. The page holds it at 0 and instead
        ' reports both totals in the alert, with thousands separators and two decimals.
        Assert.Equal("0", p.Value("txt_avai_limit"))
        Assert.Equal({"Total Limit : 50,000.00 Total Due : 62,000.00"}, p.Alerts())
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub AnUnknownCodeIsNotFound(page As String)
        Dim p As WebPage = Search(page, "C999")
        Assert.Equal("", p.Value("txt_name"))
        ' Assert.All passes on an empty list, so this check is what ensures at least one alert was
        ' shown.
        Assert.NotEmpty(p.Alerts())
        Assert.All(p.Alerts(), Sub(a) Assert.Equal("Customer Not Found", a))
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub AClosedMonthAllowsNoInvoice(page As String)
        ' The date is posted month first. The expected alert shows that May 2014 counts as a
        ' closed month in the sample rows.
        Dim p As WebPage = WebPage.Open(page).Post("txt_date1", "05/20/2014", "txt_cust_code", "C002", "btn_search", "Search")
        Assert.Equal({"Invoice Not Allowed, Already Month Close"}, p.Alerts())
        Assert.Equal("", p.Value("txt_name"))
    End Sub

    Public Shared ReadOnly BusinessTypes As New TheoryData(Of String, String, String)

    <Theory, MemberData(NameOf(BusinessTypes))>
    Sub TheBusinessTypeShowsItsName(page As String, code As String, name As String)
        Assert.Equal(name, Search(page, code).Value("txt_busi_type"))
    End Sub

    <Theory>
    <InlineData("C001", "2014-09-01")>
    <InlineData("C002", "2014-12-20")>
    <InlineData("C003", Nothing)>
    Sub LastDueDaysIsTheAgeOfTheOldestInvoiceThatCollectionsDoNotCover(code As String, oldestDue As String)
        ' C001 has no approved collection; C002's 18000 covers its invoice of 15000 but not the next of 10000; C003 has no invoice.
        Dim expected As Integer = If(oldestDue Is Nothing, 0, (Date.Today - Date.Parse(oldestDue, CultureInfo.InvariantCulture)).Days)
        Assert.Equal(expected.ToString(), Search("INVOICE.aspx", code, credit:=True).Value("txt_last_due"))
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub FreeQuantityComesFromTheSlab(page As String)
        ' P001 gives 1 free for each 10 bought, and 6 for each 50: 120 takes 2 x 50 and 2 x 10.
        Dim picked As WebPage = PickProduct(page, "P001")
        Assert.Equal("2", picked.Post("txt_qty", "25", "btn_search", "Search").Value("Text3"))
        ' Each Post starts from the HTML of the page it is called on. This one therefore starts
        ' again from the picked product, not from the page the line above returned.
        Assert.Equal("14", picked.Post("txt_qty", "120", "btn_search", "Search").Value("Text3"))
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub NoFreeQuantityBelowTheSlabOrWithoutAQuantity(page As String)
        Dim picked As WebPage = PickProduct(page, "P001")
        ' These posts are chained, so the 9 is sent from a page that already shows 2 free. An
        ' empty result proves the earlier value is cleared when the quantity falls below the 10
        ' slab.
        Assert.Equal("", picked.Post("txt_qty", "25", "btn_search", "Search").Post("txt_qty", "9", "btn_search", "Search").Value("Text3"))
        Assert.Equal("", picked.Post("txt_qty", "", "btn_search", "Search").Value("Text3"))
        Dim notANumber As WebPage = picked.Post("txt_qty", "abc", "btn_search", "Search")
        Assert.Equal("", notANumber.Value("Text3"))
        ' Text that is not a number gives no free quantity and an alert that quotes the input.
        Assert.Contains(notANumber.Alerts(), Function(a) a.Contains("abc"))
    End Sub

    <Theory, MemberData(NameOf(Pages))>
    Sub AddedLinesStayInTheGrid(page As String)
        Dim p As WebPage = WebPage.Open(page).Post("txt_mpo", "5", "txt_market", "M01", "Button1", "Add").Post("txt_mpo", "7", "txt_market", "M02", "Button1", "Add")
        Dim rows As String()() = p.GridRows()
        ' The first row is the header, with 12 cells. Three rows in all means the first line added
        ' survived the second postback.
        Assert.Equal(12, rows(0).Length)
        Assert.Equal({"5", "M01", "ss", ""}, rows(1).Take(4))
        Assert.Equal({"7", "M02", "ss", ""}, rows(2).Take(4))
        Assert.Equal(3, rows.Length)
        ' Joining the two values checks at once that Add empties both input boxes.
        Assert.Equal("", p.Value("txt_mpo") & p.Value("txt_market"))
    End Sub
End Class
