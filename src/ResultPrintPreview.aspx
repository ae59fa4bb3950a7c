<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="ResultPrintPreview.aspx.vb" Inherits="LabResult_ResultPrintPreview" %>

<!DOCTYPE html>
<html>
<head>
    <title>Test Result</title>
    <style>
        body { font-family: Arial, sans-serif; font-size: 13px; }
        table { border-collapse: collapse; width: 100%; }
        th, td { border: 1px solid #999; padding: 4px 8px; text-align: left; }
    </style>
</head>
<body>
    <h2>Test Result</h2>
    <table>
        <tr><th>Patient#</th><th>Patient Name</th><th>Bill#</th><th>Bill Date</th><th>Test</th><th>Result</th><th>Unit</th><th>Result Date</th></tr>
        <asp:Repeater ID="rptResult" runat="server">
            <ItemTemplate>
                <tr>
                    <td><%# HttpUtility.HtmlEncode(Eval("PT_NO")) %></td>
                    <td><%# HttpUtility.HtmlEncode(Eval("PTC_PTNAME")) %></td>
                    <td><%# HttpUtility.HtmlEncode(Eval("BM_NO")) %></td>
                    <td><%# HttpUtility.HtmlEncode(Eval("BMD_DATE", "{0:dd/MM/yyyy}")) %></td>
                    <td><%# HttpUtility.HtmlEncode(Eval("PDC_DESC")) %></td>
                    <td><%# HttpUtility.HtmlEncode(Eval("TSC_RESULT")) %></td>
                    <td><%# HttpUtility.HtmlEncode(Eval("TSC_UNIT")) %></td>
                    <td><%# HttpUtility.HtmlEncode(Eval("TSD_RESULTDATE", "{0:dd/MM/yyyy hh:mm tt}")) %></td>
                </tr>
            </ItemTemplate>
        </asp:Repeater>
    </table>
</body>
</html>
