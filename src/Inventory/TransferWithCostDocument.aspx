<%@ Page Inherits="Inventory_TransferWithCostDocument" AutoEventWireup="false" ValidateRequest="false" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/UserControl/Menu.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/UserControl/Footer.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Transfer with cost</title>
    <style>
        body { font-family: sans-serif; font-size: 13px; }
        table.detail { border-collapse: collapse; width: 100%; }
        table.detail th, table.detail td { border: 1px solid #ccc; padding: 3px; }
        table.detail th { background: #dde6f0; }
        tr.row0 { background: #f4f7fa; }
        .header td { padding: 3px 8px; }
        input.num { width: 70px; text-align: right; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <uc:Menu ID="menu" runat="server" />
        <h2><asp:Label ID="lt" runat="server" /></h2>
        <div>
            <button id="btnCreateDocument" runat="server" type="button"></button>
            <button id="btnSearchRequestDocument" runat="server" type="button"></button>
            <button id="btnCreateDocumentfromTemplate" runat="server" type="button"></button>
            <button id="btnSeachDocument" runat="server" type="button"></button>
            <button id="btnSave" runat="server" type="button"></button>
            <button id="btnAppove" runat="server" type="button"></button>
            <button id="btnCancelDocment" runat="server" type="button"></button>
            <button id="btnPrint" runat="server" type="button"></button>
            <button id="cmdEditMultipleDocDetail" runat="server" type="button"></button>
            <button id="btnTemplate" runat="server" type="button" style="display:none"></button>
            <button id="btnPreview" runat="server" type="button" style="display:none"></button>
        </div>
        <table class="header">
            <tr>
                <td><asp:Label ID="lb1" runat="server" /></td>
                <td><asp:Label ID="lbDocumentNumber" runat="server" /></td>
                <td><asp:Label ID="lb4" runat="server" /></td>
                <td><asp:Label ID="lbDocumentName" runat="server" /></td>
                <td><asp:Label ID="lbDocumentStatus" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb3" runat="server" /></td>
                <td><asp:DropDownList ID="ddlInv" runat="server" AutoPostBack="true" /></td>
                <td><asp:Label ID="lb6" runat="server" /></td>
                <td><asp:DropDownList ID="ddlToInv" runat="server" /></td>
                <td></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb5" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
                </td>
                <td><asp:Label ID="lb7" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDues_DdlYear" runat="server" />
                </td>
                <td></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb2" runat="server" /></td>
                <td><asp:TextBox ID="txtInvoice" runat="server" /></td>
                <td><asp:Label ID="lb8" runat="server" /></td>
                <td><asp:TextBox ID="txtNote" runat="server" /></td>
                <td></td>
            </tr>
        </table>
        <table class="detail">
            <thead>
                <tr>
                    <th>#</th>
                    <th><span id="chk" runat="server"></span></th>
                    <th><asp:Label ID="lh1" runat="server" /></th>
                    <th><asp:Label ID="lh2" runat="server" /></th>
                    <th id="thRequestOriginalAmount" runat="server"><asp:Label ID="lblRequestOriginalAmount" runat="server" /></th>
                    <th id="thRequestAmount" runat="server"><asp:Label ID="lblRequestAmount" runat="server" /></th>
                    <th><asp:Label ID="lblCurrentStock" runat="server" /></th>
                    <th><asp:Label ID="lblAmount" runat="server" /></th>
                    <th><asp:Label ID="lh5" runat="server" /></th>
                    <th><asp:Label ID="lh4" runat="server" /></th>
                    <th><asp:Label ID="lh6" runat="server" /></th>
                    <th><asp:Label ID="lh7" runat="server" /></th>
                    <th><asp:Label ID="lh8" runat="server" /></th>
                    <th></th>
                </tr>
            </thead>
            <tbody>
                <asp:Label ID="tr1" runat="server" />
                <tr id="trEdit" runat="server">
                    <td><button id="btnDelete" runat="server" type="button"></button></td>
                    <td><button id="btnCancelMaterial" runat="server" type="button"></button></td>
                    <td>
                        <asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" Width="80px" />
                        <button id="btnSearchMaterial" runat="server" type="button">...</button>
                    </td>
                    <td><asp:Label ID="lbMaterialName" runat="server" /></td>
                    <td id="tdRequestOriginalAmount" runat="server"><asp:Label ID="lblOriginalRequestAmount" runat="server" /></td>
                    <td id="tdRequestAmount" runat="server">
                        <asp:Label ID="lbRequestAmount" runat="server" />
                        <asp:HiddenField ID="hdfCompareRequestAmount" runat="server" />
                    </td>
                    <td><asp:Label ID="lbMaterialStock" runat="server" /></td>
                    <td>
                        <asp:TextBox ID="txtAmount" runat="server" AutoPostBack="true" CssClass="num" />
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtAmount" ValidationGroup="Material" Display="Dynamic" Text="*" />
                    </td>
                    <td><asp:DropDownList ID="ddlUnit" runat="server" AutoPostBack="true" /></td>
                    <td>
                        <asp:TextBox ID="txtPricePerUnit" runat="server" AutoPostBack="true" CssClass="num" />
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtPricePerUnit" ValidationGroup="Material" Display="Dynamic" Text="*" />
                    </td>
                    <td>
                        <asp:TextBox ID="txtDiscount" runat="server" AutoPostBack="true" CssClass="num" />
                        <asp:DropDownList ID="ddlDiscount" runat="server" AutoPostBack="true">
                            <asp:ListItem Value="1" Text="Amount" />
                            <asp:ListItem Value="2" Text="%" />
                        </asp:DropDownList>
                    </td>
                    <td>
                        <asp:DropDownList ID="ddlVAT" runat="server" AutoPostBack="true">
                            <asp:ListItem Value="0" Text="N" />
                            <asp:ListItem Value="1" Text="E" />
                            <asp:ListItem Value="2" Text="V" />
                        </asp:DropDownList>
                    </td>
                    <td style="text-align:right;"><asp:Label ID="lbTotal" runat="server" /></td>
                    <td>
                        <button id="btnSaveMaterial" runat="server" type="button" validationgroup="Material"></button>
                        <asp:HiddenField ID="hdfMaterialID" runat="server" />
                        <asp:HiddenField ID="hdfMaterialUnitID" runat="server" />
                        <asp:HiddenField ID="hdfDocDetailID" runat="server" />
                        <asp:HiddenField ID="hdfStockOnHand" runat="server" />
                    </td>
                </tr>
                <asp:Label ID="tr2" runat="server" />
                <tr>
                    <td id="tdDocumentSubTotal" runat="server" style="text-align:right;"><asp:Label ID="lf1" runat="server" /></td>
                    <td style="text-align:right;"><asp:Label ID="lbSubTotal" runat="server" /></td>
                    <td></td>
                </tr>
                <tr>
                    <td id="tdDocumentDiscount" runat="server" style="text-align:right;"><asp:Label ID="lf2" runat="server" /></td>
                    <td style="text-align:right;"><asp:Label ID="lbDiscount" runat="server" /></td>
                    <td></td>
                </tr>
                <tr>
                    <td id="tdDocumentNetPrice" runat="server" style="text-align:right;"><asp:Label ID="lf3" runat="server" /></td>
                    <td style="text-align:right;"><asp:Label ID="lbNetPrice" runat="server" /></td>
                    <td></td>
                </tr>
                <tr>
                    <td id="tdDocumentTotalVAT" runat="server" style="text-align:right;"><asp:Label ID="lf4" runat="server" /></td>
                    <td style="text-align:right;"><asp:Label ID="lbTotalVAT" runat="server" /></td>
                    <td></td>
                </tr>
                <tr>
                    <td id="tdDocumentGrandTotal" runat="server" style="text-align:right;"><asp:Label ID="lf5" runat="server" /></td>
                    <td style="text-align:right;"><asp:Label ID="lbGrandTotal" runat="server" /></td>
                    <td></td>
                </tr>
            </tbody>
            <asp:Label ID="ft" runat="server" />
        </table>
        <div id="responseText" runat="server"><asp:Label ID="msgResponse" runat="server" ForeColor="Red" /></div>
        <asp:HiddenField ID="hdfDocumentID" runat="server" />
        <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
        <asp:HiddenField ID="hdfAuthoizeWindows" runat="server" />
        <asp:HiddenField ID="hdfIndexList" runat="server" />
        <asp:HiddenField ID="hfd_action_button" runat="server" />
        <uc:Footer ID="Footer1" runat="server" />
    </form>
</body>
</html>
