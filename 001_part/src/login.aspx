<%@ Page AutoEventWireup="false" CodeBehind="login.aspx.vb" Inherits="login" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <link rel="stylesheet" href="list.css" />
</head>
<body>
    <form id="frmLogin" runat="server">
        <asp:MultiView ID="mtvLogin" runat="server" ActiveViewIndex="0">
            <asp:View ID="vewLogin" runat="server">
                <asp:Label ID="lblMessage" runat="server" CssClass="cssInputNumberAreaAttention" />
                <table>
                    <tr><td>利用者ID</td><td><asp:TextBox ID="txtUserID" runat="server" MaxLength="10" /></td></tr>
                    <tr><td>申立て</td><td><asp:DropDownList ID="lstApply" runat="server" /></td></tr>
                    <tr><td>選挙</td><td><asp:DropDownList ID="lstEntry" runat="server" /></td></tr>
                </table>
                <asp:Button ID="btnLogin" runat="server" Text="開始" />
            </asp:View>
            <asp:View ID="vewDBError" runat="server">
                <asp:Label ID="lblDBErrorMsg" runat="server" />
            </asp:View>
        </asp:MultiView>
    </form>
</body>
</html>
