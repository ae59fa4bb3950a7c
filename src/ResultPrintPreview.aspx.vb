Imports Cylaza.Mediware.CAS.Domain

Imports System.Configuration
Imports System.Net.Configuration
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI


Partial Class LabResult_ResultPrintPreview
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' One GenFunction instance is shared by the session check in Page_Load and the error logging
    ''' in Render.
    ''' </summary>
    Dim _genFn As New GenFunction

#Region "Page Load "
    ''' <summary>
    ''' Shows the results that Session("PrintData") names; Page=ResultMail mails the same rendering to the patient.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session check runs before anything reads Session("HoCode") or Session("PrintData").
        _genFn.CheckSession()
        Dim _labResultBll As New LabResultBLL
        Dim tblResult As New DataTable
        ' The picked rows, with BmcSlno and BmcCnt columns, come from the session. When there are
        ' none, the repeater is bound to an empty table.
        Dim tblPrint As DataTable = CType(Session("PrintData"), DataTable)

        If (Not IsNothing(tblPrint)) Then
            For Each row As DataRow In tblPrint.Rows
                ' There is one query per picked row. Merge copies the first result's columns into
                ' the empty table and appends later rows, so the output follows the order of
                ' PrintData.
                tblResult.Merge(_labResultBll.GetResultForPrint(Session("HoCode"), row("BmcSlno"), row("BmcCnt")))
            Next
        End If
        rptResult.DataSource = tblResult
        rptResult.DataBind()
    End Sub
#End Region

#Region "Send Mail "
    Protected Overrides Sub Render(writer As HtmlTextWriter)
        ' Every request except Page=ResultMail renders to the browser in the normal way.
        If (Request("Page") <> "ResultMail") Then
            MyBase.Render(writer)
            Exit Sub
        End If

        Try
            ' Load runs before Render in the same request, so the data source bound in Page_Load
            ' is still set here.
            Dim tblResult As DataTable = CType(rptResult.DataSource, DataTable)
            Dim html As New IO.StringWriter
            ' The page is rendered into a string rather than to the response, so the mail body is
            ' the same HTML that the preview shows.
            MyBase.Render(New HtmlTextWriter(html))

            Using mail As New MailMessage()
                ' The address and bill number are taken from the first row only. With no rows,
                ' Rows(0) throws and the Catch block handles it.
                mail.To.Add(tblResult.Rows(0)("PTC_EMAIL").ToString())
                mail.Subject = "Test results, Bill# " & tblResult.Rows(0)("BM_NO").ToString()
                mail.Body = html.ToString()
                mail.IsBodyHtml = True
                ' Mono's SmtpClient reads the host from web.config but not the delivery method and pickup folder.
                Dim smtpSettings As SmtpSection = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
                Dim smtp As New SmtpClient
                smtp.DeliveryMethod = smtpSettings.DeliveryMethod
                ' With a pickup-directory delivery method, the message is written as a file into
                ' that folder instead of being sent over the network.
                smtp.PickupDirectoryLocation = smtpSettings.SpecifiedPickupDirectory.PickupDirectoryLocation
                smtp.Send(mail)
            End Using
            ' The caller gets the plain text "Sent" in place of the page.
            writer.Write("Sent")

        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On failure the error is logged, and the caller gets status 500 with "Mail not sent"
            ' instead of the page.
            Response.StatusCode = 500
            writer.Write("Mail not sent")
        End Try
    End Sub
#End Region

End Class
