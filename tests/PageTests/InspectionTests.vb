' Jobs 2-8: inspection.aspx (抄本検索, way 1) on application 1 (wards 01, 02) of election 1.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Tests in one xUnit collection share the Site fixture and do not run in parallel. That matters
''' here because several tests change database rows and restore them in Finally.
''' </summary>
<Collection("Site")>
Public Class InspectionTests
    Private ReadOnly mSite As Site

    Public Sub New(site As Site)
        mSite = site
    End Sub

    ''' <summary>The text of each body row of the list (empty for a blank row); empty when no list is shown.</summary>
    Friend Shared Function ListRows(html As String) As List(Of String)
        ' Takes the sprList table first, then its tbody with a greedy match. Without a list the
        ' result is "", and the split below then gives no rows.
        Dim body As String = Regex.Match(Regex.Match(html, "<table[^>]*id=""sprList"".*?</table>", RegexOptions.Singleline).Value, "<tbody>.*</tbody>", RegexOptions.Singleline).Value
        ' Splitting on "<tr" and skipping the part before the first row leaves one piece per row.
        ' Tags become spaces, whitespace collapses and entities are decoded last, so
        ' "<tr><td>1</td><td>&lt;x&gt;</td></tr>" gives "1 <x>".
        Return Regex.Split(body, "<tr").Skip(1).Select(Function(row) HttpUtility.HtmlDecode(Regex.Replace(Regex.Replace("<tr" & row, "<[^>]*>", " "), "\s+", " ")).Trim()).ToList()
    End Function

    Friend Shared Function Place(browser As Browser) As String
        ' Absent fields concatenate as empty, so a cleared form gives "//" and a ward with only a
        ' book gives "01/2/".
        Return browser.Field("txtWardCode") & "/" & browser.Field("txtBookNum") & "/" & browser.Field("txtPageNum")
    End Function

    ''' <summary>
    ''' Reads names from even positions and values from the following odd ones, e.g. Fields("a",
    ''' "1", "b", "") gives a=1, b="".
    ''' </summary>
    Friend Shared Function Fields(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            result(pairs(i)) = pairs(i + 1)
        Next
        Return result
    End Function

    <Fact>
    Public Sub OpenShowsTheAreaCountAndThePickListsOfTheArea()
        Dim browser As New Browser(mSite)
        ' The text of td cells holding no tags or entities, joined by spaces; it is evaluated
        ' lazily against whatever page the browser holds when called.
        Dim pickList As Func(Of String) = Function() String.Join(" ", Regex.Matches(browser.Html, "<td>([^<&]+)</td>").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        browser.SignIn(1, "634")
        Assert.Contains("該当件数：30件", browser.Html)
        browser.Click("btnSelectTown")
        Assert.Equal("000101 本町一丁目 000102 本町二丁目 000201 中央一丁目 000202 中央二丁目", pickList())
        ' Cancelling closes the town list so that the ward button can be posted next.
        browser.Click("btnSelectCancelTown")
        browser.Click("btnSelectWard")
        Assert.Equal("01 第一投票区 02 第二投票区", pickList())
    End Sub

    <Fact>
    Public Sub SearchShowsTheLowestPageOfTheWardAndWritesBothLogs()
        Dim browser As New Browser(mSite)
        browser.SignIn(1, "insp-search")
        ' The ward is typed as "1" and comes back as "01" in Place, along with the first book and
        ' page.
        browser.Click("btnSearch", Fields("txtWardCode", "1"))
        Assert.Equal("01/01/001", Place(browser))
        ' Setting 01: the DV row (line 4) is hidden; setting 02: the 十一条 row (line 5) is a blank row.
        Dim rows As List(Of String) = ListRows(browser.Html)
        ' Three elector rows plus the blank row, since the hidden DV row takes no row at all.
        Assert.Equal(4, rows.Count)
        Assert.StartsWith("1 ﾔﾏﾀﾞ ﾀﾛｳ 山田 太郎", rows(0))
        Assert.StartsWith("3 ﾔﾏﾀﾞ ｼｮｳﾀ 山田 翔太", rows(2))
        Assert.Equal("", rows(3))
        Assert.DoesNotContain("田中", browser.Html)

        ' The sequence number of this user's E_SENLOG row is the three-digit part of both log file
        ' names.
        Dim count As Integer = CInt(mSite.Query("COMMON", "SELECT l_erenban FROM E_SENLOG WHERE l_userid = 'insp-search';")(0))
        ' The {0} slot is filled with "" for the list log and "SC" for the condition log.
        Dim name As String = Path.Combine(mSite.SiteDir, "log", "{0}20261201_001_" & count.ToString("000") & ".log")
        Dim sjis As Encoding = Encoding.GetEncoding("shift-jis")
        ' Only the last 15 characters of each line are compared: one line per shown elector, in
        ' row order.
        Assert.Equal({"1,01,01,001,001", "1,01,01,001,002", "1,01,01,001,003"},
                     File.ReadAllLines(String.Format(name, ""), sjis).Select(Function(line) line.Substring(line.Length - 15)))
        Dim condition As String() = File.ReadAllLines(String.Format(name, "SC"), sjis)
        Assert.Single(condition)
        ' The condition log holds one line naming each condition with the value entered, here only
        ' ward 01.
        Assert.EndsWith(",1,[町丁目],,[投票区],01,[簿冊],,[頁],", condition(0))

        ' A ward without electors in the area: the list is empty and the user gets a message.
        browser.Click("btnSearch", Fields("txtWardCode", "99", "txtBookNum", "", "txtPageNum", ""))
        ' The page passes its message through the hidMessage hidden field, which its script would
        ' display.
        Assert.Equal("表示する情報がありません。", browser.Field("hidMessage"))
        Assert.Empty(ListRows(browser.Html))
    End Sub

    <Fact>
    Public Sub ListShowsAFieldWithAngleBracketsAsItsText()
        ' The address field is changed for this test only and set back in Finally so the shared
        ' data stays as the other tests expect.
        mSite.Query("ELECTOR1", "UPDATE E_SENDAI SET d_gad2 = '本町ビル<北館>' WHERE d_kojin = '10000000001';")
        Try
            Dim browser As New Browser(mSite)
            browser.SignIn(1, "634")
            browser.Click("btnSearch", Fields("txtWardCode", "1"))
            Assert.EndsWith(" 本町ビル<北館>", ListRows(browser.Html)(0))
        Finally
            mSite.Query("ELECTOR1", "UPDATE E_SENDAI SET d_gad2 = NULL WHERE d_kojin = '10000000001';")
        End Try
    End Sub

    <Fact>
    Public Sub SettingCodesWithoutLeadingZerosHideAndBlankTheSameRows()
        ' As text, '1' to '4' sort among '11', '41' and the other codes, not in number order.
        For code As Integer = 1 To 4
            ' Rewrites setting keys "01" to "04" under c_id 90 as "1" to "4"; the Finally block
            ' reverses each update.
            mSite.Query("COMMON", String.Format("UPDATE SENCOM SET c_key = '{0}' WHERE c_id = '90' AND c_key = '0{0}';", code))
        Next
        Try
            Dim browser As New Browser(mSite)
            browser.SignIn(1, "634")
            browser.Click("btnSearch", Fields("txtWardCode", "1"))
            Dim rows As List(Of String) = ListRows(browser.Html)
            Assert.Equal(4, rows.Count)
            Assert.Equal("", rows(3))
        Finally
            For code As Integer = 1 To 4
                mSite.Query("COMMON", String.Format("UPDATE SENCOM SET c_key = '0{0}' WHERE c_id = '90' AND c_key = '{0}';", code))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub MovesFillTheNeighbourAndShowItsListOrGiveAMessage()
        Dim browser As New Browser(mSite)
        Dim logDir As String = Path.Combine(mSite.SiteDir, "log")
        ' Sums the sizes of all files in the log folder, or 0 when it does not exist; an unchanged
        ' total shows nothing was written.
        Dim logSize As Func(Of Long) = Function() If(Directory.Exists(logDir), Directory.GetFiles(logDir).Sum(Function(f) New FileInfo(f).Length), 0L)
        Dim sizeBefore As Long = logSize()
        browser.SignIn(1, "634")
        browser.Click("btnSearch", Fields("txtWardCode", "01"))
        ' Next page within the same book: page 001 to 002.
        browser.Click("btnSearchPageNext")
        Assert.Equal("01/01/002", Place(browser))
        ' Setting 04 shows moved-out electors with their reason.
        Assert.Matches("^1 ｽｽﾞｷ ｲﾁﾛｳ 鈴木 一郎 .* 県外転出$", ListRows(browser.Html)(0))
        ' Next book starts at its first page: 01/01/002 becomes 01/02/001.
        browser.Click("btnSearchBookNext")
        Assert.Equal("01/02/001", Place(browser))
        Assert.StartsWith("1 ﾔﾏﾀﾞ ｲﾁﾛｳ 山田 一郎", ListRows(browser.Html)(0))
        browser.Click("btnSearchWardPrev")
        ' At the first ward there is no previous ward, so the message is set and Place keeps its
        ' old value.
        Assert.Equal("前の投票区の情報は存在しません。", browser.Field("hidMessage"))
        Assert.Equal("01/02/001", Place(browser))
        ' The non-logging user writes no list or condition log.
        Assert.Equal(sizeBefore, logSize())
    End Sub

    <Fact>
    Public Sub TownAndWardChoiceFillTheBoxesClearAndCancel()
        Dim browser As New Browser(mSite)
        browser.SignIn(1, "634")
        browser.Click("btnSelectTown")
        ' Index 1 is the second row of the town list, 000102.
        browser.Click("btnSelectDecisionTown", Fields("hidTownSelectedIndex", "1"))
        Assert.Equal("000102", browser.Field("txtTownCode"))
        Assert.Equal("本町二丁目", browser.Field("txtTownName"))
        ' The ward list follows the town; with the direct-search setting the ward's list follows the choice.
        browser.Click("btnSelectWard")
        ' After a town is chosen, the ward list only shows that town's wards, so ward 02 is
        ' missing.
        Assert.DoesNotContain("第二投票区", browser.Html)
        ' Choosing the ward also searches at once, filling book and page with the first ones
        ' holding the town.
        browser.Click("btnSelectDecisionWard", Fields("hidWardSelectedIndex", "0"))
        Assert.Equal("01/02/001", Place(browser))
        Assert.StartsWith("1 ﾔﾏﾀﾞ ｲﾁﾛｳ 山田 一郎", ListRows(browser.Html)(0))
        browser.Click("btnSelectTown")
        browser.Click("btnSelectClearTown")
        Assert.Equal("", browser.Field("txtTownCode") & browser.Field("txtTownName"))
        Assert.Empty(ListRows(browser.Html))
        browser.Click("btnSelectWard")
        ' Cancel ignores the posted index, so nothing changes.
        browser.Click("btnSelectCancelWard", Fields("hidWardSelectedIndex", "1"))
        Assert.Equal("01/02/001", Place(browser))
    End Sub

    <Fact>
    Public Sub TownChoiceKeptPastTheNarrowedListFallsBackToItsFirstRow()
        Dim browser As New Browser(mSite)
        browser.SignIn(1, "634")
        browser.Click("btnSelectTown")
        ' Index 3 is the fourth town, 000202, which lies in ward 02.
        browser.Click("btnSelectDecisionTown", Fields("hidTownSelectedIndex", "3"))
        browser.Click("btnSelectWard")
        ' No index is posted, so the kept hidden value decides the ward.
        browser.Click("btnSelectDecisionWard")
        ' Ward 02 holds two towns; the kept index 3 is past them.
        browser.Click("btnSelectTown")
        ' With the list narrowed to ward 02's two towns, the kept index 3 has no row, so the first
        ' town, 000201, is taken.
        browser.Click("btnSelectDecisionTown")
        Assert.Equal("000201", browser.Field("txtTownCode"))
        Assert.Equal("中央一丁目", browser.Field("txtTownName"))
    End Sub

    <Fact>
    Public Sub NumberPanelShowsTheRangeAndWritesTheNumberBack()
        Dim browser As New Browser(mSite)
        browser.SignIn(1, "634")
        browser.Click("btnBook")
        ' The book panel needs a ward first and says so in its range label.
        Assert.Equal("投票区に0以上の値を入力してください。", browser.Text("lblInputNumArea"))
        browser.Click("btnEndInputNum")
        browser.Click("btnBook", Fields("txtWardCode", "01"))
        Assert.Equal("簿冊", browser.Text("lblInputNumTitle"))
        Assert.Equal("1～2簿冊まで", browser.Text("lblInputNumArea"))
        ' While the panel is open, the book box is not submitted, so Field gives Nothing.
        Assert.Null(browser.Field("txtBookNum"))
        browser.Click("btnEndInputNum", Fields("txtInputNum", "2"))
        Assert.DoesNotContain("id=""pnlInputNumber""", browser.Html)
        ' The entered number is written back as typed, "2", without padding.
        Assert.Equal("01/2/", Place(browser))
        browser.Click("btnPage")
        Assert.Equal("1～2頁まで", browser.Text("lblInputNumArea"))
    End Sub

    <Fact>
    Public Sub EndWritesTheEndTimeClearsTheSessionAndReturnsToLogin()
        Dim browser As New Browser(mSite)
        browser.SignIn(1, "insp-end")
        ' The end button only runs a script confirmation; posting btnConfirmOk directly stands for
        ' accepting it.
        Assert.Contains("onclick=""return listEnd();""", browser.Html)
        browser.Click("btnConfirmOk")
        Assert.Equal("/login.aspx", browser.Url.AbsolutePath)
        ' The end time is stored as four digits.
        Assert.Matches("^\d{4}$", CStr(mSite.Query("COMMON", "SELECT l_etim FROM E_SENLOG WHERE l_userid = 'insp-end';")(0)))
        ' After ending, the session no longer grants the page, so it redirects to login.
        browser.Open("inspection.aspx")
        Assert.Equal("/login.aspx", browser.Url.AbsolutePath)
    End Sub
End Class

''' <summary>
''' Uses the SmallPageSite fixture, where a list page holds two rows.
''' </summary>
<Collection("SmallPages")>
Public Class InspectionTestsOnSmallPages
    Private ReadOnly mSite As Site

    Public Sub New(site As SmallPageSite)
        mSite = site
    End Sub

    <Fact>
    Public Sub ListPagingClearPauseAndResume()
        Dim browser As New Browser(mSite)
        browser.SignIn(1, "634")
        browser.Click("btnSearch", InspectionTests.Fields("txtWardCode", "01"))
        ' First page: two rows, with the previous-page button disabled.
        Assert.Equal(2, InspectionTests.ListRows(browser.Html).Count)
        Assert.Matches("<input[^>]*name=""btnListPagePrev""[^>]*disabled=", browser.Html)
        browser.Click("btnListPageNext")
        Dim rows As List(Of String) = InspectionTests.ListRows(browser.Html)
        Assert.StartsWith("3 ﾔﾏﾀﾞ ｼｮｳﾀ", rows(0))
        ' The second page holds elector 3 and the blank row.
        Assert.Equal("", rows(1))
        browser.Click("btnListPageNext")
        Assert.Equal("表示できる情報がありません。", browser.Field("hidMessage"))
        ' hidMessage is cleared by hand, since Browser runs no script and would otherwise post the
        ' old message back.
        browser.Click("btnListPagePrev", InspectionTests.Fields("hidMessage", ""))
        Assert.StartsWith("1 ﾔﾏﾀﾞ ﾀﾛｳ", InspectionTests.ListRows(browser.Html)(0))

        ' Pause hides the list, and ending the pause shows the same page again.
        browser.Click("btnPause")
        Assert.Empty(InspectionTests.ListRows(browser.Html))
        Assert.Contains("name=""btnEndPause""", browser.Html)
        browser.Click("btnEndPause")
        Assert.StartsWith("1 ﾔﾏﾀﾞ ﾀﾛｳ", InspectionTests.ListRows(browser.Html)(0))
        browser.Click("btnClear")
        Assert.Equal("//", InspectionTests.Place(browser))
        Assert.Empty(InspectionTests.ListRows(browser.Html))
    End Sub

    <Fact>
    Public Sub SearchesStopAtThePageLimitOfTheSettings()
        ' Sets c_sb1 of key 11 to 2 as the page limit; after two searches the third is refused.
        mSite.Query("COMMON", "UPDATE SENCOM SET c_sb1 = '2' WHERE c_id = '90' AND c_key = '11';")
        Try
            Dim browser As New Browser(mSite)
            browser.SignIn(1, "634")
            browser.Click("btnSearch", InspectionTests.Fields("txtWardCode", "01"))
            browser.Click("btnSearch", InspectionTests.Fields("txtWardCode", "02", "txtBookNum", "", "txtPageNum", ""))
            Assert.NotEmpty(InspectionTests.ListRows(browser.Html))
            browser.Click("btnSearch", InspectionTests.Fields("txtWardCode", "01", "txtBookNum", "", "txtPageNum", ""))
            Assert.Equal("閲覧可能頁数を超えています。", browser.Field("hidMessage"))
            Assert.Empty(InspectionTests.ListRows(browser.Html))
        Finally
            mSite.Query("COMMON", "UPDATE SENCOM SET c_sb1 = '0' WHERE c_id = '90' AND c_key = '11';")
        End Try
    End Sub

    <Fact>
    Public Sub SettingsWithoutTownAndBookKeepThoseInputsLockedAfterThePanel()
        ' Setting keys 81 and 82 to "0" turns off the town and book inputs; Finally turns them
        ' back on with "1".
        mSite.Query("COMMON", "UPDATE SENCOM SET c_sb1 = '0' WHERE c_id = '90' AND c_key IN ('81', '82');")
        Try
            Dim browser As New Browser(mSite)
            browser.SignIn(1, "634")
            browser.Click("btnPage", InspectionTests.Fields("txtWardCode", "01"))
            ' Without a book input the page range spans the ward's books.
            Assert.Equal("1～3頁まで", browser.Text("lblInputNumArea"))
            browser.Click("btnEndInputNum", InspectionTests.Fields("txtInputNum", "3"))
            Assert.Equal("01//3", InspectionTests.Place(browser))
            For Each locked As String In {"btnSelectTown", "btnBook", "btnSearchBookPrev", "btnSearchBookNext"}
                Assert.Matches("<input[^>]*name=""" & locked & """[^>]*disabled=", browser.Html)
            Next
            ' The pattern expects readonly before name, matching the attribute order the page
            ' renders.
            Assert.Matches("<input[^>]*readonly=[^>]*name=""txtBookNum""", browser.Html)
            Assert.DoesNotMatch("<input[^>]*name=""btnPage""[^>]*disabled=", browser.Html)
        Finally
            mSite.Query("COMMON", "UPDATE SENCOM SET c_sb1 = '1' WHERE c_id = '90' AND c_key IN ('81', '82');")
        End Try
    End Sub
End Class
