<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="TestResultSearch.aspx.vb" Inherits="LabResult_TestResultSearch" %>

<!DOCTYPE html>
<html>
<head runat="server">
    <title>Test Result Search</title>
    <link rel="stylesheet" href="node_modules/jquery-ui/dist/themes/base/jquery-ui.min.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/jquery-ui/dist/jquery-ui.min.js"></script>
    <style>
        body { font-family: Arial, sans-serif; font-size: 13px; }
        .filter td { padding: 2px 6px; }
        .lookup { position: relative; }
        .lookup-list { position: absolute; z-index: 10; background: #fff; border: 1px solid #999; display: none; }
        .lookup-list ul { list-style: none; margin: 0; padding: 2px 6px; }
        .grid { border-collapse: collapse; width: 100%; margin-top: 8px; }
        .grid th, .grid td { border: 1px solid #ccc; padding: 3px 6px; text-align: left; }
        #DivMailConfirm { display: none; position: fixed; top: 20%; left: 30%; width: 40%; background: #fff; border: 1px solid #0072c6; padding: 6px; z-index: 20; }
    </style>
    <script>
        function ShowError(kind, text) {
            $('<div></div>').text(text).dialog({ title: kind, modal: true, buttons: { OK: function () { $(this).dialog('close'); } } });
        }
        function FrDate() { $('#txtFromDate').datepicker({ dateFormat: 'dd/mm/yy' }); }
        function ToDate() { $('#txtToDate').datepicker({ dateFormat: 'dd/mm/yy' }); }
        function PrintPreview(url) { window.open(url, '_blank'); }
        function OpenMailDialog() { $('#DivMailConfirm').show(); }
        $(document).on('click', '#btnCancel', function () { $('#DivMailConfirm').hide(); });
        $(document).on('click', '#btnSend', function () {
            $('#DivSendingLoading').show();
            $.post('ResultPrintPreview.aspx?Page=ResultMail')
                .done(function () { $('#DivSendingCompleted').show(); })
                .fail(function () { ShowError('Error', 'Mail not sent'); })
                .always(function () { $('#DivSendingLoading').hide(); });
        });

        // Lookup boxes: the text box, its hidden code, the list under it and the LoadAjax type.
        var lookups = { txtCustomer: ['HidCustCode', 'Company'], txtInsurance: ['HidInsurance', 'Insurence'], txtDoctor: ['HidDoctor', 'Doctor'], txtTestName: ['HidTestname', 'TestName'] };
        function PickLookup(box, name, code) {
            $('#' + box).val(name);
            $('#' + lookups[box][0]).val(code);
            $('#' + box + 'List').hide();
        }
        function InsertCompany(name, code) { PickLookup('txtCustomer', name, code); }
        function InsertInsurance(name, code) { PickLookup('txtInsurance', name, code); }
        function InsertDoctor(name, code) { PickLookup('txtDoctor', name, code); }
        function InsertTestName(name, code) { PickLookup('txtTestName', name, code); }
        $(document).on('keyup', '#txtCustomer, #txtInsurance, #txtDoctor, #txtTestName', function () {
            var box = this.id, filter = $(this).val();
            $('#' + lookups[box][0]).val('');
            if (filter.length === 0) { $('#' + box + 'List').hide(); return; }
            PageMethods.LoadAjax({ Type: lookups[box][1], sFilter: filter }, function (html) {
                $('#' + box + 'List').html(html).toggle(html.length > 0);
            });
        });
    </script>
</head>
<body>
    <form id="DischargeRequest" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
        <asp:UpdateProgress ID="UpdateProgess1" runat="server">
            <ProgressTemplate>Loading...</ProgressTemplate>
        </asp:UpdateProgress>
        <h2>Test Result Search</h2>
        <asp:UpdatePanel ID="upd1" runat="server">
            <ContentTemplate>
                <input type="hidden" id="hidHideResultRight" runat="server" />
                <input type="hidden" id="hidRowNUm" runat="server" />
                <table class="filter">
                    <tr>
                        <td>Patient#</td>
                        <td><input type="text" id="txtPtNo" runat="server" /></td>
                        <td>Customer</td>
                        <td class="lookup"><input type="text" id="txtCustomer" runat="server" autocomplete="off" /><input type="hidden" id="HidCustCode" runat="server" /><div id="txtCustomerList" class="lookup-list"></div></td>
                        <td>Bill#</td>
                        <td><input type="text" id="txtBillNo" runat="server" /></td>
                    </tr>
                    <tr>
                        <td>Patient Name</td>
                        <td><input type="text" id="txtPtName" runat="server" /></td>
                        <td>Insurance</td>
                        <td class="lookup"><input type="text" id="txtInsurance" runat="server" autocomplete="off" /><input type="hidden" id="HidInsurance" runat="server" /><div id="txtInsuranceList" class="lookup-list"></div></td>
                        <td>Sample#</td>
                        <td><input type="text" id="txtSampleNo" runat="server" /></td>
                    </tr>
                    <tr>
                        <td>Doctor</td>
                        <td class="lookup"><input type="text" id="txtDoctor" runat="server" autocomplete="off" /><input type="hidden" id="HidDoctor" runat="server" /><div id="txtDoctorList" class="lookup-list"></div></td>
                        <td>Policy#</td>
                        <td><input type="text" id="txtpolicyNo" runat="server" /></td>
                        <td>Test Name</td>
                        <td class="lookup"><input type="text" id="txtTestName" runat="server" autocomplete="off" /><input type="hidden" id="HidTestname" runat="server" /><div id="txtTestNameList" class="lookup-list"></div></td>
                    </tr>
                    <tr>
                        <td>From</td>
                        <td><input type="text" id="txtFromDate" runat="server" /></td>
                        <td>To</td>
                        <td><input type="text" id="txtToDate" runat="server" /></td>
                        <td>Match</td>
                        <td>
                            <select id="cmbSearch" runat="server">
                                <option value="AW">Anywhere</option>
                                <option value="ST">Starts with</option>
                                <option value="ED">Ends with</option>
                                <option value="EX">Exact</option>
                            </select>
                        </td>
                    </tr>
                    <tr>
                        <td colspan="6">
                            <label><input type="checkbox" id="chkpendingResult" runat="server" /> Pending results only</label>
                            <button type="button" id="btnSearch" runat="server">Search</button>
                        </td>
                    </tr>
                </table>
                <table class="grid">
                    <tr><th>Hospital</th><th>Bill#</th><th>Date</th><th>Patient#</th><th>Patient Name</th><th>Customer</th><th>Doctor</th></tr>
                    <asp:Repeater ID="RptTestStatusMainList" runat="server">
                        <ItemTemplate>
                            <tr id="TrRow" runat="server">
                                <td><asp:Label ID="txtHosp" runat="server" Text='<%# Eval("HO_CODE") %>' /></td>
                                <td><asp:LinkButton ID="lnkBill" runat="server" CommandName="FILL" CommandArgument='<%# Eval("BMC_SLNO") %>' Text='<%# Eval("BM_NO") %>' /></td>
                                <td><%# NullCheckDate(Eval("BMD_DATE")) %></td>
                                <td><%# Eval("PT_NO") %>
                                    <input type="hidden" id="hidPtno" runat="server" value='<%# Eval("PT_NO") %>' />
                                    <input type="hidden" id="hidBmno" runat="server" value='<%# Eval("BM_NO") %>' /></td>
                                <td><%# HttpUtility.HtmlEncode(Eval("PTC_NAME")) %></td>
                                <td><%# HttpUtility.HtmlEncode(Eval("CUC_NAME")) %></td>
                                <td><%# HttpUtility.HtmlEncode(Eval("DOC_NAME")) %></td>
                            </tr>
                        </ItemTemplate>
                    </asp:Repeater>
                </table>
                <div id="divNoData" <%= If(RptTestStatusMainList.Items.Count > 0, "style='display: none'", "") %>>No bills to show</div>
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <input type="hidden" id="hidPtNo" runat="server" />
                <input type="hidden" id="hidBmNo" runat="server" />
                <table class="grid">
                    <tr><th>Mail</th><th>Test</th><th>Sample#</th><th>Sample Date</th><th>Result Date</th><th>Entered</th><th></th></tr>
                    <asp:Repeater ID="rptDetails" runat="server">
                        <ItemTemplate>
                            <tr>
                                <td><asp:CheckBox ID="chkMail" runat="server" Visible='<%# Eval("TSC_HIDE").ToString() <> "Y" OrElse Val(hidHideResultRight.Value) > 0 %>' />
                                    <input type="hidden" id="HidBmcSlno" runat="server" value='<%# Eval("BMC_SLNO") %>' />
                                    <input type="hidden" id="hidBmcCnt" runat="server" value='<%# Eval("BMC_CNT") %>' />
                                    <input type="hidden" id="hidBmno" runat="server" value='<%# Eval("BM_NO") %>' />
                                    <input type="hidden" id="hidPdCode" runat="server" value='<%# Eval("PD_CODE") %>' />
                                    <input type="hidden" id="hidPdCodeSub" runat="server" value='<%# Eval("TSC_PDCODESUB") %>' />
                                    <input type="hidden" id="hidReporttype" runat="server" value='<%# Eval("TSC_REPTYPE") %>' />
                                    <input type="hidden" id="hidProGroup" runat="server" value='<%# Eval("PG_CODE") %>' />
                                    <input type="hidden" id="hidSmcSlno" runat="server" value='<%# Eval("SMC_SLNO") %>' /></td>
                                <td><%# HttpUtility.HtmlEncode(Eval("PDC_DESC")) %></td>
                                <td><%# Eval("SMC_SLNO") %></td>
                                <td><%# NullCheckDate(Eval("TSD_SAMPLEDATE")) %></td>
                                <td><%# NullCheckDate(Eval("TSD_RESULTDATE")) %></td>
                                <td><%# Eval("TSC_ENTERED") %></td>
                                <td><asp:LinkButton ID="lnkView" runat="server" CommandName="View" Text="View" Visible='<%# Eval("TSC_HIDE").ToString() <> "Y" OrElse Val(hidHideResultRight.Value) > 0 %>' /></td>
                            </tr>
                        </ItemTemplate>
                    </asp:Repeater>
                </table>
                <div id="DivNoDetailData" <%= If(rptDetails.Items.Count > 0, "style='display: none'", "") %>>Pick a bill to see its tests</div>
                <input type="hidden" id="hidBmcSlnoCommon" runat="server" />
                <div id="DivMailBtn" <%= If(rptDetails.Items.Count > 0, "", "style='display: none'") %>><input type="button" id="btnMailSend" runat="server" value="Mail" /></div>
                <div id="DivMailConfirm" runat="server"></div>
                <input type="button" id="btnrefresh" runat="server" value="Refresh" />
                <input type="hidden" id="hdnptno" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
