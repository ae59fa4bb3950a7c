Imports Cylaza.Mediware.CAS.Domain

Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Class LabResult_TestResultSearch
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Serves a lab test-result search page with a master list of bills and a detail list of each
    ''' bill's test results, plus a shared autocomplete method. A search builds SQL filter text from
    ''' the form and binds the bills, or a worklist link binds one bill directly. Clicking a bill
    ''' loads its results into rptDetails and records its patient number, bill number and row index
    ''' in hidden fields. Those hidden fields are later read by the view and mail handlers. Both
    ''' handlers put the chosen result rows in Session("PrintData") before client script continues
    ''' the print or mail flow.
    ''' </summary>
    Dim _genFn As New GenFunction

#Region "Page Load "
    ''' <summary>
    ''' Runs on every request, but the date defaults, the rights table and the worklist binding
    ''' happen only on the first load; postbacks rely on control state and ViewState to keep them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs before anything else, so each request, postback or not, goes through the session
        ' check first.
        _genFn.CheckSession()
        If Not Page.IsPostBack Then
            Try

                ' A FrmPage value in the query string selects the worklist entry path; any value
                ' other than "WL" binds nothing and also skips the date defaults and LoadRights.
                If (Not IsNothing(Request("FrmPage"))) Then
                    If (Request("FrmPage") = "WL") Then
                        ' With a bill serial number, FillMainRepeater ignores the date boxes and
                        ' the search mode and filters on that one bill.
                        FillMainRepeater(Request("BmcSlno"))
                        ' No patient or bill number is passed here, so FillDetailRpeater keeps the
                        ' mail button hidden on this path.
                        FillDetailRpeater(Request("BmcSlno"), "", "", Request("Mainpro"), Request("Subpro"))
                    End If
                Else

                    Dim _labResultBll As New LabResultBLL
                    ' The number of days to look back comes from a setting read for the session's
                    ' HoCode. It sets how far back the default From date reaches.
                    Dim backdays As Integer = _labResultBll.GetLabBackdaysParameter(Session("HoCode"))

                    ' The From date is today minus the setting; with a setting of 7, From is seven
                    ' days before today and To is today. Both use the dd/MM/yyyy format that
                    ' FillMainRepeater parses.
                    txtFromDate.Value = Date.Now.AddDays(-backdays).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                    txtToDate.Value = Date.Now.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                    LoadRights()
                    ' Counts the rights rows whose CMENU_UNIQUEID matches that key, giving 0 when
                    ' the user lacks the right and 1 or more when present. LoadRights must have
                    ' run first, or ViewState("Rights") is empty and the cast fails into the
                    ' catch.
                    hidHideResultRight.Value = CType(ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_TO_VIEW_HIDDEN_RESU'").Count()

                End If

            Catch ex As Exception
                ' Any failure during first load, including the rights lookup, shows one generic
                ' message; the exception itself is not logged here.
                _genFn.RunScript(Me, "ShowError('Error','Something wrong happened ');", True)
            End Try

        End If
        ' Registered on every request, postbacks included, after the IsPostBack block.
        _genFn.RunScript(Me, "FrDate();ToDate();", False)
    End Sub


#End Region

#Region "Load Rights"
    ''' <summary>
    ''' Fetches the user's menu rows for the "LR" and "S" arguments and keeps them in ViewState, so
    ''' the table travels with the page across postbacks.
    ''' </summary>
    Private Sub LoadRights()
        Dim _menubll As New MenuBLL
        Dim tblMenu As New DataTable

        ' The user is identified by HoCode, UserCode and UserName read from session.
        tblMenu = _menubll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "LR", "S", "")

        ' Page_Load reads this key straight after the call, so the assignment must stay before
        ' that read.
        ViewState("Rights") = tblMenu



    End Sub
#End Region

#Region "Refresh "
    ''' <summary>
    ''' Does the same work as btnSearch_ServerClick: it normalises the patient number, then reruns
    ''' the search with the current form values.
    ''' </summary>
    Protected Sub btnrefresh_ServerClick(sender As Object, e As EventArgs) Handles btnrefresh.ServerClick
        If (txtPtNo.Value.Trim.Length > 0) Then
            Dim bLL As New PatientBLL
            ' The converted number is written back into the textbox before the search, so the SQL
            ' filter uses the converted form, not the raw input.
            txtPtNo.Value = bLL.PatientNumberConvert(txtPtNo.Value)
            hdnptno.Value = txtPtNo.Value

        End If
        ' Called with no argument, so the date range and search mode from the form apply.
        FillMainRepeater()
    End Sub

#End Region

#Region "Auto complete"
    ''' <summary>
    ''' Shared page method called from client script; it has no page instance and reads session
    ''' through HttpContext.Current. Type picks the lookup and sFilter holds the typed text. It
    ''' returns an HTML &lt;Ul&gt; list of links, an empty string when nothing matches or Type is
    ''' unknown, and "0" after an exception.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function LoadAjax(paramData As Dictionary(Of String, String)) As String

        Dim _roomBLL As New PAssessmentBLL()
        Dim tblDesc As New DataTable
        Dim sbResult As New StringBuilder
        Dim resultString As String
        sbResult.Append("")

        Try
            ' Values are JavaScript-string encoded first, then HTML-attribute encoded, because
            ' each sits inside a quoted JS argument inside an href attribute, and both layers must
            ' survive.
            Dim jsArg As Func(Of Object, String) = Function(value) HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value.ToString()))
            ' Splits the display text on the filter, case-insensitively and literally through
            ' Regex.Escape, HTML-encodes each piece and rejoins them with a red span. For "Alpha
            ' Clinic" and filter "cli" this yields "Alpha ", a red "cli", then "nic". The span
            ' shows the filter as typed, not the text's own casing.
            Dim markFilter As Func(Of Object, String) = Function(value) String.Join("<span style='color:red'>" + HttpUtility.HtmlEncode(paramData("sFilter")) + "</span>", Regex.Split(value.ToString(), Regex.Escape(paramData("sFilter")), RegexOptions.IgnoreCase).Select(Function(part) HttpUtility.HtmlEncode(part)))
            ' The Company, Insurence, Doctor and TestName branches differ only in the data source,
            ' the column names and the client function each link calls; only TestName adds a "No
            ' Data Found" entry on empty results.
            Dim lookupType As String = paramData("Type")
            If (lookupType = "Company") Then
                tblDesc = _roomBLL.GetCompanyName(paramData("sFilter"))
                If (tblDesc.Rows.Count > 0) Then
                    sbResult.AppendLine("<Ul>")
                End If

                For Each row As DataRow In tblDesc.Rows
                    sbResult.AppendLine("<li><a href=""javascript:InsertCompany('" & jsArg(row("CUC_NAME")) & "','" & jsArg(row("CU_CODE")) & "');"">" & markFilter(row("CUC_NAME")) & "</a></li>")
                Next
                If (tblDesc.Rows.Count > 0) Then
                    sbResult.AppendLine("</Ul>")
                End If

            ElseIf (lookupType = "Insurence") Then
                tblDesc = _roomBLL.GetInsurence(paramData("sFilter"))
                If (tblDesc.Rows.Count > 0) Then
                    sbResult.AppendLine("<Ul>")
                End If
                For Each row As DataRow In tblDesc.Rows
                    sbResult.AppendLine("<li><a href=""javascript:InsertInsurance('" & jsArg(row("InsuranceName")) & "','" & jsArg(row("InsuranceCode")) & "');"">" & markFilter(row("InsuranceName")) & "</a></li>")

                Next
                If (tblDesc.Rows.Count > 0) Then
                    sbResult.AppendLine("</Ul>")
                End If
            ElseIf (lookupType = "Doctor") Then
                Dim DoctorBll As New DoctorBLL
                Dim DoctorFilter As String = ""
                ' Unlike the other branches, this builds a contains-match filter here: the text is
                ' uppercased and single quotes are doubled, so "o'neil" becomes DOC_NAME like
                ' '%O''NEIL%'.
                DoctorFilter = " DOC_NAME like '%" & paramData("sFilter").ToUpper().Replace("'", "''") & "%' "
                tblDesc = DoctorBll.GetDatatable(DoctorFilter, "", "", "")
                If (tblDesc.Rows.Count > 0) Then
                    sbResult.AppendLine("<Ul>")
                End If
                For Each row As DataRow In tblDesc.Rows
                    sbResult.AppendLine("<li><a href=""javascript:InsertDoctor('" & jsArg(row("DocName")) & "','" & jsArg(row("DoCode")) & "');"">" & markFilter(row("DocName")) & "</a></li>")

                Next
                If (tblDesc.Rows.Count > 0) Then
                    sbResult.AppendLine("</Ul>")
                End If
            ElseIf (lookupType = "TestName") Then
                Dim _labResulltBll As New LabResultBLL
                ' Test names are looked up for the session's HoCode, so the list follows the
                ' logged-in user's context.
                tblDesc = _labResulltBll.GetTestNamesInLabResult(HttpContext.Current.Session("HoCode"), paramData("sFilter"))

                If (tblDesc.Rows.Count > 0) Then
                    sbResult.AppendLine("<Ul>")
                End If

                For Each row As DataRow In tblDesc.Rows
                    sbResult.AppendLine("<li><a href=""javascript:InsertTestName('" & jsArg(row("PDC_DESC")) & "','" & jsArg(row("pd_code")) & "');"">" & markFilter(row("PDC_DESC")) & "</a></li>")
                Next
                ' An empty test-name lookup still returns a list with one unlinked red entry,
                ' where the other types return an empty string.
                If (tblDesc.Rows.Count > 0) Then
                    sbResult.AppendLine("</Ul>")
                Else
                    sbResult.AppendLine("<Ul>")
                    sbResult.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                    sbResult.AppendLine("</Ul>")
                End If
            End If
            resultString = sbResult.ToString()

        Catch ex As Exception
            Dim _genFn As New GenFunction
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' 0 is converted to the string "0" because resultString is a String.
            resultString = 0
        End Try

        Return resultString
    End Function

#End Region


#Region "Bind Result"

#Region "Search Button press"
    ''' <summary>
    ''' Create SearchQuery
    ''' </summary>
    ''' <param name="bmcSlno">Bill Slno if called from worklist Send @space Always</param>
    ''' <remarks></remarks>
    Private Sub FillMainRepeater(Optional ByVal bmcSlno As String = "")
        ' Builds a string of AND clauses from the form and passes it, with a date range, to
        ' GetTestStatusBillDetails. Then it binds the bill list and clears the detail list. Empty
        ' date boxes show a warning and return without rebinding. An unparsable date throws into
        ' the catch, which logs it and shows the repeater error.
        Try
            Dim dt As DateTime
            Dim dtTo As DateTime
            Dim SqlQuery As String
            Dim searchOption As String = ""
            Dim _labResultBll As New LabResultBLL
            Dim tblDetails As New DataTable
            ' A non-blank serial number bypasses every form field: the filter is that one bill,
            ' and quotes are stripped.
            If (bmcSlno.Trim.Length > 0) Then
                SqlQuery = " " & _
                               "   and billmast.bmc_slno='" & bmcSlno.Trim.Replace("'", "") & "'  "
                ' The worklist path uses a fixed window from one year before today to one year
                ' after, so the user's date boxes do not affect it.
                dt = Date.Now.Date.AddYears(-1)
                dtTo = Date.Now.Date.AddYears(1)
            Else

                If (txtFromDate.Value.Trim.Length > 0) Then
                    ' ConvertToDate fills dt by reference in the dd/MM/yyyy format Page_Load
                    ' writes.
                    If Not _genFn.ConvertToDate(txtFromDate.Value.Trim, dt, "dd/MM/yyyy") Then
                        Throw New Exception("Invalid date format")
                    End If
                Else
                    _genFn.RunScript(Me, "ShowError('Warning','Please enter from date ');", True)
                    txtFromDate.Focus()
                    Exit Sub
                End If

                If (txtToDate.Value.Trim.Length > 0) Then
                    If Not _genFn.ConvertToDate(txtToDate.Value.Trim, dtTo, "dd/MM/yyyy") Then
                        Throw New Exception("Invalid date format")
                    End If
                Else
                    _genFn.RunScript(Me, "ShowError('Warning','Please enter to date ');", True)
                    txtToDate.Focus()
                    Exit Sub
                End If

                ' The mode picks the match style for every text filter: AW matches anywhere as
                ' '%v%', ED matches the end as '%v', EX is an exact '= v', and ST matches the
                ' start as 'v%'. Apart from that, the four cases build the same clauses in the
                ' same order.
                Select Case cmbSearch.Value.Trim
                    Case "AW"

                        ' Each clause starts with AND, so any subset of filters joins into one
                        ' conjunction whatever fields are blank.
                        SqlQuery = ""

                        If (txtPtNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "   AND billmast.PT_NO LIKE '%" & txtPtNo.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (txtBillNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "   AND bm_no LIKE '%" & txtBillNo.Value.Trim.Replace("'", "") & "%' "

                        End If

                        ' The customer, doctor, insurance and test filters need both the hidden
                        ' code picked from autocomplete and the visible text. Clearing the textbox
                        ' drops the filter even if the hidden code remains.
                        If (HidCustCode.Value.Trim.Length > 0 And txtCustomer.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "    AND billmast.cu_code LIKE '%" & HidCustCode.Value.Trim.Replace("'", "") & "%' "

                        End If

                        ' Patient name is uppercased and its quotes doubled rather than stripped,
                        ' so a name with an apostrophe still matches; the other fields have quotes
                        ' removed.
                        If (txtPtName.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "     AND upper(PTC_NAME) LIKE '%" & txtPtName.Value.Trim.ToUpper.Replace("'", "''") & "%' "

                        End If

                        If (HidDoctor.Value.Trim.Length > 0 And txtDoctor.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND billmast.DO_CODE LIKE '%" & HidDoctor.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (HidInsurance.Value.Trim.Length > 0 And txtInsurance.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND in_code LIKE '%" & HidInsurance.Value.Trim.Replace("'", "") & "%' "

                        End If

                        ' One of the two lab-outlet clauses is always added, so results are
                        ' limited to bills with testresult rows for the session's LbCode. When
                        ' checked, NVL counts a null TSC_ENTERED as 'N', so rows never marked
                        ' entered also count as pending.
                        If (chkpendingResult.Checked = True) Then
                            SqlQuery = SqlQuery & _
                               "       AND billmast.bmc_slno IN (SELECT bmc_slno FROM(testresult) WHERE NVL (TSC_ENTERED, 'N') = 'N' AND LABOUTLET = '" & Session("LbCode").Replace("'", "") & "') "

                        Else
                            SqlQuery = SqlQuery & _
                               "       AND billmast.bmc_slno IN (SELECT bmc_slno FROM(testresult) WHERE  LABOUTLET = '" & Session("LbCode").Replace("'", "") & "') "
                        End If

                        ' The test filter matches the sub-procedure code exactly in every mode and
                        ' is also scoped to the session's lab outlet.
                        If (HidTestname.Value.Trim.Length > 0 And txtTestName.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND bmc_slno IN (SELECT bmc_slno FROM testresult WHERE TSC_PDCODESUB = '" & HidTestname.Value.Trim.Replace("'", "") & "' AND LABOUTLET = '" & Session("LbCode").Replace("'", "") & "')  "
                        End If

                        If (txtpolicyNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND INS_POLICYNO LIKE '%" & txtpolicyNo.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (txtSampleNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      and  bmc_slno in (select TESTRESULT.BMC_SLNO from testresult where  testresult.SMC_SLNO LIKE '%" & txtSampleNo.Value.Trim.Replace("'", "") & "%') "

                        End If

                    ' ED places the wildcard only before the value, so "123" matches bill numbers
                    ' ending in 123.
                    Case "ED" ' End With

                        SqlQuery = ""

                        If (txtPtNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "   AND billmast.PT_NO LIKE '%" & txtPtNo.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (txtBillNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "   AND bm_no LIKE '%" & txtBillNo.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (HidCustCode.Value.Trim.Length > 0 And txtCustomer.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "    AND billmast.cu_code LIKE '%" & HidCustCode.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (txtPtName.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "     AND upper(PTC_NAME) LIKE '%" & txtPtName.Value.Trim.ToUpper.Replace("'", "''") & "' "

                        End If

                        If (HidDoctor.Value.Trim.Length > 0 And txtDoctor.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND billmast.DO_CODE LIKE '%" & HidDoctor.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (HidInsurance.Value.Trim.Length > 0 And txtInsurance.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND in_code LIKE '%" & HidInsurance.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (chkpendingResult.Checked = True) Then
                            SqlQuery = SqlQuery & _
                               "       AND billmast.bmc_slno IN (SELECT bmc_slno FROM(testresult) WHERE NVL (TSC_ENTERED, 'N') = 'N' AND LABOUTLET = '" & Session("LbCode").Replace("'", "") & "') "

                        Else
                            SqlQuery = SqlQuery & _
                               "       AND billmast.bmc_slno IN (SELECT bmc_slno FROM(testresult) WHERE  LABOUTLET = '" & Session("LbCode").Replace("'", "") & "') "
                        End If

                        If (HidTestname.Value.Trim.Length > 0 And txtTestName.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND bmc_slno IN (SELECT bmc_slno FROM testresult WHERE TSC_PDCODESUB = '" & HidTestname.Value.Trim.Replace("'", "") & "' AND LABOUTLET = '" & Session("LbCode").Replace("'", "") & "')  "
                        End If

                        If (txtpolicyNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND INS_POLICYNO LIKE '%" & txtpolicyNo.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (txtSampleNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      and  bmc_slno in (select TESTRESULT.BMC_SLNO from testresult where  testresult.SMC_SLNO LIKE '%" & txtSampleNo.Value.Trim.Replace("'", "") & "') "

                        End If


                    ' EX uses equality for every text field; patient name is still compared in
                    ' uppercase.
                    Case "EX"
                        SqlQuery = ""

                        If (txtPtNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "   AND billmast.PT_NO = '" & txtPtNo.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (txtBillNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "   AND bm_no = '" & txtBillNo.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (HidCustCode.Value.Trim.Length > 0 And txtCustomer.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "    AND billmast.cu_code = '" & HidCustCode.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (txtPtName.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "     AND upper(PTC_NAME) = '" & txtPtName.Value.Trim.ToUpper.Replace("'", "''") & "' "

                        End If

                        If (HidDoctor.Value.Trim.Length > 0 And txtDoctor.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND billmast.DO_CODE = '" & HidDoctor.Value.Trim().Replace("'", "") & "' "

                        End If

                        If (HidInsurance.Value.Trim.Length > 0 And txtInsurance.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND in_code = '" & HidInsurance.Value.Trim().Replace("'", "") & "' "

                        End If

                        If (chkpendingResult.Checked = True) Then
                            SqlQuery = SqlQuery & _
                               "       AND billmast.bmc_slno IN (SELECT bmc_slno FROM(testresult) WHERE NVL (TSC_ENTERED, 'N') = 'N' AND LABOUTLET = '" & Session("LbCode").Replace("'", "") & "') "

                        Else
                            SqlQuery = SqlQuery & _
                               "       AND billmast.bmc_slno IN (SELECT bmc_slno FROM(testresult) WHERE  LABOUTLET = '" & Session("LbCode").Replace("'", "") & "') "
                        End If

                        If (HidTestname.Value.Trim.Length > 0 And txtTestName.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND bmc_slno IN (SELECT bmc_slno FROM testresult WHERE TSC_PDCODESUB = '" & HidTestname.Value.Trim.Replace("'", "") & "' AND LABOUTLET = '" & Session("LbCode").Replace("'", "") & "')  "
                        End If

                        If (txtpolicyNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND INS_POLICYNO = '" & txtpolicyNo.Value.Trim.Replace("'", "") & "' "

                        End If

                        If (txtSampleNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      and  bmc_slno in (select TESTRESULT.BMC_SLNO from testresult where  testresult.SMC_SLNO = '" & txtSampleNo.Value.Trim.Replace("'", "") & "') "

                        End If

                    ' ST places the wildcard after the value, so "123" matches values beginning
                    ' with 123.
                    Case "ST"

                        SqlQuery = ""

                        If (txtPtNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "   AND billmast.PT_NO LIKE '" & txtPtNo.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (txtBillNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "   AND bm_no LIKE '" & txtBillNo.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (HidCustCode.Value.Trim.Length > 0 And txtCustomer.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "    AND billmast.cu_code LIKE '" & HidCustCode.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (txtPtName.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "     AND upper(PTC_NAME) LIKE '" & txtPtName.Value.Trim.ToUpper.Replace("'", "''") & "%' "

                        End If

                        If (HidDoctor.Value.Trim.Length > 0 And txtDoctor.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND billmast.DO_CODE LIKE '" & HidDoctor.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (HidInsurance.Value.Trim.Length > 0 And txtInsurance.Value.Trim.Length > 0) Then
                            ' In this mode only, the insurance code is qualified with the
                            ' PATINSURANCE table name.
                            SqlQuery = SqlQuery & _
                               "      AND PATINSURANCE.in_code LIKE '" & HidInsurance.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (chkpendingResult.Checked = True) Then
                            SqlQuery = SqlQuery & _
                               "       AND billmast.bmc_slno IN (SELECT bmc_slno FROM(testresult) WHERE NVL (TSC_ENTERED, 'N') = 'N' AND LABOUTLET = '" & Session("LbCode").Replace("'", "") & "') "

                        Else
                            SqlQuery = SqlQuery & _
                               "       AND billmast.bmc_slno IN (SELECT bmc_slno FROM(testresult) WHERE  LABOUTLET = '" & Session("LbCode").Replace("'", "") & "') "
                        End If

                        If (HidTestname.Value.Trim.Length > 0 And txtTestName.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND bmc_slno IN (SELECT bmc_slno FROM testresult WHERE TSC_PDCODESUB = '" & HidTestname.Value.Trim.Replace("'", "") & "' AND LABOUTLET = '" & Session("LbCode").Replace("'", "") & "')  "
                        End If

                        If (txtpolicyNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               "      AND INS_POLICYNO LIKE '" & txtpolicyNo.Value.Trim.Replace("'", "") & "%' "

                        End If

                        If (txtSampleNo.Value.Trim.Length > 0) Then
                            SqlQuery = SqlQuery & _
                               " and  bmc_slno in (select TESTRESULT.BMC_SLNO from testresult where  testresult.SMC_SLNO LIKE '" & txtSampleNo.Value.Trim.Replace("'", "") & "%') "

                        End If

                End Select

            End If

            ' The result list depends on HoCode from session, the parsed date range and the built
            ' clause text; the last two arguments are constants here.
            tblDetails = _labResultBll.GetTestStatusBillDetails(Session("HoCode"), dt, dtTo, SqlQuery, 0, "")
            If (tblDetails.Rows.Count > 0) Then
                RptTestStatusMainList.DataSource = tblDetails
                RptTestStatusMainList.DataBind()
                ' A new search clears the detail list, since its rows belonged to the previously
                ' selected bill.
                rptDetails.DataSource = Nothing
                rptDetails.DataBind()
                _genFn.RunScript(Me, "$('#divNoData').hide();", True)

            Else
                ' On no match both repeaters are emptied, so stale bills and results are not left
                ' on screen.
                RptTestStatusMainList.DataSource = Nothing
                RptTestStatusMainList.DataBind()
                _genFn.RunScript(Me, "ShowError('Warning',' No Result Found');", True)
                rptDetails.DataSource = Nothing
                rptDetails.DataBind()


            End If

        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Error','Error on load repeater');", True)
        End Try
    End Sub

#End Region

#End Region


#Region "Button click"

    ''' <summary>
    ''' Normalises the patient number through PatientBLL and mirrors it into hdnptno before
    ''' searching, in the same way as the refresh button.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(sender As Object, e As EventArgs) Handles btnSearch.ServerClick
        If (txtPtNo.Value.Trim.Length > 0) Then
            Dim bLL As New PatientBLL
            txtPtNo.Value = bLL.PatientNumberConvert(txtPtNo.Value)
            hdnptno.Value = txtPtNo.Value

        End If
        FillMainRepeater()
    End Sub

#End Region
    ''' <summary>
    ''' Formats a bound date value for display, returning an empty string for DBNull. Any other
    ''' non-date value fails the cast. The format is 12-hour with AM/PM and invariant culture, so
    ''' 14:05:09 shows as "02:05:09 PM".
    ''' </summary>
    Public Function NullCheckDate(myValue As Object) As String


        If IsDBNull(myValue) Then
            Return ""
        End If

        Return CType(myValue, DateTime).ToString("dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture)
    End Function
#Region "Bind Detailed Bill Repeaters "

    ''' <summary>
    ''' Handles clicks in the bill list. Every row is reset to the default style first, so only the
    ''' clicked row stays highlighted after the postback.
    ''' </summary>
    Protected Sub RptTestStatusMainList_ItemCommand(source As Object, e As RepeaterCommandEventArgs) Handles RptTestStatusMainList.ItemCommand

        For Each rpitem As RepeaterItem In RptTestStatusMainList.Items
            Dim TrRow As HtmlControls.HtmlTableRow
            TrRow = CType(rpitem.FindControl("TrRow"), HtmlControls.HtmlTableRow)
            TrRow.Style.Add("background-color", "rgba(243, 243, 243, 0.73)")
            TrRow.Style.Add("font-weight", "normal")
        Next

        If e.CommandName = "FILL" Then
            ' The command argument carries the bill serial number; the patient and bill numbers
            ' come from hidden inputs in the same repeater row.
            FillDetailRpeater(CStr(e.CommandArgument), CType(e.Item.FindControl("hidPtno"), HtmlControls.HtmlInputHidden).Value, CType(e.Item.FindControl("hidBmno"), HtmlControls.HtmlInputHidden).Value)
            ' Kept so client script and later postbacks know which bill is selected.
            hidBmcSlnoCommon.Value = CStr(e.CommandArgument)
            Dim TrRow As HtmlControls.HtmlTableRow
            TrRow = CType(e.Item.FindControl("TrRow"), HtmlControls.HtmlTableRow)
            TrRow.Style.Add("background-color", "rgba(255, 214, 139, 0.91)")
            TrRow.Style.Add("font-weight", "bold")
            ' The row index is stored so rptDetails_ItemCommand can move focus back to this row's
            ' txtHosp label after a view postback.
            hidRowNUm.Value = e.Item.ItemIndex
            Dim lblHosp As Web.UI.WebControls.Label = CType(e.Item.FindControl("txtHosp"), Web.UI.WebControls.Label)
            lblHosp.Focus()

        End If
    End Sub

    ''' <summary>
    ''' Loads the result rows for one bill in the session's lab outlet and binds them to rptDetails.
    ''' It also decides whether the mail button is shown. The hidden patient and bill numbers are
    ''' updated only when rows are found, so an empty result keeps the previous values.
    ''' </summary>
    Private Sub FillDetailRpeater(ByVal BmcSlno As String, Optional ByVal pt_no As String = "", Optional ByVal bm_no As String = "", Optional ByVal MainPdCode As String = "", Optional ByVal SubPdCode As String = "")
        Try
            Dim _labResultBll As New LabResultBLL
            Dim tblDetails As New DataTable
            ' Results are filtered by HoCode and LbCode from session as well as the bill serial
            ' number.
            tblDetails = _labResultBll.GetTestStatusResultDetails(Session("HoCode"), BmcSlno, Session("LbCode"), "")
            If (tblDetails.Rows.Count > 0) Then
                hidPtNo.Value = pt_no.Trim
                hidBmNo.Value = bm_no.Trim

                Dim patienyBL As New PatientBLL

                ' The mail button appears only when a patient number was passed and that patient
                ' exists with a non-null PTC_EMAIL. The email format is checked later, at send
                ' time.
                If (pt_no.Trim.Length > 0) Then
                    Dim tblPatient As New DataTable
                    tblPatient = patienyBL.GetPatientById(pt_no, "", "", "", "")
                    If tblPatient.Rows.Count = 0 OrElse IsDBNull(tblPatient.Rows(0)("PTC_EMAIL")) Then
                        _genFn.RunScript(Me, "$('#DivMailBtn').hide();", True)
                    Else
                        _genFn.RunScript(Me, "$('#DivMailBtn').show();", True)
                    End If
                Else
                    _genFn.RunScript(Me, "$('#DivMailBtn').hide();", True)
                End If


                _genFn.RunScript(Me, "$('#DivNoDetailData').hide();", True)
                rptDetails.DataSource = tblDetails
                rptDetails.DataBind()

            Else
                _genFn.RunScript(Me, "ShowError('Warning',' No Result Found');", True)
                rptDetails.DataSource = Nothing
                rptDetails.DataBind()

            End If

        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Error','Error on load detailed repeater');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the View command on a result row. It copies the row's hidden identifiers into a
    ''' one-row table, stores it in Session("PrintData") and asks the client to open the result
    ''' preview page. Missing required values throw; the catch logs the message and shows a generic
    ''' error.
    ''' </summary>
    Protected Sub rptDetails_ItemCommand(source As Object, e As RepeaterCommandEventArgs) Handles rptDetails.ItemCommand
        Try
            If e.CommandName = "View" Then
                Dim dt As New DataTable
                dt.Columns.Add("BmcSlno")
                dt.Columns.Add("BmcCnt")
                dt.Columns.Add("BmNo")
                dt.Columns.Add("PdCode")
                dt.Columns.Add("PdSubCode")
                dt.Columns.Add("REPTYPE")
                dt.Columns.Add("PGCODE")
                dt.Columns.Add("SMC_SLNO")

                Dim drow As DataRow
                drow = dt.NewRow

                ' Each of the seven required fields is checked before it is copied; the first
                ' blank one stops the view, and its message reaches only the log.
                If CType(e.Item.FindControl("HidBmcSlno"), HtmlControls.HtmlInputHidden).Value.Trim.Length <= 0 Then
                    Throw New Exception("Bill Sl# Not Found !'")
                End If
                drow("BmcSlno") = CType(e.Item.FindControl("HidBmcSlno"), HtmlControls.HtmlInputHidden).Value.Trim()

                If CType(e.Item.FindControl("hidBmcCnt"), HtmlControls.HtmlInputHidden).Value.Trim.Length <= 0 Then
                    Throw New Exception("BMC_CNT Not Found !")
                End If
                drow("BmcCnt") = CType(e.Item.FindControl("hidBmcCnt"), HtmlControls.HtmlInputHidden).Value.Trim()

                If CType(e.Item.FindControl("hidBmno"), HtmlControls.HtmlInputHidden).Value.Trim.Length <= 0 Then
                    Throw New Exception("Bill No Not Found !")
                End If
                drow("BmNo") = CType(e.Item.FindControl("hidBmno"), HtmlControls.HtmlInputHidden).Value.Trim()

                If CType(e.Item.FindControl("hidPdCode"), HtmlControls.HtmlInputHidden).Value.Trim.Length <= 0 Then
                    Throw New Exception("Result Main Procedure Not Found !")
                End If
                drow("PdCode") = CType(e.Item.FindControl("hidPdCode"), HtmlControls.HtmlInputHidden).Value.Trim()

                If CType(e.Item.FindControl("hidPdCodeSub"), HtmlControls.HtmlInputHidden).Value.Trim.Length <= 0 Then
                    Throw New Exception("Result Test Not Found !")
                End If
                drow("PdSubCode") = CType(e.Item.FindControl("hidPdCodeSub"), HtmlControls.HtmlInputHidden).Value.Trim()

                If CType(e.Item.FindControl("hidReporttype"), HtmlControls.HtmlInputHidden).Value.Trim.Length <= 0 Then
                    Throw New Exception("Result Type Not Found !")
                End If
                drow("REPTYPE") = CType(e.Item.FindControl("hidReporttype"), HtmlControls.HtmlInputHidden).Value.Trim()

                If CType(e.Item.FindControl("hidProGroup"), HtmlControls.HtmlInputHidden).Value.Trim.Length <= 0 Then
                    Throw New Exception("Procedure Group Not Found !")
                End If
                drow("PGCODE") = CType(e.Item.FindControl("hidProGroup"), HtmlControls.HtmlInputHidden).Value.Trim()

                ' The sample number is the only column copied without a check, so it may be empty.
                drow("SMC_SLNO") = CType(e.Item.FindControl("hidSmcSlno"), HtmlControls.HtmlInputHidden).Value.Trim()
                dt.Rows.Add(drow)

                ' This is the same session key and column layout that btnMailSend_ServerClick
                ' fills, so whichever handler ran last decides what the session holds.
                Session("PrintData") = dt
                If dt.Rows.Count > 0 Then
                    _genFn.RunScript(Me, "PrintPreview('ResultPrintPreview.aspx?Page=ResultPrint');", True)
                End If

                ' Val turns an empty hidRowNUm into 0, so the first bill row is focused when no
                ' row index was recorded.
                Dim lblHosp As Web.UI.WebControls.Label = CType(RptTestStatusMainList.Items(Val(hidRowNUm.Value.Trim)).FindControl("txtHosp"), Web.UI.WebControls.Label)
                lblHosp.Focus()
            End If

        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Error','Error on load view result ');", True)
        End Try

    End Sub

#End Region

#Region "Send Mail "

    ''' <summary>
    ''' Prepares a mail confirmation for the selected results. It checks the patient, collects the
    ''' ticked result rows, validates the patient's email, then fills DivMailConfirm with a summary
    ''' and opens the dialog. Every stop shows a warning script and leaves the dialog closed.
    ''' </summary>
    Protected Sub btnMailSend_ServerClick(sender As Object, e As EventArgs) Handles btnMailSend.ServerClick
        Try
            ' Comes from the value FillDetailRpeater stored when the bill was selected; it is
            ' blank if no bill with results was loaded.
            Dim pt_no As String = hidPtNo.Value.Trim
            If (pt_no.Trim.Length > 0) Then
                Dim sb As New StringBuilder
                Dim patienyBL As New PatientBLL
                Dim tblPatient As New DataTable
                tblPatient = patienyBL.GetPatientById(pt_no, "", "", "", "")
                If (tblPatient.Rows.Count > 0) Then
                    Dim tblResult As New DataTable
                    Dim dr As DataRow

                    tblResult.Columns.Add("BmcSlno")
                    tblResult.Columns.Add("BmcCnt")
                    tblResult.Columns.Add("BmNo")
                    tblResult.Columns.Add("PdCode")
                    tblResult.Columns.Add("PdSubCode")
                    tblResult.Columns.Add("REPTYPE")
                    tblResult.Columns.Add("PGCODE")
                    tblResult.Columns.Add("SMC_SLNO")

                    ' Only rows whose chkMail box is ticked are copied, using the same columns as
                    ' the View handler but with no check for blank values.
                    For Each row As RepeaterItem In rptDetails.Items
                        If (CType(row.FindControl("chkMail"), CheckBox).Checked = True) Then
                            dr = tblResult.NewRow
                            dr("BmcSlno") = CType(row.FindControl("HidBmcSlno"), HtmlControls.HtmlInputHidden).Value
                            dr("BmcCnt") = CType(row.FindControl("hidBmcCnt"), HtmlControls.HtmlInputHidden).Value
                            dr("BmNo") = CType(row.FindControl("hidBmno"), HtmlControls.HtmlInputHidden).Value
                            dr("PdCode") = CType(row.FindControl("hidPdCode"), HtmlControls.HtmlInputHidden).Value
                            dr("PdSubCode") = CType(row.FindControl("hidPdCodeSub"), HtmlControls.HtmlInputHidden).Value
                            dr("REPTYPE") = CType(row.FindControl("hidReporttype"), HtmlControls.HtmlInputHidden).Value
                            dr("PGCODE") = CType(row.FindControl("hidProGroup"), HtmlControls.HtmlInputHidden).Value
                            dr("SMC_SLNO") = CType(row.FindControl("hidSmcSlno"), HtmlControls.HtmlInputHidden).Value
                            tblResult.Rows.Add(dr)
                            tblResult.AcceptChanges()
                        End If
                    Next

                    ' The selection is stored in session before the email checks, so PrintData
                    ' holds these rows even when a later check stops the send.
                    If tblResult.Rows.Count > 0 Then
                        Session("PrintData") = tblResult
                    Else

                        ' With nothing ticked, the warning script also focuses the first row's
                        ' checkbox by its generated client id.
                        _genFn.RunScript(Me, "ShowError('Warning','Please select a result ');$('#rptDetails_chkMail_0').focus();", True)

                        Exit Sub
                    End If

                    ' A null email and a malformed email give different warnings; both end the
                    ' handler before any dialog HTML is built.
                    If (IsDBNull(tblPatient.Rows(0)("PTC_EMAIL"))) Then
                        _genFn.RunScript(Me, "ShowError('Warning','Email address is not set for patient ');", False)
                        Exit Sub
                    Else
                        If IsValidEmailFormat(tblPatient.Rows(0)("PTC_EMAIL")) = False Then
                            _genFn.RunScript(Me, "ShowError('Warning','Not a valid  email address');", False)
                            Exit Sub
                        End If

                    End If


                    ' Builds the confirmation markup with the patient name, number, email and bill
                    ' number, each HTML-encoded because they come from data and hidden fields.
                    sb.Append("<table cellspace='0' cellpading='0' style='width: 100%;margin-top: 33px;min-height: 214px;'>")
                    sb.Append("<tr>")
                    sb.Append("<td style='width:20%' ><b>Patient Name:</b></td>")
                    sb.Append("<td style='width:70%'><b style='color: rgba(0, 54, 194, 0.89);'>" & HttpUtility.HtmlEncode(tblPatient.Rows(0)("PTC_PTNAME")) & "</b></td>")
                    sb.Append("<td rowspan='3'><img src='img/email.png' style='  position: fixed;  margin-top: -44px;  margin-left: -52px;  border-radius: 72px;  border: 1px solid white;  box-shadow: -5px 5px 7px gray;'/></td>")
                    sb.Append("</tr>")
                    sb.Append("<tr>")
                    sb.Append("<td style='width:20%'><b>Patient#:</b></td>")
                    sb.Append("<td style='width:70%'><b style='color: rgba(0, 54, 194, 0.89);'>" & HttpUtility.HtmlEncode(tblPatient.Rows(0)("PT_NO")) & "</b></td>")
                    sb.Append("</tr>")
                    sb.Append("<tr>")
                    sb.Append("<td style='width:20%'><b>Email:</b></td>")
                    sb.Append("<td style='width:70%'><b style='color: rgba(0, 54, 194, 0.89);'>" & HttpUtility.HtmlEncode(tblPatient.Rows(0)("PTC_EMAIL")) & "</b></td>")
                    sb.Append("</tr>")
                    sb.Append("<tr>")
                    sb.Append("<td style='width:20%'><b>Bill#:</b></td>")
                    sb.Append("<td><b style='color: rgba(0, 54, 194, 0.89);'>" & HttpUtility.HtmlEncode(hidBmNo.Value.Trim()) & "</b></td>")
                    sb.Append("</tr>")
                    sb.Append("</table>")
                    sb.Append("<div style='width:100%; background-color: rgb(0, 114, 198);'>")
                    sb.Append("<div style='width: 100%; float: left;background-color: rgb(0, 114, 198);height: 30px;padding-top: 12px;margin-left: -6px;padding-left: 9px;'>")
                    sb.Append("<input type='button' id='btnSend' style=' float: left;' value='Send Mail' class='NewButton' title='click Here To Send Mail' />&nbsp;&nbsp;&nbsp;<input type='button' style='width: 17%; float: left;margin-left: 14px;' id='btnCancel' value='Cancel' class='NewButton' title='click Here To Cancel' />")
                    sb.Append("<div style='display:none;float: left;' id='DivSendingLoading'><img style='height: 18px;' src='../PP/img/loading.gif' id='imgloading' /><label>Sending Mail.....</label></div><div style='display:none;float: left;' id='DivSendingCompleted'>Sending Completed</div>")
                    sb.Append("</div></div>")

                    ' The markup replaces the container's content on each call, so an earlier
                    ' confirmation does not pile up.
                    DivMailConfirm.InnerHtml = sb.ToString()


                    _genFn.RunScript(Me, "OpenMailDialog();", True)
                Else
                    _genFn.RunScript(Me, "ShowError('Warning','Patient number not found in the bill');", False)
                End If
            Else
                _genFn.RunScript(Me, "ShowError('Warning','Patient number not found in the bill');", False)
            End If
        Catch ex As Exception
            _genFn.RunScript(Me, "ShowError('Error','Error occured ');", False)
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try


    End Sub

    ''' <summary>
    ''' Checks the shape of an address with one anchored regex; the DataRow value passed in is
    ''' converted to String on the call.
    ''' </summary>
    Function IsValidEmailFormat(ByVal s As String) As Boolean

        Return Regex.IsMatch(s, "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$")

    End Function
#End Region


End Class
