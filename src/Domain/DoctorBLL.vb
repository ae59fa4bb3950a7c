Namespace Cylaza.Mediware.CAS.Domain

    Public Class DoctorBLL

        ''' <summary>
        ''' Doctors that meet the caller's condition on the doctor table.
        ''' </summary>
        Public Function GetDatatable(ByVal filter As String, ByVal orderBy As String, ByVal hoCode As String, ByVal userCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DOC_NAME AS DocName, DO_CODE AS DoCode FROM doctor WHERE " & filter & " ORDER BY DOC_NAME")
        End Function

    End Class

End Namespace
