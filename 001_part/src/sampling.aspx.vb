' Drives a sampling screen that filters a roster by birth date, sex, address codes, ward and two
' extra flags, then lists every match or every n-th match from a start position. The screen moves
' between input, town selection, ward selection, result, pause and error views. Small pop-up
' panels edit date, code and number fields, and a hidden field records which button opened each
' panel. Session keys hold the last list filters and the list and layout tables that the Excel
' export reads, and ViewState holds the moved-out display flag. Page_Init must wire the base-class
' fields first; Page_Load then loads the layout and lookup grids on the first request, and
' btnSearch_Click builds the WHERE text that the list shows.
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports System.Text.RegularExpressions

''' <summary>
''' Page class built on clsListPage. It fills the base's shared fields with this page's controls,
''' and leaves connection handling, list paging and error display to base-class calls.
''' </summary>
Public Class sampling
    Inherits clsListPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Header title restored when returning from the result view to the input view.
    ''' </summary>
    Private Const cViewTitleSearch As String = "抽出一覧条件"
    Private Const cDownloadFileExtension As String = ".xlsx"
    ''' <summary>
    ''' The "#" is replaced by a 14-digit timestamp in btnOutputFile_Click to build the name the
    ''' browser sees.
    ''' </summary>
    Private Const cDownloadFileName As String = "output#.xlsx"
    ''' <summary>
    ''' The generic binary type makes the browser save the workbook rather than try to show it.
    ''' </summary>
    Private Const cContentTypeExcel As String = "application/octet-stream"
    ''' <summary>
    ''' Values must follow the order of the views inside mtvSampling, because every view switch
    ''' assigns these values straight to ActiveViewIndex; reordering either side shows the wrong
    ''' view.
    ''' </summary>
    Private Enum enmViewIndex As Integer
        INPUT_SEARCH = 0    '条件入力ビュー
        SELECT_TOWN         '町丁目選択ビュー
        SELECT_WARD         '投票区選択ビュー
        SAMPING_MAIN        '抽出一覧ビュー
        SAMPING_PAUSE       '抽出一覧中断ビュー
        DB_ERROR            'DBエラー発生ビュー
    End Enum

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' Casts the request's profile to the default profile type.
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property
    'イベント関連の初期設定
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'リスト表示関連の初期設定
        mMultiView = mtvSampling
        ' Lets the base class switch to the error view; Page_Load compares against it to skip all
        ' loading once an error is shown.
        mDBErrorIndex = enmViewIndex.DB_ERROR
        mDBErrorMsg = lblDBErrorMsg
        mList = sprList
        mListBase = pnlListBase
        mPagerBase = pnlListMovePage
        mPagerPrev = btnListPagePrev
        mPagerNext = btnListPageNext
        mResetScroll = hidResetScroll
        mSelectedIndex = hidSelectedIndex  '選択行
        mTownSelectedIndex = hidTownSelectedIndex  '選択行
        mWardSelectedIndex = hidWardSelectedIndex  '選択行
        mTxtTown = txtInputTown
    End Sub

    'ページ初期処理
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Once the error view is active nothing is reloaded or rebound.
        If mMultiView.ActiveViewIndex = mDBErrorIndex Then
            'エラー発生

        ElseIf Me.IsPostBack Then
            ' The message field is read back from the posted form so the handlers that run later
            ' in this request see the client's current value.
            hidMessage.Value = Request.Form("hidMessage")
            ' Grid selections are carried across postbacks in hidden fields and put back on all
            ' three grids before BindMainList redraws the list.
            sprList.SelectedIndex = CType(mSelectedIndex.Value, Integer)
            sprSelectTown.SelectedIndex = CType(mTownSelectedIndex.Value, Integer)
            sprSelectWard.SelectedIndex = CType(mWardSelectedIndex.Value, Integer)
            'リスト表示データの再表示
            BindMainList()
        Else
            Dim wConnection As SqlConnection
            Dim wValidate As Boolean = True
            Dim wErrorMessage As String = String.Empty
            Dim wWorkTable As DataTable = Nothing

            '新規処理
            If mPlaceCodeTown <> Integer.MinValue Then txtInputTown.MaxLength = mPlaceCodeTown
            If mPlaceCodeBan <> Integer.MinValue Then txtInputBan.MaxLength = mPlaceCodeBan
            If mPlaceCodeGou <> Integer.MinValue Then txtInputGou.MaxLength = mPlaceCodeGou
            If mPlaceCodeEda <> Integer.MinValue Then txtInputEda.MaxLength = mPlaceCodeEda
            If mPlaceCodeWard <> Integer.MinValue Then txtInputWard.MaxLength = mPlaceCodeWard
            '前回検索の町丁目名は空にする
            Me.Session.Add("S_LAST_TOWN_FIND", String.Empty)
            ' Empty "last filter" values match the unfiltered lists loaded below, so the first
            ' click on a select button with no code entered reuses those lists without a new
            ' query.
            Me.Session.Add("S_LAST_WARD_FIND", String.Empty)
            'ファイル出力ボタンの権限を設定する
            If mLevel < LEVEL_OUTPUT Then
                ' The button is both disabled and hidden for users below LEVEL_OUTPUT;
                ' btnOutputFile_Click checks the level again on the server.
                btnOutputFile.Enabled = False
                btnOutputFile.Style.Add("visibility", "hidden")
            End If
            'データベース接続オブジェクトの生成とオープン
            wConnection = Me.CreateConnection()
            wErrorMessage = Me.OpenConnection(wConnection)
            ' Throughout this page an empty error message means success, and each later step runs
            ' only while wValidate stays true.
            wValidate = (wErrorMessage.Length = 0)

            If wValidate Then
                ' Both flags start at 1 (allowed) and are tested after GetFlagShowAndUseKey to
                ' lock the town and sub-number inputs.
                Dim wUseTownCode As Integer = 1  '1の時可、0の時不可
                Dim wUseAddCodeEda As Integer = 1  '1の時可、0の時不可
                Dim wUseBookNumber As Integer = Integer.MinValue
                Dim wFlagShow() As Integer

                wFlagShow = GetFlagShowAndUseKey(wConnection, wErrorMessage, wUseBookNumber, wUseTownCode, wUseAddCodeEda)
                ' A Nothing array means the flag lookup failed and its text is in wErrorMessage.
                wValidate = (wFlagShow IsNot Nothing)
                If wValidate Then
                    'チェックボックスの操作可否設定
                    '転出者を除く,初めて名簿に載った人のみ,全員表示
                    '以下は修正(要件抽出#27）
                    '全員表示ボタンは転出者を除く(sp)は初期表示時使用不可時、全選択されている事が前提
                    chkOtherSkipMoved.Enabled = (wFlagShow(FLAG_SHOW_INDEX_転出者該当) = FLAG_VIEW_DISPLAY)
                    ' When the moved-out option cannot be changed it stays checked, so moved-out
                    ' people are always excluded. When it can be changed, it starts unchecked.
                    chkOtherSkipMoved.Checked = Not chkOtherSkipMoved.Enabled  '初期表示の時チェックをはずす
                    'ViewState値を保存する
                    Me.ViewState.Add("S_SHOW_FLAG_MOVE", wFlagShow(FLAG_SHOW_INDEX_転出者該当))  'この値は抽出条件抽出後このViewStateを復旧する必要がある
                End If
                If wUseTownCode <> 1 Then
                    '町丁目ボタンの操作可否設定
                    btnSelectTown.Enabled = False
                    ' The "DE" and "NU" suffixes change the CSS class. ChangeControlsEnabled also
                    ' looks for "DE" on btnInputEda to keep it disabled after panels close.
                    btnSelectTown.CssClass &= "DE"
                    txtInputTown.ReadOnly = True
                    txtInputTown.CssClass &= "NU"
                End If
                If wUseAddCodeEda <> 1 Then
                    '枝番ボタンの操作可否設定
                    btnInputEda.Enabled = False
                    btnInputEda.CssClass &= "DE"
                    txtInputEda.ReadOnly = True
                    txtInputEda.CssClass &= "NU"
                End If
            End If
            If wValidate Then
                'リストレイアウトテーブルの参照
                wErrorMessage = MyBase.SetListLayout(wConnection, STATE_SAMPLING)
                wValidate = (wErrorMessage.Length = 0)
            End If
            '使用テーブルtを選択する WE_CTである
            If wValidate Then
                wErrorMessage = MyBase.ChangeUseDB(mEntryCount, wConnection)
                wValidate = (wErrorMessage.Length = 0)
            End If

            '町丁目
            If wValidate Then
                '町丁目の参照
                wWorkTable = MyBase.GetTableArea(wConnection, TABLE_AREA_町丁目, wErrorMessage, "")
                wValidate = (wWorkTable IsNot Nothing)
                If wValidate Then
                    '参照させる
                    MyBase.SetSelectItems(sprSelectTown, wWorkTable, TABLE_AREA_町丁目)
                    wWorkTable.Dispose()
                    wWorkTable = Nothing
                End If
            End If

            '投票区
            If wValidate Then
                '投票区の参照
                wWorkTable = MyBase.GetTableArea(wConnection, TABLE_AREA_投票区, wErrorMessage, "")
                wValidate = (wWorkTable IsNot Nothing)
                If wValidate Then
                    '参照させる
                    MyBase.SetSelectItems(sprSelectWard, wWorkTable, TABLE_AREA_投票区)
                    wWorkTable.Dispose()
                    wWorkTable = Nothing
                End If
            End If

            'データベース接続オブジェクトのクローズと破棄
            Me.CloseConnection(wConnection)
            wConnection = Nothing
            'エラーがある時エラー発生ビューへ遷移
            If wErrorMessage.Length > 0 Then Call Me.SetDBError(wErrorMessage)
        End If
    End Sub

    '終了
    Protected Sub btnEnd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfirmOk.Click
        'ログアウト処理
        MyBase.LoginSetOut()

        'セッションオブジェクトの破棄
        Me.Session.Clear()
        ' Session and view state are cleared before the redirect so nothing from this user's work
        ' carries over to the login page.
        Me.ViewState.Clear()
        '呼び出し先をログインページ（login.aspx）に戻すように指示する
        Response.Redirect("login.aspx")
    End Sub

    '中断
    Protected Sub btnPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPause.Click
        mtvSampling.ActiveViewIndex = enmViewIndex.SAMPING_PAUSE
        ' The pause view's title is taken from the text of the button that ends the pause.
        Me.Header.Title = btnEndPause.Text
    End Sub

    '中断終了
    Protected Sub btnEndPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEndPause.Click
        mtvSampling.ActiveViewIndex = enmViewIndex.SAMPING_MAIN
        Me.Header.Title = GetMainViewTitle()
    End Sub

    '生年月日入力パネルの表示
    Protected Sub btnInputDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInputAge1.Click, btnInputAge2.Click
        ' Splits the current birth-date text into era, year, month and day parts for the date
        ' panel. For text shaped like <era>n年m月d日 the four fields receive the era, "n年", "m月" and
        ' "d日".
        Dim strDate As String
        Dim wRegex As Regex

        ' Only the two birth-date buttons are handled; any other sender leaves the panel closed.
        If sender.Equals(btnInputAge1) Then
            strDate = txtAge1.Text.Trim
        ElseIf sender.Equals(btnInputAge2) Then
            strDate = txtAge2.Text.Trim
        Else
            Exit Sub
        End If

        ' The four parts are cleared first, so a part missing from the text shows empty instead of
        ' keeping an old value.
        txtInputDateG.Value = String.Empty
        txtInputDateY.Value = String.Empty
        txtInputDateM.Value = String.Empty
        txtInputDateD.Value = String.Empty
        If Not String.IsNullOrEmpty(strDate) Then
            '元号
            wRegex = New Regex("^(\D+)(?:元年|\d+年)(?:.*)")
            If wRegex.IsMatch(strDate) Then txtInputDateG.Value = wRegex.Replace(strDate, "$1")
            '年
            wRegex = New Regex("^(?:\D*)(元年|\d+年)(?:.*)$")
            If wRegex.IsMatch(strDate) Then txtInputDateY.Value = wRegex.Replace(strDate, "$1")
            '月
            wRegex = New Regex("(?:^\D*元年|^\D*\d+年|^)(\d+月)(?:.*)$")
            If wRegex.IsMatch(strDate) Then txtInputDateM.Value = wRegex.Replace(strDate, "$1")
            '日
            wRegex = New Regex("(?:.*)(?:\d+月|^)(\d+日)$")
            If wRegex.IsMatch(strDate) Then txtInputDateD.Value = wRegex.Replace(strDate, "$1")
        End If

        ' Records the opening button so btnEndInputDate_Click knows which textbox receives the
        ' joined result.
        hidInputDate.Value = DirectCast(sender, Button).ID
        pnlInputDate.Visible = True
        ' The input view is disabled while the panel is open and re-enabled when the panel closes.
        ChangeControlsEnabled(mtvSampling.Views(enmViewIndex.INPUT_SEARCH), False)
    End Sub

    '生年月日入力パネルの終了
    Protected Sub btnEndInputDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEndInputDate.Click
        Dim wText As TextBox = Nothing

        If hidInputDate.Value.Equals(btnInputAge1.ID) Then
            wText = txtAge1
        ElseIf hidInputDate.Value.Equals(btnInputAge2.ID) Then
            wText = txtAge2
        End If
        If wText IsNot Nothing Then
            ' The parts are joined without separators, which gives the same era-year-month-day
            ' shape that CheckInputAge parses.
            wText.Text = txtInputDateG.Value & txtInputDateY.Value & txtInputDateM.Value & txtInputDateD.Value
        End If

        ' Controls are re-enabled even when the recorded ID matches neither button, so the screen
        ' never stays locked.
        ChangeControlsEnabled(mtvSampling.Views(enmViewIndex.INPUT_SEARCH), True)
        If pnlInputDate.Visible Then pnlInputDate.Visible = False
    End Sub

    'コード入力パネルの表示
    Protected Sub btnInputCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInputBan.Click, btnInputGou.Click, btnInputEda.Click
        ' Opens the code panel for the block number, house number or sub-number field, pre-filled
        ' with a cleaned copy of the current value.
        Dim wButton As Button = DirectCast(sender, Button)
        Dim strCode As String
        Dim wText As TextBox

        If wButton.Equals(btnInputBan) Then
            wText = txtInputBan
        ElseIf wButton.Equals(btnInputGou) Then
            wText = txtInputGou
        ElseIf wButton.Equals(btnInputEda) Then
            wText = txtInputEda
        Else
            Exit Sub
        End If

        txtInputCode.Value = String.Empty
        ' Full-width characters become half-width and letters become upper case, so a value typed
        ' in full-width lower case is kept as "12A-B"-style text.
        strCode = StrConv(wText.Text.Trim, VbStrConv.Narrow).ToUpper
        '数字、英大文字、ハイフンのみ有効
        For ii As Integer = 0 To strCode.Length - 1
            ' Only digits, upper-case letters and hyphens survive. Letters with no case, such as
            ' kana, fail IsUpper and are dropped.
            If Char.IsDigit(strCode, ii) Then
                txtInputCode.Value &= strCode.Chars(ii)
            ElseIf Char.IsLetter(strCode, ii) And Char.IsUpper(strCode, ii) Then
                txtInputCode.Value &= strCode.Chars(ii)
            ElseIf strCode.Chars(ii) = "-" Then
                txtInputCode.Value &= strCode.Chars(ii)
            End If
        Next ii

        ' The panel takes the target field's length limit.
        txtInputCode.MaxLength = wText.MaxLength
        lblInputCodeTitle.Text = wButton.Text
        ' Captions longer than two characters are split after the second character, so a
        ' four-character caption shows as two lines of two.
        If lblInputCodeTitle.Text.Length > 2 Then
            lblInputCodeTitle.Text = lblInputCodeTitle.Text.Substring(0, 2) & "<br />" & lblInputCodeTitle.Text.Substring(2)
        End If
        ' The panel-close handler reads this ID to decide which field receives the edited code.
        hidInputCode.Value = wButton.ID
        pnlInputCode.Visible = True
        ChangeControlsEnabled(mtvSampling.Views(enmViewIndex.INPUT_SEARCH), False)
    End Sub

    'コード入力パネルの終了
    Protected Sub btnEndInputCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEndInputCode.Click
        Dim wText As TextBox = Nothing

        If hidInputCode.Value.Equals(btnInputBan.ID) Then
            wText = txtInputBan
        ElseIf hidInputCode.Value.Equals(btnInputGou.ID) Then
            wText = txtInputGou
        ElseIf hidInputCode.Value.Equals(btnInputEda.ID) Then
            wText = txtInputEda
        End If
        If wText IsNot Nothing Then
            wText.Text = txtInputCode.Value
        End If

        ChangeControlsEnabled(mtvSampling.Views(enmViewIndex.INPUT_SEARCH), True)
        pnlInputCode.Visible = False
    End Sub

    '数値入力パネルの表示
    Protected Sub btnInputNumber_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalcAge1.Click, btnCalcAge2.Click, btnInputGetCount.Click, btnInputGetSkip.Click, btnInputGetStart.Click
        ' Opens the number panel for the count, start and skip fields and the two age fields,
        ' pre-filled with the current value limited to a range.
        Dim wButton As Button = DirectCast(sender, Button)
        Dim strNumber As String
        Dim wText As TextBox

        If wButton.Equals(btnInputGetCount) Then
            wText = txtGetCount
        ElseIf wButton.Equals(btnInputGetStart) Then
            wText = txtGetStart
        ElseIf wButton.Equals(btnInputGetSkip) Then
            wText = txtGetSkip
        ElseIf wButton.Equals(btnCalcAge1) Then
            wText = txtCalcAge1
        ElseIf wButton.Equals(btnCalcAge2) Then
            wText = txtCalcAge2
        Else
            Exit Sub
        End If

        strNumber = wText.Text.Trim
        ' Integer.MinValue means no usable number. It stays that way for empty input and for input
        ' that fails the parse check, and the panel then opens empty.
        Dim intNumber As Integer = Integer.MinValue
        Dim intMax As Integer
        If strNumber.Length > 0 AndAlso MyBase.TryIntegerParse(strNumber, intNumber) Then
            ' The upper bound comes from the field's MaxLength. For MaxLength 3, intMax is 10 ^ 4
            ' = 10000, so values are limited to 0..9999. Negative values become 0.
            intMax = CInt(Math.Pow(10, wText.MaxLength + 1))
            Select Case intNumber
                Case Is < 0
                    intNumber = 0
                Case Is >= intMax
                    intNumber = intMax - 1
            End Select
        End If

        If intNumber = Integer.MinValue Then
            txtInputNum.Value = String.Empty
        Else
            txtInputNum.Value = intNumber.ToString
        End If
        txtInputNum.MaxLength = wText.MaxLength
        lblInputNumTitle.Text = wButton.Text
        If lblInputNumTitle.Text.Length > 2 Then
            lblInputNumTitle.Text = lblInputNumTitle.Text.Substring(0, 2) & "<br />" & lblInputNumTitle.Text.Substring(2)
        End If
        ' The panel-close handler reads the recorded button ID to choose the textbox that receives
        ' the value.
        hidInputNumber.Value = wButton.ID
        pnlInputNumber.Visible = True
        ChangeControlsEnabled(mtvSampling.Views(enmViewIndex.INPUT_SEARCH), False)
    End Sub

    '数値入力パネルの終了
    Protected Sub btnEndInputNum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEndInputNum.Click
        Dim wText As TextBox = Nothing

        ' Maps the recorded button ID back to its textbox; an ID with no match leaves every field
        ' unchanged.
        If hidInputNumber.Value.Equals(btnInputGetCount.ID) Then
            wText = txtGetCount
        ElseIf hidInputNumber.Value.Equals(btnInputGetStart.ID) Then
            wText = txtGetStart
        ElseIf hidInputNumber.Value.Equals(btnInputGetSkip.ID) Then
            wText = txtGetSkip
        ElseIf hidInputNumber.Value.Equals(btnInputBan.ID) Then
            wText = txtInputBan
        ElseIf hidInputNumber.Value.Equals(btnInputGou.ID) Then
            wText = txtInputGou
        ElseIf hidInputNumber.Value.Equals(btnInputEda.ID) Then
            wText = txtInputEda
        ElseIf hidInputNumber.Value.Equals(btnCalcAge1.ID) Then
            wText = txtCalcAge1
        ElseIf hidInputNumber.Value.Equals(btnCalcAge2.ID) Then
            wText = txtCalcAge2
        End If
        If wText IsNot Nothing Then
            wText.Text = txtInputNum.Value
        End If

        ChangeControlsEnabled(mtvSampling.Views(enmViewIndex.INPUT_SEARCH), True)
        pnlInputNumber.Visible = False
    End Sub

    '年齢から生年月日を求める
    Protected Sub btnCalcAgeAction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalcAgeAction.Click
        ' Turns one or two ages into a birth-date range. The larger age gives the earlier bound in
        ' txtAge1 and the smaller age the later bound in txtAge2. For ages 20 and 30, txtAge1
        ' becomes today minus 30 years and txtAge2 today minus 20 years.
        Dim dteFrom, dteTo As Date
        Dim wCultureGG As Globalization.DateTimeFormatInfo = MyBase.GetFormatGG()
        Dim wCultureJP As Globalization.DateTimeFormatInfo
        Dim intAge1 As Integer = Integer.MinValue
        Dim intAge2 As Integer = Integer.MinValue
        Dim dteToday As Date

        MyBase.TryIntegerParse(txtCalcAge1.Text, wCultureGG, intAge1)
        MyBase.TryIntegerParse(txtCalcAge2.Text, wCultureGG, intAge2)
        ' An age that remains negative, including the Integer.MinValue start value, counts as not
        ' entered; at least one age is required.
        If intAge1 < 0 AndAlso intAge2 < 0 Then
            hidMessage.Value = "年齢の入力を確認してください。"
        Else
            dteToday = Date.Today
            ' Date.MinValue marks a bound that was not computed, so the matching birth-date
            ' textbox keeps its current text.
            dteFrom = Date.MinValue
            dteTo = Date.MinValue
            ' With only the second age entered, only the later bound is set; with only the first,
            ' only the earlier bound is set.
            If intAge1 < 0 Then
                dteTo = dteToday.AddYears(0 - intAge2)
            ElseIf intAge2 < 0 Then
                dteFrom = dteToday.AddYears(0 - intAge1)
            Else
                dteFrom = dteToday.AddYears(0 - Math.Max(intAge1, intAge2))
                dteTo = dteToday.AddYears(0 - Math.Min(intAge1, intAge2))
            End If

            wCultureJP = MyBase.GetFormatJP()
            If dteFrom > Date.MinValue Then
                ' The results use the era-year format, which CheckInputAge accepts because the
                ' text ends in the day marker.
                txtAge1.Text = dteFrom.ToString("gy年M月d日", wCultureJP)
            End If
            If dteTo > Date.MinValue Then
                txtAge2.Text = dteTo.ToString("gy年M月d日", wCultureJP)
            End If
        End If
    End Sub

    '抽出間隔の自動計算、次回抽出開始の計算
    Protected Sub btnGetSkipAuto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetSkipAuto.Click, btnGetNextStart.Click
        ' Shared by two buttons: btnGetSkipAuto computes an interval from the matching count, and
        ' btnGetNextStart computes the start position for the next run.
        Dim intCount, intDataCount As Integer
        Dim bolAuto As Boolean = DirectCast(sender, Button).Equals(btnGetSkipAuto)
        Dim wCulture As Globalization.DateTimeFormatInfo = MyBase.GetFormatGG()
        Dim intSkip, intStart, intRound As Integer

        intCount = Integer.MinValue
        MyBase.TryIntegerParse(txtGetCount.Text, wCulture, intCount)
        ' A count below 1, including an unparsed count left at Integer.MinValue, stops both modes.
        If intCount < 1 Then
            hidMessage.Value = "抽出人数の入力を確認してください。"
        Else
            intSkip = Integer.MinValue
            intStart = Integer.MinValue
            ' Only the next-start mode needs an interval and a start, and each must be at least 1.
            If Not bolAuto Then
                MyBase.TryIntegerParse(txtGetSkip.Text, wCulture, intSkip)
                If intSkip < 1 Then
                    hidMessage.Value = "抽出間隔の入力を確認してください。"
                    Exit Sub
                End If
                MyBase.TryIntegerParse(txtGetStart.Text, wCulture, intStart)
                If intStart < 1 Then
                    hidMessage.Value = "抽出開始の入力を確認してください。"
                    Exit Sub
                End If
            End If

            ' GetDataCount returns a negative value on failure and has already reported the
            ' problem, so nothing more is shown here.
            intDataCount = GetDataCount()
            If intDataCount >= 0 Then
                Select Case intDataCount
                    Case Is < 1
                        hidMessage.Value = "条件に該当する情報がありません。"
                    Case Is < intCount
                        hidMessage.Value = "抽出人数が多すぎます。"
                    Case Else
                        If bolAuto Then
                            ' Interval = matches \ count, then rounded down to a multiple of
                            ' GetAutoCalcRound when larger than it. With 1000 matches, 30 people
                            ' and a rounding unit of 10: 1000 \ 30 = 33, then (33 \ 10) * 10 = 30.
                            intCount = intDataCount \ intCount
                            intRound = MyBase.GetAutoCalcRound()
                            If intCount > intRound Then intCount = (intCount \ intRound) * intRound
                            ' The result must fit in the interval field's digit count; with
                            ' MaxLength 3, any value of 1000 or more is refused.
                            If intCount >= Math.Pow(10, txtGetSkip.MaxLength) Then
                                hidMessage.Value = btnInputGetSkip.Text & "を設定できません。"
                            Else
                                txtGetSkip.Text = intCount.ToString
                            End If
                        Else
                            ' The next start is the position just past the last person taken:
                            ' count 30, interval 30 and start 5 give 30 * 30 + 5 = 905.
                            intCount = intCount * intSkip + intStart
                            If intCount >= Math.Pow(10, txtGetStart.MaxLength) Then
                                hidMessage.Value = btnInputGetStart.Text & "を設定できません。"
                            Else
                                txtGetStart.Text = intCount.ToString
                            End If
                        End If
                End Select
            End If
        End If
    End Sub

    '町丁目・投票区選択ビューの表示
    Protected Sub btnSelectTown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectTown.Click, btnSelectWard.Click
        ' Opens the town or ward selection view, first reloading that grid when the filter code
        ' has changed since its last load.
        Dim strLastFind, strFindCode As String
        Dim bolChange As Boolean
        Dim bolTown As Boolean = DirectCast(sender, Button).Equals(btnSelectTown)

        If bolTown Then
            strLastFind = GetSessionStr("S_LAST_TOWN_FIND")
            ' The town list is filtered by the entered ward code, and the ward list by the entered
            ' town code.
            strFindCode = GetSearchWardCode()
        Else
            strLastFind = GetSessionStr("S_LAST_WARD_FIND")
            strFindCode = GetSearchTownCode()
        End If
        ' When the code equals the last one stored in session, the grid keeps its rows and
        ' selection and no query is made.
        bolChange = Not strFindCode.Equals(strLastFind)

        If bolChange Then
            Dim wConnection As SqlConnection
            Dim wErrorMessage As String
            Dim wValidate As Boolean
            Dim wWorkTable As DataTable = Nothing

            wConnection = MyBase.CreateConnection(mEntryCount)
            wErrorMessage = MyBase.OpenConnection(wConnection)
            wValidate = (wErrorMessage.Length = 0)

            '町丁目
            If wValidate And bolTown Then
                wWorkTable = MyBase.GetTableArea(wConnection, TABLE_AREA_町丁目, wErrorMessage, strFindCode)
                wValidate = (wWorkTable IsNot Nothing)
                If wValidate Then
                    MyBase.SetSelectItems(sprSelectTown, wWorkTable, TABLE_AREA_町丁目)
                    wWorkTable.Dispose()
                    wWorkTable = Nothing
                    ' The filter is stored only after a successful load, so a failed load is
                    ' retried on the next click.
                    SaveSessionStr("S_LAST_TOWN_FIND", strFindCode)
                End If
            End If

            '投票区
            If wValidate And Not bolTown Then
                wWorkTable = MyBase.GetTableArea(wConnection, TABLE_AREA_投票区, wErrorMessage, strFindCode)
                wValidate = (wWorkTable IsNot Nothing)
                If wValidate Then
                    MyBase.SetSelectItems(sprSelectWard, wWorkTable, TABLE_AREA_投票区)
                    wWorkTable.Dispose()
                    wWorkTable = Nothing
                    SaveSessionStr("S_LAST_WARD_FIND", strFindCode)
                End If
            End If

            'データベース接続オブジェクトのクローズと破棄
            MyBase.CloseConnection(wConnection)
            wConnection = Nothing
            ' On failure the view does not change; SetDBError runs only when a message exists.
            If Not wValidate Then
                If wErrorMessage.Length > 0 Then Call Me.SetDBError(wErrorMessage)
                Exit Sub
            End If
        End If

        If bolTown Then
            mtvSampling.ActiveViewIndex = enmViewIndex.SELECT_TOWN
            Me.Header.Title = "町丁目選択"
        Else
            mtvSampling.ActiveViewIndex = enmViewIndex.SELECT_WARD
            Me.Header.Title = "投票区選択"
        End If
    End Sub

    '選択のキャンセル
    Protected Sub btnSelectCancelTown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectCancelTown.Click, btnSelectCancelWard.Click
        ' Returns to the input view with no field changed.
        mtvSampling.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
        Me.Header.Title = GetMainViewTitle()
    End Sub

    '選択のクリア
    Protected Sub btnSelectClearTown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectClearTown.Click, btnSelectClearWard.Click
        ' Clears only the field that belongs to the clicked list, then returns to the input view.
        If DirectCast(sender, Button).Equals(btnSelectClearTown) Then
            txtInputTown.Text = String.Empty
        Else
            txtInputWard.Text = String.Empty
        End If
        mtvSampling.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
        Me.Header.Title = GetMainViewTitle()
    End Sub

    '選択の決定
    Protected Sub btnSelectDecisionTown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectDecisionTown.Click, btnSelectDecisionWard.Click
        ' Copies the selected grid row's code (cell 1) into the town or ward field, then returns
        ' to the input view.
        Dim wText As TextBox
        Dim wGrid As GridView = Nothing

        wText = Nothing
        If DirectCast(sender, Button).Equals(btnSelectDecisionTown) Then
            wGrid = sprSelectTown
            wText = txtInputTown
        ElseIf DirectCast(sender, Button).Equals(btnSelectDecisionWard) Then
            wGrid = sprSelectWard
            wText = txtInputWard
        Else
            Exit Sub
        End If

        ' SelectedIndex -1 means no row is selected, and the field keeps its value.
        If -1 < wGrid.SelectedIndex Then
            Dim intCode As Integer = Integer.MinValue
            ' Only a code cell that parses as an integer is copied, so a non-numeric cell leaves
            ' the field unchanged.
            If MyBase.TryIntegerParse(wGrid.SelectedRow.Cells(1).Text, MyBase.GetFormatGG(), intCode) Then
                wText.Text = wGrid.SelectedRow.Cells(1).Text
            End If
        End If
        mtvSampling.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
        Me.Header.Title = GetMainViewTitle()
    End Sub

    '抽出
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Runs the search. It checks the inputs, builds the WHERE text and the condition summary,
        ' and asks the base list to show the results; any failed check sets a message and stops
        ' before any query.
        Dim intAges() As Integer = CheckInputAge()
        If intAges Is Nothing Then Exit Sub

        Dim intGets() As Integer
        Dim strRowClass, strRowClassP, wErrorMessage As String
        Dim wCulture As Globalization.DateTimeFormatInfo
        Dim wMessage As String
        Dim strSearch() As String
        Dim strSqlWhere As String
        Dim strTownCodes() As String = CheckInputTown()
        If strTownCodes Is Nothing Then Exit Sub
        Dim strWardCode As String = GetSearchWardCode()
        Dim intLimit As Integer
        Dim ii As Integer

        wCulture = MyBase.GetFormatGG()
        ' Array order is count, start, interval; ShowList receives them in this order.
        intGets = New Integer(2) {}
        If Not chkAllShow.Checked Then
            If Not MyBase.TryIntegerParse(txtGetCount.Text, wCulture, intGets(0)) Then
                hidMessage.Value = "抽出人数の入力を確認してください。"
                Exit Sub
            End If
            If Not MyBase.TryIntegerParse(txtGetStart.Text, wCulture, intGets(1)) Then
                hidMessage.Value = "抽出開始の入力を確認してください。"
                Exit Sub
            End If
            If Not MyBase.TryIntegerParse(txtGetSkip.Text, wCulture, intGets(2)) Then
                hidMessage.Value = "抽出間隔の入力を確認してください。"
                Exit Sub
            End If
        Else
            ' Show-all is expressed as an unbounded count taken from position 1 with interval 1.
            intGets(0) = Integer.MaxValue
            intGets(1) = 1
            intGets(2) = 1
        End If

        '抽出人数の上限チェック
        If Not chkAllShow.Checked Then
            ' Each record takes ColumnHeaderRowsCount list rows, so the row limit is divided by it
            ' before the count limit applies. A 30000-row limit with 3 rows per record allows
            ' 10000 people, then the smaller of that and GetLimitDataGetCount.
            intLimit = MyBase.GetLimitRowDataCount() \ ColumnHeaderRowsCount
            intLimit = Math.Min(intLimit, MyBase.GetLimitDataGetCount())
            If intGets(0) > intLimit Then
                hidMessage.Value = "抽出人数が大きすぎます。"
                Exit Sub
            End If
        End If

        wErrorMessage = String.Empty
        wMessage = String.Empty
        strSqlWhere = GetSqlWhere(intAges, strTownCodes, strWardCode)

        '検索条件の見出しと値
        strSearch = New String(27) {}
        strSearch(0) = "生年月日"
        strSearch(2) = "生年月日"
        strSearch(4) = "性別"
        strSearch(6) = "町丁目"
        strSearch(8) = "番地"
        strSearch(10) = "号"
        strSearch(12) = "枝番"
        strSearch(14) = "投票区"
        strSearch(16) = "転出者を除く"
        strSearch(18) = "初めて名簿に載った人のみ"
        strSearch(20) = "抽出人数"
        strSearch(22) = "抽出間隔"
        strSearch(24) = "抽出開始"
        strSearch(26) = "全員表示"
        strSearch(1) = txtAge1.Text
        strSearch(3) = txtAge2.Text
        If rdoSexAll.Checked Then
            strSearch(5) = rdoSexAll.Text
        ElseIf rdoSexOnlyM.Checked Then
            strSearch(5) = rdoSexOnlyM.Text
        ElseIf rdoSexOnlyF.Checked Then
            strSearch(5) = rdoSexOnlyF.Text
        Else
            strSearch(5) = ""
        End If
        strSearch(7) = txtInputTown.Text
        strSearch(9) = txtInputBan.Text
        strSearch(11) = txtInputGou.Text
        strSearch(13) = txtInputEda.Text
        strSearch(15) = txtInputWard.Text
        strSearch(17) = DirectCast(IIf(chkOtherSkipMoved.Checked, "有", "無"), String)
        strSearch(19) = DirectCast(IIf(chkOtherOnlyFirst.Checked, "有", "無"), String)
        strSearch(21) = DirectCast(IIf(chkAllShow.Checked, "", txtGetCount.Text), String)
        strSearch(23) = DirectCast(IIf(chkAllShow.Checked, "", txtGetSkip.Text), String)
        strSearch(25) = DirectCast(IIf(chkAllShow.Checked, "", txtGetStart.Text), String)
        strSearch(27) = DirectCast(IIf(chkAllShow.Checked, "有", "無"), String)

        '生年月日
        If txtAge1.Text.Length > 0 Or txtAge2.Text.Length > 0 Then
            ' User-typed text is HTML-encoded before going into literals; every condition row is
            ' hidden when its literal is empty.
            ltrAge.Text = Server.HtmlEncode(txtAge1.Text) & "～" & Server.HtmlEncode(txtAge2.Text)
        Else
            ltrAge.Text = String.Empty
        End If
        trAge.Visible = ltrAge.Text.Length > 0

        '性別
        If rdoSexAll.Checked Then
            ltrSex.Text = rdoSexAll.Text
        ElseIf rdoSexOnlyF.Checked Then
            ltrSex.Text = rdoSexOnlyF.Text
        ElseIf rdoSexOnlyM.Checked Then
            ltrSex.Text = rdoSexOnlyM.Text
        Else
            ltrSex.Text = String.Empty
        End If
        trSex.Visible = ltrSex.Text.Length > 0

        '住所
        ltrAddress.Text = String.Empty
        ' Looks up the entered town code in the selection grid to show its name (cell 2). A match
        ' also selects the row and stores the index in the hidden field so the selection survives
        ' postbacks. With no match, the code is shown in parentheses.
        If strTownCodes(0).Length > 0 Then
            For ii = 0 To sprSelectTown.Rows.Count - 1
                If strTownCodes(0) = sprSelectTown.Rows(ii).Cells(1).Text Then
                    txtInputTown.Text = sprSelectTown.Rows(ii).Cells(1).Text
                    ltrAddress.Text = sprSelectTown.Rows(ii).Cells(2).Text
                    sprSelectTown.SelectedIndex = ii
                    mTownSelectedIndex.Value = ii.ToString
                    Exit For
                End If
            Next ii
            If ltrAddress.Text.Length < 1 Then
                ltrAddress.Text = "町丁目(" & Server.HtmlEncode(txtInputTown.Text) & ")"
            End If
        End If
        If strTownCodes(1).Length > 0 Then
            If ltrAddress.Text.Length > 0 Then ltrAddress.Text &= "&nbsp;"
            ltrAddress.Text &= Server.HtmlEncode(txtInputBan.Text) & "番"
        End If
        If strTownCodes(2).Length > 0 Then
            If ltrAddress.Text.Length > 0 Then ltrAddress.Text &= "&nbsp;"
            ltrAddress.Text &= Server.HtmlEncode(txtInputGou.Text) & "号"
        End If
        ' The join for the sub-number depends on the nearest part before it: "－" after a house
        ' number, "の" after a block number only, a bracketed label after a town only, and the
        ' bracketed label alone when nothing else was given.
        If strTownCodes(3).Length > 0 Then
            If strTownCodes(2).Length > 0 Then
                ltrAddress.Text &= "－" & Server.HtmlEncode(txtInputEda.Text)
            ElseIf strTownCodes(1).Length > 0 Then
                ltrAddress.Text &= "の" & Server.HtmlEncode(txtInputEda.Text)
            ElseIf strTownCodes(0).Length > 0 Then
                ltrAddress.Text &= "&nbsp;枝番(" & Server.HtmlEncode(txtInputEda.Text) & ")"
            Else
                ltrAddress.Text = "枝番(" & Server.HtmlEncode(txtInputEda.Text) & ")"
            End If
        End If
        trAddress.Visible = ltrAddress.Text.Length > 0

        '投票区
        ltrWard.Text = strWardCode
        trWard.Visible = ltrWard.Text.Length > 0

        'その他
        If chkOtherSkipMoved.Checked And chkOtherOnlyFirst.Checked Then
            ltrOther.Text = chkOtherSkipMoved.Text & "&nbsp;/&nbsp;" & chkOtherOnlyFirst.Text
        ElseIf chkOtherSkipMoved.Checked Then
            ltrOther.Text = chkOtherSkipMoved.Text
        ElseIf chkOtherOnlyFirst.Checked Then
            ltrOther.Text = chkOtherOnlyFirst.Text
        Else
            ltrOther.Text = String.Empty
        End If
        trOther.Visible = ltrOther.Text.Length > 0

        '抽出人数、抽出開始、抽出間隔
        If Not chkAllShow.Checked Then
            ltrGetCount.Text = Server.HtmlEncode(txtGetCount.Text) & "人"
            ltrGetStart.Text = Server.HtmlEncode(txtGetStart.Text) & "人目から"
            ltrGetSkip.Text = Server.HtmlEncode(txtGetSkip.Text) & "人おき"
        Else
            ltrGetCount.Text = chkAllShow.Text
            ltrGetStart.Text = String.Empty
            ltrGetSkip.Text = String.Empty
        End If
        trGetCount.Visible = ltrGetCount.Text.Length > 0
        trGetStart.Visible = ltrGetStart.Text.Length > 0
        trGetSkip.Visible = ltrGetSkip.Text.Length > 0

        'リスト表示
        strRowClass = "rowPlas" & GetShowSearchCount().ToString
        strRowClassP = strRowClass & "P"
        wErrorMessage = MyBase.ShowList(strSqlWhere, False, False, Integer.MinValue, intGets, strSearch, wMessage, strRowClass, strRowClassP)
        If wErrorMessage.Length > 0 Then
            MyBase.SetDBError(wErrorMessage)
        ElseIf wMessage.Length > 0 Then
            hidMessage.Value = wMessage
        Else
            ' Formats with a group separator in the invariant culture, so 12345 shows as "12,345".
            ltrCount.Text = mListDataCount.ToString("#,0", Globalization.CultureInfo.InvariantCulture)
            mtvSampling.ActiveViewIndex = enmViewIndex.SAMPING_MAIN
            Me.Header.Title = GetMainViewTitle()
            btnOutputFile.Text = "ファイル出力"
            btnOutputFile.CssClass = "cssButton"
            ' A new result resets the output button and clears any earlier download name.
            hdnDownloadFileName.Value = ""
        End If
    End Sub

    'ページ移動
    Protected Sub btnListPagePrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnListPagePrev.Click, btnListPageNext.Click
        ' Handles both page buttons; the row class comes from the condition literals, in the same
        ' way as in btnSearch_Click.
        Dim strRowClass, wErrorMessage As String
        Dim wMessage As String = String.Empty

        strRowClass = "rowPlas" & GetShowSearchCount().ToString
        wErrorMessage = MyBase.ActionListPageButton(sender, wMessage, strRowClass)
        If wErrorMessage.Length > 0 Then
            MyBase.SetDBError(wErrorMessage)
        ElseIf wMessage.Length > 0 Then
            hidMessage.Value = wMessage
        End If
        btnOutputFile.CssClass = "cssButton"
    End Sub

    '入力クリア
    Protected Sub btnInputClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInputClear.Click
        ' Clears every search input. With all three sex options unchecked, GetSqlWhere adds a
        ' d_sex comparison against Integer.MinValue's text.
        txtAge1.Text = String.Empty
        txtAge2.Text = String.Empty
        txtCalcAge1.Text = String.Empty
        txtCalcAge2.Text = String.Empty
        rdoSexAll.Checked = False
        rdoSexOnlyM.Checked = False
        rdoSexOnlyF.Checked = False
        txtInputTown.Text = String.Empty
        txtInputBan.Text = String.Empty
        txtInputGou.Text = String.Empty
        txtInputEda.Text = String.Empty
        txtInputWard.Text = String.Empty
        chkOtherSkipMoved.Checked = False
        chkOtherOnlyFirst.Checked = False
        chkAllShow.Checked = False
        txtGetCount.Text = String.Empty
        txtGetSkip.Text = String.Empty
        txtGetStart.Text = String.Empty
    End Sub

    '条件入力ビューへ戻る
    Protected Sub btnInputSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInputSearch.Click
        ' Keeps the moved-out display flag across ClearList: the flag is read before the call and
        ' written back after it.
        Dim intShowFlag As Integer

        Try
            intShowFlag = DirectCast(Me.ViewState("S_SHOW_FLAG_MOVE"), Integer)
        Catch ex As Exception
            ' If reading the flag throws, it is taken from the checkbox's current enabled state.
            If chkOtherSkipMoved.Enabled Then
                intShowFlag = FLAG_VIEW_DISPLAY
            Else
                intShowFlag = FLAG_VIEW_NONE
            End If
        End Try
        MyBase.ClearList()
        Me.ViewState.Add("S_SHOW_FLAG_MOVE", intShowFlag)
        mtvSampling.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
        Me.Header.Title = cViewTitleSearch
    End Sub

    'ファイル出力
    Protected Sub btnOutputFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOutputFile.Click
        ' Resets the title first because SaveExcel uses it as the sheet name.
        Me.Header.Title = GetMainViewTitle()
        If mLevel < LEVEL_OUTPUT Then
            hidMessage.Value = btnOutputFile.Text & "を実行する権限がありません。"
            Exit Sub
        End If

        Dim intFileNo As Integer
        Dim strDownloadName, wErrorMessage As String
        Dim strDir As String = Nothing
        Dim strFileHead, strFilePath As String
        Dim wMessage As String = String.Empty

        wErrorMessage = MyBase.GetOutputFileDir(strDir, wMessage)
        If wErrorMessage.Length > 0 Then
            MyBase.SetDBError(wErrorMessage)
        ElseIf wMessage.Length > 0 Then
            hidMessage.Value = wMessage
        Else
            Dim wLayoutTable, wListTable, wDownloadTable As DataTable
            Dim bolResult As Boolean
            Dim lngFileSize As Long

            ' Output files are named <apply day>_<apply count, 3 digits>_<inspect count, 3
            ' digits>_<sequence, 4 digits>.xlsx. The sequence is the number of files already
            ' matching the prefix plus one, so two existing files give "..._0003.xlsx".
            strFileHead = mApplyDayString & "_" & mApplyCount.ToString("000") & "_" & mInspectCount.ToString("000") & "_"
            intFileNo = Integer.MinValue
            Try
                intFileNo = Directory.GetFiles(strDir, strFileHead & "*.xlsx", SearchOption.TopDirectoryOnly).Length + 1
            Catch ex As Exception
                hidMessage.Value = btnOutputFile.Text & "を実行できません。" & ex.Message
            End Try
            ' A directory listing error has been put in hidMessage, and it ends the method here.
            If hidMessage.Value.Length > 0 Then Exit Sub

            strFileHead &= intFileNo.ToString("0000")
            strFilePath = Path.Combine(strDir, strFileHead & cDownloadFileExtension)
            ' A copy of the session table is edited, so the rows stored in session keep their
            ' values.
            wListTable = DirectCast(Me.Session.Contents("S_LIST_ALL_DATA"), DataTable).Copy()
            MyBase.EditMainListPageData(wListTable)
            wLayoutTable = DirectCast(Me.Session.Contents("S_LIST_LAYOUT_TABLE"), DataTable)
            wDownloadTable = GetDownloadDataTable(wListTable, wLayoutTable)
            bolResult = SaveExcel(strFilePath, Me.Header.Title, wDownloadTable, wLayoutTable)

            lngFileSize = 0
            If bolResult Then
                Try
                    Dim wFileInfo As New FileInfo(strFilePath)
                    lngFileSize = wFileInfo.Length
                    ' An empty or unreadable file counts as a failed export.
                    bolResult = lngFileSize > 0
                Catch ex As Exception
                    bolResult = False
                End Try
            End If

            strDownloadName = String.Empty
            If bolResult Then
                strDownloadName = cDownloadFileName.Replace("#", Now.ToString("yyyyMMddHHmmss", MyBase.GetFormatGG()))
            End If

            If bolResult Then
                ' Headers give the attachment name and exact length, turn off caching and ranges,
                ' and the response then ends after the file bytes so no page markup follows.
                Response.Buffer = True
                Response.ContentType = cContentTypeExcel
                Response.AppendHeader("Content-Disposition", "attachment; filename=""" & strDownloadName & """")
                Response.AppendHeader("Content-Length", lngFileSize.ToString)
                Response.AppendHeader("Expires", "0")
                Response.AppendHeader("Cache-Control", "must-revalidate, post-check=0,pre-check=0")
                Response.AppendHeader("Pragma", "private")
                Response.AppendHeader("Accept-Ranges", "none")
                Response.Flush()
                Response.WriteFile(strFilePath)
                Response.End()
            Else
                hidMessage.Value = "ファイルの出力に失敗しました。"
            End If
        End If
    End Sub

    '入力時に使用する操作可否設定
    Private Sub ChangeControlsEnabled(ByRef viwContainer As View, ByVal bolEnabled As Boolean)
        ' The base call sets every control in the view to the same state. On re-enable, the
        ' moved-out checkbox gets back its flag-based state, and a read failure leaves the base's
        ' setting in place.
        MyBase.ChangeControlsEnabled(viwContainer, bolEnabled)
        If bolEnabled Then
            Try
                chkOtherSkipMoved.Enabled = (DirectCast(Me.ViewState("S_SHOW_FLAG_MOVE"), Integer) = FLAG_VIEW_DISPLAY)
            Catch ex As Exception
            End Try
        End If
        ' Keeps the sub-number button disabled when Page_Load marked it unusable with the "DE"
        ' class.
        If btnInputEda.CssClass.IndexOf("DE") >= 0 Then btnInputEda.Enabled = False
    End Sub
    '生年月日のチェック　検証される時、入力値を数値で返す
    Private Function CheckInputAge() As Integer()
        ' Both fields empty means no date condition; the two Integer.MinValue entries make
        ' GetSqlWhere skip both bounds.
        If txtAge1.Text.Length < 1 And txtAge2.Text.Length < 1 Then Return {Integer.MinValue, Integer.MinValue}
        Dim dteDates(1) As Date
        Dim strDates() As String
        Dim wCulture As Globalization.DateTimeFormatInfo
        Dim wValidate As Boolean = True
        Dim intDates() As Integer
        Dim ii As Integer

        strDates = {txtAge1.Text, txtAge2.Text}
        '日付入力要素チェック
        wCulture = GetFormatJP()
        For ii = 0 To 1
            If strDates(ii).Length > 0 Then
                ' The last character picks the precision: a day, month or year marker. Missing
                ' parts are completed to day 1, or January 1, only so the text can be parsed; any
                ' other ending fails.
                Select Case strDates(ii).Chars(strDates(ii).Length - 1)
                    Case "日"c
                        wValidate = TryDateParseJP(strDates(ii), wCulture, dteDates(ii))
                    Case "月"c
                        wValidate = TryDateParseJP(strDates(ii) & "1日", wCulture, dteDates(ii))
                    Case "年"c
                        wValidate = TryDateParseJP(strDates(ii) & "1月1日", wCulture, dteDates(ii))
                    Case Else
                        wValidate = False
                End Select

                If Not wValidate Then
                    hidMessage.Value = "生年月日の入力を確認してください。"

                    Exit For
                End If
            End If
        Next ii
        ' Nothing tells callers to stop; the message has already been set.
        If Not wValidate Then Return Nothing

        intDates = New Integer(1) {}

        For ii = 0 To 1
            If strDates(ii).Length > 0 Then
                Select Case strDates(ii).Chars(strDates(ii).Length - 1)

                    ' Each bound becomes a yyyymmdd integer: year * 10000 + month * 100 + day.
                    Case "日"c
                        '日指定
                        intDates(ii) = dteDates(ii).Day
                        intDates(ii) += dteDates(ii).Month * 100
                    Case "月"c
                        ' A month-only bound widens to the whole month: the lower bound uses day 1
                        ' and the upper bound the month's last day, so an upper February in a
                        ' non-leap year Y gives Y*10000 + 228.
                        If ii = 0 Then
                            intDates(ii) = dteDates(ii).Day
                        Else
                            intDates(ii) = Date.DaysInMonth(dteDates(ii).Year, dteDates(ii).Month)
                        End If
                        intDates(ii) += dteDates(ii).Month * 100
                    Case "年"c
                        '年指定
                        If ii = 0 Then
                            intDates(ii) = dteDates(ii).Day
                            intDates(ii) += dteDates(ii).Month * 100
                        Else
                            intDates(ii) = Date.DaysInMonth(dteDates(ii).Year, 12)
                            intDates(ii) += 12 * 100
                        End If
                End Select

                intDates(ii) += dteDates(ii).Year * 10000
            Else
                intDates(ii) = Integer.MinValue  '  文字列なし
            End If
        Next ii

        Return intDates
    End Function
    ''' <summary>
    ''' Returns the town, block, house and sub-number codes in that order; each entry is either
    ''' empty or the half-width text run through GetCodeValueSetting with its configured length.
    ''' </summary>
    Private Function CheckInputTown() As String()
        '町丁目
        Dim wCodes(3) As String

        wCodes(0) = txtInputTown.Text.Trim
        If wCodes(0).Length > 0 Then wCodes(0) =
            GetCodeValueSetting(StrConv(wCodes(0), VbStrConv.Narrow), mPlaceCodeTown)

        '番地
        wCodes(1) = txtInputBan.Text.Trim
        If wCodes(1).Length > 0 Then wCodes(1) =
            GetCodeValueSetting(StrConv(wCodes(1), VbStrConv.Narrow), mPlaceCodeBan)

        '号
        wCodes(2) = txtInputGou.Text.Trim
        If wCodes(2).Length > 0 Then wCodes(2) =
            GetCodeValueSetting(StrConv(wCodes(2), VbStrConv.Narrow), mPlaceCodeGou)

        '枝番
        wCodes(3) = txtInputEda.Text.Trim
        If wCodes(3).Length > 0 Then wCodes(3) =
            GetCodeValueSetting(StrConv(wCodes(3), VbStrConv.Narrow), mPlaceCodeEda)

        Return wCodes
    End Function
    'データ件数を得る
    Private Function GetDataCount() As Integer
        ' Counts the people matching the current inputs the way the result list would, including
        ' the per-condition exclusions. Integer.MinValue signals any failure.
        Const cErrorCount As Integer = Integer.MinValue
        Dim intAges() As Integer  '生年月日入力要素
        Dim wErrorMessage As String
        Dim wConnection As SqlConnection
        Dim wSqlWhere As String
        Dim strTownCodes() As String
        Dim strWardCode As String
        Dim wValidate As Boolean
        Dim strSql As String
        Dim wTable As DataTable
        Dim intCount As Integer

        intAges = CheckInputAge()
        If intAges Is Nothing Then Return cErrorCount
        strTownCodes = CheckInputTown()
        If strTownCodes Is Nothing Then Return cErrorCount
        strWardCode = GetSearchWardCode()

        wErrorMessage = String.Empty
        wValidate = True
        '接続オブジェクトの作成とオープン
        wConnection = MyBase.CreateConnection(mEntryCount)
        wErrorMessage = MyBase.OpenConnection(wConnection)
        wValidate = (wErrorMessage.Length = 0)

        'WHERE句の作成
        wSqlWhere = Nothing
        If wValidate Then
            ' GetAreaSqlWhere gives the base WHERE clause, and the search conditions are added
            ' after it.
            wSqlWhere = GetAreaSqlWhere()
            '検索条件WHERE句の作成
            Dim wSearch As String
            Dim wLimitFind As Integer
            wSearch = GetSqlWhere(intAges, strTownCodes, strWardCode)
            ' The search clause is joined with " AND ", so the area clause must already carry the
            ' WHERE that follows "FROM E_ELNOLIO d".
            If wSearch.Length > 0 Then wSqlWhere &= " AND " & wSearch

            Dim wMsg As String = String.Empty
            ' A negative return with a message is a database error and goes to the error view; any
            ' other message is a limit notice for the user.
            wLimitFind = CheckLimitDataGet(wConnection, wSqlWhere, wMsg)
            wValidate = (wMsg.Length = 0)
            If Not wValidate Then
                If wLimitFind < 0 Then
                    wErrorMessage = wMsg
                Else
                    hidMessage.Value = wMsg
                End If
            End If
        End If

        '氏名検索用のテーブルを得る
        wTable = Nothing
        strSql = Nothing
        If wValidate Then
            strSql = "SELECT d.[d_kojin]AS[個人番号],"
            strSql &= GetListStateDataSql()
            strSql &= " FROM E_ELNOLIO d"
            strSql &= wSqlWhere
            strSql &= ";"  'SQL追加
            wTable = GetTable(strSql, wConnection, wErrorMessage)
            wValidate = (wTable IsNot Nothing)
        End If

        If wValidate Then
            intCount = wTable.Rows.Count()
        End If

        If wValidate And intCount > 0 Then
            Dim dvwData As DataView
            Dim wNumbers() As Integer
            Dim intIndex As Integer

            wNumbers = Nothing
            intIndex = -1  '全件取得するためのindex
            ' Index -1 is passed to ChangeUseDB before the flags are read.
            wErrorMessage = MyBase.ChangeUseDB(intIndex, wConnection)
            wValidate = (wErrorMessage.Length = 0)
            If wValidate Then
                wNumbers = GetFlagShow(wConnection, wErrorMessage)
                wValidate = wNumbers IsNot Nothing
            End If


            If wValidate Then
                strSql = String.Empty
                ' Every condition flag not set to FLAG_VIEW_DISPLAY adds a filter keeping only
                ' rows whose matching [条件該当n] column is 0. Flags {display, none, none} give
                ' "[条件該当1]=0 AND [条件該当2]=0".
                For intIndex = 0 To wNumbers.Length - 1
                    If wNumbers(intIndex) <> FLAG_VIEW_DISPLAY Then
                        If strSql.Length > 0 Then strSql &= " AND "
                        strSql &= "[条件該当" & intIndex.ToString & "]=0"
                    End If
                Next intIndex

                ' With no hidden conditions, the plain row count stands.
                If strSql.Length > 0 Then
                    dvwData = wTable.DefaultView
                    dvwData.RowFilter = strSql
                    intCount = dvwData.Count()

                    dvwData.Dispose()
                    dvwData = Nothing
                End If
            End If
        End If
        If wTable IsNot Nothing Then
            wTable.Clear()
            wTable.Dispose()
            wTable = Nothing
        End If

        'データベース接続オブジェクトのクローズと破棄
        MyBase.CloseConnection(wConnection)
        wConnection = Nothing
        If wValidate Then
            Return intCount
        Else
            ' Only failures that carry a message switch to the error view; limit notices were
            ' already put in hidMessage.
            If wErrorMessage.Length > 0 Then Call Me.SetDBError(wErrorMessage)
        End If
        Return cErrorCount
    End Function
    ''' <summary>
    ''' Parses the ward field. A parsed value of 0 or more is formatted with the configured ward
    ''' length, and anything else gives an empty string, which means no ward condition.
    ''' </summary>
    Private Function GetSearchWardCode() As String
        Dim intNum As Integer
        Dim strNumber As String

        intNum = Integer.MinValue
        With txtInputWard
            MyBase.TryIntegerParse(.Text, GetFormatGG, intNum)
        End With

        strNumber = String.Empty
        If intNum >= 0 Then
            strNumber = GetCodeValueSetting(intNum.ToString, mPlaceCodeWard)
        End If
        Return strNumber
    End Function
    'リスト表示される検索条件の個数
    Private Function GetShowSearchCount() As Integer

        ' Counts the non-empty condition literals, 0 to 8; the result becomes part of the list row
        ' CSS class name.
        Dim wCount As Integer = 0

        If ltrAge.Text.Length > 0 Then wCount += 1
        If ltrSex.Text.Length > 0 Then wCount += 1
        If ltrAddress.Text.Length > 0 Then wCount += 1
        If ltrWard.Text.Length > 0 Then wCount += 1
        If ltrOther.Text.Length > 0 Then wCount += 1
        If ltrGetCount.Text.Length > 0 Then wCount += 1
        If ltrGetStart.Text.Length > 0 Then wCount += 1
        If ltrGetSkip.Text.Length > 0 Then wCount += 1

        Return wCount
    End Function
    'SQLのWHERE句の作成　
    Private Function GetSqlWhere(ByRef intAge() As Integer,
        ByRef strTown() As String, ByVal strWard As String) As String

        Dim strSql As String = String.Empty

        '生年月日
        '年齢1
        If intAge(0) >= 0 Then
            ' d_bday is compared as eight-digit text with strict bounds shifted by one, so both
            ' ends are inclusive: a lower bound N gives d_bday > 'N-1', and N itself passes.
            strSql = "d.[d_bday]>'" & (intAge(0) - 1).ToString("00000000") & "'"
        End If

        '年齢2
        If intAge(1) >= 0 Then
            If strSql.Length > 0 Then strSql &= " AND "
            strSql &= "d.[d_bday]<'" & (intAge(1) + 1).ToString("00000000") & "'"
        End If

        '性別
        If rdoSexOnlyM.Checked Then
            If strSql.Length > 0 Then strSql &= " AND "
            strSql &= "d.[d_sex]='1'"
        Else
            If rdoSexOnlyF.Checked Then
                If strSql.Length > 0 Then strSql &= " AND "
                strSql &= "d.[d_sex]='2'"
            Else
                If rdoSexAll.Checked <> True Then
                    If strSql.Length > 0 Then strSql &= " AND "
                    strSql &= "d.[d_sex]='" & Integer.MinValue.ToString & "'"
                End If
            End If
        End If

        '町丁目
        If strTown(0).Length > 0 Then
            If strSql.Length > 0 Then strSql &= " AND "
            ' Single quotes in address codes are doubled so the value stays inside its SQL
            ' literal.
            strSql &= "d.[d_maticd] = '" & strTown(0).Replace("'", "''") & "'"
        End If
        '番地
        If strTown(1).Length > 0 Then
            If strSql.Length > 0 Then strSql &= " AND "
            strSql &= "d.[d_gad_banti] = '" & strTown(1).Replace("'", "''") & "'"
        End If
        '号
        If strTown(2).Length > 0 Then
            If strSql.Length > 0 Then strSql &= " AND "
            strSql &= "d.[d_gad_gou] = '" & strTown(2).Replace("'", "''") & "'"
        End If
        '枝番
        If strTown(3).Length > 0 Then
            If strSql.Length > 0 Then strSql &= " AND "
            strSql &= "d.[d_gad_edaban] = '" & strTown(3).Replace("'", "''") & "'"
        End If

        '投票区
        If strWard.Length > 0 Then
            If strSql.Length > 0 Then strSql &= " AND "
            strSql &= "d.[d_tou] = '" & strWard & "'"
        End If

        If Me.chkOtherSkipMoved.Checked Then
            If strSql.Length > 0 Then strSql &= " AND "
            ' The explicit IS NULL keeps rows with no move-out code, because NULL never satisfies
            ' NOT IN.
            strSql &= "(d.[d_outjiu] IS NULL"
            strSql &= " OR d.[d_outjiu] NOT IN('" & CODE_CHANGES_国外転出.ToString() & "','" & CODE_CHANGES_県外転出.ToString() & "','" & CODE_CHANGES_県内転出.ToString() & "')"
            strSql &= ")"
        End If
        If Me.chkOtherOnlyFirst.Checked Then
            If strSql.Length > 0 Then strSql &= " AND "
            strSql &= "d.[d_syokai]='1'"
        End If

        Return strSql
    End Function

    Private Function GetMainViewTitle() As String
        Return "抽出一覧 " & mEntryDayStringJP & "登録選挙人名簿"
    End Function

    ''' <summary>
    ''' Puts header, data and footer rows in thead, tbody and tfoot sections when the list table is
    ''' rendered.
    ''' </summary>
    Protected Sub sprList_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles sprList.RowCreated
        Select Case e.Row.RowType
            Case DataControlRowType.Header
                e.Row.TableSection = TableRowSection.TableHeader
            Case DataControlRowType.DataRow
                e.Row.TableSection = TableRowSection.TableBody
            Case DataControlRowType.Footer
                e.Row.TableSection = TableRowSection.TableFooter
        End Select
    End Sub

    ''' <summary>
    ''' Lays out the export grid from the layout table. There is one column per layout column. The
    ''' heading block comes first, using l_itemdna, and then each record takes as many rows as the
    ''' layout has, with values read from the list column named in l_itemna.
    ''' </summary>
    Private Function GetDownloadDataTable(ByVal wListDat As DataTable, ByVal wLayoutTable As DataTable) As DataTable
        Dim wTable As DataTable = New DataTable()
        Dim wCol As Integer
        Dim wRightCol As Integer
        Dim wHeaderCol() As DataRow
        Dim wRow As Integer
        Dim wBottomRow As Integer
        Dim wHeaderRow() As DataRow

        ' The layout's largest l_col and l_row set the grid size; columns are named "1".."max" so
        ' l_col text addresses them directly.
        wHeaderCol = wLayoutTable.Select("l_col = MAX(l_col) ")
        wRightCol = wHeaderCol(0)("l_col")
        For wCol = 1 To wRightCol
            wTable.Columns.Add(wCol.ToString())
        Next
        wHeaderRow = wLayoutTable.Select("l_row = MAX(l_row) ")
        wBottomRow = wHeaderRow(0)("l_row")
        For wRow = 1 To wBottomRow
            ' Rows are matched by comparing text, so l_row values of any numeric type work; cells
            ' with no layout entry stay empty.
            Dim wDataRow As IEnumerable(Of DataRow) = wLayoutTable.AsEnumerable().Where(Function(l) l.Item("l_row").ToString() = wRow.ToString()).OrderBy(Function(l) l.Item("l_col"))
            Dim wDr As DataRow = wTable.NewRow()
            For Each wCD As DataRow In wDataRow
                wDr(wCD.Item("l_col").ToString()) = wCD.Item("l_itemdna").ToString()
            Next
            wTable.Rows.Add(wDr)
        Next

        ' A layout with 2 rows and 100 records gives 2 heading rows plus 200 data rows.
        For Each wLD As DataRow In wListDat.Rows
            For wBaseRow As Integer = 1 To wBottomRow
                Dim wCol2 As IEnumerable(Of DataRow) = wLayoutTable.AsEnumerable().Where(Function(l) l.Item("l_row").ToString() = wBaseRow.ToString()).OrderBy(Function(l) l.Item("l_col"))
                Dim wDr2 As DataRow = wTable.NewRow()
                For Each wCD2 As DataRow In wCol2
                    wDr2(wCD2.Item("l_col").ToString()) = wLD(wCD2.Item("l_itemna").ToString())
                Next
                wTable.Rows.Add(wDr2)
            Next
        Next

        Return wTable

    End Function

    ''' <summary>
    ''' Writes the download table to a new A4 landscape workbook at filepath, styling each cell from
    ''' GetCellStylesDataTable. True means the file was written; both input tables are disposed on
    ''' every path.
    ''' </summary>
    Private Function SaveExcel(ByVal filepath As String, ByVal sheetName As String, ByVal wTableDat As DataTable, ByVal wLayoutTable As DataTable) As Boolean
        Dim wBook As XSSFWorkbook = Nothing
        Try
            Try
                wBook = New XSSFWorkbook()
                Dim wSheet As ISheet = wBook.CreateSheet(sheetName)

                Dim wPs = wSheet.PrintSetup
                wPs.PaperSize = PaperSize.A4
                wPs.Landscape = True

                ' Excel出力用のデータテーブル
                Dim wExcelTableStyle As DataTable = GetCellStylesDataTable(wBook, wSheet, wLayoutTable)
                '-----------------------------
                '見出し行を何行で構成されるかを求める
                '-----------------------------
                Dim wHeaderRow() As DataRow = wLayoutTable.Select("l_row = MAX(l_row) ")
                ' The heading block has as many rows as the layout, which keeps the style cycle
                ' below in step with each record.
                Dim wBottomRow As Integer = wHeaderRow(0)("l_row")      'レイアウトテーブルの最大行数

                ' セルスタイル情報を表示用のデータテーブルに適用
                Dim wRow As Integer = 1
                For sRow As Integer = 0 To wTableDat.Rows.Count - 1
                    For sCol As Integer = 0 To wTableDat.Columns.Count - 1
                        Dim sheetRow As IRow
                        Dim sheetCell As ICell

                        ' Rows and cells are reused if present and created otherwise; every value
                        ' is written as text.
                        sheetRow = If(wSheet.GetRow(sRow), wSheet.CreateRow(sRow))
                        sheetCell = If(sheetRow.GetCell(sCol), sheetRow.CreateCell(sCol))
                        sheetCell.SetCellValue(wTableDat.Rows(sRow)(sCol).ToString())
                        ' Heading rows share style row 0. wRow counts 1..wBottomRow and also
                        ' advances during the heading rows, so with 2 layout rows the sheet rows
                        ' 2, 3, 4, 5 use style rows 1, 2, 1, 2 and each line of a record keeps its
                        ' own style.
                        If sRow < wBottomRow Then
                            sheetCell.CellStyle = wExcelTableStyle(0)(sCol)
                        Else
                            sheetCell.CellStyle = wExcelTableStyle(wRow)(sCol)
                        End If
                    Next
                    wRow += 1
                    If wBottomRow < wRow Then wRow = 1
                Next sRow

                Using fileStream As New FileStream(filepath, FileMode.Create)
                    wBook.Write(fileStream)
                    fileStream.Close()
                End Using
                wBook.Clear()
                Return True
            Catch ex As Exception
                hidMessage.Value = ex.ToString()
                ' wBook を破棄してリターン
                wBook.Clear()
                Return False
            End Try
        Finally
            wLayoutTable.Dispose()
            wTableDat.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Builds a table of cell styles: one column per layout column, row 0 for headings, and rows
    ''' 1..wBottomRow for the lines of each record. Every data cell gets its own style and font, so
    ''' a 2-row, 5-column layout creates 1 + 10 styles.
    ''' </summary>
    Private Function GetCellStylesDataTable(ByVal book As XSSFWorkbook, ByVal sheet As ISheet, ByVal wLayoutTable As DataTable) As DataTable

        Dim wExcelTableStyle As DataTable = New DataTable()

        '-----------------------------
        '見出し行を何行で構成されるかを求める
        '-----------------------------
        Dim wHeaderRow() As DataRow = wLayoutTable.Select("l_row = MAX(l_row) ")
        Dim wBottomRow As Integer = wHeaderRow(0)("l_row")      'レイアウトテーブルの最大行数

        '-----------------------------
        '列の数を求める
        '-----------------------------
        Dim wHeaderCol() As DataRow = wLayoutTable.Select("l_col = MAX(l_col) ")
        Dim wRightCol As Integer = wHeaderCol(0)("l_col")  'レイアウトテーブルの最大列数

        '-----------------------------
        ' スタイルテーブルに列を追加する
        '-----------------------------
        For wAddCol As Integer = 0 To wRightCol - 1
            wExcelTableStyle.Columns.Add((wAddCol + 1).ToString(), GetType(ICellStyle))
        Next

        '-----------------------------
        ' 見出し行のセルスタイルをスタイルテーブルの最初の行に作成
        '-----------------------------
        wExcelTableStyle.Rows.Add(wExcelTableStyle.NewRow())

        ' One heading style is shared by all heading cells: centered, hair borders, solid
        ' cornflower-blue fill, and a white 10-point font.
        Dim wbaseStyle As XSSFCellStyle = book.CreateCellStyle()
        wbaseStyle.Alignment = HorizontalAlignment.Center
        wbaseStyle.VerticalAlignment = VerticalAlignment.Center
        wbaseStyle.BorderTop = NPOI.SS.UserModel.BorderStyle.Hair
        wbaseStyle.BorderBottom = NPOI.SS.UserModel.BorderStyle.Hair
        wbaseStyle.BorderLeft = NPOI.SS.UserModel.BorderStyle.Hair
        wbaseStyle.BorderRight = NPOI.SS.UserModel.BorderStyle.Hair
        wbaseStyle.FillPattern = FillPattern.SolidForeground
        wbaseStyle.FillForegroundColor = NPOI.SS.UserModel.IndexedColors.CornflowerBlue.Index

        Dim wBaseFont As XSSFFont = book.CreateFont()
        wBaseFont.FontHeightInPoints = 10
        wBaseFont.FontName = "ＭＳ Ｐゴシック"
        wBaseFont.Color = NPOI.SS.UserModel.IndexedColors.White.Index

        wbaseStyle.SetFont(wBaseFont)

        For wCol As Integer = 0 To wRightCol - 1
            wExcelTableStyle.Rows(0)(wCol) = wbaseStyle
        Next
        Dim wRow As Integer = 1
        For wDatarow As Integer = 0 To wBottomRow - 1
            wExcelTableStyle.Rows.Add(wExcelTableStyle.NewRow())
            For wDatacol As Integer = 0 To wRightCol - 1
                Dim wCellStyle = book.CreateCellStyle()
                ' The last layout row gets only a bottom border and every other row only a top
                ' border, so the lines of one record stay joined with no rule between them.
                If wRow = wBottomRow Then
                    wCellStyle.BorderBottom = NPOI.SS.UserModel.BorderStyle.Hair
                Else
                    wCellStyle.BorderTop = NPOI.SS.UserModel.BorderStyle.Hair
                End If
                wCellStyle.BorderLeft = NPOI.SS.UserModel.BorderStyle.Hair
                wCellStyle.BorderRight = NPOI.SS.UserModel.BorderStyle.Hair
                wCellStyle.VerticalAlignment = VerticalAlignment.Top

                Dim wCellFont As XSSFFont = book.CreateFont()

                ' Finds the layout cell for this position by comparing row and column as text.
                Dim wTempRow As IEnumerable(Of DataRow) = wLayoutTable.AsEnumerable().Where(Function(l) l.Item("l_row").ToString() = (wDatarow + 1).ToString() And l.Item("l_col").ToString() = (wDatacol + 1).ToString())

                If wTempRow.Count() > 0 Then
                    ' l_align "0" centers the text, "2" aligns it right, and any other value
                    ' aligns it left.
                    Select Case wTempRow(0)("l_align").ToString()
                        Case "0"
                            wCellStyle.Alignment = HorizontalAlignment.Center
                        Case "2"
                            wCellStyle.Alignment = HorizontalAlignment.Right
                        Case Else
                            wCellStyle.Alignment = HorizontalAlignment.Left
                    End Select
                    wCellFont.FontHeightInPoints = wTempRow(0)("l_fsize")
                    wCellFont.FontName = wTempRow(0)("l_font").ToString()
                    ' Width is l_haba times 36 in the 1/256-character units that SetColumnWidth
                    ' takes, or 2500 with no layout cell. It is set again on each layout row, so
                    ' the last row's value for that column stays.
                    sheet.SetColumnWidth(wDatacol, CInt(wTempRow(0)("l_haba")) * 36)
                Else
                    sheet.SetColumnWidth(wDatacol, 2500)
                End If

                wCellStyle.SetFont(wCellFont)
                wExcelTableStyle.Rows(wDatarow + 1)(wDatacol) = wCellStyle
            Next
            wRow += 1
            If wBottomRow < wRow Then wRow = 1
        Next

        Return wExcelTableStyle
    End Function
End Class
