Imports System.Configuration
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        ''' <summary>
        ''' A patient number typed without its leading zeros comes back zero-padded to the stored width.
        ''' </summary>
        Public Function PatientNumberConvert(ByVal ptNo As String) As String
            ' Trimming comes first so that surrounding spaces neither fail the digits-only test
            ' nor count toward the width.
            ptNo = ptNo.Trim()
            If (Regex.IsMatch(ptNo, "^[0-9]+$")) Then
                ' Only a value made entirely of digits is padded; with a width of 8, "123" becomes
                ' "00000123". A value already at or over the width is left as it is, and any value
                ' with a non-digit is returned only trimmed.
                Return ptNo.PadLeft(CInt(ConfigurationManager.AppSettings("PatientNumberLength")), "0"c)
            End If
            Return ptNo
        End Function

        Public Function GetPatientById(ByVal ptNo As String, ByVal ptName As String, ByVal mobile As String, ByVal email As String, ByVal hoCode As String) As DataTable
            ' The number has to match exactly, so a number typed without its zeros finds nothing
            ' unless it goes through PatientNumberConvert first.
            Return DataAccess.GetDataTable("SELECT PT_NO, PTC_PTNAME, PTC_EMAIL FROM patient WHERE PT_NO = @PtNo", New MySqlParameter("@PtNo", ptNo))
        End Function

    End Class

End Namespace
