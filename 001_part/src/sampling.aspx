<%@ Page AutoEventWireup="false" EnableEventValidation="false" CodeBehind="sampling.aspx.vb" Inherits="sampling" %>
<%-- Event validation is off: Mono's RadioButton checks the sex group's posted value even when クリア has unchecked all three. --%>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>抽出一覧条件</title>
    <link rel="stylesheet" href="list.css" />
    <script src="list.js"></script>
</head>
<body>
    <form id="frmSampling" runat="server">
        <asp:HiddenField ID="hidMessage" runat="server" />
        <asp:HiddenField ID="hidResetScroll" runat="server" />
        <asp:HiddenField ID="hidResetTownScroll" runat="server" />
        <asp:HiddenField ID="hidResetWardScroll" runat="server" />
        <asp:HiddenField ID="hidSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidTownSelectedIndex" runat="server" Value="-1" />
        <asp:HiddenField ID="hidWardSelectedIndex" runat="server" Value="-1" />
        <asp:Button ID="btnConfirmOk" runat="server" Text="終了確認" style="display:none" />
        <asp:MultiView ID="mtvSampling" runat="server" ActiveViewIndex="0">
            <asp:View ID="vewSearch" runat="server">
                <div>生年月日</div>
                <asp:Button ID="btnInputAge1" runat="server" Text="生年月日から" />
                <asp:TextBox ID="txtAge1" runat="server" />～
                <asp:Button ID="btnInputAge2" runat="server" Text="生年月日まで" />
                <asp:TextBox ID="txtAge2" runat="server" />
                <br />
                <asp:Button ID="btnCalcAge1" runat="server" Text="年齢から" />
                <asp:TextBox ID="txtCalcAge1" runat="server" MaxLength="3" />歳～
                <asp:Button ID="btnCalcAge2" runat="server" Text="年齢まで" />
                <asp:TextBox ID="txtCalcAge2" runat="server" MaxLength="3" />歳
                <asp:Button ID="btnCalcAgeAction" runat="server" Text="年齢から計算" />
                <div>性別</div>
                <asp:RadioButton ID="rdoSexAll" runat="server" GroupName="grpSex" Text="全員" Checked="true" />
                <asp:RadioButton ID="rdoSexOnlyM" runat="server" GroupName="grpSex" Text="男性のみ" />
                <asp:RadioButton ID="rdoSexOnlyF" runat="server" GroupName="grpSex" Text="女性のみ" />
                <div>住所</div>
                <asp:Button ID="btnSelectTown" runat="server" Text="町丁目" />
                <asp:TextBox ID="txtInputTown" runat="server" MaxLength="6" />
                <asp:Button ID="btnInputBan" runat="server" Text="番地" />
                <asp:TextBox ID="txtInputBan" runat="server" MaxLength="4" />
                <asp:Button ID="btnInputGou" runat="server" Text="号" />
                <asp:TextBox ID="txtInputGou" runat="server" MaxLength="3" />
                <asp:Button ID="btnInputEda" runat="server" Text="枝番" />
                <asp:TextBox ID="txtInputEda" runat="server" MaxLength="3" />
                <div>投票区</div>
                <asp:Button ID="btnSelectWard" runat="server" Text="投票区" />
                <asp:TextBox ID="txtInputWard" runat="server" MaxLength="2" />
                <div>その他</div>
                <asp:CheckBox ID="chkOtherSkipMoved" runat="server" Text="転出者を除く" />
                <asp:CheckBox ID="chkOtherOnlyFirst" runat="server" Text="初めて名簿に載った人のみ" />
                <asp:CheckBox ID="chkAllShow" runat="server" Text="全員表示" />
                <div>抽出</div>
                <asp:Button ID="btnInputGetCount" runat="server" Text="抽出人数" />
                <asp:TextBox ID="txtGetCount" runat="server" MaxLength="5" />人
                <asp:Button ID="btnInputGetSkip" runat="server" Text="抽出間隔" />
                <asp:TextBox ID="txtGetSkip" runat="server" MaxLength="5" />人おき
                <asp:Button ID="btnGetSkipAuto" runat="server" Text="自動計算" />
                <asp:Button ID="btnInputGetStart" runat="server" Text="抽出開始" />
                <asp:TextBox ID="txtGetStart" runat="server" MaxLength="5" />人目から
                <asp:Button ID="btnGetNextStart" runat="server" Text="次回開始" />
                <br />
                <asp:Button ID="btnInputClear" runat="server" Text="クリア" />
                <asp:Button ID="btnSearch" runat="server" Text="抽出" />
                <input type="button" value="終了" onclick="return listEnd();" />
                <asp:Panel ID="pnlInputNumber" runat="server" CssClass="cssInputBase" Visible="false">
                    <asp:Label ID="lblInputNumTitle" runat="server" />
                    <input id="txtInputNum" runat="server" type="text" />
                    <asp:Button ID="btnEndInputNum" runat="server" Text="決定" />
                    <asp:HiddenField ID="hidInputNumber" runat="server" />
                </asp:Panel>
                <asp:Panel ID="pnlInputDate" runat="server" CssClass="cssInputBase" Visible="false">
                    <input id="txtInputDateG" runat="server" type="text" />
                    <input id="txtInputDateY" runat="server" type="text" />
                    <input id="txtInputDateM" runat="server" type="text" />
                    <input id="txtInputDateD" runat="server" type="text" />
                    <asp:Button ID="btnEndInputDate" runat="server" Text="決定" />
                    <asp:HiddenField ID="hidInputDate" runat="server" />
                </asp:Panel>
                <asp:Panel ID="pnlInputCode" runat="server" CssClass="cssInputBase" Visible="false">
                    <asp:Label ID="lblInputCodeTitle" runat="server" />
                    <input id="txtInputCode" runat="server" type="text" />
                    <asp:Button ID="btnEndInputCode" runat="server" Text="決定" />
                    <asp:HiddenField ID="hidInputCode" runat="server" />
                </asp:Panel>
            </asp:View>
            <asp:View ID="vewSelectTown" runat="server">
                <asp:GridView ID="sprSelectTown" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow">
                    <Columns>
                        <asp:BoundField />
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
                        <asp:BoundField />
                        <asp:BoundField DataField="Value" HeaderText="コード" />
                        <asp:BoundField DataField="Text" HeaderText="投票区" />
                    </Columns>
                </asp:GridView>
                <asp:Button ID="btnSelectDecisionWard" runat="server" Text="決定" />
                <asp:Button ID="btnSelectClearWard" runat="server" Text="クリア" />
                <asp:Button ID="btnSelectCancelWard" runat="server" Text="キャンセル" />
            </asp:View>
            <asp:View ID="vewMain" runat="server">
                <table>
                    <tr id="trAge" runat="server"><td>生年月日</td><td><asp:Literal ID="ltrAge" runat="server" /></td></tr>
                    <tr id="trSex" runat="server"><td>性別</td><td><asp:Literal ID="ltrSex" runat="server" /></td></tr>
                    <tr id="trAddress" runat="server"><td>住所</td><td><asp:Literal ID="ltrAddress" runat="server" /></td></tr>
                    <tr id="trWard" runat="server"><td>投票区</td><td><asp:Literal ID="ltrWard" runat="server" /></td></tr>
                    <tr id="trOther" runat="server"><td>その他</td><td><asp:Literal ID="ltrOther" runat="server" /></td></tr>
                    <tr id="trGetCount" runat="server"><td>抽出人数</td><td><asp:Literal ID="ltrGetCount" runat="server" /></td></tr>
                    <tr id="trGetStart" runat="server"><td>抽出開始</td><td><asp:Literal ID="ltrGetStart" runat="server" /></td></tr>
                    <tr id="trGetSkip" runat="server"><td>抽出間隔</td><td><asp:Literal ID="ltrGetSkip" runat="server" /></td></tr>
                </table>
                <asp:Button ID="btnOutputFile" runat="server" Text="ファイル出力" />
                <asp:Button ID="btnPause" runat="server" Text="中断" />
                <asp:HiddenField ID="hdnDownloadFileName" runat="server" />
                <asp:Button ID="btnInputSearch" runat="server" Text="条件入力へ戻る" />
                <input type="button" value="終了" onclick="return listEnd();" />
                <div>該当件数：<asp:Literal ID="ltrCount" runat="server" />件</div>
                <asp:Panel ID="pnlListMovePage" runat="server" Visible="false">
                    <asp:Button ID="btnListPagePrev" runat="server" Text="前" />
                    <asp:Button ID="btnListPageNext" runat="server" Text="次" />
                </asp:Panel>
                <asp:Panel ID="pnlListBase" runat="server" CssClass="cssDivListBase">
                    <asp:GridView ID="sprList" runat="server" AutoGenerateColumns="False" SelectedRowStyle-CssClass="cssSelectedRow" />
                </asp:Panel>
                <asp:GridView ID="sprOutput" runat="server" Visible="false" />
            </asp:View>
            <asp:View ID="vewPause" runat="server">
                <asp:Button ID="btnEndPause" runat="server" Text="中断解除" />
            </asp:View>
            <asp:View ID="vewDBError" runat="server">
                <asp:Label ID="lblDBErrorMsg" runat="server" />
            </asp:View>
        </asp:MultiView>
    </form>
</body>
</html>
