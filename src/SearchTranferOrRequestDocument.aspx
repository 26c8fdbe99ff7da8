<%@ Page AutoEventWireup="false" CodeBehind="SearchTranferOrRequestDocument.aspx.vb" Inherits="Inventory_SearchTranferOrRequestDocument" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Search documents</title>
</head>
<body>
    <form id="form1" runat="server">
        <table>
            <tr>
                <td colspan="2"><asp:Label ID="lb1" runat="server" Font-Bold="true" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb2" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="ddlInv" runat="server" AutoPostBack="true" />
                    <button id="btnSearchDocument" runat="server" type="button"></button>
                    <button id="btnBack" runat="server" type="button"></button>
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lb5" runat="server" /></td>
                <td><asp:DropDownList ID="ddlDocumentStatus" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb3" runat="server" /></td>
                <td><asp:DropDownList ID="ddlToInv" runat="server" /></td>
            </tr>
            <tr id="trPMD" runat="server">
                <td><asp:Label ID="lb6" runat="server" /></td>
                <td>
                    <asp:CheckBox ID="chkDelivery" runat="server" />
                    <asp:CheckBox ID="chkIncludeNoDelivery" runat="server" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lb4" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lb7" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="RdoDoce_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDoce_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDoce_DdlYear" runat="server" />
                </td>
            </tr>
        </table>
        <asp:Label ID="lbbuttonAdd" runat="server" />
        <div id="responseText" runat="server"></div>
        <button id="DoAddRequestDocumentToBatch" runat="server" type="button"></button>
        <button id="DoPrintDocTransfer" runat="server" type="button">Print</button>
        <button id="DoCloseWindow" runat="server" type="button">Close</button>
        <asp:HiddenField ID="hddCloseBrowser" runat="server" />
        <asp:Label ID="msgResponse" runat="server" ForeColor="Red" EnableViewState="false" />
    </form>
    <script type="text/javascript">
        // The header check box of the results checks or clears every row's check box.
        document.addEventListener('change', function (e) {
            if (e.target.id !== 'chks_11') return;
            var boxes = document.querySelectorAll('input.chks_12');
            for (var i = 0; i < boxes.length; i++) boxes[i].checked = e.target.checked;
        });
    </script>
</body>
</html>
