<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_TransferOutDocument" %>
<%@ Register Src="~/UserControl/Menu.ascx" TagName="Menu" TagPrefix="uc1" %>
<%@ Register Src="~/UserControl/Footer.ascx" TagName="Footer" TagPrefix="uc1" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Transfer Out Document</title>
    <style>
        body { font-family: sans-serif; font-size: 13px; }
        table.grid { border-collapse: collapse; width: 100%; }
        table.grid th, table.grid td { border: 1px solid #ccc; padding: 3px; }
        tr.row0 { background: #f4f4f4; }
    </style>
</head>
<body>
<form id="form1" runat="server">
    <uc1:Menu ID="menu" runat="server" />
    <h2><asp:Label ID="lt" runat="server" /></h2>
    <div>
        <button id="btnCreateDocument" runat="server" type="button"></button>
        <button id="btnCreateDocumentfromTemplate" runat="server" type="button"></button>
        <button id="btnSearchRequestDocument" runat="server" type="button"></button>
        <button id="btnSeachDocument" runat="server" type="button"></button>
        <button id="btnSave" runat="server" type="button"></button>
        <button id="btnTemplate" runat="server" type="button" visible="false"></button>
        <button id="btnAppove" runat="server" type="button"></button>
        <button id="btnCancelDocment" runat="server" type="button"></button>
        <button id="btnPreview" runat="server" type="button" visible="false"></button>
        <button id="btnPrint" runat="server" type="button"></button>
    </div>
    <asp:HiddenField ID="hdfDocumentID" runat="server" />
    <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
    <asp:HiddenField ID="hdfIndexList" runat="server" />
    <div id="responseText" runat="server"><asp:Label ID="msgResponse" runat="server" ForeColor="Red" /></div>
    <table>
        <tr>
            <td colspan="2"><b><asp:Label ID="lbDocumentName" runat="server" /></b></td>
            <td><asp:Label ID="lb1" runat="server" /></td>
            <td><asp:Label ID="lbDocumentStatus" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="lb2" runat="server" /></td>
            <td><asp:Label ID="lbDocumentNumber" runat="server" /></td>
            <td><asp:Label ID="lb3" runat="server" /></td>
            <td><asp:DropDownList ID="ddlInv" runat="server" AutoPostBack="true" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ddlInv" ErrorMessage="*" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="lb6" runat="server" /></td>
            <td><asp:TextBox ID="txtInvoice1" runat="server" /></td>
            <td><asp:Label ID="lb8" runat="server" /></td>
            <td><asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                <asp:DropDownList ID="RdoDues_DdlYear" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="lb4" runat="server" /></td>
            <td><asp:DropDownList ID="ddlToInv" runat="server" /></td>
            <td><asp:Label ID="lbDept" runat="server" /></td>
            <td><asp:DropDownList ID="ddlDepatment" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="lb7" runat="server" /></td>
            <td><asp:TextBox ID="txtNote" runat="server" TextMode="MultiLine" /></td>
            <td><asp:Label ID="lb5" runat="server" /></td>
            <td><asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="RdoDocs_DdlYear" InitialValue="-1" ErrorMessage="*" /></td>
        </tr>
    </table>
    <table class="grid">
        <thead>
            <tr>
                <th>#</th>
                <th><span id="chk" runat="server"></span></th>
                <th><asp:Label ID="lh1" runat="server" /></th>
                <th><asp:Label ID="lh2" runat="server" /></th>
                <th><asp:Label ID="lh3" runat="server" /></th>
                <th><asp:Label ID="lh4" runat="server" /></th>
                <th></th>
            </tr>
        </thead>
        <tbody>
            <asp:Label ID="tr1" runat="server" />
            <tr id="trEdit" runat="server">
                <td></td>
                <td><button id="btnDelete" runat="server" type="button"></button></td>
                <td><asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" />
                    <button id="btnSearchMaterial" runat="server" type="button">...</button></td>
                <td><asp:Label ID="lbMaterialName" runat="server" /></td>
                <td><asp:TextBox ID="txtAmount" runat="server" /></td>
                <td><asp:DropDownList ID="ddlUnit" runat="server" /></td>
                <td><button id="btnSaveMaterial" runat="server" type="button"></button>
                    <button id="btnCancelMaterial" runat="server" type="button"></button>
                    <asp:HiddenField ID="hdfMaterialID" runat="server" />
                    <asp:HiddenField ID="hdfMaterialUnitID" runat="server" />
                    <asp:HiddenField ID="hdfDocDetailID" runat="server" /></td>
            </tr>
            <asp:Label ID="tr2" runat="server" />
        </tbody>
        <asp:Label ID="ft" runat="server" />
    </table>
    <uc1:Footer ID="Footer1" runat="server" />
</form>
<script>
    document.getElementById('chks_11').onclick = function () {
        var boxes = document.getElementsByName('chk');
        for (var i = 0; i < boxes.length; i++) boxes[i].checked = this.checked;
    };
</script>
</body>
</html>
