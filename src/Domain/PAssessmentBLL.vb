Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Partial-name lookups for customers and insurers.
    ''' </summary>
    Public Class PAssessmentBLL

        Public Function GetCompanyName(ByVal filter As String) As DataTable
            ' The filter is wrapped in % on the database side, so it can match anywhere in the
            ' name, and an empty filter lists every customer, sorted by name.
            Return DataAccess.GetDataTable("SELECT CUC_NAME, CU_CODE FROM customer WHERE CUC_NAME LIKE CONCAT('%', @Filter, '%') ORDER BY CUC_NAME", New MySqlParameter("@Filter", filter))
        End Function

        Public Function GetInsurence(ByVal filter As String) As DataTable
            ' The columns are renamed to InsuranceName and InsuranceCode. Matching works the same
            ' way as in GetCompanyName.
            Return DataAccess.GetDataTable("SELECT INC_NAME AS InsuranceName, IN_CODE AS InsuranceCode FROM insurance WHERE INC_NAME LIKE CONCAT('%', @Filter, '%') ORDER BY INC_NAME", New MySqlParameter("@Filter", filter))
        End Function

    End Class

End Namespace
