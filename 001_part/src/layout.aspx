<%@ Page AutoEventWireup="false" CodeBehind="layout.aspx.vb" Inherits="layout" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <link rel="stylesheet" href="list.css" />
    <script src="list.js"></script>
</head>
<body>
    <form id="frmLayout" runat="server">
        <asp:HiddenField ID="hidMessage" runat="server" />
        <asp:HiddenField ID="hidResetScroll" runat="server" />
        <asp:HiddenField ID="hidSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidTownSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidWardSelectedIndex" runat="server" Value="-1" />
        <asp:MultiView ID="mtvLayout" runat="server" ActiveViewIndex="0">
            <asp:View ID="vewMain" runat="server">
                <div>該当件数：<asp:Literal ID="ltrAreaDataCount" runat="server" />件</div>
                <asp:Button ID="btnSelectTown" runat="server" Text="町丁目" Enabled="false" />
                <asp:TextBox ID="txtTownCode" runat="server" Enabled="false" />
                <asp:TextBox ID="txtTownName" runat="server" Enabled="false" />
                <asp:Button ID="btnSearch" runat="server" Text="検索" Enabled="false" />
                <asp:Button ID="btnSelectWard" runat="server" Text="投票区" Enabled="false" />
                <asp:TextBox ID="txtWardCode" runat="server" Enabled="false" />
                <asp:Button ID="btnBook" runat="server" Text="簿冊" Enabled="false" />
                <asp:TextBox ID="txtBookNum" runat="server" Enabled="false" />
                <asp:Button ID="btnPage" runat="server" Text="頁" Enabled="false" />
                <asp:TextBox ID="txtPageNum" runat="server" Enabled="false" />
                <asp:Button ID="btnClear" runat="server" Text="クリア" Enabled="false" />
                <asp:Button ID="btnPause" runat="server" Text="中断" Enabled="false" />
                <asp:Button ID="btnEnd" runat="server" Text="終了" Enabled="false" />
                <asp:Panel ID="pnlListMovePage" runat="server">
                    <asp:Button ID="btnListPagePrev" runat="server" Text="前" />
                    <asp:Button ID="btnListPageNext" runat="server" Text="次" />
                </asp:Panel>
                <asp:Panel ID="pnlListBase" runat="server" CssClass="cssDivListBase">
                    <asp:GridView ID="sprList" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow" />
                </asp:Panel>
            </asp:View>
            <asp:View ID="vewDBError" runat="server">
                <asp:Label ID="lblDBErrorMsg" runat="server" />
            </asp:View>
        </asp:MultiView>
    </form>
</body>
</html>
