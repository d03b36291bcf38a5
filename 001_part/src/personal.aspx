<%@ Page AutoEventWireup="false" CodeBehind="personal.aspx.vb" Inherits="personal" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>特定個人検索条件</title>
    <link rel="stylesheet" href="list.css" />
    <script src="list.js"></script>
</head>
<body>
    <form id="frmPersonal" runat="server">
        <asp:HiddenField ID="hidMessage" runat="server" />
        <asp:HiddenField ID="hidResetScroll" runat="server" />
        <asp:HiddenField ID="hidResetTownScroll" runat="server" />
        <asp:HiddenField ID="hidResetWardScroll" runat="server" />
        <asp:HiddenField ID="hidSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidTownSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidWardSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidHistorySelectedIndex" runat="server" Value="-1" />
        <asp:Button ID="btnConfirmOk" runat="server" Text="終了確認" style="display:none" />
        <asp:MultiView ID="mtvPersonal" runat="server" ActiveViewIndex="0">
            <asp:View ID="vewSearch" runat="server">
                <div>名簿：<asp:TextBox ID="txtEntryDate" runat="server" ReadOnly="true" /></div>
                <table id="tblSearchBase" runat="server">
                    <tr>
                        <td><asp:Button ID="btnInputName" runat="server" Text="カナ氏名" /></td>
                        <td><asp:TextBox ID="txtName" runat="server" MaxLength="30" />
                            <asp:CheckBox ID="chkSeion" runat="server" Text="清音" /></td>
                    </tr>
                    <tr>
                        <td><asp:Button ID="btnInputBDay" runat="server" Text="生年月日" /></td>
                        <td><asp:TextBox ID="txtBDay" runat="server" /></td>
                    </tr>
                    <tr>
                        <td><asp:Button ID="btnSelectTown" runat="server" Text="町丁目" /></td>
                        <td><asp:TextBox ID="txtTownCode" runat="server" MaxLength="6" />
                            <asp:TextBox ID="txtTownName" runat="server" ReadOnly="true" /></td>
                    </tr>
                    <tr>
                        <td><asp:Button ID="btnSelectWard" runat="server" Text="投票区" /></td>
                        <td><asp:TextBox ID="txtWardCode" runat="server" MaxLength="2" />
                            <asp:Button ID="btnBook" runat="server" Text="簿冊" />
                            <asp:TextBox ID="txtBookNum" runat="server" MaxLength="2" />
                            <asp:Button ID="btnPage" runat="server" Text="頁" />
                            <asp:TextBox ID="txtPageNum" runat="server" MaxLength="3" />
                            <asp:Button ID="btnLine" runat="server" Text="行" />
                            <asp:TextBox ID="txtLineNum" runat="server" MaxLength="3" /></td>
                    </tr>
                </table>
                <asp:CheckBox ID="chkAllEntry" runat="server" Text="全名簿" />
                <asp:Button ID="btnSearch" runat="server" Text="検索" />
                <asp:CheckBox ID="chkAllShow" runat="server" Text="強制表示" />
                <input type="button" value="終了" onclick="return listEnd();" />
                <asp:Panel ID="pnlInputText" runat="server" CssClass="cssInputBase" Visible="false">
                    カナ氏名 <input id="txtInputText" runat="server" type="text" />
                    <asp:Button ID="btnEndInputText" runat="server" Text="決定" />
                </asp:Panel>
                <asp:Panel ID="pnlInputDate" runat="server" CssClass="cssInputBase" Visible="false">
                    <input id="txtInputDateG" runat="server" type="text" placeholder="昭和" />
                    <input id="txtInputDateY" runat="server" type="text" placeholder="61年" />
                    <input id="txtInputDateM" runat="server" type="text" placeholder="5月" />
                    <input id="txtInputDateD" runat="server" type="text" placeholder="3日" />
                    <asp:Button ID="btnEndInputDate" runat="server" Text="決定" />
                </asp:Panel>
                <asp:Panel ID="pnlInputNumber" runat="server" CssClass="cssInputBase" Visible="false">
                    <asp:Label ID="lblInputNumTitle" runat="server" />
                    <input id="txtInputNum" runat="server" type="text" />
                    <asp:Button ID="btnEndInputNum" runat="server" Text="決定" />
                    <br />
                    <asp:Label ID="lblInputNumArea" runat="server" />
                </asp:Panel>
            </asp:View>
            <asp:View ID="vewMain" runat="server">
                <table>
                    <tr><td>カナ氏名</td><td><asp:Literal ID="ltrName" runat="server" /></td></tr>
                    <tr><td>生年月日</td><td><asp:Literal ID="ltrBDay" runat="server" /></td></tr>
                    <tr><td>町丁目</td><td><asp:Literal ID="ltrAdd" runat="server" /></td></tr>
                    <tr><td>番号</td><td><asp:Literal ID="ltrNumber" runat="server" /></td></tr>
                </table>
                <div>該当：<asp:Label ID="lblCount" runat="server" /></div>
                <asp:Button ID="btnPause" runat="server" Text="中断" />
                <asp:Button ID="btnInputSearch" runat="server" Text="条件入力へ戻る" />
                <asp:Button ID="btnDetails" runat="server" Text="詳細" />
                <input type="button" value="終了" onclick="return listEnd();" />
                <asp:Panel ID="pnlListMovePage" runat="server" Visible="false">
                    <asp:Button ID="btnListPagePrev" runat="server" Text="前" />
                    <asp:Button ID="btnListPageNext" runat="server" Text="次" />
                </asp:Panel>
                <asp:Panel ID="pnlListBase" runat="server" CssClass="cssDivListBase">
                    <asp:GridView ID="sprList" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow" />
                </asp:Panel>
            </asp:View>
            <asp:View ID="vewDetails" runat="server">
                <asp:Button ID="btnPause2" runat="server" Text="中断" />
                <asp:Button ID="btnEndDetails" runat="server" Text="一覧へ戻る" />
                <table>
                    <tr><td>名簿</td><td><asp:TextBox ID="txtDetails00" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>初回名簿</td><td><asp:TextBox ID="txtDetails01" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>最終名簿</td><td><asp:TextBox ID="txtDetails02" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>自治体コード</td><td><asp:TextBox ID="txtDetails03" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>投票区</td><td><asp:TextBox ID="txtDetails04" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>簿冊</td><td><asp:TextBox ID="txtDetails05" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>頁</td><td><asp:TextBox ID="txtDetails06" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>行</td><td><asp:TextBox ID="txtDetails07" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>個人番号</td><td><asp:TextBox ID="txtDetails08" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>カナ氏名</td><td><asp:TextBox ID="txtDetails09" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>氏名</td><td><asp:TextBox ID="txtDetails10" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>生年月日</td><td><asp:TextBox ID="txtDetails11" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>性別</td><td><asp:TextBox ID="txtDetails12" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>世帯コード</td><td><asp:TextBox ID="txtDetails13" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>続柄</td><td><asp:TextBox ID="txtDetails14a" runat="server" ReadOnly="true" />
                        <asp:TextBox ID="txtDetails14b" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>町丁目</td><td><asp:TextBox ID="txtDetails15a" runat="server" ReadOnly="true" />
                        <asp:TextBox ID="txtDetails15b" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>住所</td><td><asp:TextBox ID="txtDetails16a" runat="server" ReadOnly="true" />
                        <asp:TextBox ID="txtDetails16b" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>異動</td><td><asp:TextBox ID="txtDetails17" runat="server" ReadOnly="true" TextMode="MultiLine" Rows="4" /></td></tr>
                    <tr><td>属性</td><td><asp:TextBox ID="txtDetails18" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>異動先自治体コード</td><td><asp:TextBox ID="txtDetails19" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>異動先住所</td><td><asp:TextBox ID="txtDetails20a" runat="server" ReadOnly="true" />
                        <asp:TextBox ID="txtDetails20b" runat="server" ReadOnly="true" /></td></tr>
                </table>
                <asp:Button ID="btnHistory" runat="server" Text="履歴" />
                <asp:Panel ID="pnlHistory" runat="server" CssClass="cssInputBase" Visible="false">
                    <asp:TextBox ID="txtHistory00" runat="server" ReadOnly="true" />
                    <asp:TextBox ID="txtHistory01" runat="server" ReadOnly="true" />
                    <asp:TextBox ID="txtHistory02" runat="server" ReadOnly="true" />
                    <asp:Button ID="btnEndHistory" runat="server" Text="履歴を閉じる" />
                    <asp:GridView ID="sprHistory" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow">
                        <Columns>
                            <asp:BoundField DataField="登録日" HeaderText="登録日" />
                            <asp:BoundField DataField="投票区" HeaderText="投票区" />
                            <asp:BoundField DataField="簿冊番号" HeaderText="簿冊" />
                            <asp:BoundField DataField="頁番号" HeaderText="頁" />
                            <asp:BoundField DataField="行番号" HeaderText="行" />
                        </Columns>
                    </asp:GridView>
                </asp:Panel>
            </asp:View>
            <asp:View ID="vewSelectTown" runat="server">
                <asp:GridView ID="sprSelectTown" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow">
                    <Columns>
                        <asp:BoundField HeaderText="選択" />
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
                        <asp:BoundField HeaderText="選択" />
                        <asp:BoundField DataField="Value" HeaderText="コード" />
                        <asp:BoundField DataField="Text" HeaderText="投票区" />
                    </Columns>
                </asp:GridView>
                <asp:Button ID="btnSelectDecisionWard" runat="server" Text="決定" />
                <asp:Button ID="btnSelectClearWard" runat="server" Text="クリア" />
                <asp:Button ID="btnSelectCancelWard" runat="server" Text="キャンセル" />
            </asp:View>
            <asp:View ID="vewPause" runat="server">
                <asp:Button ID="btnEndPause" runat="server" Text="中断解除" />
                <asp:HiddenField ID="hidPauseKind" runat="server" />
            </asp:View>
            <asp:View ID="vewDBError" runat="server">
                <asp:Label ID="lblDBErrorMsg" runat="server" />
            </asp:View>
        </asp:MultiView>
    </form>
</body>
</html>
