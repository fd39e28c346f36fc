<%@ Page Language="vb" AutoEventWireup="true" Inherits="IP_IpPackageBilling" %>
<!DOCTYPE html>
<html>
<head>
    <title>IP Package Billing</title>
    <style>td, th { padding: 2px 8px; } #rptPackageTable tr { cursor: pointer; } .section { display: none; }</style>
    <script type="text/javascript">
        function ShowError(title, message) { alert(title + ' : ' + message); }
        function SelectPackage(row, pkcode, detcode) {
            var ids = ['txtPackname', 'txtAmount', 'txtStdate', 'txtDuration', 'txtEndDate', 'txtAppAmount'];
            for (var i = 0; i < ids.length; i++) document.getElementById(ids[i]).value = row.cells[i].innerText;
            document.getElementById('hidPkcode').value = pkcode;
            document.getElementById('hidDetcode').value = detcode;
        }
    </script>
</head>
<body>
<form id="form1" runat="server">
    <input type="hidden" id="hdnMaxView" runat="server" />
    <input type="hidden" id="hidIpno" runat="server" />
    <input type="hidden" id="hidInsslno" runat="server" />
    <input type="hidden" id="hidCopaybased" runat="server" />
    <input type="hidden" id="hidTotAmount" runat="server" />
    <input type="hidden" id="hidTotAppamount" runat="server" />
    <input type="hidden" id="hidReason" runat="server" />
    <input type="hidden" id="hidDetcode" runat="server" />
    <asp:HiddenField ID="hidPkcode" runat="server" />
    <h2>IP Package Billing</h2>
    <p>Patient ID <input type="text" id="txtPatientID" runat="server" />
        <asp:Button ID="btnGetPatient" runat="server" Text="Get" OnClick="btnGetPatient_Click" />
        IP No <input type="text" id="txtIpno" runat="server" readonly="readonly" /></p>
    <p><input type="text" id="txtSalutation" runat="server" size="4" /> Name <input type="text" id="txtName" runat="server" />
        Age <input type="text" id="txtAge" runat="server" size="4" /></p>
    <p>Address <input type="text" id="txtAddress1" runat="server" /> <input type="text" id="txtAddress2" runat="server" />
        <input type="text" id="txtAddress3" runat="server" /> <input type="text" id="txtAddress4" runat="server" /></p>
    <p>Admitted by <input type="text" id="txtDocAdmitted" runat="server" /> on <input type="text" id="txtAdmissionDate" runat="server" />
        Bed <input type="text" id="txtBed" runat="server" /> Room category <input type="text" id="txtRoomCategory" runat="server" /></p>
    <h3>Applied packages</h3>
    <table id="rptPackageTable">
        <tr><th>Package</th><th>Amount</th><th>Start date</th><th>Duration</th><th>End date</th><th>Approved amount</th></tr>
        <asp:Repeater ID="rptPackage" runat="server"><ItemTemplate>
        <tr onclick="SelectPackage(this, '<%# Eval("pkcode") %>', '<%# Eval("detcode") %>')"><td><%# Eval("pkname") %></td><td><%# Eval("amount") %></td>
            <td><%# Eval("stdate") %></td><td><%# Eval("duration") %></td><td><%# Eval("enddate") %></td><td><%# Eval("appamount") %></td></tr>
        </ItemTemplate></asp:Repeater>
    </table>
    <p>Package <input type="text" id="txtPackname" runat="server" readonly="readonly" /> Amount <input type="text" id="txtAmount" runat="server" readonly="readonly" />
        From <input type="text" id="txtStdate" runat="server" readonly="readonly" /> Days <input type="text" id="txtDuration" runat="server" readonly="readonly" size="4" />
        To <input type="text" id="txtEndDate" runat="server" readonly="readonly" /> Approved <input type="text" id="txtAppAmount" runat="server" readonly="readonly" /></p>
    <p><input type="checkbox" id="chkExludedItem" runat="server" /> Excluded items
        <asp:Button ID="btnGetDetails" runat="server" Text="Get Details" OnClick="btnGetDetails_Click" />
        <asp:Button ID="btnGetPackDetl" runat="server" Text="Package Details" OnClick="btnGetPackDetl_Click" />
        <asp:Button ID="btSave" runat="server" Text="Save" OnClick="btSave_Click" />
        <asp:Button ID="btClear" runat="server" Text="Clear" OnClick="btClear_Click" /></p>

    <div id="BillMainRom" runat="server" class="section"><h3>Room</h3><table>
        <asp:Repeater ID="rptRomDetl" runat="server" OnItemDataBound="rptRomDetl_ItemDataBound"><ItemTemplate>
        <tr id="rwSelected" runat="server"><td><input type="checkbox" id="chkInclude" runat="server" checked='<%# Eval("incl") %>' />
            <input type="hidden" id="hidColor" runat="server" value='<%# Eval("color") %>' />
            <input type="hidden" id="hidAddrow" runat="server" />
            <input type="hidden" id="hidRmslno" runat="server" value='<%# Eval("billslno") %>' />
            <input type="hidden" id="hidOccupy" runat="server" value='<%# Eval("occupby") %>' />
            <input type="hidden" id="hidRomPkcode" runat="server" value='<%# Eval("rowpkcode") %>' />
            <input type="hidden" id="hidOccupdate" runat="server" value='<%# Eval("transdt") %>' />
            <input type="hidden" id="hidReleasedate" runat="server" value='<%# Eval("releasedt") %>' />
            <input type="hidden" id="hidReleasetype" runat="server" value='<%# Eval("releasetype") %>' /></td>
            <td><%# Eval("transdt") %></td><td><%# Eval("descr") %></td><td><%# Eval("releasedt") %></td><td><%# Eval("amount") %></td></tr>
        </ItemTemplate></asp:Repeater></table></div>
    <div id="BillTotRom" runat="server" class="section"></div>

    <div id="BillMainSvc" runat="server" class="section"><h3>Services</h3><table>
        <asp:Repeater ID="rptSvcDetl" runat="server" OnItemDataBound="rptSvcDetl_ItemDataBound"><ItemTemplate>
        <tr id="rwSelected" runat="server"><td><input type="checkbox" id="chkInclude" runat="server" checked='<%# Eval("incl") %>' />
            <input type="hidden" id="hidColor" runat="server" value='<%# Eval("color") %>' />
            <input type="hidden" id="hidBillslno" runat="server" value='<%# Eval("billslno") %>' />
            <input type="hidden" id="hidItemcode" runat="server" value='<%# Eval("itemcode") %>' />
            <input type="hidden" id="hidSvcPkcode" runat="server" value='<%# Eval("rowpkcode") %>' />
            <input type="hidden" id="hidNet" runat="server" value='<%# Eval("amount") %>' /></td>
            <td><%# Eval("transdt") %></td><td><%# Eval("descr") %></td><td><%# Eval("amount") %></td></tr>
        </ItemTemplate></asp:Repeater></table></div>
    <div id="BillTotSvc" runat="server" class="section"></div>

    <div id="BillMainVst" runat="server" class="section"><h3>Visits</h3><table>
        <asp:Repeater ID="rptVstDetl" runat="server" OnItemDataBound="rptVstDetl_ItemDataBound"><ItemTemplate>
        <tr id="rwSelected" runat="server"><td><input type="checkbox" id="chkInclude" runat="server" checked='<%# Eval("incl") %>' />
            <input type="hidden" id="hidColor" runat="server" value='<%# Eval("color") %>' />
            <input type="hidden" id="hidBillslno" runat="server" value='<%# Eval("billslno") %>' />
            <input type="hidden" id="hidVstPkcode" runat="server" value='<%# Eval("rowpkcode") %>' />
            <input type="hidden" id="hidNet" runat="server" value='<%# Eval("amount") %>' /></td>
            <td><%# Eval("transdt") %></td><td><%# Eval("descr") %></td><td><%# Eval("amount") %></td></tr>
        </ItemTemplate></asp:Repeater></table></div>
    <div id="BillTotVst" runat="server" class="section"></div>

    <div id="BillMainBill" runat="server" class="section"><h3>Bills</h3><table>
        <asp:Repeater ID="rptBillDetl" runat="server" OnItemDataBound="rptBillDetl_ItemDataBound"><ItemTemplate>
        <tr id="rwSelected" runat="server"><td><input type="checkbox" id="chkInclude" runat="server" checked='<%# Eval("incl") %>' />
            <input type="hidden" id="hidColor" runat="server" value='<%# Eval("color") %>' />
            <input type="hidden" id="hidBillcnt" runat="server" value='<%# Eval("billcnt") %>' />
            <input type="hidden" id="hidBillslno" runat="server" value='<%# Eval("billslno") %>' />
            <input type="hidden" id="hidItemcode" runat="server" value='<%# Eval("itemcode") %>' />
            <input type="hidden" id="hidBillPkcode" runat="server" value='<%# Eval("rowpkcode") %>' />
            <input type="hidden" id="hidNet" runat="server" value='<%# Eval("amount") %>' /></td>
            <td><%# Eval("transdt") %></td><td><%# Eval("descr") %></td><td><%# Eval("amount") %></td></tr>
        </ItemTemplate></asp:Repeater></table></div>
    <div id="BillTotBill" runat="server" class="section"></div>

    <div id="BillMainPhb" runat="server" class="section"><h3>Pharmacy</h3><table>
        <asp:Repeater ID="rptPhbDetl" runat="server" OnItemDataBound="rptPhbDetl_ItemDataBound"><ItemTemplate>
        <tr id="rwSelected" runat="server"><td><input type="checkbox" id="chkInclude" runat="server" checked='<%# Eval("incl") %>' />
            <input type="hidden" id="hidColor" runat="server" value='<%# Eval("color") %>' />
            <input type="hidden" id="hidBillslno" runat="server" value='<%# Eval("billslno") %>' />
            <input type="hidden" id="hidDoctype" runat="server" value='<%# Eval("doctype") %>' />
            <input type="hidden" id="hidItcslno" runat="server" value='<%# Eval("itcslno") %>' />
            <input type="hidden" id="hidItcdocno" runat="server" value='<%# Eval("itcdocno") %>' />
            <input type="hidden" id="hidItemcode" runat="server" value='<%# Eval("itemcode") %>' />
            <input type="hidden" id="hidPhbPkcode" runat="server" value='<%# Eval("rowpkcode") %>' />
            <input type="hidden" id="hidNet" runat="server" value='<%# Eval("amount") %>' /></td>
            <td><%# Eval("transdt") %></td><td><%# Eval("descr") %></td><td><%# Eval("amount") %></td></tr>
        </ItemTemplate></asp:Repeater></table></div>
    <div id="BillTotPhb" runat="server" class="section"></div>

    <div id="BillMainSur" runat="server" class="section"><h3>Surgeon</h3><table>
        <asp:Repeater ID="rptSurDetl" runat="server" OnItemDataBound="rptSurDetl_ItemDataBound"><ItemTemplate>
        <tr id="rwSelected" runat="server"><td><input type="checkbox" id="chkInclude" runat="server" checked='<%# Eval("incl") %>' />
            <input type="hidden" id="hidColor" runat="server" value='<%# Eval("color") %>' />
            <input type="hidden" id="hidBillslno" runat="server" value='<%# Eval("billslno") %>' />
            <input type="hidden" id="hidSurPkcode" runat="server" value='<%# Eval("rowpkcode") %>' />
            <input type="hidden" id="hidNet" runat="server" value='<%# Eval("amount") %>' /></td>
            <td><%# Eval("transdt") %></td><td><%# Eval("descr") %></td><td><%# Eval("amount") %></td></tr>
        </ItemTemplate></asp:Repeater></table></div>
    <div id="BillTotSur" runat="server" class="section"></div>
</form>
</body>
</html>
