' Jobs 14-18: sampling.aspx (標本台帳), signed in with way 3 (wards 01-03) on register 1 of the sample data.
' Setting 01 hides DV rows and setting 02's blank rows are hidden outside inspection, so 38 of the 40 people match.
Imports System.IO
Imports System.Text.RegularExpressions
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

''' <summary>
''' Every test here shares one Site instance through the "Site" collection fixture, so log files,
''' E_SENLOG rows and schema changes made by one test are visible to later tests in the same
''' collection.
''' </summary>
<Collection("Site")>
Public Class SamplingTests
    ''' <summary>
    ''' The shared Site fixture that each test signs in to and queries directly.
    ''' </summary>
    Private ReadOnly mSite As Site

    ''' <summary>Drawing 5 from 1 every 2: rows 1, 3, 5, 7, 9 of the area, where row 5 (佐藤 健一, 十一条) is hidden and the draw moves on to row 6.</summary>
    Friend Shared ReadOnly Drawn As String() = {"山田 太郎", "山田 翔太", "鈴木 一郎", "鈴木 和子", "高橋 大輔"}

    ''' <summary>
    ''' xUnit passes in the collection's single Site fixture rather than building a new site per
    ''' test class.
    ''' </summary>
    Public Sub New(site As Site)
        mSite = site
    End Sub

    ''' <summary>
    ''' Each test starts on sampling.aspx through this check after signing in with way 3.
    ''' SamplingPagingTests also calls it with its SmallPageSite. Tests that read log files use
    ''' their own user name, so InspectCount finds that user's E_SENLOG row and the file names do
    ''' not clash.
    ''' </summary>
    Friend Shared Function SignedIn(site As Site, user As String) As Browser
        Dim browser As New Browser(site)
        browser.SignIn(3, user)
        Assert.Equal("/sampling.aspx", browser.Url.AbsolutePath)
        Return browser
    End Function

    ''' <summary>Form fields from "name=value;name=value".</summary>
    Friend Shared Function F(fields As String) As Dictionary(Of String, String)
        ' Splits on ";" and then "=", so a value can contain neither character.
        ' "txtCalcAge1=x;txtCalcAge2=" gives x and an empty string. A pair without "=" fails on
        ' p(1), and a repeated name fails in ToDictionary.
        Return fields.Split(";"c).Select(Function(p) p.Split("="c)).ToDictionary(Function(p) p(0), Function(p) p(1))
    End Function

    ''' <summary>The kanji names in sprList (the layout's only bold item).</summary>
    Friend Shared Function Names(browser As Browser) As String()
        ' Returns the captured text of each bold item in page order, so assertions also check the
        ' order of the draw. When no list is shown the result is an empty array.
        Return Regex.Matches(browser.Html, "font-weight:bold;[^>]*>([^<]*)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Shared Function Summary(browser As Browser, row As String) As String
        ' Non-breaking spaces (U+00A0) become plain spaces, so expected texts such as "住所本町一丁目
        ' 12番" can be written with an ordinary space.
        Return browser.Text(row).Replace(ChrW(160), " ")
    End Function

    Friend Shared Function InspectCount(site As Site, user As String) As String
        ' Takes the first l_erenban row for the user and pads it to three digits, so 7 becomes
        ' "007". Call it only after sign-in has created that row; otherwise indexing the empty
        ' list fails.
        Return CInt(site.Query("COMMON", "SELECT l_erenban FROM E_SENLOG WHERE l_userid = '" & user & "';")(0)).ToString("000")
    End Function

    <Fact>
    Public Sub AgeRangeBecomesBirthDateRange()
        Dim browser As Browser = SignedIn(mSite, "634")
        ' With JapaneseCalendar, "g" gives the era name and "y" the year within the era, which is
        ' the format the page writes into txtAge1 and txtAge2.
        Dim jp As New Globalization.CultureInfo("ja-JP", False)
        jp.DateTimeFormat.Calendar = New Globalization.JapaneseCalendar()
        ' The upper age sets the earlier birth date: ages 30 to 40 put today minus 40 years into
        ' txtAge1 and today minus 30 years into txtAge2.
        browser.Click("btnCalcAgeAction", F("txtCalcAge1=30;txtCalcAge2=40"))
        Assert.Equal(Date.Today.AddYears(-40).ToString("gy年M月d日", jp), browser.Field("txtAge1"))
        Assert.Equal(Date.Today.AddYears(-30).ToString("gy年M月d日", jp), browser.Field("txtAge2"))
        Assert.Equal("", browser.Field("hidMessage"))

        ' A non-numeric lower age with a blank upper age is refused through hidMessage instead of
        ' filling the dates.
        browser.Click("btnCalcAgeAction", F("txtCalcAge1=x;txtCalcAge2="))
        Assert.Equal("年齢の入力を確認してください。", browser.Field("hidMessage"))
    End Sub

    <Fact>
    Public Sub AutoIntervalAndNextStartFollowTheMatchingCount()
        ' The same filter is counted straight from E_SENDAI; COALESCE keeps rows with null d_dv or
        ' d_sjiu1 in the count. The interval and start arithmetic below depends on this total of
        ' 38.
        Assert.Equal(38, CInt(mSite.Query("ELECTOR1", "SELECT COUNT(*) FROM E_SENDAI WHERE d_tou IN ('01','02','03') AND COALESCE(d_dv, '') <> '1' AND COALESCE(d_sjiu1, '') <> '21';")(0)))
        Dim browser As Browser = SignedIn(mSite, "634")
        ' 38 \ 5 = 7, cut down to a multiple of the rounding unit (AutoCalcRound, default 5).
        browser.Click("btnGetSkipAuto", F("txtGetCount=5"))
        Assert.Equal("5", browser.Field("txtGetSkip"))
        ' 38 \ 20 = 1 is below the unit and stays.
        browser.Click("btnGetSkipAuto", F("txtGetCount=20"))
        Assert.Equal("1", browser.Field("txtGetSkip"))
        ' Asking for 39 people when only 38 match sets a message instead of an interval.
        browser.Click("btnGetSkipAuto", F("txtGetCount=39"))
        Assert.Equal("抽出人数が多すぎます。", browser.Field("hidMessage"))

        ' The next start follows the current draw: 5 people every 5th from 1 end before 26.
        browser.Click("btnGetNextStart", F("hidMessage=;txtGetCount=5;txtGetSkip=5;txtGetStart=1"))
        ' Worked: start 1 + 5 people × interval 5 = 26.
        Assert.Equal("26", browser.Field("txtGetStart"))
        Assert.Equal("", browser.Field("hidMessage"))
    End Sub

    <Fact>
    Public Sub DrawListsTheSampleWithItsConditionsAndLogsIt()
        ' Its own user name gives this test its own inspection count and so its own log file
        ' names.
        Dim browser As Browser = SignedIn(mSite, "smp-draw")
        browser.Click("btnSearch", F("txtGetCount=5;txtGetStart=1;txtGetSkip=2"))
        Assert.Equal(Drawn, Names(browser))
        Assert.Contains("該当件数：5件", browser.Html)
        Assert.Equal("性別全員", Summary(browser, "trSex"))
        Assert.Equal("抽出人数5人", Summary(browser, "trGetCount"))
        Assert.Equal("抽出開始1人目から", Summary(browser, "trGetStart"))
        Assert.Equal("抽出間隔2人おき", Summary(browser, "trGetSkip"))
        ' No age condition was entered, so the summary leaves out the age row altogether.
        Assert.DoesNotContain("id=""trAge""", browser.Html)

        Dim logDir As String = Path.Combine(mSite.SiteDir, "log")
        Dim name As String = "20261201_003_" & InspectCount(mSite, "smp-draw") & ".log"
        Dim sjis As Text.Encoding = Text.Encoding.GetEncoding("shift_jis")
        ' The log holds one Shift_JIS line per drawn person, in draw order.
        Dim listed As String() = File.ReadAllLines(Path.Combine(logDir, name), sjis)
        Assert.Equal(5, listed.Length)
        ' The last four fields of each line are the person's d_tou, d_bo, d_pj and d_gyo keys, the
        ' same ones WrappedDrawLogsThePeopleEachPageShows looks up.
        Assert.EndsWith(",1,01,01,001,001", listed(0))
        Assert.EndsWith(",1,01,01,002,004", listed(4))
        ' The SC-prefixed file has exactly one line. It lists every condition as a bracketed name
        ' followed by its value, and the value is left empty for conditions that were not set.
        Dim condition As String = Assert.Single(File.ReadAllLines(Path.Combine(logDir, "SC" & name), sjis))
        Assert.EndsWith(",[性別],全員,[町丁目],,[番地],,[号],,[枝番],,[投票区],,[転出者を除く],無,[初めて名簿に載った人のみ],無,[抽出人数],5,[抽出間隔],2,[抽出開始],1,[全員表示],無", condition)
    End Sub

    <Fact>
    Public Sub DrawOfMoreThanTheShownPeopleListsEachOfThemOnce()
        ' Every 2nd from 1 lands on odd rows only; the hidden DV row 4 is never landed on.
        Dim browser As Browser = SignedIn(mSite, "634")
        browser.Click("btnSearch", F("txtGetCount=39;txtGetStart=1;txtGetSkip=2"))
        ' The count stops at the 38 people shown rather than the 39 asked for.
        Assert.Contains("該当件数：38件", browser.Html)
    End Sub

    <Fact>
    Public Sub OpenShowsTheErrorViewWhenTheLayoutCannotBeRead()
        ' Renaming the layout table makes the page's layout read fail. The Finally block restores
        ' it because the shared Site serves every later test.
        mSite.Query("COMMON", "ALTER TABLE E_SENLAY RENAME TO E_SENLAY_AWAY;")
        Try
            ' Signs in directly rather than through SignedIn, since only the error view is checked
            ' here.
            Dim browser As New Browser(mSite)
            browser.SignIn(3, "634")
            Assert.Contains("E_SENLAY", browser.Text("lblDBErrorMsg"))
            Assert.DoesNotContain("id=""btnSearch""", browser.Html)
        Finally
            mSite.Query("COMMON", "ALTER TABLE E_SENLAY_AWAY RENAME TO E_SENLAY;")
        End Try
    End Sub

    <Theory>
    <InlineData("txtAge1=昭和61年12月15日;txtAge2=平成8年12月15日;grpSex=rdoSexOnlyF", 3, "trAge", "生年月日昭和61年12月15日～平成8年12月15日")>
    <InlineData("txtAge1=昭和61年;txtAge2=平成8年12月", 10, "trAge", "生年月日昭和61年～平成8年12月")>
    <InlineData("txtInputWard=2;grpSex=rdoSexOnlyM", 6, "trSex", "性別男性のみ")>
    <InlineData("txtInputTown=101;txtInputBan=12", 3, "trAddress", "住所本町一丁目 12番")>
    <InlineData("txtInputBan=14;txtInputGou=6;txtInputEda=1", 2, "trAddress", "住所14番 6号－1")>
    <InlineData("txtInputTown=000201;txtInputWard=2", 6, "trWard", "投票区02")>
    <InlineData("chkOtherSkipMoved=on", 33, "trOther", "その他転出者を除く")>
    <InlineData("chkOtherOnlyFirst=on", 5, "trOther", "その他初めて名簿に載った人のみ")>
    Public Sub DrawConditionsNarrowTheList(fields As String, count As Integer, row As String, text As String)
        Dim browser As Browser = SignedIn(mSite, "634")
        ' chkAllShow lists every matching person, so the count reflects the condition alone. For
        ' example, skipping people who moved out leaves 33 of the 38.
        browser.Click("btnSearch", F("chkAllShow=on;" & fields))
        Assert.Contains("該当件数：" & count & "件", browser.Html)
        Assert.Equal(text, Summary(browser, row))
        Assert.Equal("抽出人数全員表示", Summary(browser, "trGetCount"))
    End Sub

    <Theory>
    <InlineData("txtGetCount=", "抽出人数の入力を確認してください。")>
    <InlineData("txtGetCount=5;txtGetStart=1;txtGetSkip=2;txtAge1=昭和61", "生年月日の入力を確認してください。")>
    <InlineData("txtGetCount=5;txtGetStart=1;txtGetSkip=50", "抽出間隔が大きすぎます。")>
    <InlineData("chkAllShow=on;txtInputTown=000201;txtInputWard=1", "表示する情報がありません。")>
    Public Sub DrawRefusesBadInputWithItsMessage(fields As String, message As String)
        Dim browser As Browser = SignedIn(mSite, "634")
        browser.Click("btnSearch", F(fields))
        ' Each refusal keeps the entry form without a list. An interval of 50 is refused as too
        ' large for 38 people, and town 000201 gives nothing in ward 1, though it gives 6 in ward
        ' 2 above.
        Assert.Equal(message, browser.Field("hidMessage"))
        Assert.Contains("id=""btnSearch""", browser.Html)
        Assert.DoesNotContain("id=""sprList""", browser.Html)
    End Sub

    <Fact>
    Public Sub ExportSendsTheDrawnSampleAsXlsxAndKeepsItInOutput()
        Dim browser As Browser = SignedIn(mSite, "smp-xls")
        browser.Click("btnSearch", F("txtGetCount=5;txtGetStart=1;txtGetSkip=2"))
        ' The export works from the draw just made.
        browser.Click("btnOutputFile")
        Assert.Equal("attachment", browser.Response.Content.Headers.ContentDisposition.DispositionType)
        ' The download name is quoted: "output", then 14 digits, then .xlsx.
        Assert.Matches("^""output\d{14}\.xlsx""$", browser.Response.Content.Headers.ContentDisposition.FileName)
        Dim bytes As Byte() = browser.Response.Content.ReadAsByteArrayAsync().Result
        Dim sheet As ISheet = New XSSFWorkbook(New MemoryStream(bytes)).GetSheetAt(0)
        ' Two header rows, then two rows per person in the E_SENLAY layout: kana name over kanji name in column 2.
        Assert.Equal(11, sheet.LastRowNum)
        ' LastRowNum is zero-based, so 11 means 12 rows: 2 header rows plus 5 people × 2 rows.
        Assert.Equal("カナ氏名", sheet.GetRow(0).GetCell(1).StringCellValue)
        Assert.Equal("氏名", sheet.GetRow(1).GetCell(1).StringCellValue)
        Assert.Equal("ﾔﾏﾀﾞ ﾀﾛｳ", sheet.GetRow(2).GetCell(1).StringCellValue)
        ' The kanji names sit on rows 3, 5, 7, 9 and 11, which is 3 + 2i.
        Assert.Equal(Drawn, Enumerable.Range(0, 5).Select(Function(i) sheet.GetRow(3 + 2 * i).GetCell(1).StringCellValue).ToArray())
        ' The kept copy in output, with the _0001 suffix, must match the download byte for byte.
        Dim saved As String = Path.Combine(mSite.SiteDir, "output", "20261201_003_" & InspectCount(mSite, "smp-xls") & "_0001.xlsx")
        Assert.Equal(bytes, File.ReadAllBytes(saved))
    End Sub

    <Fact>
    Public Sub EntryPanelsEditTheirFieldWhileTheConditionsWait()
        Dim browser As Browser = SignedIn(mSite, "634")
        ' Opening the date panel splits txtAge1 into era, year, month and day. While the panel is
        ' open txtAge1 is absent and the search button is disabled.
        browser.Click("btnInputAge1", F("txtAge1=昭和61年12月15日"))
        Assert.Contains("id=""pnlInputDate"" class=""cssInputBase""", browser.Html)
        Assert.Equal({"昭和", "61年", "12月", "15日"}, {"G", "Y", "M", "D"}.Select(Function(p) browser.Field("txtInputDate" & p)).ToArray())
        Assert.Null(browser.Field("txtAge1"))
        Assert.Contains("name=""btnSearch"" value=""抽出"" disabled=""disabled""", browser.Html)
        ' Only the year part is posted; the era, month and day keep the values the panel showed,
        ' giving 昭和62年12月15日.
        browser.Click("btnEndInputDate", F("txtInputDateY=62年"))
        Assert.Equal("昭和62年12月15日", browser.Field("txtAge1"))
        Assert.DoesNotContain("id=""pnlInputDate""", browser.Html)

        ' The code panel keeps digits, capitals and "-" of the narrowed text.
        browser.Click("btnInputBan", F("txtInputBan=１２ａ-ア"))
        Assert.Equal("番地", browser.Text("lblInputCodeTitle"))
        Assert.Equal("12A-", browser.Field("txtInputCode"))
        browser.Click("btnEndInputCode", F("txtInputCode=12"))
        Assert.Equal("12", browser.Field("txtInputBan"))

        browser.Click("btnInputGetCount", F("txtGetCount=3"))
        Assert.Contains(">抽出<br />人数</span>", browser.Html)
        Assert.Equal("3", browser.Field("txtInputNum"))
        browser.Click("btnEndInputNum", F("txtInputNum=7"))
        Assert.Equal("7", browser.Field("txtGetCount"))
        Assert.DoesNotContain("id=""pnlInputNumber""", browser.Html)
        ' The regex isolates the search button's own tag, so a "disabled=" on any other input does
        ' not affect the check.
        Assert.DoesNotContain("disabled=", Regex.Match(browser.Html, "<input[^>]*name=""btnSearch""[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub TownAndWardPicksFillTheirCodes()
        Dim browser As Browser = SignedIn(mSite, "634")
        browser.Click("btnSelectTown")
        Assert.Contains("<td>000102</td><td>本町二丁目</td>", browser.Html)
        ' Index 1 is the second town row, 000102.
        browser.Click("btnSelectDecisionTown", F("hidTownSelectedIndex=1"))
        Assert.Equal("000102", browser.Field("txtInputTown"))
        ' The ward list is narrowed to the chosen town's ward.
        browser.Click("btnSelectWard")
        ' Singleline lets ".*?" span lines within the ward table. Exactly one two-digit ward cell
        ' must remain.
        Assert.Single(Regex.Matches(Regex.Match(browser.Html, "<table[^>]*id=""sprSelectWard"".*?</table>", RegexOptions.Singleline).Value, "<td>0\d</td>"))
        ' Index 0 picks the only remaining ward, 01.
        browser.Click("btnSelectDecisionWard", F("hidWardSelectedIndex=0"))
        Assert.Equal("01", browser.Field("txtInputWard"))
    End Sub

    <Fact>
    Public Sub PauseBackClearAndEnd()
        Dim browser As Browser = SignedIn(mSite, "smp-end")
        browser.Click("btnSearch", F("txtGetCount=5;txtGetStart=1;txtGetSkip=2"))
        ' Five people fit on one page, so there is no next-page button.
        Assert.DoesNotContain("id=""btnListPageNext""", browser.Html)
        browser.Click("btnPause")
        Assert.DoesNotContain("id=""sprList""", browser.Html)
        ' Ending the pause shows the same draw again without redrawing.
        browser.Click("btnEndPause")
        Assert.Equal(Drawn, Names(browser))

        browser.Click("btnInputSearch")
        Assert.Equal("5", browser.Field("txtGetCount"))
        ' Clearing empties the conditions, including the sex choice.
        browser.Click("btnInputClear")
        Assert.Equal("", browser.Field("txtGetCount"))
        Assert.Null(browser.Field("grpSex"))

        Assert.Contains("onclick=""return listEnd();""", browser.Html)
        ' The end button first asks for confirmation through listEnd(); btnConfirmOk carries out
        ' the end.
        browser.Click("btnConfirmOk")
        Assert.Equal("/login.aspx", browser.Url.AbsolutePath)
        ' Ending records l_etim on the user's E_SENLOG row.
        Assert.NotNull(mSite.Query("COMMON", "SELECT l_etim FROM E_SENLOG WHERE l_userid = 'smp-end';")(0))
        ' After ending, sampling.aspx sends the browser back to login.
        browser.Open("sampling.aspx")
        Assert.Equal("/login.aspx", browser.Url.AbsolutePath)
    End Sub
End Class

''' <summary>
''' A separate collection whose site shows two people per list page.
''' </summary>
<Collection("SmallPages")>
Public Class SamplingPagingTests
    Private ReadOnly mSite As Site

    ''' <summary>
    ''' The SmallPageSite is stored as a Site so the shared helpers in SamplingTests accept it.
    ''' </summary>
    Public Sub New(site As SmallPageSite)
        mSite = site
    End Sub

    <Fact>
    Public Sub ListPagesThroughTheSample()
        Dim browser As Browser = SamplingTests.SignedIn(mSite, "634")
        browser.Click("btnSearch", SamplingTests.F("txtGetCount=5;txtGetStart=1;txtGetSkip=2"))
        Assert.Equal(SamplingTests.Drawn.Take(2), SamplingTests.Names(browser))
        Assert.Contains("value=""次の2件""", browser.Html)
        browser.Click("btnListPageNext")
        ' Two Next clicks reach the third page, which holds only the fifth person.
        browser.Click("btnListPageNext")
        Assert.Equal(SamplingTests.Drawn.Skip(4), SamplingTests.Names(browser))
        ' On the last page Next stays visible but disabled.
        Assert.Contains("name=""btnListPageNext"" value=""次の2件"" disabled=""disabled""", browser.Html)
        browser.Click("btnListPagePrev")
        Assert.Equal(SamplingTests.Drawn.Skip(2).Take(2), SamplingTests.Names(browser))
    End Sub

    <Fact>
    Public Sub WrappedDrawLogsThePeopleEachPageShows()
        Dim browser As Browser = SamplingTests.SignedIn(mSite, "smp-wrap")
        ' 38 people, start 35 every 3: rows 35 and 38, then 3, 6 and 9 after wrapping.
        browser.Click("btnSearch", SamplingTests.F("txtGetCount=5;txtGetStart=35;txtGetSkip=3"))
        Dim log As String = Path.Combine(mSite.SiteDir, "log", "20261201_003_" & SamplingTests.InspectCount(mSite, "smp-wrap") & ".log")
        ' Each log line's last four fields are looked up in E_SENDAI to get the person's kanji
        ' name. The four-element array fills {0} to {3} in String.Format.
        Dim logged As String() = File.ReadAllLines(log, Text.Encoding.GetEncoding("shift_jis")).Select(
            Function(line) line.Split(","c).Reverse().Take(4).Reverse().ToArray()).Select(
            Function(key) CStr(mSite.Query("ELECTOR1", String.Format("SELECT d_kanji FROM E_SENDAI WHERE d_tou = '{0}' AND d_bo = '{1}' AND d_pj = '{2}' AND d_gyo = '{3}';", key))(0))).ToArray()
        ' Only the first page's two people are logged, because a page holds two.
        Assert.Equal(2, logged.Length)
        ' The logged names must match the shown page in the same order.
        Assert.Equal(SamplingTests.Names(browser), logged)
    End Sub
End Class
