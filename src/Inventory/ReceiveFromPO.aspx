<%@ Page AutoEventWireup="false" Inherits="Inventory_ReceiveFromPO" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/UserControl/Menu.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/UserControl/Footer.ascx" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8"><title>Receive from PO</title>
<style>.l input[type=text]{width:6em}</style>
</head>
<body>
<form id="form1" runat="server">
<uc:Menu ID="menu" runat="server" />
<h3><asp:Label ID="lt" runat="server" /> <asp:Label ID="lbDocumentName" runat="server" /></h3>
<div>
<button id="btnCreateDocument" runat="server"></button>
<button id="btnSeachDocument" runat="server"></button>
<button id="btnSave" runat="server"></button>
<button id="btnTemplate" runat="server" style="display:none">Template</button>
<button id="btnAppove" runat="server"></button>
<button id="btnCancelDocment" runat="server"></button>
<button id="btnPreview" runat="server" style="display:none">Preview</button>
<button id="btnPrint" runat="server"></button>
</div>
<asp:HiddenField ID="hdfDocumentID" runat="server" />
<asp:HiddenField ID="hdfDocumentShopID" runat="server" />
<asp:HiddenField ID="hdfIndexList" runat="server" />
<asp:HiddenField ID="hdfAuthoizeWindows" runat="server" />
<table>
<tr><td><asp:Label ID="lb1" runat="server" /></td><td><asp:Label ID="lbDocumentStatus" runat="server" /></td>
<td><asp:Label ID="lb2" runat="server" /></td><td><asp:Label ID="lbDocumentNumber" runat="server" /></td>
<td><asp:Label ID="lb11" runat="server" /></td><td><asp:Label ID="lbDocumentRef" runat="server" /></td></tr>
<tr><td><asp:Label ID="lb3" runat="server" /></td><td><asp:DropDownList ID="ddlInv" runat="server" /></td>
<td><asp:Label ID="lb7" runat="server" /></td><td><asp:DropDownList ID="ddlVendorGroup" runat="server" AutoPostBack="true" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ddlVendorGroup" InitialValue="-1" ValidationGroup="v" EnableClientScript="false" Text="*" /></td>
<td><asp:Label ID="lb4" runat="server" /></td><td><asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
<asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
<asp:DropDownList ID="RdoDocs_DdlYear" runat="server" /></td></tr>
<tr><td><asp:Label ID="lb8" runat="server" /></td><td><asp:DropDownList ID="ddlVendor" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="ddlVendor" InitialValue="-1" ValidationGroup="v" EnableClientScript="false" Text="*" /></td>
<td><asp:Label ID="lb5" runat="server" /></td><td><asp:TextBox ID="txtInvoice" runat="server" />
<asp:Button ID="btnFinishDocument" runat="server" /></td>
<td><asp:Label ID="lb6" runat="server" /></td><td><asp:TextBox ID="txtNote" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<button id="cmdEditMultipleDocDetail" runat="server"></button>
<table class="l" border="1">
<tr><th><asp:Label ID="lh1" runat="server" /></th><th><span id="chk" runat="server"></span></th>
<th colspan="2"><asp:Label ID="lh2" runat="server" /></th>
<th id="thPOOriginalAmount" runat="server"><asp:Label ID="lblPOOriginalAmount" runat="server" /></th>
<th id="thPOAmount" runat="server"><asp:Label ID="lblPOAmount" runat="server" /></th>
<th><asp:Label ID="lblAmount" runat="server" /></th><th><asp:Label ID="lh4" runat="server" /></th>
<th><asp:Label ID="lh5" runat="server" /></th><th><asp:Label ID="lh6" runat="server" /></th>
<th><asp:Label ID="lh7" runat="server" /></th>
<th id="thPOTotalPrice" runat="server"><asp:Label ID="lblPOTotalPrice" runat="server" /></th>
<th><asp:Label ID="lh8" runat="server" /></th><th></th></tr>
<asp:Label ID="tr1" runat="server" />
<tr id="trEdit" runat="server">
<td runat="server" colspan="2"><button id="btnDelete" runat="server"></button>
<button id="btnCancelMaterial" runat="server"></button></td>
<td runat="server"><asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" /><div id="bts" runat="server"></div></td>
<td runat="server"><asp:Label ID="lbMaterialName" runat="server" /></td>
<td id="tdPOOriginalAmount" runat="server"><asp:Label ID="lblOriginalPOAmount" runat="server" /></td>
<td id="tdPOAmount" runat="server"><asp:Label ID="lbPOAmount" runat="server" /><asp:HiddenField ID="hdfComparePOAmount" runat="server" /></td>
<td runat="server"><asp:TextBox ID="txtAmount" runat="server" /></td>
<td runat="server"><asp:DropDownList ID="ddlUnit" runat="server" AutoPostBack="true" /></td>
<td runat="server"><asp:TextBox ID="txtPricePerUnit" runat="server" /></td>
<td runat="server"><asp:TextBox ID="txtDiscount" runat="server" /><asp:DropDownList ID="ddlDiscount" runat="server">
<asp:ListItem Value="1">Amt</asp:ListItem><asp:ListItem Value="2">%</asp:ListItem></asp:DropDownList></td>
<td runat="server"><asp:DropDownList ID="ddlVAT" runat="server">
<asp:ListItem Value="0">N</asp:ListItem><asp:ListItem Value="1">E</asp:ListItem><asp:ListItem Value="2">V</asp:ListItem></asp:DropDownList></td>
<td id="tdTotalPO" runat="server"><asp:Label ID="lblTotalPO" runat="server" /></td>
<td runat="server"><asp:Label ID="lbTotal" runat="server" /></td>
<td runat="server"><button id="btnSaveMaterial" runat="server"></button>
<asp:HiddenField ID="hdfMaterialID" runat="server" />
<asp:HiddenField ID="hdfMaterialUnitID" runat="server" />
<asp:HiddenField ID="hdfDocDetailID" runat="server" /></td>
</tr>
<asp:Label ID="tr2" runat="server" />
<tr><td id="tdDocumentSubTotal" runat="server" colspan="9" align="right"><asp:Label ID="lf1" runat="server" /></td><td align="right"><asp:Label ID="lbSubTotal" runat="server" /></td><td></td></tr>
<tr><td id="tdDocumentDiscount" runat="server" colspan="9" align="right"><asp:Label ID="lf2" runat="server" /></td><td align="right"><asp:Label ID="lbDiscount" runat="server" /></td><td></td></tr>
<tr><td id="tdDocumentNetPrice" runat="server" colspan="9" align="right"><asp:Label ID="lf3" runat="server" /></td><td align="right"><asp:Label ID="lbNetPrice" runat="server" /></td><td></td></tr>
<tr><td id="tdDocumentTotalVAT" runat="server" colspan="9" align="right"><asp:Label ID="lf4" runat="server" /></td><td align="right"><asp:Label ID="lbTotalVAT" runat="server" /></td><td></td></tr>
<tr><td id="tdDocumentGrandTotal" runat="server" colspan="9" align="right"><asp:Label ID="lf5" runat="server" /></td><td align="right"><asp:Label ID="lbGrandTotal" runat="server" /></td><td></td></tr>
<asp:Label ID="ft" runat="server" />
</table>
<div id="responseText" runat="server"><asp:Label ID="msgResponse" runat="server" ForeColor="Red" /></div>
<asp:HiddenField ID="hfd_action_button" runat="server" />
<uc:Footer ID="Footer1" runat="server" />
</form>
<script>
document.onclick=function(e){var t=e.target;if(t.className=="chks_11"){var a=document.querySelectorAll("input.chks_12");for(var i=a.length;i--;)a[i].checked=t.checked}}
</script>
</body>
</html>
