<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TVRadiologyEquipmentMapping.aspx.vb" Inherits="DisplaySystem_TVRadiologyEquipmentMapping" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Radiology Equipment Mapping</title>
    <link rel="stylesheet" href="node_modules/jquery-ui/dist/themes/base/jquery-ui.min.css" />
    <link rel="stylesheet" href="node_modules/datatables.net-dt/css/dataTables.dataTables.min.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/jquery-ui/dist/jquery-ui.min.js"></script>
    <script src="node_modules/datatables.net/js/dataTables.min.js"></script>
    <style>
        body { font-family: sans-serif; }
        #divBackground { position: absolute; left: 0; top: 0; width: 100%; background: rgba(0, 0, 0, .4); }
        #divEntry { position: absolute; left: 25%; top: 60px; width: 50%; padding: 16px; background: #fff; }
        #divEntry label { display: block; margin-top: 8px; }
        .list ul { margin: 0; padding: 0; list-style: none; }
        .list li { padding: 2px; border-bottom: 1px solid #ddd; }
        #divMessage.Error, #divMessage.Warning { color: #b00; }
    </style>
    <script>
        function SetDatatable() { $('#tblMapping').DataTable(); }
        function SetBackDivHeight() { $('#divBackground').height($(document).height()); }
        function ShowError(kind, message) { $('#divMessage').attr('class', kind).text(message); }
        function CreateDialog() {
            $('<div>Delete this mapping?</div>').dialog({
                title: 'Confirm', modal: true, appendTo: '#form1',
                buttons: { Yes: function () { $('#btnDelete').click(); }, No: function () { $(this).dialog('close'); } },
                close: function () { $(this).dialog('destroy').remove(); }
            });
        }
        function InsertRooms(name, slno, desc) { $('#txtRoom').val(name).attr('title', desc); $('#hdnRoomSlNo').val(slno); $('#divRoomList').empty(); }
        function InsertEquipments(name, code, type) { $('#txtEquipment').val(name).attr('title', type); $('#hdnEqCode').val(code); $('#divEquipmentList').empty(); }
        function LoadList(type, box, hidden, list) {
            $.ajax({
                type: 'POST', url: 'TVRadiologyEquipmentMapping.aspx/LoadAjax', contentType: 'application/json; charset=utf-8', dataType: 'json',
                data: JSON.stringify({ paramData: { Type: type, ClinicId: $('#ddlClinic').val(), sFilter: $(box).val(), SelId: $(hidden).val() } }),
                success: function (result) { $(list).html(result.d); }
            });
        }
        $(document).on('keyup', '#txtRoom', function () { LoadList('Room', '#txtRoom', '#hdnRoomSlNo', '#divRoomList'); })
            .on('keyup', '#txtEquipment', function () { LoadList('Equipment', '#txtEquipment', '#hdnEqCode', '#divEquipmentList'); });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <h2>Radiology Equipment Mapping</h2>
        <div id="divMessage"></div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <asp:UpdateProgress ID="divLoadMessage" runat="server"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
                <input type="hidden" id="hdnTmnSlNo" runat="server" />
                <input type="hidden" id="hdnHoCode" runat="server" />
                <input type="button" id="btnDelete" runat="server" value="Delete" style="display: none" />
                <div id="DivView" runat="server">
                    <asp:Repeater ID="RptView" runat="server">
                        <HeaderTemplate><table id="tblMapping"><thead><tr><th>Room</th><th>Equipment</th><th></th></tr></thead><tbody></HeaderTemplate>
                        <ItemTemplate>
                            <tr>
                                <td><%# HttpUtility.HtmlEncode(Eval("TRC_DISPLAYNAME")) %></td>
                                <td><%# HttpUtility.HtmlEncode(Eval("EQ_NAME")) %><input type="hidden" id="hdnMhCode" runat="server" value='<%# Eval("MH_CODE") %>' /></td>
                                <td><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" CommandArgument='<%# Eval("TMN_SLNO") %>' Text="Edit" />
                                    <asp:LinkButton ID="lnkDelete" runat="server" CommandName="Delete" CommandArgument='<%# Eval("TMN_SLNO") %>' Text="Delete" /></td>
                            </tr>
                        </ItemTemplate>
                        <FooterTemplate></tbody></table></FooterTemplate>
                    </asp:Repeater>
                    <div id="DivNoContent" runat="server">No equipment is mapped to a room yet.</div>
                </div>
                <div id="divBackground" runat="server" visible="false"></div>
                <div id="divEntry" runat="server" visible="false">
                    <label>Clinic <asp:DropDownList ID="ddlClinic" runat="server" AutoPostBack="true" /></label>
                    <label>Room <input type="text" id="txtRoom" runat="server" autocomplete="off" /></label>
                    <input type="hidden" id="hdnRoomSlNo" runat="server" />
                    <div id="divRoomList" class="list"></div>
                    <label>Equipment <input type="text" id="txtEquipment" runat="server" autocomplete="off" /></label>
                    <input type="hidden" id="hdnEqCode" runat="server" />
                    <div id="divEquipmentList" class="list"></div>
                    <p><asp:Button ID="btSave" runat="server" Text="Save" /> <asp:Button ID="btnClose" runat="server" Text="Close" /></p>
                </div>
                <input type="hidden" id="hdnEquipmentID" runat="server" />
                <input type="hidden" id="hdnRoomID" runat="server" />
                <div id="divAdd" runat="server"><asp:ImageButton ID="btnAdd" runat="server" AlternateText="Add" /></div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
