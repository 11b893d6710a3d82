<%@ Page Language="vb" AutoEventWireup="false" Inherits="Inventory_PackingManagement" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/UserControl/Menu.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/UserControl/Footer.ascx" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Packing</title></head>
<body>
<form id="form1" runat="server">
<uc:Menu ID="menu" runat="server" />
<h2><asp:Label ID="lt" runat="server" /></h2>
<div>
  <button id="btnCreateDocument" runat="server"></button>
  <button id="btnSeachDocument" runat="server"></button>
  <button id="btnSearchRequestDocument" runat="server"></button>
  <button id="btnSave" runat="server"></button>
  <button id="btnTemplate" runat="server" visible="false"></button>
  <button id="btnAppove" runat="server"></button>
  <button id="btnCancelDocment" runat="server"></button>
  <button id="btnPreview" runat="server" visible="false"></button>
  <button id="btnPrint" runat="server"></button>
  <button id="btnExprotToExcel" runat="server">Excel</button>
  <div id="divPrint" runat="server"><asp:DropDownList ID="ddlPrint" runat="server" AutoPostBack="true" /></div>
</div>
<asp:HiddenField ID="hdfDocumentID" runat="server" />
<asp:HiddenField ID="hdfDocumentShopID" runat="server" />
<table>
  <tr><td colspan="2"><asp:Label ID="lbDocumentName" runat="server" /></td></tr>
  <tr><td><asp:Label ID="lb1" runat="server" /></td><td><asp:Label ID="lbDocumentStatus" runat="server" /></td></tr>
  <tr><td><asp:Label ID="lb2" runat="server" /></td><td><asp:Label ID="lbDocumentNumber" runat="server" /></td></tr>
  <tr><td><asp:Label ID="lb3" runat="server" /></td><td><asp:DropDownList ID="RdoDocs_DdlDay" runat="server" /><asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" /><asp:DropDownList ID="RdoDocs_DdlYear" runat="server" /></td></tr>
  <tr><td><asp:Label ID="lb4" runat="server" /></td><td><asp:DropDownList ID="RdoDues_DdlDay" runat="server" /><asp:DropDownList ID="RdoDues_DdlMonth" runat="server" /><asp:DropDownList ID="RdoDues_DdlYear" runat="server" /></td></tr>
  <tr><td><asp:Label ID="lb5" runat="server" /></td><td><asp:TextBox ID="txtNote" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<h3><asp:Label ID="lb6" runat="server" /></h3>
<table class="adminlist">
  <thead><tr><th>#</th><th><span id="chk1" runat="server"></span></th><th><asp:Label ID="lh1" runat="server" /></th><th><asp:Label ID="lh2" runat="server" /></th><th><asp:Label ID="lh3" runat="server" /></th><th><asp:Label ID="lh4" runat="server" /></th><th><asp:Label ID="lh5" runat="server" /></th><th></th></tr></thead>
  <tbody><asp:Label ID="TRRequestDocument" runat="server" /></tbody>
</table>
<button id="btnDelete" runat="server"></button> <asp:Label ID="resultRecord" runat="server" />
<h3><asp:Label ID="lb7" runat="server" /></h3>
<button id="saveallmaterial" runat="server" type="button" onclick="saveAllMaterial()"></button>
<div style="display:none"><asp:Label ID="lh6" runat="server" /><asp:Label ID="lh7" runat="server" /><asp:Label ID="lh8" runat="server" /><asp:Label ID="lh9" runat="server" /><asp:Label ID="lh10" runat="server" /><asp:Label ID="lh11" runat="server" /></div>
<asp:Panel ID="Panel1" runat="server">
  <asp:Label ID="TRMatrixData" runat="server" />
  <asp:Label ID="TRMatrixDataDoro" runat="server" />
  <asp:Label ID="TRMatrixDataFooterDoro" runat="server" />
</asp:Panel>
<p><asp:Label ID="lM1" runat="server" /> <asp:Label ID="lM2" runat="server" /></p>
<asp:Label ID="msgResponse" runat="server" ForeColor="Red" />
<uc:Footer ID="Footer1" runat="server" />
</form>
<script>
document.getElementById('chks_11') && document.getElementById('chks_11').addEventListener('click', function () { document.querySelectorAll('.chks_12').forEach(function (c) { c.checked = document.getElementById('chks_11').checked; }); });
function saveAllMaterial() { var q = new URLSearchParams(location.search); q.set('DocumentID', document.getElementById('hdfDocumentID').value); q.set('DocumentShopID', document.getElementById('hdfDocumentShopID').value); q.set('Action', '8'); q.set('id', Array.prototype.map.call(document.querySelectorAll('.txtMV'), function (t) { return t.name + '|' + (t.value || '0'); }).join(',')); fetch('PackingManagement.aspx?' + q).then(function (r) { return r.text(); }).then(function (t) { var m = new DOMParser().parseFromString(t, 'text/html').getElementById('msgResponse'); if (m && m.textContent) { alert(m.textContent); } q.delete('id'); q.set('Action', '2'); location.search = q; }); }
</script>
</body>
</html>
