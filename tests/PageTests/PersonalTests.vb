' Jobs 9-13: personal.aspx (way 2) finds people by kana name, birthday and place, in one or all
' registers, and shows their details, their history across registers, and the list in pages.
Imports System.Text.RegularExpressions

<Collection("Site")>
Public Class PersonalTests
    Private ReadOnly mSite As Site

    Public Sub New(site As Site)
        mSite = site
    End Sub

    ''' <summary>The kanji names of the list rows, in order.</summary>
    Friend Shared Function Names(browser As Browser) As String()
        ' Lazy match from the sprList id up to the first closing table tag.
        Dim grid As String = Regex.Match(browser.Html, "id=""sprList"".*?</table>", RegexOptions.Singleline).Value
        ' Keeps span text of two space-separated words with no half-width katakana (U+FF61 to
        ' U+FF9F). "山田 太郎" is kept, while the kana name "ﾔﾏﾀﾞ ﾀﾛｳ" is left out.
        Return (From m As Match In Regex.Matches(grid, ">([^<>\s\uFF61-\uFF9F]+ [^<>\s\uFF61-\uFF9F]+)</span>") Select m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>Clicks the button with these field/value pairs (the message the page's script shows is cleared).</summary>
    Friend Shared Sub Click(browser As Browser, button As String, ParamArray pairs As String())
        ' hidMessage is cleared first so a message from the last response is not posted back;
        ' pairs may still set it.
        Dim fields As New Dictionary(Of String, String) From {{"hidMessage", ""}}
        For i As Integer = 0 To pairs.Length - 1 Step 2
            ' Later pairs override earlier ones, and a Nothing value removes the field in
            ' Browser.Click.
            fields(pairs(i)) = pairs(i + 1)
        Next
        browser.Click(button, fields)
    End Sub

    Friend Shared Function Search(browser As Browser, ParamArray pairs As String()) As String()
        ' Returns the names on the page that results, which is empty when nothing is found.
        Click(browser, "btnSearch", pairs)
        Return Names(browser)
    End Function

    <Theory>
    <InlineData("txtName=ﾔﾏﾀﾞ", "山田 太郎,山田 花子,山田 翔太,山田 一郎,山田 由美")>
    <InlineData("txtName=ﾔﾏﾀﾞ ﾀ", "山田 太郎")>
    <InlineData("txtName=ｺﾄｳ", "")>
    <InlineData("txtName=ｺﾄｳ;chkSeion=on", "後藤 美香")>
    <InlineData("txtBDay=昭和63年", "山田 翔太")>
    <InlineData("txtBDay=平成7年4月18日", "高橋 恭子")>
    <InlineData("txtTownCode=301;txtName=ｻ", "斎藤 隆,斎藤 節子,佐藤 美和")>
    <InlineData("txtWardCode=1;txtBookNum=2;txtPageNum=1;txtLineNum=2", "山田 由美")>
    <InlineData("txtName=ﾀﾅｶ", "")>
    <InlineData("txtName=ﾀﾅｶ;chkAllShow=on", "田中 美咲")>
    Public Sub SearchFindsThePeopleMatchingTheConditions(conditions As String, expected As String)
        Dim browser As New Browser(mSite)
        browser.SignIn(2, "634")
        ' Splitting on both ";" and "=" yields alternating names and values:
        ' "txtName=ｺﾄｳ;chkSeion=on" gives txtName, ｺﾄｳ, chkSeion, on.
        Dim names As String() = Search(browser, conditions.Split(";"c, "="c))
        ' RemoveEmptyEntries turns an expected "" into an empty array.
        Assert.Equal(expected.Split({","c}, StringSplitOptions.RemoveEmptyEntries), names)
        ' The message appears only when nothing is found and is otherwise empty.
        Assert.Equal(If(names.Length = 0, "表示する情報がありません。", ""), browser.Field("hidMessage"))
        ' The count label ends in 人, e.g. "5人" for five names.
        If names.Length > 0 Then Assert.Equal(names.Length & "人", browser.Text("lblCount"))
    End Sub

    <Fact>
    Public Sub AllRegistersListEveryPersonOnceAndEachRowOpensItsOwnPerson()
        Dim browser As New Browser(mSite)
        browser.SignIn(2, "634")
        ' The newest register first; then register 1 without 前田 光, who is in both.
        Assert.Equal({"前田 光", "藤田 蓮", "長谷川 直樹", "池田 誠", "池田 洋子", "橋本 翔", "石川 恵子"},
                     Search(browser, "txtWardCode", "03", "txtBookNum", "02", "chkAllEntry", "on"))
        ' Index 4 is the fifth name in the list, 池田 洋子.
        Click(browser, "btnDetails", "hidSelectedIndex", "4")
        Assert.Equal("池田 洋子", browser.Field("txtDetails10"))
        Assert.Equal("令和6年7月7日", browser.Field("txtDetails00"))
        Click(browser, "btnEndDetails")
        Click(browser, "btnDetails", "hidSelectedIndex", "1")
        Assert.Equal("藤田 蓮", browser.Field("txtDetails10"))
        Assert.Equal("令和7年7月20日", browser.Field("txtDetails00"))
    End Sub

    <Fact>
    Public Sub EmptyConditionsAndABadBirthdayGiveTheirMessages()
        Dim browser As New Browser(mSite)
        browser.SignIn(2, "634")
        ' With no pairs, only the cleared hidMessage is set, so every condition stays empty.
        Search(browser)
        Assert.Equal("検索条件を入力してください。", browser.Field("hidMessage"))
        ' With 全名簿 the town is not a condition.
        Search(browser, "txtTownCode", "101", "chkAllEntry", "on")
        Assert.Equal("検索条件を入力してください。", browser.Field("hidMessage"))
        ' Nothing removes chkAllEntry, unchecking it, and "" clears the town so that only the
        ' birthday remains.
        Search(browser, "txtTownCode", "", "chkAllEntry", Nothing, "txtBDay", "昭和99年13月")
        Assert.Equal("生年月日の入力を確認してください。", browser.Field("hidMessage"))
        Search(browser, "txtBDay", "1988")
        Assert.Equal("生年月日の入力を確認してください。", browser.Field("hidMessage"))
        ' After these errors the condition form is still shown.
        Assert.Contains("id=""btnSearch""", browser.Html)
    End Sub

    <Fact>
    Public Sub EntryPanelsAndTheTownListFillTheConditions()
        Dim browser As New Browser(mSite)
        browser.SignIn(2, "634")
        Click(browser, "btnInputName")
        Assert.Contains("id=""pnlInputText""", browser.Html)
        Click(browser, "btnEndInputText", "txtInputText", "ﾔﾏﾀﾞ")
        Assert.Equal("ﾔﾏﾀﾞ", browser.Field("txtName"))
        Assert.DoesNotContain("id=""pnlInputText""", browser.Html)
        Click(browser, "btnInputBDay")
        ' The date panel's four parts are joined into txtBDay.
        Click(browser, "btnEndInputDate", "txtInputDateG", "昭和", "txtInputDateY", "31年", "txtInputDateM", "3月", "txtInputDateD", "14日")
        Assert.Equal("昭和31年3月14日", browser.Field("txtBDay"))
        Click(browser, "btnSelectTown")
        Click(browser, "btnSelectDecisionTown", "hidTownSelectedIndex", "0")
        Assert.Equal("000101", browser.Field("txtTownCode"))
        Assert.Equal("本町一丁目", browser.Field("txtTownName"))
        ' The number panel asks for the ward first, then shows the numbers present under the town and ward.
        Click(browser, "btnBook")
        Assert.Equal("投票区に0以上の値を入力してください。", browser.Text("lblInputNumArea"))
        Click(browser, "btnEndInputNum")
        Click(browser, "btnBook", "txtWardCode", "1")
        Assert.Equal("簿冊", browser.Text("lblInputNumTitle"))
        ' Under town 000101 and ward 1 there is only book 1.
        Assert.Equal("1簿冊まで", browser.Text("lblInputNumArea"))
        Click(browser, "btnEndInputNum", "txtInputNum", "1")
        Click(browser, "btnLine")
        ' The line panel needs a page first.
        Assert.Equal("頁に0以上の値を入力してください。", browser.Text("lblInputNumArea"))
        Click(browser, "btnEndInputNum")
        Click(browser, "btnPage")
        Assert.Equal("1～3頁まで", browser.Text("lblInputNumArea"))
        Click(browser, "btnEndInputNum", "txtInputNum", "1")
        Assert.Equal({"1", "1"}, {browser.Field("txtBookNum"), browser.Field("txtPageNum")})
        Assert.Equal({"山田 太郎"}, Search(browser))
    End Sub

    <Fact>
    Public Sub DetailsShowTheSelectedPersonAndTheRegistersTheyAreIn()
        Dim browser As New Browser(mSite)
        browser.SignIn(2, "634")
        Assert.Equal({"鈴木 一郎", "鈴木 和子"}, Search(browser, "txtName", "ｽｽﾞｷ"))
        Click(browser, "btnDetails", "hidSelectedIndex", "1")
        ' Maps each txtDetails suffix to its expected value, in the order of the list.
        Assert.Equal({"鈴木 和子", "10000000007", "01", "01", "002", "002", "昭和23年7月7日", "女"},
                     {"10", "08", "04", "05", "06", "07", "11", "12"}.Select(Function(n) browser.Field("txtDetails" & n)))
        ' Only in register 1: it is the first and the last register of the span.
        Assert.Equal({"令和6年7月7日", "令和6年7月7日", "令和6年7月7日"}, {"00", "01", "02"}.Select(Function(n) browser.Field("txtDetails" & n)))
        Assert.Equal("転出異動日：令06.05.20" & vbCrLf & "転出異動事由：県外転出", browser.Field("txtDetails17"))
        Click(browser, "btnEndDetails")
        Assert.Equal(2, Names(browser).Length)
    End Sub

    <Fact>
    Public Sub HistoryListsEveryRegisterOfThePerson()
        Dim browser As New Browser(mSite)
        ' The third argument signs into election 2.
        browser.SignIn(2, "634", 2)
        Search(browser, "txtName", "ﾅｶﾑﾗ")
        Click(browser, "btnDetails")
        ' First listed in register 1 and still in the newest one, so no last register.
        Assert.Equal({"令和7年7月20日", "令和6年7月7日", ""}, {"00", "01", "02"}.Select(Function(n) browser.Field("txtDetails" & n)))
        Click(browser, "btnHistory")
        Assert.Equal("10000000016", browser.Field("txtHistory00"))
        Dim grid As String = Regex.Match(browser.Html, "id=""sprHistory"".*?</table>", RegexOptions.Singleline).Value
        ' Each history row's cells are joined with their tags and whitespace removed.
        Dim rows = From r As Match In Regex.Matches(grid, "<tr[^>]*>\s*<td>(.*?)</tr>", RegexOptions.Singleline)
                   Select Regex.Replace(r.Groups(1).Value, "<[^>]*>|\s", "")
        Assert.Equal({"令和6年7月7日0102001003", "令和7年7月20日0102001003"}, rows)
        ' The details stay locked while the history is open.
        Assert.Null(browser.Field("txtDetails10"))
        Click(browser, "btnEndHistory")
        Assert.DoesNotContain("id=""pnlHistory""", browser.Html)
        Assert.Equal("中村 大和", browser.Field("txtDetails10"))
    End Sub

    <Fact>
    Public Sub DetailsShowTheErrorWhenANewerRegisterCannotBeOpened()
        ' Election 3 has no register database yet.
        mSite.Query("COMMON", "INSERT INTO E_SENJYO (j_renban, j_tday, j_del) VALUES (3, '20260101', NULL);")
        Try
            Dim browser As New Browser(mSite)
            browser.SignIn(2, "634", 2)
            Search(browser, "txtName", "ﾅｶﾑﾗ")
            Click(browser, "btnDetails")
            Assert.Contains("ELECTOR3", browser.Text("lblDBErrorMsg"))
        Finally
            mSite.Query("COMMON", "DELETE FROM E_SENJYO WHERE j_renban = 3;")
        End Try
    End Sub

    <Fact>
    Public Sub ConditionsFromAListPostedAgainAfterDetailsKeepTheLayout()
        Dim browser As New Browser(mSite)
        browser.SignIn(2, "634")
        Search(browser, "txtName", "ﾔﾏﾀﾞ")
        ' The list page is kept so its form can be posted again after the session has moved on to
        ' details.
        Dim listPage As String = browser.Html
        Click(browser, "btnDetails")
        ' The browser's back button: the list page posts 条件入力へ戻る while the session holds the history area.
        browser.Html = listPage
        Click(browser, "btnInputSearch")
        Assert.Contains("id=""btnSearch""", browser.Html)
        Assert.Equal(5, Search(browser, "txtName", "ﾔﾏﾀﾞ").Length)
    End Sub
End Class

''' <summary>
''' SmallPageSite shows two names per page.
''' </summary>
<Collection("SmallPages")>
Public Class PersonalPagingTests
    Private ReadOnly mSite As Site

    Public Sub New(site As SmallPageSite)
        mSite = site
    End Sub

    <Fact>
    Public Sub PagingPauseBackToConditionsAndEnd()
        Dim browser As New Browser(mSite)
        browser.SignIn(2, "pers-end")
        Assert.Equal({"山田 太郎", "山田 花子"}, PersonalTests.Search(browser, "txtName", "ﾔﾏﾀﾞ"))
        PersonalTests.Click(browser, "btnListPageNext")
        Assert.Equal({"山田 翔太", "山田 一郎"}, PersonalTests.Names(browser))
        ' The index counts within the page shown, so 1 on page two is the fourth name.
        PersonalTests.Click(browser, "btnDetails", "hidSelectedIndex", "1")
        Assert.Equal("山田 一郎", browser.Field("txtDetails10"))
        PersonalTests.Click(browser, "btnEndDetails")
        PersonalTests.Click(browser, "btnListPagePrev")
        Assert.Equal(2, PersonalTests.Names(browser).Length)
        PersonalTests.Click(browser, "btnPause")
        Assert.Contains("id=""btnEndPause""", browser.Html)
        Assert.Empty(PersonalTests.Names(browser))
        PersonalTests.Click(browser, "btnEndPause")
        Assert.Equal(2, PersonalTests.Names(browser).Length)
        PersonalTests.Click(browser, "btnInputSearch")
        ' Going back to the conditions keeps the name that was entered.
        Assert.Equal("ﾔﾏﾀﾞ", browser.Field("txtName"))
        PersonalTests.Click(browser, "btnConfirmOk")
        Assert.Equal("/login.aspx", browser.Url.AbsolutePath)
        ' Single also checks that this user has exactly one log row.
        Assert.Matches("^\d{4}$", CStr(mSite.Query("COMMON", "SELECT l_etim FROM E_SENLOG WHERE l_userid = 'pers-end';").Single()))
        browser.Open("personal.aspx")
        Assert.Equal("/login.aspx", browser.Url.AbsolutePath)
    End Sub
End Class
