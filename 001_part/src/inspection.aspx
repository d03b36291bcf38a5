<%@ Page AutoEventWireup="false" CodeBehind="inspection.aspx.vb" Inherits="inspection" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <link rel="stylesheet" href="list.css" />
    <script src="list.js"></script>
</head>
<body>
    <form id="frmInspection" runat="server">
        <asp:HiddenField ID="hidMessage" runat="server" />
        <asp:HiddenField ID="hidResetScroll" runat="server" />
        <asp:HiddenField ID="hidResetTownScroll" runat="server" />
        <asp:HiddenField ID="hidResetWardScroll" runat="server" />
        <asp:HiddenField ID="hidSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidTownSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidWardSelectedIndex" runat="server" Value="-1" />
        <asp:Button ID="btnConfirmOk" runat="server" Text="終了確認" style="display:none" />
        <asp:MultiView ID="mtvInspection" runat="server" ActiveViewIndex="0">
            <asp:View ID="vewMain" runat="server">
                <div>該当件数：<asp:Literal ID="ltrAreaDataCount" runat="server" />件</div>
                <asp:Button ID="btnSelectTown" runat="server" Text="町丁目" />
                <asp:TextBox ID="txtTownCode" runat="server" />
                <asp:TextBox ID="txtTownName" runat="server" ReadOnly="true" />
                <asp:Button ID="btnSearch" runat="server" Text="検索" />
                <br />
                <asp:Button ID="btnSelectWard" runat="server" Text="投票区" />
                <asp:TextBox ID="txtWardCode" runat="server" MaxLength="2" />
                <asp:Button ID="btnSearchWardPrev" runat="server" Text="前" />
                <asp:Button ID="btnSearchWardNext" runat="server" Text="次" />
                <asp:Button ID="btnBook" runat="server" Text="簿冊" />
                <asp:TextBox ID="txtBookNum" runat="server" MaxLength="2" />
                <asp:Button ID="btnSearchBookPrev" runat="server" Text="前" />
                <asp:Button ID="btnSearchBookNext" runat="server" Text="次" />
                <asp:Button ID="btnPage" runat="server" Text="頁" />
                <asp:TextBox ID="txtPageNum" runat="server" MaxLength="3" />
                <asp:Button ID="btnSearchPagePrev" runat="server" Text="前" />
                <asp:Button ID="btnSearchPageNext" runat="server" Text="次" />
                <br />
                <asp:Button ID="btnClear" runat="server" Text="クリア" />
                <asp:Button ID="btnPause" runat="server" Text="中断" />
                <input type="button" value="終了" onclick="return listEnd();" />
                <asp:Panel ID="pnlListMovePage" runat="server">
                    <asp:Button ID="btnListPagePrev" runat="server" Text="前" />
                    <asp:Button ID="btnListPageNext" runat="server" Text="次" />
                </asp:Panel>
                <asp:Panel ID="pnlListBase" runat="server" CssClass="cssDivListBase">
                    <asp:GridView ID="sprList" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow" />
                </asp:Panel>
                <asp:Panel ID="pnlInputNumber" runat="server" CssClass="cssInputBase" Visible="false">
                    <asp:Label ID="lblInputNumTitle" runat="server" />
                    <input type="text" id="txtInputNum" runat="server" />
                    <asp:Button ID="btnEndInputNum" runat="server" Text="決定" />
                    <br />
                    <asp:Label ID="lblInputNumArea" runat="server" />
                </asp:Panel>
            </asp:View>
            <asp:View ID="vewSelectTown" runat="server">
                <asp:GridView ID="sprSelectTown" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow">
                    <Columns>
                        <asp:TemplateField HeaderText="選択" />
                        <asp:BoundField DataField="Value" HeaderText="コード" />
                        <asp:BoundField DataField="Text" HeaderText="町丁目" />
                    </Columns>
                </asp:GridView>
                <asp:Button ID="btnSelectDecisionTown" runat="server" Text="決定" />
                <asp:Button ID="btnSelectClearTown" runat="server" Text="クリア" />
                <asp:Button ID="btnSelectCancelTown" runat="server" Text="キャンセル" />
            </asp:View>
            <asp:View ID="vewSelectWard" runat="server">
                <asp:GridView ID="sprSelectWard" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow">
                    <Columns>
                        <asp:TemplateField HeaderText="選択" />
                        <asp:BoundField DataField="Value" HeaderText="コード" />
                        <asp:BoundField DataField="Text" HeaderText="投票区" />
                    </Columns>
                </asp:GridView>
                <asp:Button ID="btnSelectDecisionWard" runat="server" Text="決定" />
                <asp:Button ID="btnSelectClearWard" runat="server" Text="クリア" />
                <asp:Button ID="btnSelectCancelWard" runat="server" Text="キャンセル" />
            </asp:View>
            <asp:View ID="vewPause" runat="server">
                <asp:Button ID="btnEndPause" runat="server" Text="再開" />
            </asp:View>
            <asp:View ID="vewDBError" runat="server">
                <asp:Label ID="lblDBErrorMsg" runat="server" />
            </asp:View>
        </asp:MultiView>
    </form>
</body>
</html>
