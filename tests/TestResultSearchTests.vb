Imports System.Globalization

''' <summary>
''' The test result search page's jobs, through the served site and the data in seed.sql.
''' </summary>
Public Class TestResultSearchTests

    ''' <summary>
    ''' Sets the match mode, then fills fields taken in name/value pairs, and posts the search. The
    ''' same client is returned so calls can be chained.
    ''' </summary>
    Private Shared Function Search(ByVal site As SiteClient, ByVal mode As String, ByVal ParamArray fields() As String) As SiteClient
        site.Fields("cmbSearch") = mode
        For i As Integer = 0 To fields.Length - 1 Step 2
            site.Fields(fields(i)) = fields(i + 1)
        Next
        site.PostBack("btnSearch")
        Return site
    End Function

    Private Shared Function Bills(ByVal site As SiteClient) As String
        ' Collects the numbers of the lnkBill links in page order, joined with commas, so each
        ' assertion checks both the set of bills and their order.
        Return String.Join(",", Text.RegularExpressions.Regex.Matches(site.Html, "__doPostBack\([^)]*lnkBill[^)]*\)"">(\w+)</a>").Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub OpensWithSignInThenBackDaysAndRights()
        Dim site As New SiteClient()
        ' Without a session the page redirects to the sign-in page, and the final URI shows where
        ' the client ended up.
        Assert.Contains("/SignIn.aspx", site.Open("TestResultSearch.aspx").AbsolutePath)

        site = SiteClient.SignedIn()
        ' The from date starts at today minus the hospital's back days, 7 in the test data, and
        ' the to date starts at today.
        Assert.Equal(Date.Today.AddDays(-7).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), site.Fields("txtFromDate"))
        Assert.Equal(Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), site.Fields("txtToDate"))
        ' U1 holds the right to see hidden results and U2 does not, which shows up as "1" and "0"
        ' in the hidden field.
        Assert.Equal("1", site.Fields("hidHideResultRight"))
        Assert.Equal("0", SiteClient.SignedIn("U2").Fields("hidHideResultRight"))
    End Sub

    <Fact>
    Public Sub OpensBillFromWorklist()
        ' A worklist link that carries the bill serial opens that bill with its tests already
        ' listed, with no search needed.
        Dim site As SiteClient = SiteClient.SignedIn("U1", "TestResultSearch.aspx?FrmPage=WL&BmcSlno=1001&Mainpro=P100&Subpro=T101")
        Assert.Equal("LB0001", Bills(site))
        Assert.Contains("CHOLESTEROL", site.Html)
        Assert.Contains("TRIGLYCERIDES", site.Html)
    End Sub

    <Theory>
    <InlineData("Company", "acm", "InsertCompany('ACME TRADING','C001');""><span style='color:red'>acm</span>E TRADING")>
    <InlineData("Insurence", "care", "InsertInsurance('GULF CARE','I01');"">GULF <span style='color:red'>care</span>")>
    <InlineData("Doctor", "souz", "InsertDoctor('JOHN D\u0027SOUZA','D01');"">JOHN D&#39;<span style='color:red'>souz</span>A")>
    <InlineData("TestName", "chol", "InsertTestName('CHOLESTEROL','T101');""><span style='color:red'>chol</span>ESTEROL")>
    <InlineData("TestName", "zzz", "No Data Found")>
    Public Sub LooksUpByPartOfName(ByVal type As String, ByVal filter As String, ByVal expected As String)
        Dim site As SiteClient = SiteClient.SignedIn()
        ' The page method takes a single object under paramData, holding Type and sFilter.
        Dim json As String = site.CallPageMethod("TestResultSearch.aspx/LoadAjax", "{""paramData"":{""Type"":""" & type & """,""sFilter"":""" & filter & """}}")
        Assert.Contains(expected, json)
    End Sub

    <Fact>
    Public Sub SearchesBillsInDateRange()
        Dim site As SiteClient = Search(SiteClient.SignedIn(), "AW")
        ' With no filters, the default range lists both recent bills.
        Assert.Equal("LB0001,LB0002", Bills(site))
        Assert.Contains("<td>MARY O&#39;NEIL</td>", site.Html)
    End Sub

    ''' <summary>
    ''' The cases show what each mode does: AW matches anywhere ("B000" inside both numbers), ST at
    ''' the start, ED at the end, and EX only the whole value.
    ''' </summary>
    <Theory>
    <InlineData("AW", "txtBillNo", "B000", "LB0001,LB0002")>
    <InlineData("ST", "txtBillNo", "LB00", "LB0001,LB0002")>
    <InlineData("ED", "txtBillNo", "02", "LB0002")>
    <InlineData("EX", "txtBillNo", "LB0002", "LB0002")>
    <InlineData("EX", "txtPtNo", "456", "LB0002")>
    <InlineData("AW", "txtPtName", "brown", "LB0002")>
    <InlineData("AW", "txtPtName", "o'neil", "LB0001")>
    <InlineData("ST", "txtpolicyNo", "POL55", "LB0001")>
    <InlineData("ED", "txtSampleNo", "100", "LB0002")>
    <InlineData("AW", "HidCustCode", "C002", "LB0002")>
    <InlineData("ST", "HidInsurance", "I01", "LB0001")>
    <InlineData("EX", "HidDoctor", "D02", "LB0002")>
    <InlineData("AW", "HidTestname", "T101", "LB0001")>
    Public Sub SearchesWithEachFilterAndMatchMode(ByVal mode As String, ByVal field As String, ByVal value As String, ByVal expected As String)
        Dim site As SiteClient = SiteClient.SignedIn()
        ' A lookup filter counts only with its box filled, as after a pick.
        Search(site, mode, field, value, "txtCustomer", "x", "txtInsurance", "x", "txtDoctor", "x", "txtTestName", "x")
        Assert.Equal(expected, Bills(site))
    End Sub

    <Fact>
    Public Sub SearchRulesAndErrors()
        Dim site As SiteClient = SiteClient.SignedIn()
        ' With EX, patient number 123 is padded to 00000123 before matching, and the padded value
        ' is written back into the box.
        Search(site, "EX", "txtPtNo", "123")
        Assert.Equal("00000123", site.Fields("txtPtNo"))
        Assert.Equal("LB0001", Bills(site))

        ' Clearing the patient number and ticking the pending box leaves only the bill that still
        ' has results pending.
        Assert.Equal("LB0002", Bills(Search(site, "AW", "txtPtNo", "", "chkpendingResult", "on")))
        ' An unchecked box is not posted at all, so removing the field unticks it for the searches
        ' that follow.
        site.Fields.Remove("chkpendingResult")
        Dim from As String = Date.Today.AddDays(-30).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        ' Moving the from date back 30 days adds the older bill LB0103, which the default range
        ' left out.
        Assert.Equal("LB0001,LB0002,LB0103", Bills(Search(site, "AW", "txtFromDate", from)))

        site.Fields("txtBillNo") = "NONE"
        ' In a partial postback within upd1, the no-result warning arrives in the delta's startup
        ' script block rather than in a full page.
        site.PostBack("btnSearch", "", "upd1")
        Assert.Matches("\|scriptStartupBlock\|ScriptContentNoTags\|[^|]*ShowError\('Warning',' No Result Found'\);", site.Html)
        ' The delta has no form fields, so the page is opened again before the next full postback.
        site.Open("TestResultSearch.aspx")
        Search(site, "AW", "txtBillNo", "NONE")
        Assert.Contains("ShowError('Warning',' No Result Found');", site.Html)
        ' A from date that is not in dd/MM/yyyy form cannot be parsed, and the search reports the
        ' repeater error instead.
        Search(site, "AW", "txtBillNo", "", "txtFromDate", "2026-12-01")
        Assert.Contains("ShowError('Error','Error on load repeater');", site.Html)
    End Sub

    <Fact>
    Public Sub RefreshRepeatsTheSearch()
        Dim site As SiteClient = Search(SiteClient.SignedIn(), "ED", "txtBillNo", "02")
        ' Refresh reruns the last search with the same mode and filter, so the result is the same
        ' single bill.
        site.PostBack("btnrefresh")
        Assert.Equal("LB0002", Bills(site))
    End Sub

    <Fact>
    Public Sub PickingBillListsItsTests()
        Dim site As SiteClient = Search(SiteClient.SignedIn(), "AW")
        site.PostBack(site.LinkTarget("LB0001"))
        ' The picked bill's first row is highlighted and bold, the mail button is shown, and U1
        ' gets a view link for each of the three tests.
        Assert.Matches("<tr id=""[^""]*TrRow_0"" style=""background-color:rgba\(255, 214, 139, 0.91\);font-weight:bold;""", site.Html)
        Assert.Contains("CHOLESTEROL", site.Html)
        Assert.Contains("$('#DivMailBtn').show();", site.Html)
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(site.Html, "id=""[^""]*lnkView").Count)

        site.PostBack(site.LinkTarget("LB0002"))
        ' Picking LB0002 hides the mail button.
        Assert.Contains("$('#DivMailBtn').hide();", site.Html)
    End Sub

    <Fact>
    Public Sub HiddenResultNeedsTheRight()
        Dim site As SiteClient = Search(SiteClient.SignedIn("U2"), "AW")
        site.PostBack(site.LinkTarget("LB0001"))
        ' Without the right, the bill's tests still include HAEMOGLOBIN, but U2 gets two view
        ' links and two mail boxes instead of the three that U1 gets.
        Assert.Contains("HAEMOGLOBIN", site.Html)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(site.Html, "id=""[^""]*lnkView").Count)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(site.Html, "id=""[^""]*chkMail").Count)
    End Sub

End Class
