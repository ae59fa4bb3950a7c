Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Viewing and mailing a picked bill's results, through the served site and the data in seed.sql.
''' </summary>
Public Class ResultViewAndMailTests

    ''' <summary>
    ''' Mail must land in this folder for the mail test to find it, so it has to be the pickup
    ''' directory configured for the site; MAIL_DIR overrides the default.
    ''' </summary>
    Private Shared ReadOnly MailDir As String = If(Environment.GetEnvironmentVariable("MAIL_DIR"), "/tmp/labsite/mail")

    ''' <summary>
    ''' Widening the from date to 30 days back brings the bill into range. Raising its link's
    ''' postback then lists the bill's tests in rptDetails.
    ''' </summary>
    Private Shared Function BillPicked(ByVal billNo As String) As SiteClient
        Dim site As SiteClient = SiteClient.SignedIn()
        site.Fields("txtFromDate") = Date.Today.AddDays(-30).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        site.PostBack("btnSearch")
        site.PostBack(site.LinkTarget(billNo))
        Return site
    End Function

    ''' <summary>The form name of the test row's control whose id ends so.</summary>
    Private Shared Function RowField(ByVal site As SiteClient, ByVal row As Integer, ByVal id As String) As String
        ' The row index counts matches in page order, which assumes each test row renders that
        ' control once. Controls in the same row share the name prefix, so replacing the suffix
        ' gives a sibling control's name.
        Return Regex.Matches(site.Html, "name=""(rptDetails\$[^""]*\$" & id & ")""")(row).Groups(1).Value
    End Function

    <Fact>
    Public Sub ViewsEachResultInItsOwnWindow()
        Dim site As SiteClient = BillPicked("LB0001")
        site.PostBack(RowField(site, 0, "hidBmcCnt").Replace("hidBmcCnt", "lnkView"))
        ' The view postback only registers the preview script. The preview itself is a separate
        ' request, fetched the way the new window would fetch it.
        Assert.Contains("PrintPreview('ResultPrintPreview.aspx?Page=ResultPrint');", site.Html)
        Dim preview As String = site.Fetch("ResultPrintPreview.aspx?Page=ResultPrint")
        Assert.Matches("MARY O&#39;NEIL[\s\S]*LB0001[\s\S]*CHOLESTEROL</td>\s*<td>180</td>", preview)
        ' Only the viewed test appears, which shows each view replaces the session's picked rows
        ' instead of adding to them.
        Assert.DoesNotContain("TRIGLYCERIDES", preview)

        site.PostBack(RowField(site, 1, "hidBmcCnt").Replace("hidBmcCnt", "lnkView"))
        preview = site.Fetch("ResultPrintPreview.aspx?Page=ResultPrint")
        Assert.Matches("TRIGLYCERIDES</td>\s*<td>150</td>", preview)
        Assert.DoesNotContain("CHOLESTEROL", preview)
    End Sub

    <Fact>
    Public Sub ViewNeedsTheRowsKeys()
        Dim site As SiteClient = BillPicked("LB0001")
        ' Blanking the row's hidden BmcCnt key makes the view fail with an error, and no preview
        ' is opened.
        site.Fields(RowField(site, 0, "hidBmcCnt")) = ""
        site.PostBack(RowField(site, 0, "hidBmcCnt").Replace("hidBmcCnt", "lnkView"))
        Assert.Contains("ShowError('Error','Error on load view result ');", site.Html)
        Assert.DoesNotContain("PrintPreview('", site.Html)
    End Sub

    <Fact>
    Public Sub MailsCheckedResultsToThePatient()
        Dim site As SiteClient = BillPicked("LB0001")
        site.Fields(RowField(site, 0, "chkMail")) = "on"
        site.Fields(RowField(site, 1, "chkMail")) = "on"
        site.PostBack("btnMailSend")
        Assert.Contains("OpenMailDialog();", site.Html)
        Assert.Matches("MARY O&#39;NEIL[\s\S]*00000123[\s\S]*mary@example.com[\s\S]*LB0001[\s\S]*id='btnSend'", site.Html)

        ' The folder is listed before sending so the new message can be found by set difference.
        ' Single also asserts that exactly one message was written.
        Dim before As String() = Directory.GetFiles(MailDir)
        ' This POST stands in for the send button in the mail dialog.
        Assert.Equal("Sent", site.Fetch("ResultPrintPreview.aspx?Page=ResultMail", True))
        Dim mail As String = File.ReadAllText(Directory.GetFiles(MailDir).Except(before).Single())
        Assert.Contains("To: mary@example.com", mail)
        Assert.Matches("CHOLESTEROL</td>\s*<td>180</td>[\s\S]*TRIGLYCERIDES</td>\s*<td>150</td>", mail)
    End Sub

    ''' <summary>
    ''' Each case expects one warning and no dialog: no result checked, a patient without an email
    ''' address, and a patient with an invalid address.
    ''' </summary>
    <Theory>
    <InlineData("LB0001", False, "ShowError('Warning','Please select a result ');")>
    <InlineData("LB0002", True, "ShowError('Warning','Email address is not set for patient ');")>
    <InlineData("LB0103", True, "ShowError('Warning','Not a valid  email address');")>
    Public Sub MailWarnsWithoutAResultOrAddress(ByVal billNo As String, ByVal check As Boolean, ByVal warning As String)
        Dim site As SiteClient = BillPicked(billNo)
        If (check) Then
            site.Fields(RowField(site, 0, "chkMail")) = "on"
        End If
        site.PostBack("btnMailSend")
        Assert.Contains(warning, site.Html)
        Assert.DoesNotContain("OpenMailDialog();", site.Html)
    End Sub

End Class
