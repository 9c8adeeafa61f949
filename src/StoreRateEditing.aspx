<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="StoreRateEditing.aspx.vb" Inherits="PharmacyStore_StoreRateEditing" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Store Rate Editing</title>
    <style type="text/css">
        .list ul { list-style: none; margin: 0; padding: 2px; border: 1px solid #999; background: #fff; }
        .list a { cursor: pointer; }
        .Warning, .Error { color: red; }
        .Info { color: green; }
    </style>
    <script type="text/javascript">
        function ShowError(type, message) {
            var div = document.getElementById('divMessage');
            div.className = type;
            div.innerHTML = '';
            div.appendChild(document.createTextNode(type + ': ' + message));
        }
        function DateFunction() {
            var boxes = document.getElementsByClassName('expdate');
            for (var i = 0; i < boxes.length; i++) {
                boxes[i].placeholder = 'dd/MM/yyyy';
                boxes[i].maxLength = 10;
            }
        }
        function RoundRate(box) {
            var decimals = parseInt(document.getElementById('hdnDecimalRound').value, 10) || 0;
            if (box.value !== '' && !isNaN(box.value)) box.value = parseFloat(box.value).toFixed(decimals);
        }
        function pageLoad() {
            var rates = document.getElementsByClassName('rate');
            for (var i = 0; i < rates.length; i++) RoundRate(rates[i]);
            document.getElementById('divReason').style.display = document.getElementById('hidLogReason').value == 'Y' ? '' : 'none';
        }
        function FindItem(box) {
            PageMethods.LoadAjax({ Type: 'Items', sFilter: box.value }, function (html) { document.getElementById('divItems').innerHTML = html; });
        }
        function SelectMedicine(desc, code, alias, mrpLessStock) {
            document.getElementById('txtItemDesc').value = desc;
            document.getElementById('hidItemCode').value = decodeURIComponent(code.replace(/\+/g, ' '));
            document.getElementById('hidMRPLessStk').value = mrpLessStock;
            document.getElementById('divItems').innerHTML = '';
            document.getElementById('btnItemDetails').click();
        }
        function FindTax(box) {
            PageMethods.LoadAjax({ Type: 'Tax', sFilter: box.value, CtrlId: box.id }, function (html) { box.parentNode.getElementsByTagName('div')[0].innerHTML = html; });
        }
        function SelectTax(desc, code, ctrlId) {
            var box = document.getElementById(ctrlId);
            box.value = desc;
            box.parentNode.getElementsByTagName('input')[1].value = code;
            box.parentNode.getElementsByTagName('div')[0].innerHTML = '';
        }
        function CopyReason() {
            document.getElementById('hdnremark').value = document.getElementById('txtReason').value;
        }
    </script>
</head>
<body>
    <div id="divMessage"></div>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
        <asp:UpdateProgress ID="divLoadMessage" runat="server" AssociatedUpdatePanelID="UpdatePanel1">
            <ProgressTemplate>Loading...</ProgressTemplate>
        </asp:UpdateProgress>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                Item <input type="text" id="txtItemDesc" runat="server" autocomplete="off" onkeyup="FindItem(this);" />
                <input type="hidden" id="hidItemCode" runat="server" />
                <input type="hidden" id="hidMRPLessStk" runat="server" />
                <div id="divItems" class="list"></div>
                Code <asp:Label ID="lblItemCode" runat="server" />
                Category <asp:Label ID="lblCategory" runat="server" />
                <input type="hidden" id="hdnCategory" runat="server" />
                Group <asp:Label ID="lblGroup" runat="server" />
                <input type="hidden" id="hdnGroupID" runat="server" />
                <asp:Repeater ID="rptRateEditing" runat="server">
                    <HeaderTemplate>
                        <table>
                            <tr><th>Batch No</th><th>Expiry Date</th><th>Pur Rate</th><th></th><th>MRP</th><th></th><th>Original MRP</th><th>Tax</th></tr>
                    </HeaderTemplate>
                    <ItemTemplate>
                        <tr>
                            <td><asp:Label ID="lblBatchNo" runat="server" Text='<%# Eval("BATCH_NO") %>' /></td>
                            <td><input type="text" id="txtExpDate" runat="server" class="expdate" value='<%# DateNULLcheck(Eval("EXP_DATE")) %>' /></td>
                            <td><input type="text" id="txtRate" runat="server" class="rate" onchange="RoundRate(this);" value='<%# Eval("PUR_RATE") %>' />
                                <input type="hidden" id="hdnPurRateType" runat="server" value='<%# Eval("PUR_TYPE") %>' /></td>
                            <td><asp:DropDownList ID="ddlRateUnit" runat="server"><asp:ListItem>N</asp:ListItem><asp:ListItem>P</asp:ListItem><asp:ListItem>B</asp:ListItem></asp:DropDownList></td>
                            <td><input type="text" id="txtMrp" runat="server" class="rate" onchange="RoundRate(this);" value='<%# Eval("MRP") %>' />
                                <input type="hidden" id="hdnMrpRateType" runat="server" value='<%# Eval("MRP_TYPE") %>' /></td>
                            <td><asp:DropDownList ID="ddlMrpUnit" runat="server"><asp:ListItem>N</asp:ListItem><asp:ListItem>P</asp:ListItem><asp:ListItem>B</asp:ListItem></asp:DropDownList></td>
                            <td><input type="text" id="txtOriginalMrp" runat="server" class="rate" onchange="RoundRate(this);" value='<%# Eval("ORIGINAL_MRP") %>' /></td>
                            <td><input type="text" id="txtTax" runat="server" autocomplete="off" onkeyup="FindTax(this);" value='<%# Eval("TXC_DESC") %>' />
                                <input type="hidden" id="hdnTax" runat="server" value='<%# Eval("TX_CODE") %>' />
                                <div class="list"></div>
                                <input type="hidden" id="hdnDocno" runat="server" value='<%# Eval("DOC_NO") %>' />
                                <input type="hidden" id="hdnDocType" runat="server" value='<%# Eval("DOC_TYPE") %>' />
                                <input type="hidden" id="hdnItemSlno" runat="server" value='<%# Eval("SL_NO") %>' /></td>
                        </tr>
                    </ItemTemplate>
                    <FooterTemplate></table></FooterTemplate>
                </asp:Repeater>
                <input type="button" id="btnItemDetails" runat="server" value="Details" style="display: none" />
                <input type="hidden" id="hdnDecimalRound" runat="server" />
                <input type="hidden" id="hdnMarginValue" runat="server" />
                <input type="hidden" id="hdnremark" runat="server" />
                <asp:Button ID="btnCancel" runat="server" Text="Cancel" />
                <asp:Button ID="btSave" runat="server" Text="Save" OnClientClick="CopyReason();" />
                <input type="hidden" id="hidLogReason" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
        <div id="divReason" runat="server">
            Reason <input type="text" id="txtReason" runat="server" />
        </div>
    </form>
</body>
</html>
