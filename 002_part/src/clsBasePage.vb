' Serves as the common base page for the web forms: it sets response caching in Init, loads era
' data and builds the Japanese-date helpers in Load, and offers helpers for SQL Server
' connections, queries, configuration numbers, parsing and era formatting. Login state lives in
' public fields. LoginSaveSession enriches those fields from the database and writes them to
' Session, and LoginTakeOutSession reads them back on later requests. Most database helpers report
' failure through returned or ByRef message strings, and SetDBError turns a message into the error
' view. Derived pages must assign mMultiView, mDBErrorMsg and mDBErrorIndex, and the era helpers
' need Page_Load to have run.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Data.DataTableExtensions
Imports System.Configuration
Imports System.Globalization

''' <summary>
''' Keeps per-request state only in instance fields, and each request gets a new page instance. The
''' m-prefixed login fields therefore mean nothing until LoginTakeOutSession has restored them.
''' </summary>
Public Class clsBasePage
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Rebuilt in every Page_Load from GetFormatJP and the era table. TryDateParseJP and ToJP call
    ''' into it, so they fail with a null reference if used before the Load event.
    ''' </summary>
    Protected CulJP As JapaneseCulture
    ''' <summary>
    ''' Holds a ja-JP DateTimeFormatInfo with JapaneseCalendar, set in Page_Load. convartJPText
    ''' reads the era year and the "gy" text from it.
    ''' </summary>
    Private myFormatJP As System.Globalization.DateTimeFormatInfo

    '*--------------------------------------------------------------------------------------------------------
    '*　セッションID文字列定数
    '*--------------------------------------------------------------------------------------------------------
    Public Const NAME_LOGIN_USER As String = "S_USER_ID"                        '利用者ID
    ''' <summary>
    ''' The public S_ keys are for derived pages. The login snapshot uses the private L_ and SP_
    ''' keys further down, so the two sets of names do not overlap.
    ''' </summary>
    Public Const NAME_LOGIN_LEVEL As String = "S_USER_LEVEL"                    '利用者権限
    Public Const NAME_PAGE_STATE As String = "S_STATE"                          '詳細画面表示中状態
    Public Const NAME_LIST_DATA_PAGECOUNT As String = "S_DATA_COUNT"                        'データページ数
    Public Const NAME_LIST_DATA_COUNT As String = "S_DATA_P{@Page}COUNT"                    'データページの行数
    Public Const NAME_LIST_DATA_KEY As String = "S_DATA_P{@Page}D{@Data}K{@Key}"            'データページの取得結果の連番
    Public Const NAME_LIST_DATA_TEXT As String = "S_DATA_P{@Page}D{@Data}R{@Row}C{@Col}"        'データページの取出されたデータ
    Public Const NAME_LIST_DATA_INDEX As String = "S_DATA_INDEX"                '閲覧最大データページ数
    Public Const NAME_LIST_LOG_PATH As String = "S_LOG_PATH"                    'ログファイル出力フォルダパス
    Public Const NAME_LIST_DATE_STYLE As String = "S_DATE_STYLE"                '日付表示スタイル
    Public Const NAME_LIST_HEADERS_ROWS_COUNT As String = "S_LIST_HEADERS_ROWS_COUNT"              'ヘッダ行数
    Public Const NAME_LIST_ALL_DATA As String = "S_LIST_ALL_DATA"                    '全ページデータ
    Public Const NAME_LIST_PAGE_DATA As String = "S_LIST_PAGE_DATA"                        '該当入力欄のデータ
    Public Const NAME_LIST_MARKTEXT As String = "S_LIST_MARKTEXT"                    'マーク
    Public Const NAME_LIST_DTLCHANGES As String = "S_LIST_DTLCHANGES"                '修正箇所
    Public Const NAME_LIST_LAYOUT_TABLE As String = "S_LIST_LAYOUT_TABLE"                '画面データ一覧表示
    Public Const NAME_LAST_TOWN_FIND As String = "S_LAST_TOWN_FIND"                    '検索時の町丁目名称（マスター検索）
    Public Const NAME_LAST_WARD_FIND As String = "S_LAST_WARD_FIND"                    '検索時の選挙区（マスター検索）
    Public Const NAME_LAST_BOOK_FIND As String = "S_LAST_BOOK_FIND"                    '検索時の簿冊番号（マスター検索）
    Public Const NAME_LAST_PAGE_FIND As String = "S_LAST_PAGE_FIND"                    '検索時の頁（マスター検索）
    Public Const NAME_LAST_LINE_FIND As String = "S_LAST_LINE_FIND"                    '検索時の行（マスター検索）
    Public Const NAME_NUM_AREA_BOOK As String = "S_NUM_AREA_MESSAGE_BOOK"              '簿冊選択時に表示する番号の桁数
    Public Const NAME_NUM_AREA_PAGE As String = "S_NUM_AREA_MESSAGE_PAGE"              '頁選択時に表示する番号の桁数
    Public Const NAME_NUM_AREA_LINE As String = "S_NUM_AREA_MESSAGE_LINE"              '行選択時に表示する番号の桁数
    Public Const NAME_DATAPAGE_COUNT As String = "S_PAGE"                        'データページの総数

    '*　標本台帳氏名一覧表・個人詳細用
    Public Const NAME_TOWN_CODE As String = "S_PERSONAL_TOWN_CODE"                  '編集中の町丁目
    Public Const NAME_WARD_CODE As String = "S_PERSONAL_WARD_CODE"                  '編集中の投票区
    Public Const NAME_BOOK_NUMBER As String = "S_PERSONAL_BOOK_NUMBER"              '編集中の簿冊
    Public Const NAME_PAGE_NUMBER As String = "S_PERSONAL_PAGE_NUMBER"              '編集中の頁
    Public Const NAME_LINE_NUMBER As String = "S_PERSONAL_LINE_NUMBER"              '編集中の行
    Public Const NAME_SEION_CHECK As String = "S_PERSONAL_SEION_CHECK"              '編集中の整音チェック
    Public Const NAME_ALLENTRY_CHECK As String = "S_PERSONAL_ALLENTRY_CHECK"              '編集中の全件チェック
    Public Const NAME_HISTORY_AREA As String = "S_PERSONAL_HISTORY_AREA"            '履歴選択の町丁目
    Public Const NAME_HISTORY_NUMBER As String = "S_PERSONAL_HISTORY_NUMBER"        '履歴選択の番号

    '*　再選挙用
    Public Const NAME_SHOW_FLAG_MOVE As String = "S_SHOW_FLAG_MOVE"                      '選挙区付け替えた際の通知フラグ表示ページ数
    '---MasterEra-----
    Public Const NAME_MASTER_ERA_Number As String = "V_MASTER_ERA_NUMBER"
    ''' <summary>
    ''' These V_ names are plain string constants, and no method of this class reads or writes them.
    ''' </summary>
    Public Const NAME_MASTER_ERA_Japanese As String = "V_MASTER_ERA_JAPANESE"
    Public Const NAME_MASTER_ERA_FirstDate As String = "V_MASTER_ERA_FIRSTDATE"
    Public Const NAME_MASTER_ERA_Alphabetical As String = "V_MASTER_ERA_ALPHABETICAL"

    '*--------------------------------------------------------------------------------------------------------
    '*　利用者権限定数
    '*--------------------------------------------------------------------------------------------------------
    Public Const USER_NOLOGGER As String = "634"                                '匿名ユーザ利用者番号

    ''' <summary>
    ''' Permission values are single bits meant to be OR-ed into mLevel. For example &amp;H1 Or
    ''' &amp;H2 Or &amp;H400 gives &amp;H403: a user with inspection and personal rights whose
    ''' logout is not written to the log.
    ''' </summary>
    Public Const LEVEL_INSPECTION As Short = &H1                                '点検
    Public Const LEVEL_PERSONAL As Short = &H2                                  '個人詳細
    Public Const LEVEL_SAMPLING As Short = &H4                           		'標本台帳
    Public Const LEVEL_OUTPUT As Short = &H8                             		'データ出力
    ''' <summary>
    ''' IsLogger tests only this bit, and LoginSetOut skips the logout update when it is set.
    ''' </summary>
    Public Const LEVEL_NOLOGGER As Short = &H400                                '非ログ出力
    Public Const LEVEL_NONE As Short = &H0                              		'権限なし

    '*--------------------------------------------------------------------------------------------------------
    '*　画面状態定数
    '*--------------------------------------------------------------------------------------------------------
    Public Const STATE_INSPECTION As Short = 0                               	'点検
    Public Const STATE_PERSONAL As Short = 1                                  	'個人詳細
    Public Const STATE_SAMPLING As Short = 2                                  	'標本台帳


    '*--------------------------------------------------------------------------------------------------------
    '*　選挙区区分定数
    '*--------------------------------------------------------------------------------------------------------
    Public Const CODE_AREA_SELECT_WARD As Short = 1      '選挙区選択
    Public Const CODE_AREA_SELECT_TOWN As Short = 2      '町丁目選択

    '*--------------------------------------------------------------------------------------------------------
    '*　点検/標本方法定数
    '*--------------------------------------------------------------------------------------------------------
    Public Const CODE_WAY_INSPECTION As Short = 1                       '点検の種類：点検
    ''' <summary>
    ''' When mInspectWay equals this value, LoginSaveSession loads no assigned area, so both area
    ''' arrays stay Nothing.
    ''' </summary>
    Public Const CODE_WAY_PERSONAL As Short = 2                         '点検の種類：個人
    Public Const CODE_WAY_SAMPLING As Short = 3                         '点検の種類：標本

    '*--------------------------------------------------------------------------------------------------------
    '*　システム利用状況（CODEテーブル）設定項目定数
    '*--------------------------------------------------------------------------------------------------------
    Public Const CODE_SETTING_DVの表示 As Short = 1
    ''' <summary>
    ''' These are identifiers of setting rows; this class only declares them and reads none of them.
    ''' </summary>
    Public Const CODE_SETTING_十一条の表示 As Short = 2
    Public Const CODE_SETTING_抹消者の表示 As Short = 3
    Public Const CODE_SETTING_転出者の表示 As Short = 4
    Public Const CODE_SETTING_閲覧最大頁数 As Short = 11
    Public Const CODE_SETTING_ログ最小時間 As Short = 31
    Public Const CODE_SETTING_ログファイル出力先 As Short = 41
    Public Const CODE_SETTING_公開ファイル出力先 As Short = 43
    Public Const CODE_SETTING_日付書式 As Short = 71
    Public Const CODE_SETTING_検索使用簿冊番号 As Short = 81
    Public Const CODE_SETTING_検索使用町丁目 As Short = 82
    Public Const CODE_SETTING_検索使用枝番 As Short = 83

    '*--------------------------------------------------------------------------------------------------------
    '*　ボタン文字列定数
    '*--------------------------------------------------------------------------------------------------------
    Public Const BUTTON_TEXT_PREV As String = "前の@件"
    ''' <summary>
    ''' The @ in both captions is a placeholder for a count, and this class never replaces it.
    ''' </summary>
    Public Const BUTTON_TEXT_NEXT As String = "次の@件"

    '*--------------------------------------------------------------------------------------------------------
    '*　ログイン情報
    '*--------------------------------------------------------------------------------------------------------
    Public mUserID As String = Nothing                  '利用者ID
    ''' <summary>
    ''' Integer.MinValue means no level has been loaded. IsLogger treats any negative level as a
    ''' logging user.
    ''' </summary>
    Public mLevel As Integer = Integer.MinValue         '利用者権限
    ''' <summary>
    ''' mApplyDayString and mApplyCount together select the E_SENSIN, E_SENHAN and E_SENLOG rows
    ''' used by LoginSaveSession and LoginSetOut.
    ''' </summary>
    Public mApplyDayString As String = Nothing          '点検種別：申立て日
    Public mApplyCount As Integer = Integer.MinValue    '点検種別：申立て事件
    ''' <summary>
    ''' LoginSetOut matches this count against l_erenban when it writes the logout time.
    ''' </summary>
    Public mInspectCount As Integer = Integer.MinValue  '点検回数
    Public mStartDate As DateTime = DateTime.MinValue   '点検開始日時
    Public mStartDayString As String = Nothing          '点検開始日
    Public mStartTimeString As String = Nothing         '点検開始時刻
    ''' <summary>
    ''' LoginSaveSession passes this to ChangeUseDB. A value of 0 or more selects the DB_ELECTOR
    ''' catalog with this number appended. A negative value, including the Integer.MinValue default,
    ''' selects the common catalog.
    ''' </summary>
    Public mEntryCount As Integer = Integer.MinValue    '選択された選挙ID
    Public mEntryDay As DateTime = DateTime.MinValue    '選択された選挙期日（内部表示用）
    Public mEntryDayStringJP As String = Nothing        '選択された選挙期日（和暦文字列）
    Public mEntryDayStringGG As String = Nothing        '選択された選挙期日（西暦文字列）
    ''' <summary>
    ''' Nothing when no row was found or the way is personal; otherwise the array holds codes padded
    ''' to the mPlaceCodeWard digit count. It is kept in Session as one comma-joined string.
    ''' </summary>
    Public mInspectAreaWard() As String = Nothing       '担当地域：投票区
    Public mInspectAreaTown() As String = Nothing       '担当地域：町丁目
    ''' <summary>
    ''' Short.MinValue when E_SENSIN gave no usable value. That value differs from
    ''' CODE_WAY_PERSONAL, so the areas are still loaded in that case.
    ''' </summary>
    Public mInspectWay As Short = Short.MinValue        '点検・標本方法

    '*--------------------------------------------------------------------------------------------------------
    '*　点検・標本処理場所
    '*--------------------------------------------------------------------------------------------------------
    Public mPlaceCodeWard As Integer = Integer.MinValue   '処理場所：選挙区
    ''' <summary>
    ''' Despite the place wording, these fields hold digit counts. LoginSaveSession fills each with
    ''' the LEN of one non-empty value of the matching E_SENDAI column, or Integer.MinValue when
    ''' none was found or the query failed. GetCodeValueSetting pads codes to these widths.
    ''' </summary>
    Public mPlaceNumBook As Integer = Integer.MinValue    '処理場所：簿冊
    Public mPlaceNumPage As Integer = Integer.MinValue    '処理場所：頁
    Public mPlaceNumLine As Integer = Integer.MinValue    '処理場所：行
    Public mPlaceCodeTown As Integer = Integer.MinValue   '処理場所：町丁目
    Public mPlaceCodeBan As Integer = Integer.MinValue    '処理場所：番地
    Public mPlaceCodeGou As Integer = Integer.MinValue    '処理場所：号
    Public mPlaceCodeEda As Integer = Integer.MinValue    '処理場所：枝番

    '*--------------------------------------------------------------------------------------------------------
    '*　マルチビュー
    '*--------------------------------------------------------------------------------------------------------
    Public mMultiView As MultiView = Nothing

    '*--------------------------------------------------------------------------------------------------------
    '*　データベース操作エラーインデックス（継承先のWebFormの初期イベントでMultiViewに設置）
    '*--------------------------------------------------------------------------------------------------------
    Public mDBErrorIndex As Integer = Integer.MinValue
    ''' <summary>
    ''' SetDBError writes into this label and sets mMultiView.ActiveViewIndex to mDBErrorIndex
    ''' without checking either. A derived page must therefore assign all three before any database
    ''' error can be reported, including one from the era load in Page_Load.
    ''' </summary>
    Public mDBErrorMsg As Label = Nothing

    '*--------------------------------------------------------------------------------------------------------
    '*　セッションID文字列定数
    '*--------------------------------------------------------------------------------------------------------
    Private Const NAME_LOGIN_USER_ID As String = "L_USER_ID"
    ''' <summary>
    ''' LoginSaveSession writes each L_ key and LoginTakeOutSession reads it back with DirectCast to
    ''' the same type. Changing the stored type on one side makes every later restore fail.
    ''' </summary>
    Private Const NAME_LOGIN_USER_LEVEL As String = "L_USER_LEVEL"
    Private Const NAME_LOGIN_APPLY_DAY_STR As String = "L_APPLY_DAY_STR"
    Private Const NAME_LOGIN_APPLY_COUNT As String = "L_APPLY_COUNT"
    Private Const NAME_LOGIN_INSPECT_COUNT As String = "L_INSPECT_COUNT"
    Private Const NAME_LOGIN_INSPECT_DATE As String = "L_INSPECT_DATE"
    Private Const NAME_LOGIN_INSPECT_DAY_STR As String = "L_INSPECT_DAY_STR"
    Private Const NAME_LOGIN_INSPECT_TIME_STR As String = "L_INSPECT_TIME_STR"
    Private Const NAME_LOGIN_ENTRY_COUNT As String = "L_ENTRY_COUNT"
    Private Const NAME_LOGIN_ENTRY_DAY As String = "L_ENTRY_DAY"
    Private Const NAME_LOGIN_ENTRY_DAY_STRJP As String = "L_ENTRY_DAY_STRJP"
    Private Const NAME_LOGIN_ENTRY_DAY_STRGG As String = "L_ENTRY_DAY_STRGG"
    Private Const NAME_LOGIN_INSPECT_AREA_WARD As String = "L_INSPECT_AREA_WARD"
    Private Const NAME_LOGIN_INSPECT_AREA_TOWN As String = "L_INSPECT_AREA_TOWN"
    Private Const NAME_LOGIN_INSPECT_WAY As String = "L_INSPECT_WAY"

    ''' <summary>
    ''' The SP_ keys carry the eight digit widths through the same save-and-restore pair.
    ''' </summary>
    Private Const NAME_SAVE_PLACE_CODE_WARD As String = "SP_CODE_WARD"
    Private Const NAME_SAVE_PLACE_NUMBER_BOOK As String = "SP_NUM_BOOK"
    Private Const NAME_SAVE_PLACE_NUMBER_PAGE As String = "SP_NUM_PAGE"
    Private Const NAME_SAVE_PLACE_NUMBER_LINE As String = "SP_NUM_LINE"
    Private Const NAME_SAVE_PLACE_CODE_TOWN As String = "SP_CODE_TOWN"
    Private Const NAME_SAVE_PLACE_CODE_BAN As String = "SP_CODE_BAN"
    Private Const NAME_SAVE_PLACE_CODE_GOU As String = "SP_CODE_GOU"
    Private Const NAME_SAVE_PLACE_CODE_EDA As String = "SP_CODE_EDA"

    ' 和暦文字列の元年変換パターン
    Public Const REPLACE_JP_FIRSTYEAR_TEXT As String = "元年"
    ''' <summary>
    ''' TryDateParseJP swaps 元年 for this text before parsing. convartJPText checks for it before
    ''' trying the reverse substitution.
    ''' </summary>
    Public Const REPLACE_JP_FIRSTYEAR_NUMBER As String = "1年"

    Private Const REPLACE_JP_FIRSTYEAR_FOOTER As Char = "年"c
    ''' <summary>
    ''' This pattern is appended after an era name. It keeps any whitespace in the emp group, allows
    ''' one leading zero and matches 1年; the replacement keeps the whitespace and writes 元年. With an
    ''' era name E, "E 01年" becomes "E 元年".
    ''' </summary>
    Private Const REPLACE_JP_FIRSTYEAR_REGEX_OLD As String = "(?<emp>\s*)(0?)1年"
    Private Const REPLACE_JP_FIRSTYEAR_REGEX_NEW As String = "${emp}元年"

    '*--------------------------------------------------------------------------------------------------------
    '*　処理場所数値の種類定数
    '*--------------------------------------------------------------------------------------------------------
    Private Enum enmFlagCode As Integer
        投票区 = 0
        簿冊 = 1
        頁 = 2
        行 = 3
        町丁目 = 10
        番地 = 11
        号 = 12
        枝番 = 13
    End Enum

#Region "接続先データベース名取得"

    '*--------------------------------------------------------------------------------------------------------
    '*　接続先データベース名取得：共通のデータベース
    '*--------------------------------------------------------------------------------------------------------
    Private ReadOnly Property DB_COMMON() As String
        Get
            ' Returns Nothing when the key is missing, because AppSettings.Get does.
            ' CreateConnection then appends an empty catalog name.
            Return (GetAppSetting("DB_COMMON"))
        End Get
    End Property

    '*--------------------------------------------------------------------------------------------------------
    '*　接続先データベース名取得：選挙人名簿のデータベース
    '*--------------------------------------------------------------------------------------------------------
    Private ReadOnly Property DB_REGISTER() As String
        Get
            ' Holds only the base name. Callers append the database index without a separator, so
            ' a base name DB with index 3 gives DB3.
            Return (GetAppSetting("DB_ELECTOR"))
        End Get
    End Property
#End Region

#Region "イベント（継承時継承先で実行）"

    '*--------------------------------------------------------------------------------------------------------
    '*　イベント：ページの初期化
    '*--------------------------------------------------------------------------------------------------------
    Friend Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        '画面表示項目を常に空にする
        Dim strWebFormName As String = CType(sender, Page).GetType.Name
        ' ASP.NET names the compiled class of sampling.aspx "sampling_aspx", so renaming the page
        ' silently drops the special case.
        '標本台帳表示プロセスのキャッシュ設定
        If strWebFormName.Equals("sampling_aspx") Then
            ' The sampling page may be cached publicly for five seconds.
            ' SetValidUntilExpires(True) stops the output cache from dropping the entry when a
            ' browser sends headers asking for a fresh copy.
            Response.Cache.SetExpires(DateTime.Now.AddSeconds(5))
            Response.Cache.SetCacheability(HttpCacheability.Public)
            Response.Cache.SetValidUntilExpires(True)
        Else
            ' Every other page forbids storing the response in browsers, proxies or the server
            ' output cache, so each request is rendered anew.
            Response.Cache.SetNoStore()
            Response.Cache.SetCacheability(HttpCacheability.NoCache)
            Response.Cache.SetNoServerCaching()
        End If
    End Sub

    '*--------------------------------------------------------------------------------------------------------
    '*　イベント：ロード
    '*--------------------------------------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Created on every request, not only the first, because GetEraInfo below is needed on
        ' postbacks as well.
        Dim master As New MasterEra(Me)
        If Not IsPostBack Then
            ' A first request starts with empty view state, while postbacks keep theirs.
            Me.ViewState.Clear()
            '初回ロード時テーブルの読み込みを行う

            Dim strErrMsg As String = Nothing
            ' The era table is read only on the first load. On postbacks GetEraInfo is called
            ' without this step.
            master.GetTableEra(strErrMsg)

            ' Length is converted to Boolean, so any non-empty message counts as failure and
            ' switches to the error view.
            If strErrMsg.Length Then
                SetDBError(strErrMsg)
            End If
        End If

        ' CulJP and myFormatJP are rebuilt on each request because page fields do not survive
        ' between requests. GetFormatJP returns a fresh object on every call, so the two do not
        ' share an instance.
        CulJP = New JapaneseCulture(GetFormatJP()) '和暦・西暦日付変換クラス
        CulJP.EraInfo = master.GetEraInfo()
        myFormatJP = GetFormatJP()

    End Sub

#End Region

#Region "メソッド"

    '*--------------------------------------------------------------------------------------------------------
    '*　オブジェクト（ビュー）に登録されたコントロールを有効化/無効化する
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞　    viwContainer：対象となる表示項目（Viewオブジェクト）
    '*　　　　　　　bolEnabled：有効化（無効化）の指定値
    '*--------------------------------------------------------------------------------------------------------
    Public Sub ChangeControlsEnabled(ByRef viwContainer As View, bolEnabled As Boolean)

        Dim intCounter As Integer   '配列内インデックス
        Dim Control_Type As Type    '所属クラス情報
        Dim cntParent As Panel

        ' Only direct children of the View are checked. Controls inside other containers are
        ' reached only through a Panel, whose Enabled value is set as a whole.
        With viwContainer
            For intCounter = 0 To .Controls.Count - 1
                Control_Type = .Controls(intCounter).GetType
                ' Types are matched exactly with Is, so a class derived from Button or any other
                ' listed type is left unchanged.
                If Control_Type Is GetType(Button) Then
                    DirectCast(.Controls(intCounter), Button).Enabled = bolEnabled
                ElseIf Control_Type Is GetType(TextBox) Then
                    DirectCast(.Controls(intCounter), TextBox).Enabled = bolEnabled
                ElseIf Control_Type Is GetType(CheckBox) Then
                    DirectCast(.Controls(intCounter), CheckBox).Enabled = bolEnabled
                ElseIf Control_Type Is GetType(RadioButton) Then
                    DirectCast(.Controls(intCounter), RadioButton).Enabled = bolEnabled
                ElseIf Control_Type Is GetType(HtmlControls.HtmlInputButton) Then
                    ' Parsed as Disabled = (bolEnabled = False). The HTML controls use an inverse
                    ' flag, so enabling sets Disabled to False.
                    DirectCast(.Controls(intCounter), HtmlControls.HtmlInputButton).Disabled = bolEnabled = False
                ElseIf Control_Type Is GetType(HtmlControls.HtmlInputText) Then
                    DirectCast(.Controls(intCounter), HtmlControls.HtmlInputText).Disabled = bolEnabled = False
                ElseIf Control_Type Is GetType(HtmlControls.HtmlInputCheckBox) Then
                    DirectCast(.Controls(intCounter), HtmlControls.HtmlInputCheckBox).Disabled = bolEnabled = False
                ElseIf Control_Type Is GetType(HtmlControls.HtmlButton) Then
                    DirectCast(.Controls(intCounter), HtmlControls.HtmlButton).Disabled = bolEnabled = False
                ElseIf Control_Type Is GetType(HtmlControls.HtmlTable) Then
                    DirectCast(.Controls(intCounter), HtmlControls.HtmlTable).Disabled = bolEnabled = False
                ElseIf Control_Type Is GetType(Panel) Then
                    cntParent = DirectCast(.Controls(intCounter), Panel)
                    ' A Panel whose CssClass is exactly cssInputBase keeps its current state in
                    ' both directions.
                    If (cntParent.CssClass.Equals("cssInputBase") = False) Then
                        cntParent.Enabled = bolEnabled
                    End If
                End If
            Next intCounter
        End With
    End Sub

    '*--------------------------------------------------------------------------------------------------------
    '*　データベース切替
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞　  intIndex：＜データベース接続インデックス＞ 0未満：共通、0以上：選挙データベース番号
    '*　　　　　　　pConnection：データベース接続クラス
    '*  ＜戻値＞    文字型      エラーメッセージ
    '*--------------------------------------------------------------------------------------------------------
    Public Function ChangeUseDB(ByRef intIndex As Integer, ByRef pConnection As SqlClient.SqlConnection) As String
        ' A negative index selects the common database. An index of 0 or more selects the elector
        ' database, whose name is the DB_ELECTOR setting followed by the index digits.
        If intIndex < 0 Then
            Return ChangeUseDB(DB_COMMON, pConnection)
        Else
            Return ChangeUseDB(DB_REGISTER & intIndex.ToString, pConnection)
        End If
    End Function
    ''' <summary>
    ''' Runs USE on an already open connection, so later commands on that connection use the named
    ''' database until another switch. Returns an empty string on success, otherwise the exception
    ''' message.
    ''' </summary>
    Private Function ChangeUseDB(ByRef strDBName As String, ByRef pConnection As SqlClient.SqlConnection) As String

        Dim strErrMsg As String = String.Empty      'エラーメッセージ
        Dim cmdSend As SqlClient.SqlCommand = Nothing

        Try
            cmdSend = pConnection.CreateCommand
            ' The name is concatenated without brackets, so it must be a plain identifier.
            cmdSend.CommandText = "USE " & strDBName & ";"
            cmdSend.ExecuteNonQuery()
        Catch ex As Exception
            strErrMsg = ex.Message
            ' An exception with an empty message still yields a non-empty result, so callers can
            ' test Length = 0 for success.
            If strErrMsg.Length = 0 Then
                strErrMsg = "データベース接続の変更中にエラーが発生しました。"
            End If
        Finally
            If cmdSend IsNot Nothing Then
                cmdSend.Dispose()
                cmdSend = Nothing
            End If
        End Try

        Return strErrMsg

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　データベース接続クローズ
    '*--------------------------------------------------------------------------------------------------------
    '*　　　　　　　pConnection：データベース接続クラス
    '*--------------------------------------------------------------------------------------------------------
    Public Sub CloseConnection(ByRef pConnection As SqlClient.SqlConnection)
        ' Accepts Nothing, and errors while closing are ignored. Because the parameter is ByRef, a
        ' non-Nothing connection is disposed and the caller's variable is set to Nothing.
        If pConnection IsNot Nothing Then
            Try
                If pConnection.State <> ConnectionState.Closed Then
                    pConnection.Close()
                End If
            Catch ex As Exception
                '何もしない
            Finally
                pConnection.Dispose()
                pConnection = Nothing
            End Try
        End If
    End Sub

    '*--------------------------------------------------------------------------------------------------------
    '*　データベース接続オブジェクト生成（共通のデータベース）
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    SqlClient.SqlConnection      データベース接続オブジェクト
    '*--------------------------------------------------------------------------------------------------------
    Public Function CreateConnection() As SqlClient.SqlConnection
        ' Returns a new, closed connection to the common database. The caller opens it with
        ' OpenConnection and releases it with CloseConnection.
        Return CreateConnection(DB_COMMON)
    End Function
    '*--------------------------------------------------------------------------------------------------------
    '*　データベース接続オブジェクト生成（接続するデータベース指定）
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    SqlClient.SqlConnection      データベース接続オブジェクト
    '*--------------------------------------------------------------------------------------------------------
    Public Function CreateConnection(ByRef intIndex As Integer) As SqlClient.SqlConnection
        ' Follows the same index rule as ChangeUseDB: negative means common, otherwise DB_ELECTOR
        ' plus the index.
        If intIndex < 0 Then
            Return CreateConnection(DB_COMMON)
        Else
            Return CreateConnection(DB_REGISTER & intIndex.ToString)
        End If
    End Function
    '*--------------------------------------------------------------------------------------------------------
    '*　データベース接続オブジェクト生成
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    SqlClient.SqlConnection      データベース接続オブジェクト
    '*--------------------------------------------------------------------------------------------------------
    Private Function CreateConnection(ByRef strCatalog As String) As SqlClient.SqlConnection

        Dim sqlConStr As String

        '*　接続文字列生成
        sqlConStr = ConfigurationManager.ConnectionStrings("ClientSqlServer").ConnectionString
        ' Initial Catalog is appended straight after the ClientSqlServer string. That string must
        ' therefore end with a semicolon, or be empty, for the extra keyword to parse.
        sqlConStr = sqlConStr & "Initial Catalog=" & strCatalog & ";"

        ' The connection is created but not opened.
        CreateConnection = New SqlClient.SqlConnection(sqlConStr)

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　アプリキー取得
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞　    strKeyName：取得するアプリキーの値
    '*--------------------------------------------------------------------------------------------------------
    Private Function GetAppSettingNumber(ByRef strKeyName As String, ByRef intDefault As Integer, ByRef intMax As Integer, ByRef intMin As Integer) As Integer

        Dim strNumber As String = Nothing
        Dim intNumber As Integer

        Try
            strNumber = WebConfigurationManager.AppSettings.Get(strKeyName)
        Catch ex As Exception
            strNumber = String.Empty
        End Try

        ' Starts from the default, which TryIntegerParse leaves untouched when parsing fails. A
        ' parsed value below intMin is reset to the default, and any result above intMax is cut to
        ' intMax. For LimitRowCount (300, 500, 0): a missing value or abc gives 300, -5 gives 300,
        ' 800 gives 500 and 120 gives 120.
        intNumber = intDefault
        If TryIntegerParse(strNumber, intNumber) Then
            If intNumber < intMin Then
                intNumber = intDefault
            End If
        End If
        If intNumber > intMax Then
            intNumber = intMax
        End If

        Return intNumber

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　アプリキー取得
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞　    strKeyName：取得するアプリキーの値
    '*--------------------------------------------------------------------------------------------------------
    Private Function GetAppSetting(ByRef strKeyName As String) As String
        ' Returns the raw setting, or Nothing for a missing key. String.Empty comes back only when
        ' reading the settings throws.
        Dim strConString As String = Nothing
        Try
            strConString = WebConfigurationManager.AppSettings.Get(strKeyName)
        Catch ex As Exception
            strConString = String.Empty
        End Try
        Return strConString
    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　番号・番地割付
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    Integer        '桁数（取得失敗時はInteger.MinValue）
    '*--------------------------------------------------------------------------------------------------------
    Private Function GetCodePlace(ByRef sqlConnection As SqlClient.SqlConnection, ByRef FlagCode As enmFlagCode, ByRef pErrMsg As String) As Integer

        ' Maps each enmFlagCode member to its E_SENDAI column. Any other value returns
        ' Integer.MinValue without querying.
        Dim strFieldName As String = Nothing
        Select Case FlagCode
            Case enmFlagCode.投票区
                strFieldName = "d_tou"
            Case enmFlagCode.簿冊
                strFieldName = "d_bo"
            Case enmFlagCode.頁
                strFieldName = "d_pj"
            Case enmFlagCode.行
                strFieldName = "d_gyo"
            Case enmFlagCode.町丁目
                strFieldName = "d_maticd"
            Case enmFlagCode.番地
                strFieldName = "d_gad_banti"
            Case enmFlagCode.号
                strFieldName = "d_gad_gou"
            Case enmFlagCode.枝番
                strFieldName = "d_gad_edaban"
            Case Else
                Return Integer.MinValue
        End Select

        '*--------------------------------------------------------------------------------------------------------
        '*　入力単位数SQL
        '*--------------------------------------------------------------------------------------------------------
        Dim sqlSelect As String = "SELECT TOP 1 LEN([" & strFieldName & "]) AS [桁数] FROM E_SENDAI"
        ' The query runs against whichever database the connection is using, which is why
        ' LoginSaveSession switches to the elector database first. TOP 1 without ORDER BY returns
        ' the length of one arbitrary non-empty value, so the width only holds for the whole
        ' column if all its values share one length.
        sqlSelect = sqlSelect & " WHERE [" & strFieldName & "] IS NOT NULL"
        sqlSelect = sqlSelect & " AND [" & strFieldName & "] <> ''"
        sqlSelect = sqlSelect & ";"

        '*--------------------------------------------------------------------------------------------------------
        '*　SQL実行
        '*--------------------------------------------------------------------------------------------------------
        Dim tblResult As DataTable = GetTable(sqlSelect, sqlConnection, pErrMsg)
        ' On a query failure GetTable returns Nothing and has already put the message into
        ' pErrMsg.
        If tblResult Is Nothing Then
            '通信失敗
            Return Integer.MinValue
        End If

        '*--------------------------------------------------------------------------------------------------------
        '*　入力単位数を取得
        '*--------------------------------------------------------------------------------------------------------
        Dim intPlace As Integer = Integer.MinValue
        ' An empty column or table gives Integer.MinValue, the same value as a failure; only
        ' pErrMsg tells the two apart.
        If tblResult.Rows.Count > 0 Then
            intPlace = tblResult.Rows(0)("桁数")
        End If

        ' The temporary table is cleared and disposed before the width is returned.
        tblResult.Clear()
        tblResult.Dispose()
        tblResult = Nothing

        Return intPlace

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　設置番号の有効化
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    String        '桁数に合わせたコード
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetCodeValueSetting(ByRef Code As String, ByRef Place As Integer) As String
        ' A width of Integer.MinValue or less than 1 means unknown, so the code is returned
        ' unchanged.
        If Place = Integer.MinValue Or Place < 1 Then
            Return Code
        End If
        If Code IsNot Nothing Then
            If Code.Length = Place Then
                Return Code
            ElseIf Code.Length > Place Then
                Dim i As Integer
                ' For a code longer than Place, only the surplus leading characters are checked.
                ' If one of them is not 0, the code is returned from that character on, so
                ' significant digits are never cut; if all are 0, the last Place characters are
                ' returned. With Place 3, 00012 gives 012 and 10012 stays 10012.
                For i = 0 To Code.Length - Place - 1
                    If Code.Chars(i) <> "0" Then
                        Return Code.Substring(i, Code.Length - i)
                    End If
                Next
                Return Code.Substring(Code.Length - Place, Place)

            End If
        End If
        ' Shorter codes are left-padded with zeros. With Place 3, 7 becomes 007, and Nothing
        ' becomes 000 because concatenating Nothing adds nothing.
        Dim Zero As Char()
        If Code IsNot Nothing Then
            Zero = New Char(Place - Code.Length - 1) {}
        Else
            Zero = New Char(Place - 1) {}
        End If

        Dim j As Integer
        For j = 0 To Zero.Length - 1
            Zero(j) = "0"c
        Next
        Return New String(Zero) + Code
    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　日付時刻書式オブジェクト取得：GG(西暦)
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    DateTimeFormatInfo      日付時刻書式オブジェクト
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetFormatGG() As System.Globalization.DateTimeFormatInfo

        ' useUserOverride False ignores the server account's regional overrides, so DateSeparator
        ' and the other fields keep their fixed en-US values. A new CultureInfo is made on each
        ' call, so its writable DateTimeFormat takes the Calendar assignment without affecting
        ' other callers.
        Dim ContryGG As New System.Globalization.CultureInfo("en-US", False)
        Dim FormatGG As System.Globalization.DateTimeFormatInfo = ContryGG.DateTimeFormat
        FormatGG.Calendar = New System.Globalization.GregorianCalendar

        Return FormatGG

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　日付時刻書式オブジェクト取得：JP(和暦)
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    DateTimeFormatInfo      日付時刻書式オブジェクト
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetFormatJP() As System.Globalization.DateTimeFormatInfo

        ' Built the same way with ja-JP and JapaneseCalendar, so g formats the era name and y the
        ' year within the era.
        Dim ContryJP As New System.Globalization.CultureInfo("ja-JP", False)
        Dim FormatJP As System.Globalization.DateTimeFormatInfo = ContryJP.DateTimeFormat
        FormatJP.Calendar = New System.Globalization.JapaneseCalendar

        Return FormatJP

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　データ取得件数上限値取得
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    Interger    データ取得件数上限値)
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetLimitDataGetCount() As Integer
        ' The setting is in thousands. A missing or invalid value gives 50000, values above 100
        ' are cut to 100000, and a setting of 0 yields 0.
        Return GetAppSettingNumber("LimitDataGetCount", 50, 100, 0) * 1000
    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　表示行数取得
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    Interger    表示行数
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetLimitRowCount() As Integer
        ' The row count is taken as set: default 300, at most 500, and negative settings fall back
        ' to 300.
        Return GetAppSettingNumber("LimitRowCount", 300, 500, 0)
    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　行内データ上限取得
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    Interger    データ上限)
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetLimitRowDataCount() As Integer
        ' Also in thousands: default 10000, capped at 50000.
        Return GetAppSettingNumber("LimitRowDataCount", 10, 50, 0) * 1000
    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　計算結果表示行数取得
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜戻値＞    Interger    小数点以下桁数)
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetAutoCalcRound() As Integer
        ' The minimum here is 1, so a setting of 0 or less falls back to 5; the cap is 10.
        Return GetAppSettingNumber("AutoCalcRound", 5, 10, 1)
    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　データテーブル取得
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞　    strSQL：取得するSQL文
    '*　　　　　　　pConnection：接続オブジェクト
    '*            pErrMsg：処理結果のエラーメッセージ（失敗時のみ）
    '*  ＜戻値＞    DataTable     取得結果（失敗時Nothing）
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetTable(ByVal strSQL As String, ByRef pConnection As SqlConnection, ByRef pErrMsg As String) As DataTable

        ' Cleared first, so an empty pErrMsg after the call means success.
        pErrMsg = String.Empty

        Dim adpSelect As New SqlDataAdapter     'データアダプタ
        Dim tblResult As New DataTable          '一覧取得データテーブル

        Try
            ' The connection may be closed. DataAdapter.Fill opens a closed connection and closes
            ' it again afterwards, which LoginSetOut relies on, and it leaves an open connection
            ' open.
            adpSelect.SelectCommand = pConnection.CreateCommand
            adpSelect.SelectCommand.CommandText = strSQL
            adpSelect.Fill(tblResult)
        Catch ex As Exception
            ' Reading the message is itself guarded, so nothing escapes from the error path.
            Try
                pErrMsg = ex.Message
                If pErrMsg.Length = 0 Then
                    pErrMsg = "情報の取得中にエラーが発生しました。"
                End If
            Catch ex2 As Exception
            End Try
            ' On failure the partly filled table is disposed and Nothing is returned. Callers test
            ' for Nothing rather than for the message.
            tblResult.Dispose()
            tblResult = Nothing
        Finally
            adpSelect.Dispose()
            adpSelect = Nothing
        End Try

        Return tblResult

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　選挙を取得：E_SENJYOテーブル
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞      sqlConnection　　 　データベース接続オブジェクト
    '*  ＜引数＞      pErrMsg　　         エラーメッセージ
    '*  ＜戻値＞      DataTable           取得テーブルデータ
    '*--------------------------------------------------------------------------------------------------------
    Public Function GetTableEntries(ByRef sqlConnection As SqlClient.SqlConnection, ByRef pErrMsg As String) As DataTable

        Dim sqlSelect As String

        '*　SQL記述
        sqlSelect = "SELECT [j_renban] AS [Value], [j_tday] AS [Text] FROM E_SENJYO"
        ' A plain <> '1' would drop rows whose j_del is NULL, because comparisons with NULL are
        ' not true; the OR keeps those rows.
        sqlSelect = sqlSelect & " WHERE ([j_del] <> '1' OR [j_del] IS NULL)"
        ' The newest election day comes first, and rows sharing a day are ordered by descending
        ' j_renban.
        sqlSelect = sqlSelect & " ORDER BY [j_tday] DESC, [j_renban] DESC"
        sqlSelect = sqlSelect & ";"

        Return GetTable(sqlSelect, sqlConnection, pErrMsg)

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　ロガー確認
    '*--------------------------------------------------------------------------------------------------------
    Public Function IsLogger() As Boolean
        ' Not binds more loosely than <>, so the test reads mLevel >= 0 And (mLevel And &H400) =
        ' &H400. Only a loaded level with the no-log bit returns False: &H403 gives False, &H3
        ' gives True, and the unset Integer.MinValue gives True.
        If (mLevel >= 0 AndAlso Not (mLevel And LEVEL_NOLOGGER) <> LEVEL_NOLOGGER) Then
            Return False
        End If
        Return True
    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　ログインセッション制御クラスに保持されたログイン情報を初期化
    '*--------------------------------------------------------------------------------------------------------
    Public Sub LoginClear()
        ' Strings become String.Empty and numbers get their MinValue sentinels. The eight
        ' digit-width fields are not touched here.
        mUserID = String.Empty                                              '利用者ID
        mLevel = Integer.MinValue                                           '利用者権限
        mApplyDayString = String.Empty                                      '点検種別：申立て日
        mApplyCount = Integer.MinValue                                      '点検種別：申立て事件
        mInspectCount = Integer.MinValue                                    '点検回数
        mStartDate = DateTime.MinValue                                      '点検開始日時
        mStartDayString = String.Empty                                      '点検開始日
        mStartTimeString = String.Empty                                     '点検開始時刻
        mEntryCount = Integer.MinValue                                      '選択された選挙ID
        mEntryDay = DateTime.MinValue                                       '選択された選挙期日（内部表示用）
        mEntryDayStringJP = String.Empty                                    '選択された選挙期日（和暦文字列）
        mEntryDayStringGG = String.Empty                                    '選択された選挙期日（西暦文字列）
        mInspectAreaWard = Nothing                                          '担当地域：投票区
        mInspectAreaTown = Nothing                                          '担当地域：町丁目
        mInspectWay = Short.MinValue                                        '点検・標本方法
    End Sub

    '*--------------------------------------------------------------------------------------------------------
    '*　ログインセッション制御クラスのログイン情報をセッションに保存
    '*--------------------------------------------------------------------------------------------------------
    Public Function LoginSaveSession() As Boolean

        ' mApplyDayString, mApplyCount and mEntryCount must be set before the call, since they
        ' select the rows and the elector database. The steps run in this order: inspection way,
        ' assigned areas, database switch, digit widths, code padding, then the Session writes.
        ' Once bolResult is False the later steps are skipped.
        Dim bolResult As Boolean = True     '処理結果

        Dim sqlConnection As SqlConnection                  'データベース接続オブジェクト
        Dim Error_Message As String                         'データベースエラーメッセージ

        '*　点検状況取得SQL記述
        Dim sqlSelect As String
        Dim tblResult As DataTable

        '*　点検方法取得
        If bolResult Then
            '*　データベース接続
            sqlConnection = CreateConnection()
            ' OpenConnection returns an empty string on success, so Length = 0 is the success
            ' test.
            Error_Message = OpenConnection(sqlConnection)
            bolResult = (Error_Message.Length = 0)

            If bolResult Then
                '*　点検状況取得SQL記述
                sqlSelect = "SELECT [s_houcd]AS[Way] FROM E_SENSIN"
                ' Single quotes in the day string are doubled before it is embedded in the SQL
                ' literal.
                sqlSelect = sqlSelect & " WHERE [s_sday]='" & Replace(mApplyDayString, "'", "''") & "'"
                sqlSelect = sqlSelect & " AND [s_renban]=" & mApplyCount.ToString
                sqlSelect = sqlSelect & ";"

                tblResult = GetTable(sqlSelect, sqlConnection, Error_Message)
                bolResult = (tblResult IsNot Nothing)
                If bolResult Then
                    ' With no matching E_SENSIN row, mInspectWay keeps the value it had before
                    ' this call.
                    If tblResult.Rows.Count > 0 Then
                        Try
                            ' A NULL or non-numeric s_houcd ends in the Catch and gives
                            ' Short.MinValue.
                            mInspectWay = CType(tblResult.Rows(0)("Way"), Short)
                        Catch ex As Exception
                            mInspectWay = Short.MinValue
                        End Try
                    End If

                    tblResult.Clear()
                    tblResult.Dispose()
                    tblResult = Nothing
                End If
            End If

            '*　点検地域取得
            mInspectAreaWard = Nothing
            ' Both arrays are reset before loading, so areas from an earlier save never remain.
            mInspectAreaTown = Nothing

            ' A personal way skips area loading entirely. The Short.MinValue default is not equal
            ' to it, so areas are loaded in that case.
            If bolResult And mInspectWay <> CODE_WAY_PERSONAL Then
                Dim ii As Integer
                Dim sqlField As String
                Dim strAreaName As String
                ' Pass 0 reads h_hannikbn 1 into mInspectAreaWard and pass 1 reads h_hannikbn 2
                ' into mInspectAreaTown, both with the same query shape.
                For ii = 0 To 1

                    '*　判断分岐
                    If ii = 0 Then
                        sqlField = CODE_AREA_SELECT_WARD.ToString
                    Else
                        sqlField = CODE_AREA_SELECT_TOWN.ToString
                    End If

                    '*　SQL管理
                    sqlSelect = "SELECT CAST([h_hannicd] AS Integer) FROM E_SENHAN"
                    sqlSelect = sqlSelect & " WHERE [h_sday]='" & Replace(mApplyDayString, "'", "''") & "'"
                    sqlSelect = sqlSelect & " AND [h_renban]=" & mApplyCount.ToString
                    sqlSelect = sqlSelect & " AND CAST([h_hannikbn] AS Integer)=" & sqlField
                    ' Codes are cast to integers in SQL and sorted numerically, so 10 follows 9
                    ' rather than 1.
                    sqlSelect = sqlSelect & " ORDER BY CAST([h_hannicd] AS Integer) ASC;"

                    tblResult = GetTable(sqlSelect, sqlConnection, Error_Message)
                    bolResult = (tblResult IsNot Nothing)
                    If bolResult Then
                        ' With no rows, the array stays Nothing instead of becoming an empty
                        ' array.
                        If tblResult.Rows.Count > 0 Then
                            '*　データが取得された場合
                            '*　地域表示確認して作成・格納
                            If ii = 0 Then
                                ReDim mInspectAreaWard(tblResult.Rows.Count - 1)
                            Else
                                ReDim mInspectAreaTown(tblResult.Rows.Count - 1)
                            End If
                            Dim xx As Integer
                            For xx = 0 To tblResult.Rows.Count - 1
                                Try
                                    ' The numeric round trip drops leading zeros, so a stored 0012
                                    ' becomes 12; the padding step after the width lookup restores
                                    ' a fixed length. A NULL cannot be converted and becomes an
                                    ' empty string.
                                    strAreaName = CInt(tblResult.Rows(xx).Item(0)).ToString
                                Catch ex As Exception
                                    strAreaName = String.Empty
                                End Try
                                If ii = 0 Then
                                    mInspectAreaWard(xx) = strAreaName
                                Else
                                    mInspectAreaTown(xx) = strAreaName
                                End If

                            Next

                        End If

                        tblResult.Clear()
                        tblResult.Dispose()
                        tblResult = Nothing
                    End If
                Next


            End If

            '*　選挙データベース切り替え
            If bolResult Then
                ' Switches the same open connection to the elector database selected by
                ' mEntryCount. The width lookups below read E_SENDAI there.
                Error_Message = ChangeUseDB(mEntryCount, sqlConnection)
                bolResult = (Error_Message.Length = 0)
            End If

            '*　処理場所
            If bolResult Then
                ' Each lookup overwrites Error_Message and bolResult is not updated. A failed
                ' lookup therefore leaves that width at Integer.MinValue without stopping the
                ' save.
                mPlaceCodeWard = GetCodePlace(sqlConnection, enmFlagCode.投票区, Error_Message)
                mPlaceNumBook = GetCodePlace(sqlConnection, enmFlagCode.簿冊, Error_Message)
                mPlaceNumPage = GetCodePlace(sqlConnection, enmFlagCode.頁, Error_Message)
                mPlaceNumLine = GetCodePlace(sqlConnection, enmFlagCode.行, Error_Message)
                mPlaceCodeTown = GetCodePlace(sqlConnection, enmFlagCode.町丁目, Error_Message)
                mPlaceCodeBan = GetCodePlace(sqlConnection, enmFlagCode.番地, Error_Message)
                mPlaceCodeGou = GetCodePlace(sqlConnection, enmFlagCode.号, Error_Message)
                mPlaceCodeEda = GetCodePlace(sqlConnection, enmFlagCode.枝番, Error_Message)

            End If

            ' Area codes are left-padded to the ward width, so 5 with width 3 becomes 005. With no
            ' known width they stay as read.
            If bolResult And mInspectAreaWard IsNot Nothing Then
                If mPlaceCodeWard <> Integer.MinValue Then
                    Dim w As Integer
                    For w = 0 To mInspectAreaWard.Length - 1
                        mInspectAreaWard(w) = GetCodeValueSetting(mInspectAreaWard(w), mPlaceCodeWard)
                    Next
                End If
            End If
            ' Town codes get the same treatment, using the town width.
            If bolResult And mInspectAreaTown IsNot Nothing Then
                If mPlaceCodeTown <> Integer.MinValue Then
                    Dim x As Integer
                    For x = 0 To mInspectAreaTown.Length - 1
                        mInspectAreaTown(x) = GetCodeValueSetting(mInspectAreaTown(x), mPlaceCodeTown)
                    Next
                End If
            End If

            '*　データベース接続終了
            CloseConnection(sqlConnection)
            sqlConnection = Nothing
        End If

        '*　セッションに保持
        If bolResult Then
            Try
                ' Session.Add replaces a value already stored under the key, so a second save
                ' overwrites the first. The values go in with their own types (Integer, DateTime,
                ' Short, String), and LoginTakeOutSession casts them back to exactly these types.
                Session.Add(NAME_LOGIN_USER_ID, mUserID)                                        '利用者ID
                Session.Add(NAME_LOGIN_USER_LEVEL, mLevel)                                      '利用者権限
                Session.Add(NAME_LOGIN_APPLY_DAY_STR, mApplyDayString)                          '点検種別：申立て日
                Session.Add(NAME_LOGIN_APPLY_COUNT, mApplyCount)                                '点検種別：申立て事件
                Session.Add(NAME_LOGIN_INSPECT_COUNT, mInspectCount)                            '点検回数
                Session.Add(NAME_LOGIN_INSPECT_DATE, mStartDate)                                '点検開始日時
                Session.Add(NAME_LOGIN_INSPECT_DAY_STR, mStartDayString)                        '点検開始日
                Session.Add(NAME_LOGIN_INSPECT_TIME_STR, mStartTimeString)                      '点検開始時刻
                Session.Add(NAME_LOGIN_ENTRY_COUNT, mEntryCount)                                '選択された選挙ID
                Session.Add(NAME_LOGIN_ENTRY_DAY, mEntryDay)                                    '選択された選挙期日（内部表示用）
                Session.Add(NAME_LOGIN_ENTRY_DAY_STRJP, mEntryDayStringJP)                      '選択された選挙期日（和暦文字列）
                Session.Add(NAME_LOGIN_ENTRY_DAY_STRGG, mEntryDayStringGG)                      '選択された選挙期日（西暦文字列）
                If mInspectAreaWard Is Nothing Then
                    Session.Add(NAME_LOGIN_INSPECT_AREA_WARD, String.Empty)                    '担当地域：投票区
                Else
                    ' Each array is stored as one comma-joined string. The codes are digits, so
                    ' Split in LoginTakeOutSession gives back the same elements, and Nothing is
                    ' stored as an empty string.
                    Session.Add(NAME_LOGIN_INSPECT_AREA_WARD, String.Join(",", mInspectAreaWard))
                End If
                If mInspectAreaTown Is Nothing Then
                    Session.Add(NAME_LOGIN_INSPECT_AREA_TOWN, String.Empty)                    '担当地域：町丁目
                Else
                    Session.Add(NAME_LOGIN_INSPECT_AREA_TOWN, String.Join(",", mInspectAreaTown))
                End If
                Session.Add(NAME_LOGIN_INSPECT_WAY, mInspectWay)                                '点検・標本方法

                Session.Add(NAME_SAVE_PLACE_CODE_WARD, mPlaceCodeWard)                          '処理場所：選挙区
                Session.Add(NAME_SAVE_PLACE_NUMBER_BOOK, mPlaceNumBook)                         '処理場所：簿冊
                Session.Add(NAME_SAVE_PLACE_NUMBER_PAGE, mPlaceNumPage)                         '処理場所：頁
                Session.Add(NAME_SAVE_PLACE_NUMBER_LINE, mPlaceNumLine)                         '処理場所：行
                Session.Add(NAME_SAVE_PLACE_CODE_TOWN, mPlaceCodeTown)                          '処理場所：町丁目
                Session.Add(NAME_SAVE_PLACE_CODE_BAN, mPlaceCodeBan)                            '処理場所：番地
                Session.Add(NAME_SAVE_PLACE_CODE_GOU, mPlaceCodeGou)                            '処理場所：号
                Session.Add(NAME_SAVE_PLACE_CODE_EDA, mPlaceCodeEda)                            '処理場所：枝番
            Catch ex As Exception
                ' A failure while writing to Session makes the whole save return False. Keys
                ' written before the failure stay in Session.
                bolResult = False
            End Try
        End If

        Return bolResult

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　ログインログのログアウト時刻設定
    '*--------------------------------------------------------------------------------------------------------
    Public Sub LoginSetOut()

        '*　非ログ出力ユーザーの場合は以降の処理を行わない
        If Not (IsLogger()) Then Exit Sub

        ' The connection stays closed until the UPDATE, and the data adapter opens and closes it
        ' for the first query.
        Dim sqlConnection As SqlConnection = CreateConnection()                    'データベース接続オブジェクト
        Dim strSQL As String                                'SQL
        Dim Error_Message As String                         '処理結果のエラーメッセージ

        '*　終了日時取得
        Dim dtmEndTime As DateTime
        ' The end time comes from the database server clock, not the web server. The query returns
        ' one row per E_SENLOG row, so an empty log table yields no row and the method stops
        ' without updating.
        strSQL = "SELECT GetDate() AS [終了日時] FROM E_SENLOG;"
        Error_Message = Nothing
        Dim tblResult As DataTable = GetTable(strSQL, sqlConnection, Error_Message)
        If tblResult Is Nothing Then
            Exit Sub
        End If

        dtmEndTime = DateTime.MinValue
        If tblResult.Rows.Count > 0 Then
            Try
                ' A value that is not a DateTime ends in the Catch and counts as not found.
                dtmEndTime = tblResult.Rows(0)("終了日時")
            Catch ex As Exception
                dtmEndTime = DateTime.MinValue
            End Try
        End If

        tblResult.Dispose()
        tblResult = Nothing
        If dtmEndTime = DateTime.MinValue Then
            '*　取得失敗(種別特定不可能)の場合は以降の処理は行わない
            Exit Sub
        End If

        '*　データベースへ登録
        Try
            sqlConnection.Open()

            ' The end time is written as four digits in HHmm form, so 14:05 becomes 1405. The
            ' en-US format gives ASCII digits on a Gregorian calendar.
            strSQL = "UPDATE E_SENLOG SET [l_etim] = '" &
                     dtmEndTime.ToString("HHmm", GetFormatGG) & "'"
            ' Only l_sday is a parameter; the two counters are numbers and are concatenated
            ' directly. The UPDATE changes every row that matches the day, the application counter
            ' and the inspection count.
            strSQL = strSQL & " WHERE [l_sday] = @sday"
            strSQL = strSQL & " AND [l_renban] = " & mApplyCount.ToString
            strSQL = strSQL & " AND [l_erenban] = " & mInspectCount.ToString
            strSQL = strSQL & ";"

            Dim cmdSend As SqlClient.SqlCommand
            cmdSend = sqlConnection.CreateCommand
            cmdSend.CommandText = strSQL
            ' Nothing is mapped to an empty string, so the parameter always carries a value.
            cmdSend.Parameters.AddWithValue("@sday", If(mApplyDayString, String.Empty))
            Try
                cmdSend.ExecuteNonQuery()
            Finally
                cmdSend.Dispose()
                cmdSend = Nothing
            End Try

            sqlConnection.Close()
        Finally
            ' Dispose runs in every case, but exceptions from Open or ExecuteNonQuery are not
            ' caught and reach the caller.
            sqlConnection.Dispose()
            sqlConnection = Nothing
        End Try

    End Sub


    '*--------------------------------------------------------------------------------------------------------
    '*　ログインセッション制御クラスにセッションに保存していたログイン情報を取得
    '*--------------------------------------------------------------------------------------------------------
    Public Function LoginTakeOutSession() As Boolean

        ' The function name doubles as the result variable. It starts as True and only the Catch
        ' below sets it to False.
        LoginTakeOutSession = True

        '*　ログイン情報を初期化
        LoginClear()

        Dim strKey As String
        Try
            '*　セッションからログイン情報を取得
            mUserID = DirectCast(Session(NAME_LOGIN_USER_ID), String)                                       '利用者ID取得
            ' DirectCast needs the stored value to be exactly this type; a value saved under
            ' another type throws and sends control to the Catch.
            mLevel = DirectCast(Session(NAME_LOGIN_USER_LEVEL), Integer)                                     '利用者権限
            mApplyDayString = DirectCast(Session(NAME_LOGIN_APPLY_DAY_STR), String)                         '点検種別：申立て日
            mApplyCount = DirectCast(Session(NAME_LOGIN_APPLY_COUNT), Integer)                               '点検種別：申立て事件
            mInspectCount = DirectCast(Session(NAME_LOGIN_INSPECT_COUNT), Integer)                           '点検回数
            mStartDate = DirectCast(Session(NAME_LOGIN_INSPECT_DATE), DateTime)                               '点検開始日時
            mStartDayString = DirectCast(Session(NAME_LOGIN_INSPECT_DAY_STR), String)                       '点検開始日
            mStartTimeString = DirectCast(Session(NAME_LOGIN_INSPECT_TIME_STR), String)                     '点検開始時刻
            mEntryCount = DirectCast(Session(NAME_LOGIN_ENTRY_COUNT), Integer)                               '選択された選挙ID
            mEntryDay = DirectCast(Session(NAME_LOGIN_ENTRY_DAY), DateTime)                                   '選択された選挙期日（内部表示用）
            mEntryDayStringJP = DirectCast(Session(NAME_LOGIN_ENTRY_DAY_STRJP), String)                     '選択された選挙期日（和暦文字列）
            mEntryDayStringGG = DirectCast(Session(NAME_LOGIN_ENTRY_DAY_STRGG), String)                     '選択された選挙期日（西暦文字列）

            mInspectAreaWard = Nothing                                                  '担当地域：投票区
            strKey = DirectCast(Session(NAME_LOGIN_INSPECT_AREA_WARD), String)
            ' A missing key returns Nothing, so Length throws here at the latest. An expired or
            ' never-saved session therefore ends in the Catch and a False result.
            If strKey.Length > 0 Then
                ' An empty stored string gives Nothing rather than a one-element array, matching
                ' how LoginSaveSession stored a missing array.
                mInspectAreaWard = strKey.Split(","c)
            End If

            mInspectAreaTown = Nothing                                                  '担当地域：町丁目
            strKey = DirectCast(Session(NAME_LOGIN_INSPECT_AREA_TOWN), String)
            If strKey.Length > 0 Then
                mInspectAreaTown = strKey.Split(","c)
            End If
            mInspectWay = DirectCast(Session(NAME_LOGIN_INSPECT_WAY), Short)                                '点検・標本方法

            mPlaceCodeWard = DirectCast(Session(NAME_SAVE_PLACE_CODE_WARD), Integer)                            '処理場所：選挙区
            mPlaceNumBook = DirectCast(Session(NAME_SAVE_PLACE_NUMBER_BOOK), Integer)                              '処理場所：簿冊
            mPlaceNumPage = DirectCast(Session(NAME_SAVE_PLACE_NUMBER_PAGE), Integer)                              '処理場所：頁
            mPlaceNumLine = DirectCast(Session(NAME_SAVE_PLACE_NUMBER_LINE), Integer)                              '処理場所：行
            mPlaceCodeTown = DirectCast(Session(NAME_SAVE_PLACE_CODE_TOWN), Integer)                            '処理場所：町丁目
            mPlaceCodeBan = DirectCast(Session(NAME_SAVE_PLACE_CODE_BAN), Integer)                              '処理場所：番地
            mPlaceCodeGou = DirectCast(Session(NAME_SAVE_PLACE_CODE_GOU), Integer)                              '処理場所：号
            mPlaceCodeEda = DirectCast(Session(NAME_SAVE_PLACE_CODE_EDA), Integer)                                '処理場所：枝番

        Catch ex As Exception
            LoginTakeOutSession = False
        End Try

        ' LoginClear runs again so the fields it covers are not left half restored. The digit
        ' widths are outside LoginClear and may still hold values read before the failure.
        If Not LoginTakeOutSession Then
            LoginClear()
        End If

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　データベース接続オープン
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞　    pConnection：接続対象のデータベース接続クラス
    '*　＜戻値＞    エラーメッセージ（成功時空白）
    '*--------------------------------------------------------------------------------------------------------
    Public Function OpenConnection(ByRef pConnection As SqlConnection) As String

        Dim strErrMsg As String = String.Empty      'エラーメッセージ

        Try
            ' Any exception from Open becomes the returned message, including one caused by a
            ' Nothing connection. An empty string means the connection is now open.
            pConnection.Open()
        Catch ex As Exception
            strErrMsg = ex.Message
            If strErrMsg.Length = 0 Then
                strErrMsg = "接続の試行中にエラーが発生しました。"
            End If
        End Try

        Return strErrMsg

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　ボタン無効化表示
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞　    pButton：表示対象のボタン
    '*--------------------------------------------------------------------------------------------------------
    Public Sub SetButtonCssClass(ByRef pButton As Button)

        ' A disabled button gets a DE suffix on its CSS class and an enabled one loses it: btnOk
        ' disabled becomes btnOkDE, and enabling it again gives btnOk. The suffix test compares
        ' the last DE position with Length - 2, so a DE elsewhere in the name, as in btnDEL, is
        ' not treated as the suffix.
        If pButton.Enabled = True Then
            '*　pButtonが有効化されている場合
            If pButton.CssClass.LastIndexOf("DE") = (pButton.CssClass.Length - 2) Then
                pButton.CssClass = pButton.CssClass.Substring(0, pButton.CssClass.Length - 2)
            End If
        Else
            If pButton.CssClass.LastIndexOf("DE") <> (pButton.CssClass.Length - 2) Then
                pButton.CssClass = pButton.CssClass & "DE"
            End If
        End If

    End Sub

    '*--------------------------------------------------------------------------------------------------------
    '*　データベース操作エラーの該当ビューを表示する
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞　    strErrorMsg：表示するエラーメッセージ
    '*--------------------------------------------------------------------------------------------------------
    Public Sub SetDBError(ByRef strErrorMsg As String)
        '*　ViewState全項目クリア
        Me.ViewState.Clear()
        '*　エラーメッセージを設定してエラービューを表示
        mDBErrorMsg.Text = strErrorMsg
        ' Shows the error view chosen by the derived page. The view state was cleared first, so
        ' the page keeps none of its earlier view state values.
        mMultiView.ActiveViewIndex = mDBErrorIndex

    End Sub


    '*--------------------------------------------------------------------------------------------------------
    '*  時刻構造体変換（西暦）
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞    strDate     yyyyMMdd形式の数字文字列
    '*  ＜引数＞    pDate       時刻構造体
    '*  ＜戻値＞    Boolean     成功/失敗
    '*--------------------------------------------------------------------------------------------------------
    Public Function TryDateParse(ByRef strDate As String, ByRef pDate As DateTime) As Boolean
        ' Parses with the en-US Gregorian format from GetFormatGG.
        Return TryDateParse(strDate, GetFormatGG(), pDate)
    End Function
    Public Function TryDateParse(ByRef strDate As String, FormatGG As System.Globalization.DateTimeFormatInfo, ByRef pDate As DateTime) As Boolean

        Dim dtmValue As DateTime = DateTime.MinValue
        Dim strFormat As String

        Dim intDate As Integer = 0
        ' The text must be a whole number in yyyyMMdd order. NumberStyles.Integer allows
        ' surrounding whitespace and a sign but no separators.
        If Not Integer.TryParse(strDate, System.Globalization.NumberStyles.Integer, FormatGG, intDate) Then
            '変換失敗
            Return False
        End If

        '日付形式文字列生成
        Dim styles As Globalization.DateTimeStyles = Globalization.DateTimeStyles.AllowLeadingWhite Or Globalization.DateTimeStyles.AllowTrailingWhite Or Globalization.DateTimeStyles.AllowInnerWhite Or Globalization.DateTimeStyles.AssumeLocal
        ' The number is rendered through a custom numeric format that inserts the date separator.
        ' For example 12345678 becomes 1234/56/78, which TryParse then rejects because 56 is not a
        ' month. A seven-digit value gets a leading zero from the 0000 part.
        strFormat = "0000" & FormatGG.DateSeparator & "00" & FormatGG.DateSeparator & "00"

        '日付時刻変換
        If Not Date.TryParse(intDate.ToString(strFormat), FormatGG, styles, dtmValue) Then
            '変換失敗
            Return False
        End If

        ' pDate is written only on success, so on False it keeps the caller's value.
        pDate = dtmValue
        Return True

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*  時刻構造体変換（和暦）
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞    strDate     G YY MM DD or YY/MM/DD形式の時刻文字列
    '*  ＜引数＞    pDate       時刻構造体
    '*  ＜戻値＞    Boolean     成功/失敗
    '*--------------------------------------------------------------------------------------------------------
    Public Function TryDateParseJP(ByRef strDate As String, ByRef pDate As DateTime) As Boolean
        ' Uses a ja-JP format with JapaneseCalendar.
        Return TryDateParseJP(strDate, GetFormatJP(), pDate)
    End Function
    Public Function TryDateParseJP(ByRef strDate As String, FormatJP As System.Globalization.DateTimeFormatInfo, ByRef pDate As DateTime) As Boolean

        Dim dtmValue As DateTime = DateTime.MinValue

        '日付形式文字列生成
        Dim styles As Globalization.DateTimeStyles = Globalization.DateTimeStyles.AllowLeadingWhite Or Globalization.DateTimeStyles.AllowTrailingWhite Or Globalization.DateTimeStyles.AllowInnerWhite Or Globalization.DateTimeStyles.AssumeLocal

        Dim oldFirtDate As String = REPLACE_JP_FIRSTYEAR_TEXT
        Dim newFirtDate As String = REPLACE_JP_FIRSTYEAR_NUMBER
        ' strDate must not be Nothing, since Replace is called on it directly.
        Dim nowDate = strDate.Replace(oldFirtDate, newFirtDate)

        '元年表記は変換できないため1年に書き換えてから変換する
        '日付時刻変換
        If Not Date.TryParse(StrConv(nowDate, VbStrConv.Narrow, 0), FormatJP, styles, dtmValue) Then
            ' Both attempts use text narrowed by StrConv, so full-width digits and letters become
            ' half-width first. The CulJP parser is tried only when the calendar-based parse
            ' fails, and False comes back only when both fail.
            If CulJP.TryParseEra2019(StrConv(nowDate, VbStrConv.Narrow, 0), dtmValue) = False Then
                Return False ' 通常、令和への変換が失敗となります(2019/5/1)
            End If
        End If
        ' As in TryDateParse, pDate changes only on success.
        pDate = dtmValue
        Return True

    End Function

    '*--------------------------------------------------------------------------------------------------------
    '*　整数型変換
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞    strNumber   整数文字列
    '*  ＜引数＞    pNumber     整形整数
    '*  ＜戻値＞    Boolean     成功/失敗
    '*--------------------------------------------------------------------------------------------------------
    Public Function TryIntegerParse(ByRef strNumber As String, ByRef pNumber As Integer) As Boolean
        Return TryIntegerParse(strNumber, GetFormatGG(), pNumber)
    End Function
    Public Function TryIntegerParse(ByRef strNumber As String, FormatGG As System.Globalization.DateTimeFormatInfo, ByRef pNumber As Integer) As Boolean

        Dim intValue As Integer = 0
        ' NumberStyles.Integer accepts leading and trailing whitespace and a leading sign. " 42 "
        ' gives 42, while 1,000, 4.2 and Nothing fail.
        If Not Integer.TryParse(strNumber, System.Globalization.NumberStyles.Integer, FormatGG, intValue) Then
            '変換失敗
            Return False
        End If

        ' pNumber is written only on success, which GetAppSettingNumber relies on to keep its
        ' default.
        pNumber = intValue
        Return True

    End Function

    ''' <summary>
    ''' Returns the ArrayList stored under pKey. It returns Nothing when the key is absent, or when
    ''' the key holds another type, because the failed implicit conversion is caught.
    ''' </summary>
    Public Function ViewStateGetArrayList(ByVal pKey As String) As ArrayList
        Dim lstValue As New ArrayList
        Try
            lstValue = ViewState(pKey)
        Catch ex As Exception
            lstValue = Nothing
        End Try

        Return lstValue

    End Function

    ''' <summary>
    ''' StateBag.Add replaces an existing value under the same key. The value must be a type that
    ''' view state can serialize.
    ''' </summary>
    Public Sub ViewStateAdd(ByVal pKey As String, ByVal pValue As Object)
        ViewState.Add(pKey, pValue)
    End Sub


    '*--------------------------------------------------------------------------------------------------------
    '*  AD日付形式を和暦日付文字列に変換。
    '*  useFirstYearText指定時は、1年を元年文字列に変換して返します。
    '*--------------------------------------------------------------------------------------------------------
    '*  ＜引数＞  pDate AD日付時間形式
    '*  ＜引数＞  pFormat 和暦フォーマット
    '*  ＜戻値＞  元年文字列を返す or 元数字文字列を返す
    '*--------------------------------------------------------------------------------------------------------
    Public Function ToJP(pDate As DateTime, pFormat As String, Optional useFirstYearText As Boolean = True) As String

        Dim rtValue As String = ""

        ' CulJP produces the era text for the format. convartJPText then rewrites year one as 元年
        ' unless useFirstYearText is False, which is not the default.
        rtValue = CulJP.ToJpEra2019(pDate, pFormat)
        rtValue = convartJPText(rtValue, pDate, useFirstYearText)
        Return rtValue

    End Function


    '設定した内容の場合変換する
    '和暦文字列の「1年」を「元年」に置き換える
    Private Function convartJPText(ByRef strValue As String, ByRef datValue As DateTime, ByRef useFirstYearText As Boolean) As String

        ' 使わない場合はそのまま返す
        If useFirstYearText = False Then
            Return strValue
        End If

        ' Text without 1年 needs no work. Text such as 11年 passes this check, but the pattern built
        ' below only matches a year of 1 or 01 directly after the era name.
        If String.IsNullOrEmpty(strValue) OrElse strValue.IndexOf(REPLACE_JP_FIRSTYEAR_NUMBER) < 0 Then Return strValue

        Dim no1year As String = Nothing
        Dim ok1year As String = Nothing
        Dim wEra As JapaneseCulture.stEraInfo = Nothing

        Try

            ' The calendar year is checked first, and only dates in the first year of an era get a
            ' pattern. The gy format gives the era name followed by the year, such as E1 for era
            ' E, and the trailing 1 is removed to leave the era name.
            If myFormatJP.Calendar.GetYear(datValue) = 1 Then

                Dim japaneseDate As String = datValue.ToString("gy", myFormatJP)
                ' When CulJP reports the date as belonging to the era it handles itself, its
                ' Japanese name replaces the calendar's era text.
                If CulJP.IsEra2019Date(datValue, wEra) Then
                    japaneseDate = wEra.Japanese & "1"
                End If

                ' The 1 is stripped only when the year text really ends in 1, so the pattern never
                ' starts with a wrong era name.
                If japaneseDate.LastIndexOf("1"c) = japaneseDate.Length - 1 Then

                    ' 1を削除する
                    japaneseDate = japaneseDate.Substring(0, japaneseDate.Length - 1)

                    ' The era name is placed before the regex. Only 1年 or 01年 directly after that
                    ' name, with optional spaces between, is replaced; other 1年 text in the string
                    ' is left alone.
                    no1year = japaneseDate & REPLACE_JP_FIRSTYEAR_REGEX_OLD
                    ok1year = japaneseDate & REPLACE_JP_FIRSTYEAR_REGEX_NEW
                End If

            ElseIf CulJP.IsEra2019Date(datValue, wEra) Then

                ' Here the calendar year is not 1 but CulJP claims the date, so the pattern is
                ' built from its era name. The regex still changes the text only where that name
                ' is directly followed by 1年 or 01年.
                Dim japaneseDate As String = wEra.Japanese & "1"
                ' 1を削除する
                japaneseDate = japaneseDate.Substring(0, japaneseDate.Length - 1)

                no1year = japaneseDate & REPLACE_JP_FIRSTYEAR_REGEX_OLD
                ok1year = japaneseDate & REPLACE_JP_FIRSTYEAR_REGEX_NEW

            End If

        Catch ex As Exception
            ' Any exception, such as a date outside the JapaneseCalendar range, leaves the text
            ' unchanged.
            no1year = Nothing
            ok1year = Nothing
        End Try

        If Not String.IsNullOrEmpty(ok1year) Then
            ' Regex.Replace rewrites every match, so if the era name with year one appears twice,
            ' both places change.
            Return System.Text.RegularExpressions.Regex.Replace(strValue, no1year, ok1year)
        Else
            Return strValue
        End If

    End Function

#End Region


End Class
