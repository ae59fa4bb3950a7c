Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Holds the lab result page queries. Each one is limited to a single hospital code and runs
    ''' through DataAccess.GetDataTable, with the caller's values bound as MySQL parameters.
    ''' </summary>
    Public Class LabResultBLL

        ''' <summary>
        ''' How many days back the lab result search starts for the hospital.
        ''' </summary>
        Public Function GetLabBackdaysParameter(ByVal hoCode As String) As Integer
            ' If labparam has more than one row for the hospital, only the first row returned is
            ' read.
            Dim tbl As DataTable = DataAccess.GetDataTable("SELECT LAB_BACKDAYS FROM labparam WHERE HO_CODE = @HoCode", New MySqlParameter("@HoCode", hoCode))
            If (tbl.Rows.Count > 0) Then
                Return CInt(tbl.Rows(0)("LAB_BACKDAYS"))
            End If
            ' When the hospital has no labparam row the search goes back zero days, so it starts
            ' from today.
            Return 0
        End Function

        ''' <summary>
        ''' Tests that have results in the hospital whose name holds the filter.
        ''' </summary>
        Public Function GetTestNamesInLabResult(ByVal hoCode As String, ByVal filter As String) As DataTable
            ' The joins keep only tests that have a result on a bill of this hospital, and
            ' DISTINCT leaves one row per test however many bills carry it. The database wraps the
            ' filter in %, so it can match anywhere in the name; an empty filter lists every
            ' resulted test, and % or _ typed by the user still act as wildcards. The description
            ' is found through the sub-test code TSC_PDCODESUB, not PD_CODE.
            Return DataAccess.GetDataTable("SELECT DISTINCT prodesc.PDC_DESC, prodesc.PD_CODE AS pd_code FROM prodesc " &
                "JOIN testresult ON testresult.TSC_PDCODESUB = prodesc.PD_CODE " &
                "JOIN billmast ON billmast.BMC_SLNO = testresult.BMC_SLNO " &
                "WHERE billmast.HO_CODE = @HoCode AND prodesc.PDC_DESC LIKE CONCAT('%', @Filter, '%') ORDER BY prodesc.PDC_DESC",
                New MySqlParameter("@HoCode", hoCode), New MySqlParameter("@Filter", filter))
        End Function

        ''' <summary>
        ''' The hospital's bills dated from fromDate to toDate (whole days), narrowed by the caller's SQL condition.
        ''' </summary>
        ''' <param name="sqlQuery">Conditions starting with AND, on billmast, PTC_NAME and PATINSURANCE</param>
        Public Function GetTestStatusBillDetails(ByVal hoCode As String, ByVal fromDate As DateTime, ByVal toDate As DateTime, ByVal sqlQuery As String, ByVal rowLimit As Integer, ByVal orderBy As String) As DataTable
            ' The upper bound is exclusive and set to the day after toDate, and both dates lose
            ' their time part. For example, from 01/03 to 05/03 becomes BMD_DATE >= 01/03 00:00
            ' and < 06/03 00:00, which takes in all of 05/03. sqlQuery is appended as it stands
            ' after the fixed conditions. A bill with several PATINSURANCE rows appears once for
            ' each of them. Rows come newest bill date first, then by bill number.
            Return DataAccess.GetDataTable("SELECT billmast.BMC_SLNO, billmast.BM_NO, billmast.BMD_DATE, billmast.PT_NO, billmast.PTC_NAME, billmast.HO_CODE, " &
                "customer.CUC_NAME, doctor.DOC_NAME FROM billmast " &
                "LEFT JOIN PATINSURANCE ON PATINSURANCE.PT_NO = billmast.PT_NO " &
                "LEFT JOIN customer ON customer.CU_CODE = billmast.CU_CODE " &
                "LEFT JOIN doctor ON doctor.DO_CODE = billmast.DO_CODE " &
                "WHERE billmast.HO_CODE = @HoCode AND billmast.BMD_DATE >= @FromDate AND billmast.BMD_DATE < @ToDate " &
                sqlQuery & " ORDER BY billmast.BMD_DATE DESC, billmast.BM_NO",
                New MySqlParameter("@HoCode", hoCode), New MySqlParameter("@FromDate", fromDate.Date), New MySqlParameter("@ToDate", toDate.Date.AddDays(1)))
        End Function

        ''' <summary>
        ''' The bill's tests at the lab outlet.
        ''' </summary>
        Public Function GetTestStatusResultDetails(ByVal hoCode As String, ByVal bmcSlno As String, ByVal lbCode As String, ByVal orderBy As String) As DataTable
            ' BMC_SLNO with BMC_CNT identifies one test row, and that pair is what
            ' GetResultForPrint takes. Because prodesc is a LEFT JOIN, a test with no description
            ' row is still listed, with a null PDC_DESC. TSC_HIDE is returned so the caller can
            ' decide what to show.
            Return DataAccess.GetDataTable("SELECT testresult.BMC_SLNO, testresult.BMC_CNT, billmast.BM_NO, testresult.PD_CODE, testresult.TSC_PDCODESUB, " &
                "testresult.TSC_REPTYPE, testresult.PG_CODE, testresult.SMC_SLNO, prodesc.PDC_DESC, testresult.TSC_ENTERED, " &
                "testresult.TSD_SAMPLEDATE, testresult.TSD_RESULTDATE, testresult.TSC_HIDE FROM testresult " &
                "JOIN billmast ON billmast.BMC_SLNO = testresult.BMC_SLNO " &
                "LEFT JOIN prodesc ON prodesc.PD_CODE = testresult.TSC_PDCODESUB " &
                "WHERE billmast.HO_CODE = @HoCode AND testresult.BMC_SLNO = @BmcSlno AND testresult.LABOUTLET = @LbCode ORDER BY testresult.BMC_CNT",
                New MySqlParameter("@HoCode", hoCode), New MySqlParameter("@BmcSlno", bmcSlno), New MySqlParameter("@LbCode", lbCode))
        End Function

        ''' <summary>
        ''' One test of a bill with its result, the bill and the patient, for printing or mailing.
        ''' </summary>
        Public Function GetResultForPrint(ByVal hoCode As String, ByVal bmcSlno As String, ByVal bmcCnt As String) As DataTable
            ' The patient and description are LEFT JOINs, so a bill without a patient row still
            ' returns its result, with null name and email. With an unknown key pair the table
            ' comes back empty.
            Return DataAccess.GetDataTable("SELECT billmast.PT_NO, patient.PTC_PTNAME, patient.PTC_EMAIL, billmast.BM_NO, billmast.BMD_DATE, " &
                "prodesc.PDC_DESC, testresult.TSC_RESULT, testresult.TSC_UNIT, testresult.TSD_RESULTDATE FROM testresult " &
                "JOIN billmast ON billmast.BMC_SLNO = testresult.BMC_SLNO " &
                "LEFT JOIN patient ON patient.PT_NO = billmast.PT_NO " &
                "LEFT JOIN prodesc ON prodesc.PD_CODE = testresult.TSC_PDCODESUB " &
                "WHERE billmast.HO_CODE = @HoCode AND testresult.BMC_SLNO = @BmcSlno AND testresult.BMC_CNT = @BmcCnt",
                New MySqlParameter("@HoCode", hoCode), New MySqlParameter("@BmcSlno", bmcSlno), New MySqlParameter("@BmcCnt", bmcCnt))
        End Function

    End Class

End Namespace
