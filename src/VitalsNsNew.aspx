<%@ Page Language="C#" AutoEventWireup="false" Inherits="NS_VitalsNsNew" %>
<!DOCTYPE html>
<html>
<head>
    <title>Vital Signs</title>
    <style>
        table.sheet { border-collapse: collapse; }
        table.sheet td, table.sheet th { border: 1px solid #999; padding: 2px 6px; vertical-align: top; }
        tr.N, .sbp, .yn, a.edit, a.editN { display: none; }
        td.VTN_DBP .sbp, td.VTC_BOWELWASH .yn { display: inline; }
        td.VTC_BOWELWASH .main { display: none; }
        small { color: #666; }
        pre { white-space: pre-wrap; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
        <asp:UpdateProgress ID="divLoadMessage" runat="server" AssociatedUpdatePanelID="UpdatePanel1">
            <ProgressTemplate>Loading...</ProgressTemplate>
        </asp:UpdateProgress>
        <input type="hidden" id="hidLoadSignficdata" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <input type="hidden" id="hdnChanged" runat="server" />
                <input type="hidden" id="hdnMode" runat="server" value="N" />
                <input type="hidden" id="hdnsSlno" runat="server" />
                <input type="button" id="btnRefreshpage" runat="server" value="Refresh" />
                <table class="sheet">
                    <tr><th>Vital</th><th>Normal range</th><th>Entry</th><th colspan="5">Latest readings</th></tr>
                    <asp:Repeater ID="rptVitals" runat="server">
                        <ItemTemplate>
                        <tr class='<%# Eval("DISPLAY") %>'>
                            <td><%# Eval("VITALNAME") %><input type="hidden" id="hidColumnName" runat="server" value='<%# Eval("COLOUNMNAME") %>' /></td>
                            <td><%# Eval("NORMALMIN") %> - <%# Eval("NORMALMAX") %> <%# Eval("UNIT") %><br /><%# Eval("NORMALMIN2") %> - <%# Eval("NORMALMAX2") %> <%# Eval("UNIT2") %></td>
                            <td class='<%# Eval("COLOUNMNAME") %>'><span class="sbp"><input type="text" size="4" /> / </span><input type="text" size="4" class="main" data-col='<%# Eval("COLOUNMNAME") %>' /><select class="yn"><option value=""></option><option value="Y">Yes</option><option value="N">No</option></select></td>
                            <td id="tdValue1" runat="server"><%# Eval("VALUEVIEW_1") %><br /><small><%# Eval("VTDDATE_1") %> <%# Eval("ENTUSER_1") %></small> <a href="#" class='edit<%# Eval("EDITABLE_1") %>' data-slno='<%# Eval("VTSLNO_1") %>'>Edit</a><input type="hidden" id="hdnValue1" runat="server" value='<%# Eval("ENTVALUE_1") %>' /><input type="hidden" id="hdnDBPValue1" runat="server" value='<%# Eval("ENTVALUEDBP_1") %>' /></td>
                            <td id="tdValue2" runat="server"><%# Eval("VALUEVIEW_2") %><br /><small><%# Eval("VTDDATE_2") %> <%# Eval("ENTUSER_2") %></small> <a href="#" class='edit<%# Eval("EDITABLE_2") %>' data-slno='<%# Eval("VTSLNO_2") %>'>Edit</a><input type="hidden" id="hdnValue2" runat="server" value='<%# Eval("ENTVALUE_2") %>' /><input type="hidden" id="hdnDBPValue2" runat="server" value='<%# Eval("ENTVALUEDBP_2") %>' /></td>
                            <td id="tdValue3" runat="server"><%# Eval("VALUEVIEW_3") %><br /><small><%# Eval("VTDDATE_3") %> <%# Eval("ENTUSER_3") %></small> <a href="#" class='edit<%# Eval("EDITABLE_3") %>' data-slno='<%# Eval("VTSLNO_3") %>'>Edit</a><input type="hidden" id="hdnValue3" runat="server" value='<%# Eval("ENTVALUE_3") %>' /><input type="hidden" id="hdnDBPValue3" runat="server" value='<%# Eval("ENTVALUEDBP_3") %>' /></td>
                            <td id="tdValue4" runat="server"><%# Eval("VALUEVIEW_4") %><br /><small><%# Eval("VTDDATE_4") %> <%# Eval("ENTUSER_4") %></small> <a href="#" class='edit<%# Eval("EDITABLE_4") %>' data-slno='<%# Eval("VTSLNO_4") %>'>Edit</a><input type="hidden" id="hdnValue4" runat="server" value='<%# Eval("ENTVALUE_4") %>' /><input type="hidden" id="hdnDBPValue4" runat="server" value='<%# Eval("ENTVALUEDBP_4") %>' /></td>
                            <td id="tdValue5" runat="server"><%# Eval("VALUEVIEW_5") %><br /><small><%# Eval("VTDDATE_5") %> <%# Eval("ENTUSER_5") %></small> <a href="#" class='edit<%# Eval("EDITABLE_5") %>' data-slno='<%# Eval("VTSLNO_5") %>'>Edit</a><input type="hidden" id="hdnValue5" runat="server" value='<%# Eval("ENTVALUE_5") %>' /><input type="hidden" id="hdnDBPValue5" runat="server" value='<%# Eval("ENTVALUEDBP_5") %>' /></td>
                        </tr>
                        </ItemTemplate>
                    </asp:Repeater>
                </table>
            </ContentTemplate>
        </asp:UpdatePanel>
        <p>
            Date and time <input type="text" id="txtVitalDate" placeholder="dd/MM/yyyy hh:mm tt" /> (blank: now)
            <input type="button" id="btnSave" value="Save" />
        </p>
        <div id="divconfirmation" runat="server"></div>
        <p>
            Chart from <input type="text" id="TxtFromDate" runat="server" size="10" /> to <input type="text" id="TxttoDate" runat="server" size="10" />
            <asp:CheckBox ID="ckhTemp" runat="server" Text="Temperature" />
            <asp:CheckBox ID="ckhPulse" runat="server" Text="Pulse" />
            <asp:CheckBox ID="ckhResp" runat="server" Text="Respiration" />
            <asp:CheckBox ID="ckhBP" runat="server" Text="BP" />
            <asp:CheckBox ID="ckhWeight" runat="server" Text="Weight" />
            <asp:CheckBox ID="ckhHeight" runat="server" Text="Height" />
            <asp:CheckBox ID="ckhBMI" runat="server" Text="BMI" />
            <asp:CheckBox ID="ckhSPO" runat="server" Text="SpO2" />
            <asp:CheckBox ID="ckhHC" runat="server" Text="H C" />
            <asp:CheckBox ID="ckhBW" runat="server" Text="Bowel Washing" />
            <asp:CheckBox ID="ckhBSA" runat="server" Visible="false" />
            <asp:CheckBox ID="ckhHR" runat="server" Visible="false" />
            <asp:CheckBox ID="ckhWC" runat="server" Visible="false" />
            <asp:CheckBox ID="ckhHipC" runat="server" Visible="false" />
            <asp:CheckBox ID="ckhMidArm" runat="server" Visible="false" />
            <asp:CheckBox ID="ckhHeadNC" runat="server" Visible="false" />
            <asp:CheckBox ID="ckhCRT" runat="server" Visible="false" />
            <asp:CheckBox ID="ckhBGL" runat="server" Visible="false" />
            <input type="button" id="btnChart" value="Chart" />
        </p>
        <input type="hidden" id="hdnCharthtml" runat="server" />
        <pre id="chartXml"></pre>
    </form>
    <script>
        var query = new URLSearchParams(location.search);
        var vitalColumns = ['VTN_TEMPRATURE', 'VTN_PULSE', 'VTN_RESPIRATION', 'VTN_SBP', 'VTN_DBP', 'VTN_WEIGHT', 'VTN_HEIGHT', 'VTN_BMI', 'VTN_SPO2', 'VTN_AO2SN', 'VTN_PCO2', 'VTN_BO2', 'VTN_CVP', 'VTN_PH', 'VTN_FHS', 'VTN_HC', 'VTN_APGAR', 'VTN_ABDOMGIRTH', 'VTC_BOWELWASH'];
        var chartColumns = { ckhTemp: 'VTN_TEMPRATURE', ckhPulse: 'VTN_PULSE', ckhResp: 'VTN_RESPIRATION', ckhBP: 'VTN_SBP,VTN_DBP', ckhWeight: 'VTN_WEIGHT', ckhHeight: 'VTN_HEIGHT', ckhBMI: 'VTN_BMI', ckhSPO: 'VTN_SPO2', ckhHC: 'VTN_HC', ckhBW: 'VTC_BOWELWASH' };

        function byId(id) { return document.getElementById(id); }
        function param(name, blank) { return query.get(name) || blank || ''; }

        // The entry box of a vital: the BP row has two, the bowel washing row a Yes/No choice.
        function entryBox(column) {
            if (column == 'VTN_SBP') return document.querySelector('td.VTN_DBP .sbp input');
            if (column == 'VTC_BOWELWASH') return document.querySelector('td.VTC_BOWELWASH select');
            return document.querySelector('input[data-col=' + column + ']');
        }

        function callPage(method, data) {
            return fetch('VitalsNsNew.aspx/' + method, {
                method: 'POST',
                headers: { 'Content-Type': 'application/json; charset=utf-8' },
                body: JSON.stringify({ paramData: data })
            }).then(function (r) { return r.json(); }).then(function (j) { return j.d; });
        }

        byId('btnSave').onclick = function () {
            var data = {}, zeros = [], vitalDate = byId('txtVitalDate').value.trim();
            vitalColumns.forEach(function (column) {
                var box = entryBox(column);
                data[column] = box ? box.value.trim() : '';
                if (data[column] !== '' && parseFloat(data[column]) === 0) zeros.push(column);
            });
            data.zerovalue = zeros.join(',');
            data._ChkDateTimeNow = vitalDate ? 'N' : 'Y';
            data._VitalDate = vitalDate;
            data._ReqFrom = param('CallFrom', 'N');
            data._Ipno = param('IpNo');
            data._DoCode = param('DoCode');
            data._MhCode = param('MhCode');
            data._HospTime = param('HospTime');
            data._Mode = byId('hdnMode').value || 'N';
            data._Sslno = byId('hdnsSlno').value;
            data.VTC_VITALFROM = 'NS';
            callPage('GetSaved', data).then(function (r) {
                byId('divconfirmation').textContent = r.STATUS == '1' ? 'Saved' : r.STATUS == '0' ? 'Not saved' : r.STATUS;
                if (r.STATUS == '1') {
                    byId('hdnMode').value = 'N';
                    byId('hdnsSlno').value = '';
                    byId('btnRefreshpage').click();
                }
            });
        };

        document.addEventListener('click', function (e) {
            var link = e.target.closest('a[data-slno]');
            if (!link) return;
            e.preventDefault();
            var slno = link.getAttribute('data-slno');
            callPage('FetchDataAsPerVtSlno', { _VtSlno: slno, _IpNo: param('IpNo'), _MhCode: param('MhCode') }).then(function (r) {
                if (r.STATUS != '1') {
                    byId('divconfirmation').textContent = r.STATUS || 'Reading not found';
                    return;
                }
                vitalColumns.forEach(function (column) {
                    var box = entryBox(column);
                    if (box) box.value = r[column];
                });
                byId('hdnMode').value = 'E';
                byId('hdnsSlno').value = slno;
                byId('divconfirmation').textContent = 'Editing reading ' + slno;
            });
        });

        byId('btnChart').onclick = function () {
            var columns = '';
            for (var id in chartColumns) {
                if (byId(id).checked) columns += chartColumns[id] + ',';
            }
            callPage('LoadTPRChart', { _VitalNameColumn: columns, _FromDate: byId('TxtFromDate').value, _ToDate: byId('TxttoDate').value, _Ipno: param('IpNo'), _MhCode: param('MhCode'), _DataFrom: param('CallFrom', 'N') }).then(function (xml) {
                byId('hdnCharthtml').value = xml || '';
                byId('chartXml').textContent = xml || 'No readings to chart.';
            });
        };
    </script>
</body>
</html>
