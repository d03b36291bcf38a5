' Lists voter-ledger rows from E_SENDAI on web pages: it builds SQL for search conditions and
' screening flags, walks the result rows (in table order or as a stepped sample), and stores one
' key entry per record in pages held in mListSave. Each request starts with Page_Load, which
' checks the session for the page type and rebuilds mListSave from session keys through
' GetListSave; Page_Unload drops that in-memory copy again, so the session is the only state kept
' between requests. ShowList fills the pages, writes the view logs and mirrors everything into the
' session with SaveListSave, while ActionListPageButton moves between the saved pages. Display
' always runs FilteringDataPerPage, then EditMainListPageData, then BindMainList, which needs the
' layout table that SetListLayout stores in the session beforehand. The kept rows of every page
' sit in one session table in the same order as the saved entries, and page filtering depends on
' that match.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Globalization

Public Class clsListPage
    Inherits clsBasePage
    ''' <summary>
    ''' CSS class set on mLblInputNumberArea by SetInputNumberAreaMessage once every required number
    ''' is present and the range or last message is shown.
    ''' </summary>
    Protected Const cCssNumAreaNormal As String = "cssInputNumberArea"
    ''' <summary>
    ''' CSS class set by SetInputNumberAreaMessage when a required ward, book or page number is
    ''' missing and the label carries a prompt instead of a range.
    ''' </summary>
    Protected Const cCssNumAreaAttention As String = "cssInputNumberAreaAttention"
    ''' <summary>
    ''' Values 0 to 3 serve as loop indexes in GetSearchNumbers and GetSearchNumberCodes.
    ''' SetInputNumberAreaMessage compares them with &gt;=, so the order ward, book, page, line must
    ''' stay as it is.
    ''' </summary>
    Protected Enum enmTargetNumberKind
        投票区 = 0
        簿冊 = 1
        頁 = 2
        行 = 3
        NONE = Integer.MinValue
    End Enum

    ''' <summary>
    ''' Slots of the six-element key array saved for each record. WriteListLog joins them in this
    ''' order into one log line. An empty slot 0 marks a blank entry, which is not logged and not
    ''' time-stamped.
    ''' </summary>
    Public Const TAG_INDEX_閲覧時刻 As Int16 = 0
    Public Const TAG_INDEX_台帳番号 As Int16 = 1
    Public Const TAG_INDEX_投票区 As Int16 = 2
    Public Const TAG_INDEX_簿冊番号 As Int16 = 3
    Public Const TAG_INDEX_頁番号 As Int16 = 4
    Public Const TAG_INDEX_行番号 As Int16 = 5

    ''' <summary>
    ''' Reason codes. GetListStateSql compares them as quoted text against the reason columns, so 21
    ''' becomes '21' in the SQL.
    ''' </summary>
    Public Const CODE_CHANGES_国外転出 As Int16 = 11
    Public Const CODE_CHANGES_県外転出 As Int16 = 12
    Public Const CODE_CHANGES_県内転出 As Int16 = 13
    Public Const CODE_CHANGES_十一条 As Int16 = 21
    Public Const CODE_CHANGES_誤載 As Int16 = 31
    Public Const CODE_CHANGES_四ヶ月抹消 As Int16 = 33
    Public Const CODE_CHANGES_死亡 As Int16 = 41
    Public Const CODE_CHANGES_国籍喪失 As Int16 = 42
    Public Const CODE_CHANGES_失踪宣告 As Int16 = 43
    Public Const CODE_CHANGES_在外移転 As Int16 = 35

    ''' <summary>
    ''' Per-condition display setting, held in intFlagShow. In ShowList_SetList, DISPLAY lists the
    ''' row, EMPTY saves a blank entry in its place and NONE leaves the row out.
    ''' GetListStateWhereSql also removes in SQL every row whose flag is neither DISPLAY nor EMPTY.
    ''' </summary>
    Public Const FLAG_VIEW_NONE As Int16 = 0
    Public Const FLAG_VIEW_DISPLAY As Int16 = 1
    Public Const FLAG_VIEW_EMPTY As Int16 = 2
    ''' <summary>
    ''' Index into intFlagShow and into strMarkText. The same number is the suffix of the 条件該当N
    ''' column that GetListStateDataSql emits, so 条件該当0 is the DV condition.
    ''' </summary>
    Public Const FLAG_SHOW_INDEX_DV該当 As Int16 = 0
    Public Const FLAG_SHOW_INDEX_十一条該当 As Int16 = 1
    Public Const FLAG_SHOW_INDEX_抹消者該当 As Int16 = 2
    Public Const FLAG_SHOW_INDEX_転出者該当 As Int16 = 3

    ''' <summary>
    ''' Chooses the code column and lookup view in GetTableArea, and the code width in
    ''' SetSelectItems.
    ''' </summary>
    Public Const TABLE_AREA_町丁目 As Int16 = 0
    Public Const TABLE_AREA_投票区 As Int16 = 1

    ''' <summary>
    ''' Index into the translation table arrays in ShowList. 属性 is the highest index and sizes those
    ''' arrays, so a new kind must keep the largest value there.
    ''' </summary>
    Public Const TABLE_TRANS_性別 As Int16 = 0
    Public Const TABLE_TRANS_続柄 As Int16 = 1
    Public Const TABLE_TRANS_属性 As Int16 = 2

    '台帳用一覧列見出し
    Private Enum enmListItem
        未定義 = Integer.MinValue

        '共通見出し
        行番号 = 1
        行番号区簿頁行 = 1000
        行番号区簿 = 1001
        行番号頁行 = 1002
        行番号区頁行 = 1003
        行番号区 = 1010
        行番号簿 = 1011
        行番号頁 = 1012
        行番号行 = 1013
        ' 選挙人カルテ
        カナ氏名 = 101
        漢字氏名 = 102
        性別 = 103
        生年月日 = 104
        年齢 = 105
        ' 選挙人カルテ2
        個人番号 = 201
        世帯コード = 202
        続柄 = 203
        町丁目 = 301
        現住所1 = 302
        現住所2 = 303
        属性 = 401
        異動日 = 501
        異動事由 = 502
        異動先住所1 = 504
        異動先住所2 = 505
        異動先自治体コード = 503
    End Enum

    ''' <summary>
    ''' Date styles read from settings into mDateStyle. ONECHAR_DOT has no case of its own in
    ''' ShowList_SetList_SaveDataRow_GetDateText and takes the Case Else path; it is also the
    ''' default that GetSettingDetailed sets.
    ''' </summary>
    Private Const FLAG_DATE_INITIAL_DOT As Int16 = 0
    Private Const FLAG_DATE_ONECHAR_DOT As Int16 = 1
    Private Const FLAG_DATE_TOWCHAR_DOT As Int16 = 2
    Private Const FLAG_DATE_TOWCHAR_TEXT As Int16 = 3

    ''' <summary>
    ''' Grid that derived pages assign. BindMainList rebuilds its columns from the layout, and the
    ''' page-size arithmetic uses its PageSize.
    ''' </summary>
    Public mList As GridView = Nothing

    ''' <summary>
    ''' Header row count from the layout.
    ''' </summary>
    Public ColumnHeaderRowsCount As Int32 = 1

    ''' <summary>
    ''' Container of the grid. Its CSS class switches between the paged and unpaged list styles,
    ''' depending on whether the pager is shown.
    ''' </summary>
    Public mListBase As Panel = Nothing
    ''' <summary>
    ''' Pager panel. It may be Nothing; ClearList and SetListLayout check for that, but ShowList and
    ''' ActionListPageButton use it directly once a list exists.
    ''' </summary>
    Public mPagerBase As Panel = Nothing
    ''' <summary>
    ''' ActionListPageButton compares the sender with this button by reference to decide the
    ''' direction.
    ''' </summary>
    Public mPagerPrev As Button = Nothing
    Public mPagerNext As Button = Nothing
    ''' <summary>
    ''' Hidden value that ClearList empties whenever the grid is cleared.
    ''' </summary>
    Public mResetScroll As HiddenField = Nothing
    ''' <summary>
    ''' Text copy of the grid selection: "-1" after ClearList and "0" after BindMainList selects the
    ''' first row.
    ''' </summary>
    Public mSelectedIndex As HiddenField = Nothing
    ''' <summary>
    ''' Set to "0" by SetSelectItems when it moves the town list selection to the first row.
    ''' </summary>
    Public mTownSelectedIndex As HiddenField = Nothing
    Public mWardSelectedIndex As HiddenField = Nothing

    ''' <summary>
    ''' Search inputs. Ward, book and page boxes are read without a Nothing check, while mTxtLine is
    ''' optional and GetSearchNumber skips it when absent.
    ''' </summary>
    Public mTxtTown As TextBox = Nothing
    Public mTxtWard As TextBox = Nothing
    Public mTxtBook As TextBox = Nothing
    Public mTxtPage As TextBox = Nothing
    Public mTxtLine As TextBox = Nothing
    ''' <summary>
    ''' Label that SetInputNumberAreaMessage fills with a prompt, the last saved range or a fresh
    ''' range.
    ''' </summary>
    Public mLblInputNumberArea As Label = Nothing

    'ページング
    Public mListSave As ArrayList = Nothing
    ''' <summary>
    ''' Index into mListSave of the page shown. Integer.MinValue means no list is loaded. mListSave
    ''' holds one ArrayList per page, and each page alternates a String(,) text table and a
    ''' String(5) key, so a page of n records has 2n items.
    ''' </summary>
    Public mListPage As Integer = Integer.MinValue
    ''' <summary>
    ''' Record count over all pages. ClearListSave sets 0, while a failed GetListSave sets
    ''' Integer.MinValue. ShowList_CheckDataCount resets it to 0 on overflow.
    ''' </summary>
    Public mListDataCount As Integer = Integer.MinValue

    ''' <summary>
    ''' Folder for the view and condition logs. It comes from settings or, when Nothing, from the
    ''' default that SetLogDir builds.
    ''' </summary>
    Public mDirListLog As String = Nothing
    ''' <summary>
    ''' Date style code used by ShowList_SetList_SaveDataRow_GetDateText. ShowList and
    ''' ShowSampleList fill it from settings, and it travels in the session between requests.
    ''' </summary>
    Private mDateStyle As Int32 = Integer.MinValue

#Region " Page "
    ''' <summary>
    ''' Chooses the required session state and user level from the compiled page class name. A page
    ''' type outside the four names leaves intPageState at Integer.MinValue, so bolResult is True
    ''' and the session is cleared with a redirect to login. layout_aspx skips every check.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Sessionの確認
        Dim bolResult As Boolean
        Dim intPageState As Int32 = Integer.MinValue
        Dim intPageLevel As Integer = Integer.MinValue
        ' ASP.NET names the compiled class of inspection.aspx inspection_aspx, which is what these
        ' comparisons match.
        Dim strPageName As String = CType(sender, System.Web.UI.Page).GetType.Name
        If strPageName.Equals("inspection_aspx") Then
            intPageState = STATE_INSPECTION
            intPageLevel = LEVEL_INSPECTION
        ElseIf strPageName.Equals("personal_aspx") Then
            intPageState = STATE_PERSONAL
            intPageLevel = LEVEL_PERSONAL
        ElseIf strPageName.Equals("sampling_aspx") Then
            intPageState = STATE_SAMPLING
            intPageLevel = LEVEL_SAMPLING
        ElseIf strPageName.Equals("layout_aspx") Then
            Exit Sub
        End If
        bolResult = (intPageState = Integer.MinValue)
        ' Each check runs only while no earlier one has failed, and any exception while reading
        ' the session counts as a failure.
        If bolResult = False Then
            Try
                Dim shtPageState As Int16 = DirectCast(Session(NAME_PAGE_STATE), Short)
                ' The stored page state must match this page, so opening a different list page
                ' with the same session sends the user back to login.
                bolResult = (shtPageState <> intPageState)
                If bolResult = False Then bolResult = LoginTakeOutSession() = False
                If bolResult = False Then bolResult = (Me.mUserID.Length = 0)
                ' The user's level must reach the level the page requires; for example, level 1 on
                ' a page needing 2 fails.
                If bolResult = False Then bolResult = (Me.mLevel < intPageLevel)
            Catch ex As Exception
                bolResult = True
            End Try
        End If
        If bolResult = True Then
            Session.Clear()
            Response.Redirect("login.aspx")
        Else
            ' Rebuilds paging from the session on every authorised request, since Page_Unload
            ' discards the in-memory copy.
            GetListSave()
        End If
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' Only the in-memory copy is dropped; the session keys written by SaveListSave stay for
        ' the next request.
        ClearListSave()
    End Sub
#End Region

    ''' <summary>
    ''' Moves one page back when the sender is the Prev button, and forward otherwise. Target page
    ''' outside 0 to mListSave.Count-1: the info message is set, an empty string is returned and
    ''' nothing changes; for example, Prev on page 0 gives -1. Otherwise the grid is cleared and
    ''' time-stamped through WriteSaveData, the page is logged, and then the page is filtered and
    ''' bound. The return value is the logging error, or empty.
    ''' </summary>
    Public Function ActionListPageButton(ByRef pSender As Object, ByRef pInfoMsg As String, Optional strCssNameAdd As String = "") As String
        ActionListPageButton = String.Empty

        Dim intNewPage As Integer = mListPage
        If CType(pSender, Button) Is mPagerPrev Then
            intNewPage = intNewPage - 1
        Else
            intNewPage = intNewPage + 1
        End If
        ' mListSave must already be rebuilt by GetListSave; with no saved list this comparison
        ' cannot run.
        If intNewPage < 0 Or intNewPage >= mListSave.Count Then
            pInfoMsg = "表示できる情報がありません。"
            Exit Function
        End If
        ' Must run before WriteListLog because it stamps the current time into each non-blank key
        ' that the log then writes.
        WriteSaveData(CType(mListSave(intNewPage), ArrayList))
        Dim strErr As String = WriteListLog(intNewPage)
        If strErr.Length = 0 Then
            mListPage = intNewPage
            ' Stored so that the next request's GetListSave restores this page.
            Session.Add(NAME_LIST_DATA_INDEX, mListPage)

            ' With 3 pages, landing on page 2 enables Prev and disables Next.
            mPagerPrev.Enabled = (mListPage > 0)
            mPagerNext.Enabled = (mListPage < mListSave.Count - 1)
            SetButtonCssClass(mPagerPrev)
            SetButtonCssClass(mPagerNext)
        Else
            ' After a log failure the pager is hidden and the list falls back to the unpaged
            ' style, while mListPage stays on the old page.
            mPagerBase.Visible = False
            mListBase.CssClass = "cssDivListBase"
            If strCssNameAdd.Length > 0 Then mListBase.CssClass = mListBase.CssClass & " " & strCssNameAdd
        End If
        ' Runs in both branches with the target page, so the grid shows intNewPage even when
        ' logging failed.
        FilteringDataPerPage(intNewPage)
        BindMainList()
        Return strErr
    End Function

    ''' <summary>
    ''' Counts the rows the where clause would return and compares the count with
    ''' GetLimitDataGetCount. Over the limit, pInfoMsg gets a message but the count is still
    ''' returned; callers test pInfoMsg, not the number. On an error it returns Integer.MinValue
    ''' with the exception text in pInfoMsg. A connection the caller left closed is opened and
    ''' closed again here; an open one is left open.
    ''' </summary>
    Public Function CheckLimitDataGet(ByRef pConnection As SqlConnection, _
                               ByRef strSqlWhere As String, _
                               ByRef pInfoMsg As String) As Integer
        'SQL処理
        Dim limit As Integer = GetLimitDataGetCount()

        Dim sqlCommand As New SqlCommand(CheckLimitDataGet_GetCountSql(strSqlWhere), pConnection)
        Dim bolOpenRow As Boolean = True
        Dim intRowCount As Integer = 0
        Try
            ' Records whether the caller had the connection open, so the Finally block closes only
            ' a connection opened here.
            bolOpenRow = (pConnection.State = ConnectionState.Open)
            If bolOpenRow = False Then pConnection.Open()
            intRowCount = CInt(sqlCommand.ExecuteScalar)
            If intRowCount > limit Then
                ' The limit is formatted with a thousands separator in the invariant culture, so
                ' 5000 shows as 5,000.
                pInfoMsg = "検索結果の処理件数が " & limit.ToString("#,0", CultureInfo.InvariantCulture) & " 件を超えています。検索条件を確認してください。"
            End If
        Catch ex As Exception
            pInfoMsg = "検索結果を確認中にエラーが発生しました。"
            If ex.Message.Length > 0 Then pInfoMsg = pInfoMsg & "(" & ex.Message & ")"
            intRowCount = Integer.MinValue
        Finally
            If bolOpenRow = False Then
                Try
                    ' Close errors are swallowed so they cannot replace the result or the message
                    ' set above.
                    If pConnection.State <> ConnectionState.Closed Then pConnection.Close()
                Catch ex As Exception
                End Try
            End If
            sqlCommand.Dispose() : sqlCommand = Nothing
        End Try
        Return intRowCount
    End Function

    ''' <summary>
    ''' Produces "SELECT COUNT(*) FROM E_SENDAI d" plus the where clause and ";", without joins or
    ''' ORDER BY, because the text branch of GetDataSql is skipped.
    ''' </summary>
    Private Function CheckLimitDataGet_GetCountSql(ByRef strSqlWhere As String) As String

        Return GetDataSql(strSqlWhere, False, True, False, 0)

    End Function

#Region " List "

    Public Sub ClearList()
        ' Full reset: the in-memory pages, the session paging keys and the pager all go.
        ClearList(True)
    End Sub

    ''' <summary>
    ''' With bolAllData False only the grid is emptied, which is how WriteSaveData clears it before
    ''' a page is shown. True also discards the saved pages in memory and, through RemoveListSave,
    ''' in the session.
    ''' </summary>
    Private Sub ClearList(ByRef bolAllData As Boolean)
        If bolAllData Then
            ClearListSave()
            RemoveListSave()
        End If

        ' The grid is reset to an empty first page with no selection before the pager is touched.
        mList.PageIndex = 0
        mList.SelectedIndex = -1
        mList.DataSource = Nothing
        mList.DataBind()
        mSelectedIndex.Value = "-1"

        'Pager
        If bolAllData Then
            ' The pager is hidden only on a full reset, and only when the page has one.
            If mPagerBase IsNot Nothing Then
                mPagerBase.Visible = False
                mListBase.CssClass = "cssDivListBase"
            End If
        End If

        If mResetScroll IsNot Nothing Then mResetScroll.Value = String.Empty

    End Sub

    Private Sub ClearListSave()
        ' Only the in-memory fields are reset; RemoveListSave is what removes the session copies.
        If mListSave IsNot Nothing Then mListSave.Clear()
        mListSave = Nothing
        mListPage = Integer.MinValue
        mListDataCount = 0
        mDirListLog = Nothing
    End Sub

#End Region

#Region " Get Sql Where "

    ''' <summary>
    ''' Builds the area filter. Its result always begins with " WHERE", so callers append further
    ''' conditions with " AND ". In the personal way every row with a ward matches. With no ward and
    ''' no town set, only rows without a ward match. For example, wards {"01","02"} alone give "
    ''' WHERE d.[d_tou] IN ('01','02')".
    ''' </summary>
    Public Function GetAreaSqlWhere() As String
        If mInspectWay = CODE_WAY_PERSONAL Then
            Return " WHERE d.[d_tou] IS NOT NULL"
        End If
        If mInspectAreaWard Is Nothing And mInspectAreaTown Is Nothing Then
            Return " WHERE d.[d_tou] IS NULL"
        End If
        If mInspectAreaWard IsNot Nothing AndAlso mInspectAreaTown Is Nothing Then
            Return " WHERE d.[d_tou] IN ('" & String.Join("','", mInspectAreaWard) & "')"
        End If
        If mInspectAreaTown IsNot Nothing AndAlso mInspectAreaWard Is Nothing Then
            Return " WHERE d.[d_maticd] IN ('" & String.Join("','", mInspectAreaTown) & "')"
        End If
        ' When both lists are set, both must match; the pair is wrapped in parentheses so a later
        ' " AND " applies to the whole test.
        Dim strSqlWhere As String = " WHERE ( d.[d_tou] IN ('" & String.Join("','", mInspectAreaWard) & "')"
        strSqlWhere &= " AND d.[d_maticd] IN ('" & String.Join("','", mInspectAreaTown) & "'))"
        Return strSqlWhere
    End Function

#End Region

#Region "List Changes"

    ''' <summary>
    ''' Scans the reason codes in dtlChanges in table order, which GetTableChanges sets by c_sb1.
    ''' For each code it looks for the first matching reason column, in the order move-out, 選管 1, 選管
    ''' 2, 住基. Each hit yields {reason text, formatted date, reason column, date column}. With
    ''' bolOnlyTop the first hit in dtlChanges order wins, not the first column. With no hit, one
    ''' element of four empty strings is returned, so callers can always read element 0.
    ''' </summary>
    Public Function GetChangesText(ByRef dtrRow As DataRow, ByRef dtlChanges As DataTable, ByRef bolOnlyTop As Boolean, ByRef FormatJP As DateTimeFormatInfo, ByRef FormatGG As DateTimeFormatInfo) As ArrayList
        Dim wListChange As New ArrayList
        Dim wRow As Integer = 0
        Dim strValue As String
        Dim datWork As DateTime
        For wRow = 0 To dtlChanges.Rows.Count - 1
            Dim strKeyDate As String = Nothing
            strValue = dtlChanges.Rows(wRow)("Value").ToString
            If strValue.Equals(dtrRow("転出異動事由").ToString) Then
                strKeyDate = "転出異動日"
            ElseIf strValue.Equals(dtrRow("選管異動事由1").ToString) Then
                strKeyDate = "選管異動日1"
            ElseIf strValue.Equals(dtrRow("選管異動事由2").ToString) Then
                strKeyDate = "選管異動日2"
            ElseIf strValue.Equals(dtrRow("住基異動事由").ToString) Then
                strKeyDate = "住基異動日"
            End If
            If strKeyDate IsNot Nothing Then
                Dim wValue(3) As String
                wValue(0) = dtlChanges.Rows(wRow)("Text").ToString
                ' A date that does not parse with FormatGG leaves the date text empty instead of
                ' failing the row.
                If TryDateParse(dtrRow(strKeyDate).ToString, FormatGG, datWork) Then
                    wValue(1) = ShowList_SetList_SaveDataRow_GetDateText(datWork, FormatJP)
                End If
                If wValue(1) Is Nothing Then wValue(1) = String.Empty
                ' Derives the reason column from the date column, for example 選管異動日1 to 選管異動事由1.
                wValue(2) = strKeyDate.Replace("異動日", "異動事由")
                wValue(3) = strKeyDate
                wListChange.Add(wValue)
                If bolOnlyTop Then Exit For
            End If
        Next
        If wListChange.Count < 1 Then
            wListChange.Add(New String() {String.Empty, String.Empty, String.Empty, String.Empty})
        End If
        Return wListChange
    End Function

#End Region

#Region "List DataTable"

    ''' <summary>
    ''' Builds one SELECT. Without bolGetText it is only a COUNT(*) and ignores the other flags.
    ''' With bolTranslate the gender, relation, town and attribute texts come from joined lookup
    ''' views. Without it the codes are returned, with empty text columns that
    ''' ShowList_SetList_SetTranslate fills in memory. The translated form does not select 性別コード or
    ''' 属性コード.
    ''' </summary>
    Private Function GetDataSql(ByRef strSqlWhere As String, _
                                ByRef bolGetText As Boolean, _
                                ByRef bolGetState As Boolean, _
                                ByRef bolTranslate As Boolean, _
                                ByRef intEntryCount As Integer) As String
        Dim strSqlSelect As String
        If bolGetText Then
            strSqlSelect = "SELECT d.[d_gjcd]AS[自治体コード]"
            strSqlSelect &= ",d.[d_tou]AS[投票区]"
            strSqlSelect &= ",d.[d_bo]AS[簿冊番号]"
            strSqlSelect &= ",d.[d_pj]AS[頁番号]"
            strSqlSelect &= ",d.[d_gyo]AS[行番号]"
            strSqlSelect &= ",d.[d_kana]AS[カナ氏名]"
            strSqlSelect &= ",d.[d_kanji]AS[漢字氏名]"
            If bolTranslate Then
                strSqlSelect &= ",v1.[c_data]AS[性別]"
            Else
                strSqlSelect &= ",d.[d_sex]AS[性別コード]"
                strSqlSelect &= ",''AS[性別]"
            End If
            strSqlSelect &= ",d.[d_bday]AS[生年月日]"
            strSqlSelect &= ",d.[d_kojin]AS[個人番号]"
            strSqlSelect &= ",d.[d_setai]AS[世帯コード]"
            strSqlSelect &= ",d.[d_zokugaracd]AS[続柄コード]"
            If bolTranslate Then
                strSqlSelect &= ",v2.[c_data]AS[続柄]"
            Else
                strSqlSelect &= ",''AS[続柄]"
            End If
            strSqlSelect &= ",d.[d_maticd]AS[町丁目コード]"
            If bolTranslate Then
                strSqlSelect &= ",v3.[c_data]AS[町丁目]"
            Else
                strSqlSelect &= ",''AS[町丁目]"
            End If
            strSqlSelect &= ",d.[d_gad1]AS[現住所1]"
            strSqlSelect &= ",d.[d_gad2]AS[現住所2]"

            If bolTranslate Then
                strSqlSelect &= ",v4.[c_data]AS[属性]"
            Else
                strSqlSelect &= ",d.[d_zok]AS[属性コード]"
                strSqlSelect &= ",''AS[属性]"
            End If
            strSqlSelect &= ",d.[d_outmday]AS[転出異動日]"
            strSqlSelect &= ",d.[d_smday1]AS[選管異動日1]"
            strSqlSelect &= ",d.[d_smday2]AS[選管異動日2]"
            strSqlSelect &= ",d.[d_jmday]AS[住基異動日]"
            strSqlSelect &= ",d.[d_outjiu]AS[転出異動事由]"
            strSqlSelect &= ",d.[d_sjiu1]AS[選管異動事由1]"
            strSqlSelect &= ",d.[d_sjiu2]AS[選管異動事由2]"
            strSqlSelect &= ",d.[d_jjiu]AS[住基異動事由]"
            strSqlSelect &= ",d.[d_mjcd]AS[異動先自治体コード]"
            strSqlSelect &= ",d.[d_mad1]AS[異動先住所1]"
            strSqlSelect &= ",d.[d_mad2]AS[異動先住所2]"
            ' Server time for each row; ShowList_SetList_SaveDataRow turns it into the HHmmss key
            ' of the entry.
            strSqlSelect &= ",GetDate()AS[閲覧日時]"
            ' The ledger number is written into the SQL as a literal, so every row carries the
            ' ledger it was read from when several ledgers are merged.
            strSqlSelect &= "," & intEntryCount.ToString & " AS[台帳番号]"
        Else
            strSqlSelect = "SELECT COUNT(*)"
        End If
        If bolGetText Then
            ' The 条件該当0 to 条件該当3 columns are added only in the untranslated and state forms, which
            ' ShowList_SetList needs for its display flags.
            If bolGetState Then strSqlSelect &= "," & GetListStateDataSql()
        End If

        If bolTranslate And bolGetText Then
            strSqlSelect &= " FROM (((E_SENDAI d LEFT JOIN vSENCOM_性別 v1 ON d.[d_sex] = v1.[c_key])"
            strSqlSelect &= " LEFT JOIN vSENCOM_続柄 v2 ON d.[d_zokugaracd] = v2.[c_key])"
            strSqlSelect &= " LEFT JOIN vSENCOM_町丁目 v3 ON d.[d_maticd] = v3.[c_key])"
            strSqlSelect &= " LEFT JOIN vSENCOM_選挙人属性 v4 ON d.[d_zok] = v4.[c_key]"
        Else
            strSqlSelect &= " FROM E_SENDAI d"
        End If

        ' strSqlWhere must be empty or start with " WHERE", as GetAreaSqlWhere produces.
        strSqlSelect &= strSqlWhere

        If bolGetText Then
            ' The number columns are text, so they are cast for a numeric sort, for example ward
            ' '2' before '10'. The walk in ShowList_SetList takes rows in this order.
            strSqlSelect &= " ORDER BY CAST(d.[d_tou] AS Integer) ASC"
            strSqlSelect &= ",CAST(d.[d_bo] AS Integer) ASC"
            strSqlSelect &= ",CAST(d.[d_pj] AS Integer) ASC"
            strSqlSelect &= ",CAST(d.[d_gyo] AS Integer) ASC"
        End If

        strSqlSelect &= ";"

        Return strSqlSelect
    End Function

    Public Function GetFlagShow(ByRef sqlConnection As SqlConnection, ByRef pErrMsg As String) As Integer()
        ' Reads only the four display flags; the remaining outputs are skipped because
        ' bolOnlyFlagShow is True.
        Return GetSettingDetailed(sqlConnection, True, pErrMsg, Integer.MinValue, Nothing, Integer.MinValue)
    End Function

    Public Function GetFlagShowAndUseKey(ByRef sqlConnection As SqlConnection, ByRef pErrMsg As String, ByRef pUseBookNumber As Integer, ByRef pUseTownCode As Integer, ByRef pUseAddCodeEda As Integer) As Integer()
        ' Also fills the three search-use flags. The page limit, log folder and date style go to
        ' temporaries made from the literals passed ByRef, so nothing is returned for them.
        Return GetSettingDetailed(sqlConnection, False, pErrMsg, Integer.MinValue, Nothing, Integer.MinValue, pUseBookNumber, pUseTownCode, pUseAddCodeEda)
    End Function

    Private Sub GetListSave()
        ClearListSave()

        ' Restored first because the empty text tables below are sized with it.
        If Not IsNothing(Session.Contents(NAME_LIST_HEADERS_ROWS_COUNT)) Then ColumnHeaderRowsCount = DirectCast(Session.Contents(NAME_LIST_HEADERS_ROWS_COUNT), Integer)
        If IsNothing(Session.Contents(NAME_LIST_DATA_INDEX)) Then Exit Sub

        Try
            mListPage = DirectCast(Session.Contents(NAME_LIST_DATA_INDEX), Integer)

            mListSave = New ArrayList
            Dim intPageCount As Integer = DirectCast(Session.Contents(NAME_LIST_DATA_PAGECOUNT), Integer)
            For intPage As Integer = 0 To intPageCount - 1
                Dim wUnit As New ArrayList
                Dim strCountName As String = NAME_LIST_DATA_COUNT.Replace("{@Page}", intPage.ToString)
                Dim strKeyName As String = NAME_LIST_DATA_KEY.Replace("{@Page}", intPage.ToString)
                Dim strTextName As String = NAME_LIST_DATA_TEXT.Replace("{@Page}", intPage.ToString)
                Dim intRowCount As Integer = DirectCast(Session.Contents(strCountName), Integer)
                For intData As Integer = 0 To intRowCount - 1
                    Dim strKey As String = strKeyName.Replace("{@Data}", intData.ToString)
                    Dim strText As String = strTextName.Replace("{@Data}", intData.ToString)
                    ' Six slots, matching TAG_INDEX_閲覧時刻 to TAG_INDEX_行番号.
                    Dim saveKeyRowData(5) As String
                    For ICnt As Integer = 0 To saveKeyRowData.Length - 1
                        saveKeyRowData(ICnt) = DirectCast(Session.Contents(strKey.Replace("{@Key}", ICnt.ToString)), String)
                    Next
                    ' Sized by the header rows and by the grid's column count at this point, the
                    ' same shape that ShowList_SetList_SaveDataRow allocates.
                    Dim wTable(ColumnHeaderRowsCount - 1, mList.Columns.Count - 1) As String
                    wUnit.Add(wTable)
                    wUnit.Add(saveKeyRowData)
                Next
                mListSave.Add(wUnit)
            Next
            mListDataCount = 0
            If mListSave IsNot Nothing Then
                For i As Integer = 0 To mListSave.Count - 1
                    ' Each record is two items, so pages of 80 and 30 items give 40 + 15 = 55
                    ' records.
                    mListDataCount = mListDataCount + CType(mListSave(i), ArrayList).Count \ 2
                Next
            End If

            Me.mDirListLog = DirectCast(Session.Contents(NAME_LIST_LOG_PATH), String)
            Me.mDateStyle = DirectCast(Session.Contents(NAME_LIST_DATE_STYLE), Integer)

        Catch ex As Exception
            mListSave = Nothing
            mListPage = Integer.MinValue
            mListDataCount = Integer.MinValue
            mDirListLog = Nothing
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Finds the setting CODE_SETTING_公開ファイル出力先 and returns it in pFileDir as a full path. A
    ''' database failure is returned as the result and leaves pFileDir untouched. A missing setting,
    ''' a folder that does not exist or a path that cannot be normalised sets pInfoMsg instead. When
    ''' codes repeat, the last matching row wins.
    ''' </summary>
    Public Function GetOutputFileDir(ByRef pFileDir As String, ByRef pInfoMsg As String) As String
        Dim sqlConnection As SqlConnection = CreateConnection()
        Dim strErr As String = Nothing
        Dim sqlTable As DataTable = GetTableSetting(sqlConnection, strErr)
        sqlConnection.Dispose() : sqlConnection = Nothing
        If sqlTable Is Nothing Then
            Return strErr
        End If

        ' Cleared only after the settings were read, so a read failure leaves the caller's value
        ' in place.
        pFileDir = Nothing

        Dim dtfGG As DateTimeFormatInfo = GetFormatGG()
        Dim i As Integer
        Dim j As Integer
        For i = 0 To sqlTable.Rows.Count - 1
            If IsDBNull(sqlTable.Rows(i)("Value")) = False Then
                If TryIntegerParse(sqlTable.Rows(i)("Code").ToString, dtfGG, j) Then
                    Select Case j
                        Case CODE_SETTING_公開ファイル出力先 : pFileDir = sqlTable.Rows(i)("Value").ToString
                    End Select
                End If
            End If
        Next
        sqlTable.Clear() : sqlTable.Dispose() : sqlTable = Nothing

        If pFileDir Is Nothing Then
            pInfoMsg = "出力先が指定されていません。"
            Return strErr
        End If
        If Directory.Exists(pFileDir) = False Then
            pInfoMsg = "使用できない出力先が指定されています。"
            ' Writes the rejected path to the browser console through a startup script; the path
            ' is JavaScript-encoded before it is embedded in the string literal.
            ClientScript.RegisterStartupScript(Me.GetType, "GetOutputFileDir", "console.log(" & Chr(34) & "GetOutputFileDir: " & HttpUtility.JavaScriptStringEncode(pFileDir) & Chr(34) & ");", True)
            Return strErr
        End If

        Try
            ' Normalises the path; the existence check above has already passed.
            pFileDir = Path.GetFullPath(pFileDir)
        Catch ex As Exception
            pInfoMsg = "使用できない出力先が指定されています。"
        End Try

        Return strErr
    End Function

    Public Function GetPersonalSql(ByRef strSqlWhere As String, ByRef intEntryCount As Integer) As String
        ' Translated texts without state columns, tagged with the given ledger number.
        Return GetDataSql(strSqlWhere, True, False, True, intEntryCount)
    End Function

#Region " Get Sql List State "

    ''' <summary>
    ''' Emits the four condition expressions as 条件該当0 to 条件該当3, each 1 or 0, for example "(CASE WHEN
    ''' (d.[d_dv] = '1') THEN 1 ELSE 0 END)AS[条件該当0]". ShowList_SetList and EditMainListPageData
    ''' read these columns with CBool.
    ''' </summary>
    Public Function GetListStateDataSql() As String

        Dim strSql As String
        strSql = GetListStateSql(FLAG_SHOW_INDEX_DV該当) & "AS[条件該当" & FLAG_SHOW_INDEX_DV該当.ToString & "]"
        strSql &= "," & GetListStateSql(FLAG_SHOW_INDEX_十一条該当) & "AS[条件該当" & FLAG_SHOW_INDEX_十一条該当.ToString & "]"
        strSql &= "," & GetListStateSql(FLAG_SHOW_INDEX_抹消者該当) & "AS[条件該当" & FLAG_SHOW_INDEX_抹消者該当.ToString & "]"
        strSql &= "," & GetListStateSql(FLAG_SHOW_INDEX_転出者該当) & "AS[条件該当" & FLAG_SHOW_INDEX_転出者該当.ToString & "]"

        Return strSql

    End Function

    ''' <summary>
    ''' Returns the CASE expression for one display flag index, or an empty string for an index
    ''' outside 0 to 3. The codes are compared as text, so the 十一条 case tests d_sjiu1 = '21'.
    ''' </summary>
    Private Function GetListStateSql(ByRef intFlagShowIndex As Integer) As String
        Dim strWhere As String = Nothing
        Select Case intFlagShowIndex
            Case FLAG_SHOW_INDEX_DV該当
                strWhere = "(CASE"
                strWhere &= " WHEN (d.[d_dv] = '1') THEN 1"
                strWhere &= " ELSE 0 END)"
            Case FLAG_SHOW_INDEX_十一条該当
                strWhere = "(CASE"
                strWhere &= " WHEN (d.[d_sjiu1] = '" & CODE_CHANGES_十一条.ToString & "') THEN 1"
                strWhere &= " ELSE 0 END)"
            Case FLAG_SHOW_INDEX_抹消者該当
                ' A row counts as struck off when either reason column holds one of its three
                ' codes; two WHEN branches give the same 1.
                strWhere = "(CASE"
                strWhere &= " WHEN (d.[d_sjiu2] IN("
                strWhere &= "'" & CODE_CHANGES_在外移転.ToString & "',"
                strWhere &= "'" & CODE_CHANGES_誤載.ToString & "',"
                strWhere &= "'" & CODE_CHANGES_四ヶ月抹消.ToString & "')) THEN 1"
                strWhere &= " WHEN (d.[d_jjiu] IN("
                strWhere &= "'" & CODE_CHANGES_死亡.ToString & "',"
                strWhere &= "'" & CODE_CHANGES_国籍喪失.ToString & "',"
                strWhere &= "'" & CODE_CHANGES_失踪宣告.ToString & "')) THEN 1"
                strWhere &= " ELSE 0 END)"
            Case FLAG_SHOW_INDEX_転出者該当
                strWhere = "(CASE"
                strWhere &= " WHEN (d.[d_outjiu] IN("
                strWhere &= "'" & CODE_CHANGES_国外転出.ToString & "',"
                strWhere &= "'" & CODE_CHANGES_県外転出.ToString & "',"
                strWhere &= "'" & CODE_CHANGES_県内転出.ToString & "')) THEN 1"
                strWhere &= " ELSE 0 END)"
            Case Else
                strWhere = String.Empty
        End Select
        Return strWhere
    End Function

    ''' <summary>
    ''' Every flag other than DISPLAY or EMPTY becomes "expression=0", and these are joined with
    ''' AND. For example, flags {1,0,2,0} give the 十一条 and 転出 expressions, each "=0". The result has
    ''' no leading WHERE or AND and is empty when nothing is hidden.
    ''' </summary>
    Public Function GetListStateWhereSql(ByRef intFlagShow() As Integer) As String
        ' チェックの事由によるリスト除外
        Dim strSqlWhere As String = String.Empty
        For i As Integer = 0 To intFlagShow.Length - 1
            Select Case intFlagShow(i)
                Case FLAG_VIEW_DISPLAY, FLAG_VIEW_EMPTY
                Case Else
                    If strSqlWhere.Length > 0 Then strSqlWhere &= " AND "
                    strSqlWhere &= GetListStateSql(i) & "=0"
            End Select
        Next
        Return strSqlWhere
    End Function

#End Region

    Protected Function GetSearchNumber(ByVal intIndex As Integer) As Integer
        Return GetSearchNumber(intIndex, GetFormatGG())
    End Function
    ''' <summary>
    ''' numResult starts at Integer.MinValue, which is also what comes back for an index outside 0
    ''' to 3 or when mTxtLine is Nothing.
    ''' </summary>
    Protected Function GetSearchNumber(ByVal intIndex As Integer, ByRef dtfFormatGG As DateTimeFormatInfo) As Integer
        Dim numResult As Integer = Integer.MinValue
        Dim txbNumber As TextBox
        Dim strText As String
        Select Case intIndex
            Case enmTargetNumberKind.投票区
                txbNumber = mTxtWard
                ' Each box's text is read, passed through TryIntegerParse and then written back to
                ' the box.
                strText = txbNumber.Text
                Call TryIntegerParse(strText, dtfFormatGG, numResult)
                txbNumber.Text = strText
            Case enmTargetNumberKind.簿冊
                txbNumber = mTxtBook
                strText = txbNumber.Text
                Call TryIntegerParse(strText, dtfFormatGG, numResult)
                txbNumber.Text = strText
            Case enmTargetNumberKind.頁
                txbNumber = mTxtPage
                strText = txbNumber.Text
                Call TryIntegerParse(strText, dtfFormatGG, numResult)
                txbNumber.Text = strText
            Case enmTargetNumberKind.行
                If mTxtLine IsNot Nothing Then
                    txbNumber = mTxtLine
                    strText = txbNumber.Text
                    Call TryIntegerParse(strText, dtfFormatGG, numResult)
                    txbNumber.Text = strText
                End If
        End Select
        Return numResult
    End Function

    Protected Function GetSearchNumberCode(ByVal intIndex As Integer) As String
        Return GetSearchNumberCode(intIndex, GetSearchNumber(intIndex))
    End Function
    ''' <summary>
    ''' Ward and book accept 0, while page and line need at least 1. Any smaller number, including
    ''' the Integer.MinValue of a failed parse, gives an empty code; for example, page "0" gives "".
    ''' Valid numbers are formatted by GetCodeValueSetting with the place setting of their kind.
    ''' </summary>
    Protected Function GetSearchNumberCode(ByVal intIndex As Integer, ByVal numNumber As Integer) As String
        Dim strRet As String = String.Empty
        Select Case intIndex
            Case enmTargetNumberKind.投票区
                If numNumber >= 0 Then strRet = GetCodeValueSetting(numNumber.ToString, mPlaceCodeWard)
            Case enmTargetNumberKind.簿冊
                If numNumber >= 0 Then strRet = GetCodeValueSetting(numNumber.ToString, mPlaceNumBook)
            Case enmTargetNumberKind.頁
                If numNumber >= 1 Then strRet = GetCodeValueSetting(numNumber.ToString, mPlaceNumPage)
            Case enmTargetNumberKind.行
                If numNumber >= 1 Then strRet = GetCodeValueSetting(numNumber.ToString, mPlaceNumLine)
        End Select
        Return strRet
    End Function

    Protected Function GetSearchNumberCodes() As String()
        Return GetSearchNumberCodes(GetSearchNumbers())
    End Function
    ''' <summary>
    ''' numNumbers must have at least four elements, in the enmTargetNumberKind order.
    ''' </summary>
    Protected Function GetSearchNumberCodes(ByVal numNumbers() As Integer) As String()
        Dim wTable(3) As String
        For cnt As Integer = 0 To wTable.Length - 1
            wTable(cnt) = GetSearchNumberCode(cnt, numNumbers(cnt))
        Next
        Return wTable
    End Function

    Protected Function GetSearchNumbers() As Integer()
        ' One format object is shared by all four reads instead of being fetched per box.
        Dim dtfFormatGG As DateTimeFormatInfo = GetFormatGG()
        Dim wTable(3) As Integer
        For cnt As Integer = 0 To wTable.Length - 1
            wTable(cnt) = GetSearchNumber(cnt, dtfFormatGG)
        Next
        Return wTable
    End Function

    Protected Function GetSearchTownCode() As String
        ' Full-width input is narrowed before GetCodeValueSetting formats it, so full-width "１２"
        ' is handled like "12". Blank input stays empty.
        Dim strTown As String = mTxtTown.Text.Trim
        If strTown.Length > 0 Then
            Dim strTownCode As String = StrConv(strTown, VbStrConv.Narrow)
            strTown = GetCodeValueSetting(strTownCode, mPlaceCodeTown)
        End If
        Return strTown
    End Function

    ''' <summary>
    ''' Any cast failure, for example a String stored under the name, yields Integer.MinValue.
    ''' </summary>
    Public Function GetSessionInt(ByVal strName As String) As Integer
        Dim ans As Integer
        Try
            ans = DirectCast(Session(strName), Integer)
        Catch ex As Exception
            ans = Integer.MinValue
        End Try
        Return ans
    End Function

    ''' <summary>
    ''' A value that is not a String gives String.Empty, while a missing key gives Nothing, because
    ''' casting Nothing to String does not throw.
    ''' </summary>
    Public Function GetSessionStr(ByVal strName As String) As String
        Dim ans As String
        Try
            ans = DirectCast(Session(strName), String)
        Catch ex As Exception
            ans = String.Empty
        End Try
        Return ans
    End Function

#Region " Get Table Normal "

    Private Function GetSettingDetailed(ByRef sqlConnection As SqlConnection, ByRef bolOnlyFlagShow As Boolean, _
                        ByRef pErrMsg As String, ByRef pMaxPage As Integer, ByRef pDirListLog As String, ByRef pDateStyle As Int32) As Integer()
        Return GetSettingDetailed(sqlConnection, bolOnlyFlagShow, pErrMsg, pMaxPage, pDirListLog, pDateStyle, Integer.MinValue, Integer.MinValue, Integer.MinValue)
    End Function

    ''' <summary>
    ''' Reads the setting table and returns the four display flags; a flag whose code is absent
    ''' stays 0, which is FLAG_VIEW_NONE. It returns Nothing when the table cannot be read, with
    ''' pErrMsg set. With bolOnlyFlagShow False the extra outputs get defaults first: no page limit,
    ''' no log folder, date style ONECHAR_DOT and all three use flags 1. They are overwritten only
    ''' where a setting row exists.
    ''' </summary>
    Private Function GetSettingDetailed(ByRef sqlConnection As SqlConnection, ByRef bolOnlyFlagShow As Boolean, _
                        ByRef pErrMsg As String, ByRef pMaxPage As Integer, ByRef pDirListLog As String, ByRef pDateStyle As Int32, _
                        ByRef pUseBookNumber As Integer, ByRef pUseTownCode As Integer, ByRef pUseAddCodeEda As Integer) As Integer()

        Dim intFlagShow() As Integer = Nothing

        Dim sqlTable As DataTable = GetTableSetting(sqlConnection, pErrMsg)
        If sqlTable Is Nothing Then Return intFlagShow

        Dim dtfGG As DateTimeFormatInfo = GetFormatGG()

        Dim sqlDataView As New DataView(sqlTable)
        ' Sorting on the integer Code column lets Find look up each setting by its integer
        ' constant.
        sqlDataView.Sort = "Code"
        Dim pFind As Integer
        ' Four slots, one per FLAG_SHOW_INDEX constant.
        ReDim intFlagShow(3)
        For i As Integer = 0 To intFlagShow.Length - 1
            intFlagShow(i) = 0
        Next

        ' Find returns a position in the view sorted by Code, so the row is read through the view:
        ' the query orders the codes as text, where '11' comes before '2'.
        pFind = sqlDataView.Find(CODE_SETTING_DVの表示)
        If pFind >= 0 Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, intFlagShow(FLAG_SHOW_INDEX_DV該当))

        pFind = sqlDataView.Find(CODE_SETTING_十一条の表示)
        If pFind >= 0 Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, intFlagShow(FLAG_SHOW_INDEX_十一条該当))

        pFind = sqlDataView.Find(CODE_SETTING_抹消者の表示)
        If pFind >= 0 Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, intFlagShow(FLAG_SHOW_INDEX_抹消者該当))

        pFind = sqlDataView.Find(CODE_SETTING_転出者の表示)
        If pFind >= 0 Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, intFlagShow(FLAG_SHOW_INDEX_転出者該当))

        If bolOnlyFlagShow = False Then
            pMaxPage = Integer.MinValue
            pFind = sqlDataView.Find(CODE_SETTING_閲覧最大頁数)
            If pFind >= 0 Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, pMaxPage)

            pDirListLog = Nothing
            pFind = sqlDataView.Find(CODE_SETTING_ログファイル出力先)
            ' The DBNull test keeps a NULL setting from becoming an empty folder name, so the
            ' SetLogDir default applies.
            If pFind >= 0 AndAlso IsDBNull(sqlDataView(pFind)("Value")) = False Then pDirListLog = sqlDataView(pFind)("Value").ToString

            pDateStyle = FLAG_DATE_ONECHAR_DOT
            pFind = sqlDataView.Find(CODE_SETTING_日付書式)
            If pFind >= 0 AndAlso IsDBNull(sqlDataView(pFind)("Value")) = False Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, pDateStyle)

            pUseBookNumber = 1
            pFind = sqlDataView.Find(CODE_SETTING_検索使用簿冊番号)
            If pFind >= 0 AndAlso IsDBNull(sqlDataView(pFind)("Value")) = False Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, pUseBookNumber)

            pUseTownCode = 1
            pFind = sqlDataView.Find(CODE_SETTING_検索使用町丁目)
            If pFind >= 0 AndAlso IsDBNull(sqlDataView(pFind)("Value")) = False Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, pUseTownCode)

            pUseAddCodeEda = 1
            pFind = sqlDataView.Find(CODE_SETTING_検索使用枝番)
            If pFind >= 0 AndAlso IsDBNull(sqlDataView(pFind)("Value")) = False Then TryIntegerParse(sqlDataView(pFind)("Value").ToString, dtfGG, pUseAddCodeEda)

        End If

        sqlDataView.Dispose() : sqlDataView = Nothing
        sqlTable.Clear()
        sqlTable.Dispose()
        sqlTable = Nothing

        Return intFlagShow
    End Function

    ''' <summary>
    ''' Runs two queries. The first collects the distinct ward or town codes present in the area,
    ''' optionally only those paired with strFindCode in the other column. The second reads code and
    ''' text for exactly those codes from the matching lookup view, with each view key left-padded
    ''' with zeros to the code width before comparison. For example, width 3 turns c_key '7' into
    ''' RIGHT('0007',3) = '007', which matches d_maticd '007'.
    ''' </summary>
    Public Function GetTableArea(ByRef sqlConnection As SqlConnection, _
                                 ByVal intIndex As Integer, _
                                 ByRef pErrMsg As String, _
                                 Optional ByVal strFindCode As String = "") As DataTable
        GetTableArea = Nothing

        Dim intPlace As Integer = 0
        Dim strSelect As String = String.Empty
        Dim strMatch As String = String.Empty
        Dim strJoin As String = String.Empty
        Select Case intIndex
            Case TABLE_AREA_町丁目
                intPlace = mPlaceCodeTown
                strSelect = "[d_maticd]"
                strMatch = "[d_tou]"
                strJoin = "vSENCOM_町丁目"
            Case TABLE_AREA_投票区
                intPlace = mPlaceCodeWard
                strSelect = "[d_tou]"
                strMatch = "[d_maticd]"
                strJoin = "vSENCOM_投票区"
        End Select
        ' A negative width setting is treated as one character.
        If intPlace < 0 Then intPlace = 1
        Dim strInvariant As String = "0".PadLeft(intPlace, CChar("0"))
        Dim strInvariantLen As String = intPlace.ToString
        Dim strSql As String = "SELECT d." & strSelect & " FROM E_SENDAI d"
        strSql &= GetAreaSqlWhere()
        ' The find code has its quotes doubled and is appended with AND, relying on
        ' GetAreaSqlWhere always starting with WHERE.
        If strFindCode.Length > 0 Then strSql &= " AND " & strMatch & "='" & strFindCode.Replace("'", "''") & "'"
        strSql &= " GROUP BY d." & strSelect & ";"
        Dim sqlTable As DataTable = GetTable(strSql, sqlConnection, pErrMsg)
        If sqlTable Is Nothing Then
            Exit Function
        End If

        strSql = "SELECT [c_key]AS[Value],[c_data]AS[Text] FROM " & strJoin
        If sqlTable.Rows.Count > 0 Then
            strSql &= " WHERE RIGHT('" & strInvariant & "'+[c_key]," & strInvariantLen & ") IN("
            For icnt As Integer = 0 To sqlTable.Rows.Count - 1
                If icnt > 0 Then strSql &= ","
                ' The codes from the first query are embedded as quoted literals in the IN list.
                strSql &= "'" & sqlTable.Rows(icnt).Item(0).ToString & "'"
            Next
            strSql &= ")"
        Else
            ' With no codes in the area the second query gets a filter of its own, on [c_hd] IS
            ' NULL, in place of the IN list.
            strSql &= " WHERE [c_hd] IS NULL"
        End If
        strSql &= " ORDER BY [c_key] ASC;"
        ' The first table is disposed before the second query runs on the same connection.
        sqlTable.Dispose() : sqlTable = Nothing
        Return GetTable(strSql, sqlConnection, pErrMsg)

    End Function

    Public Function GetTableChanges(ByRef sqlConnection As SqlConnection, ByRef pErrMsg As String) As DataTable
        ' Ordered by c_sb1, which sets the reason priority that GetChangesText uses with
        ' bolOnlyTop.
        Dim strSql As String = "SELECT [c_key]AS[Value],[c_data]AS[Text] FROM vSENCOM_異動事由 ORDER BY [c_sb1] ASC;"
        Return GetTable(strSql, sqlConnection, pErrMsg)
    End Function

    Public Function GetTableSetting(ByRef sqlConnection As SqlConnection, ByRef pErrMsg As String) As DataTable
        ' Code is cast to Integer so that lookups match the integer setting constants; Value is
        ' the c_sb1 text and may be NULL.
        Dim strSql As String = "SELECT CAST([c_key] AS Integer)AS[Code],[c_sb1]AS[Value] FROM vSENCOM_詳細設定 ORDER BY [c_key] ASC;"
        Return GetTable(strSql, sqlConnection, pErrMsg)
    End Function

    Public Function GetTableTranslate(ByRef sqlConnection As SqlConnection, ByVal intIndex As Integer, ByRef pErrMsg As String) As DataTable
        ' Same Value and Text shape as the other lookup tables, so ShowList can sort a view on
        ' Value and Find by code.
        Dim strSql As String = "SELECT [c_key]AS[Value],[c_data]AS[Text]"
        Select Case intIndex
            Case TABLE_TRANS_性別
                strSql &= " FROM vSENCOM_性別"
            Case TABLE_TRANS_続柄
                strSql &= " FROM vSENCOM_続柄"
            Case TABLE_TRANS_属性
                strSql &= " FROM vSENCOM_選挙人属性"
        End Select
        strSql &= " ORDER BY [c_key] ASC;"
        Return GetTable(strSql, sqlConnection, pErrMsg)
    End Function
#End Region

    ''' <summary>
    ''' Keeps only what must survive a new search and clears everything else from the session,
    ''' including all paging keys. The login user, page state and login data are restored, along
    ''' with a set of last search inputs that depends on the page state, the layout table and the
    ''' header row count. Everything is read into locals before Session.Clear, since clearing first
    ''' would lose it. A read failure resets only the ledger count and history values; the others
    ''' keep what was read so far or their defaults.
    ''' </summary>
    Private Sub RemoveListSave()
        Dim strSaveUserID As String = DirectCast(Session.Contents(NAME_LOGIN_USER), String)
        Dim shtPageState As Int16 = DirectCast(Session.Contents(NAME_PAGE_STATE), Short)

        Dim intLastEntry As Integer = Integer.MinValue
        Dim strLastTownFind As String = String.Empty
        Dim strLastWardFind As String = String.Empty
        Dim strLastBookFind As String = String.Empty
        Dim strLastPageFind As String = String.Empty
        Dim strLastLineFind As String = String.Empty
        Dim strNumAreaBook As String = String.Empty
        Dim strNumAreaPage As String = String.Empty
        Dim strNumAreaLine As String = String.Empty
        Dim alHistoryArea As ArrayList = Nothing
        Dim strHistoryNumber As String = Nothing
        Dim wLayout As DataTable = Nothing
        Dim intHeadersRowsCount As Int32 = 0

        Try
            Select Case shtPageState
                ' Inspection and sampling keep the last town and ward search; only inspection also
                ' keeps the page counter and the book and page inputs.
                Case STATE_INSPECTION, STATE_SAMPLING
                    strLastTownFind = DirectCast(Session.Contents(NAME_LAST_TOWN_FIND), String)
                    strLastWardFind = DirectCast(Session.Contents(NAME_LAST_WARD_FIND), String)
            End Select
            Select Case shtPageState
                Case STATE_INSPECTION
                    intLastEntry = DirectCast(Session.Contents(NAME_DATAPAGE_COUNT), Integer)
                    strLastBookFind = DirectCast(Session.Contents(NAME_LAST_BOOK_FIND), String)
                    strLastPageFind = DirectCast(Session.Contents(NAME_LAST_PAGE_FIND), String)
                    strNumAreaBook = DirectCast(Session.Contents(NAME_NUM_AREA_BOOK), String)
                    strNumAreaPage = DirectCast(Session.Contents(NAME_NUM_AREA_PAGE), String)
                ' The personal page keeps its history and the book, page and line inputs and
                ' ranges.
                Case STATE_PERSONAL
                    alHistoryArea = DirectCast(Session.Contents(NAME_HISTORY_AREA), ArrayList)
                    strHistoryNumber = DirectCast(Session.Contents(NAME_HISTORY_NUMBER), String)
                    strLastBookFind = DirectCast(Session.Contents(NAME_LAST_BOOK_FIND), String)
                    strLastPageFind = DirectCast(Session.Contents(NAME_LAST_PAGE_FIND), String)
                    strLastLineFind = DirectCast(Session.Contents(NAME_LAST_LINE_FIND), String)
                    strNumAreaBook = DirectCast(Session.Contents(NAME_NUM_AREA_BOOK), String)
                    strNumAreaPage = DirectCast(Session.Contents(NAME_NUM_AREA_PAGE), String)
                    strNumAreaLine = DirectCast(Session.Contents(NAME_NUM_AREA_LINE), String)
            End Select
            If Not IsNothing(Session.Contents(NAME_LIST_LAYOUT_TABLE)) Then wLayout = CType(Session.Contents(NAME_LIST_LAYOUT_TABLE), DataTable)
            If Not IsNothing(Session.Contents(NAME_LIST_HEADERS_ROWS_COUNT)) Then intHeadersRowsCount = DirectCast(Session.Contents(NAME_LIST_HEADERS_ROWS_COUNT), Integer)
        Catch ex As Exception
            intLastEntry = Integer.MinValue
            alHistoryArea = Nothing
            strHistoryNumber = Nothing
        End Try

        Session.Clear()
        Session.Add(NAME_LOGIN_USER, strSaveUserID)
        Session.Add(NAME_PAGE_STATE, shtPageState)
        ' LoginSaveSession runs after the user and state are restored, so it writes into the
        ' emptied session.
        LoginSaveSession()

        Select Case shtPageState
            Case STATE_INSPECTION, STATE_SAMPLING
                Session.Add(NAME_LAST_TOWN_FIND, strLastTownFind)
                Session.Add(NAME_LAST_WARD_FIND, strLastWardFind)
        End Select
        Select Case shtPageState
            Case STATE_INSPECTION
                Session.Add(NAME_DATAPAGE_COUNT, intLastEntry)
                Session.Add(NAME_LAST_BOOK_FIND, strLastBookFind)
                Session.Add(NAME_LAST_PAGE_FIND, strLastPageFind)
                Session.Add(NAME_NUM_AREA_BOOK, strNumAreaBook)
                Session.Add(NAME_NUM_AREA_PAGE, strNumAreaPage)
            Case STATE_PERSONAL
                Session.Add(NAME_HISTORY_AREA, alHistoryArea)
                Session.Add(NAME_HISTORY_NUMBER, strHistoryNumber)
                Session.Add(NAME_LAST_BOOK_FIND, strLastBookFind)
                Session.Add(NAME_LAST_PAGE_FIND, strLastPageFind)
                Session.Add(NAME_LAST_LINE_FIND, strLastLineFind)
                Session.Add(NAME_NUM_AREA_BOOK, strNumAreaBook)
                Session.Add(NAME_NUM_AREA_PAGE, strNumAreaPage)
                Session.Add(NAME_NUM_AREA_LINE, strNumAreaLine)
        End Select

        If Not IsNothing(wLayout) Then
            ' A copy goes back into the session, so the old table, no longer referenced by the
            ' session, can be emptied.
            Session.Add(NAME_LIST_LAYOUT_TABLE, wLayout.Copy)
            wLayout.Clear()
        End If
        ' Always written back, as 0 when the count was not in the session.
        Session.Add(NAME_LIST_HEADERS_ROWS_COUNT, intHeadersRowsCount)
    End Sub

    Private Sub SaveListSave()
        Session.Add(NAME_LIST_DATA_INDEX, mListPage)
        Session.Add(NAME_LIST_LOG_PATH, mDirListLog)
        Session.Add(NAME_LIST_DATE_STYLE, mDateStyle)

        If mListSave IsNot Nothing Then
            Session.Add(NAME_LIST_DATA_PAGECOUNT, mListSave.Count)
            For numPage As Integer = 0 To mListSave.Count - 1
                Dim strCountName As String = NAME_LIST_DATA_COUNT.Replace("{@Page}", numPage.ToString)
                Dim strKeyName As String = NAME_LIST_DATA_KEY.Replace("{@Page}", numPage.ToString)
                Dim strTextName As String = NAME_LIST_DATA_TEXT.Replace("{@Page}", numPage.ToString)
                Dim wList As ArrayList = CType(mListSave(numPage), ArrayList)
                Session.Add(strCountName, wList.Count \ 2)
                For numData As Integer = 0 To wList.Count \ 2 - 1
                    Dim strKey As String = strKeyName.Replace("{@Data}", numData.ToString)
                    Dim strText As String = strTextName.Replace("{@Data}", numData.ToString)
                    Dim wKeyData() As String = CType(wList(numData * 2 + 1), String())
                    For ICnt As Integer = 0 To wKeyData.Length - 1
                        Session.Add(strKey.Replace("{@Key}", ICnt.ToString), wKeyData(ICnt))
                    Next
                    Dim tmp(,) As String = CType(wList(numData * 2), String(,))
                    For numRow As Integer = 0 To UBound(tmp, 1)
                        For numCol As Integer = 0 To UBound(tmp, 2)
                            Session.Add(strText.Replace("{@Row}", numRow.ToString).Replace("{@Col}", numCol.ToString), tmp(numRow, numCol))
                        Next
                    Next
                Next
            Next
        End If
    End Sub

    Protected Function SetInputNumberAreaMessage(ByVal bolIsChange As Boolean, ByVal intKind As Integer, ByVal strTown As String, ByVal strWard As String, ByVal strBook As String) As String
        Return SetInputNumberAreaMessage(bolIsChange, intKind, strTown, strWard, strBook, String.Empty)
    End Function
    ''' <summary>
    ''' Checks the inputs needed for intKind, then shows the available number range in
    ''' mLblInputNumberArea. A missing ward, a missing book (when the book box is shown and
    ''' editable, for page and line) or a missing page (for line) sets a prompt with the attention
    ''' style and returns empty, which is not an error. Without bolIsChange the range saved last
    ''' time is shown. Otherwise the numbers are queried, compacted into ranges, shown and saved.
    ''' The result is a database error, or empty.
    ''' </summary>
    Protected Function SetInputNumberAreaMessage(ByVal bolIsChange As Boolean, ByVal intKind As Integer, ByVal strTown As String, ByVal strWard As String, ByVal strBook As String, ByVal strPage As String) As String
        Dim strSessionArea As String = String.Empty
        ' Only book, page and line have a session key; the ward kind leaves strSessionArea empty.
        Select Case intKind
            Case enmTargetNumberKind.簿冊 : strSessionArea = NAME_NUM_AREA_BOOK
            Case enmTargetNumberKind.頁 : strSessionArea = NAME_NUM_AREA_PAGE
            Case enmTargetNumberKind.行 : strSessionArea = NAME_NUM_AREA_LINE
        End Select
        Dim strMsg As String = String.Empty
        If String.IsNullOrEmpty(strWard) Then
            strMsg = "投票区に0以上の値を<br />入力してください。"
        End If
        If String.IsNullOrEmpty(strMsg) And mTxtBook.Visible And String.IsNullOrEmpty(strBook) And (mTxtBook.ReadOnly = False) And intKind >= enmTargetNumberKind.頁 Then
            strMsg = "簿冊に0以上の値を<br />入力してください。"
        End If
        If String.IsNullOrEmpty(strMsg) And String.IsNullOrEmpty(strPage) And intKind >= enmTargetNumberKind.行 Then
            strMsg = "頁に0以上の値を<br />入力してください。"
        End If
        If strMsg.Length > 0 Then
            mLblInputNumberArea.Text = strMsg
            mLblInputNumberArea.CssClass = cCssNumAreaAttention
            Return String.Empty
        Else
            mLblInputNumberArea.CssClass = cCssNumAreaNormal
            If bolIsChange = False Then
                ' 最後に入力された番号
                mLblInputNumberArea.Text = GetSessionStr(strSessionArea)
                Return String.Empty
            End If
        End If

        ' The connection is opened and closed here whatever happens in between.
        Dim sqlConnection = CreateConnection(mEntryCount)
        Dim strErr As String = OpenConnection(sqlConnection)
        Dim bolResult As Boolean = (strErr.Length = 0)

        Dim sqlTable As DataTable = Nothing
        If bolResult Then
            ' 番号範囲指定
            Dim strSelect As String = String.Empty
            Select Case intKind
                Case enmTargetNumberKind.簿冊
                    strSelect = "CAST(d.[d_bo] AS Integer)"
                Case enmTargetNumberKind.頁
                    strSelect = "CAST(d.[d_pj] AS Integer)"
                Case enmTargetNumberKind.行
                    strSelect = "CAST(d.[d_gyo] AS Integer)"
            End Select
            Dim strSql As String = "SELECT " & strSelect & "AS[Value] FROM E_SENDAI d "
            strSql &= GetAreaSqlWhere()
            ' Each non-empty filter narrows the range query, with its quotes doubled.
            If strTown.Length > 0 Then strSql &= " AND d.[d_maticd]='" & strTown.Replace("'", "''") & "'"
            If strWard.Length > 0 Then strSql &= " AND d.[d_tou]='" & strWard.Replace("'", "''") & "'"
            If strBook.Length > 0 Then strSql &= " AND d.[d_bo]='" & strBook.Replace("'", "''") & "'"
            If strPage.Length > 0 Then strSql &= " AND d.[d_pj]='" & strPage.Replace("'", "''") & "'"
            ' Negative numbers are left out of the range text.
            strSql &= " AND " & strSelect & ">-1"
            strSql &= " GROUP BY " & strSelect
            strSql &= " ORDER BY " & strSelect & "ASC;"
            sqlTable = GetTable(strSql, sqlConnection, strErr)
            bolResult = (sqlTable IsNot Nothing)
        End If

        If bolResult Then
            Dim prev As Integer = Integer.MinValue
            Dim strRange As String = String.Empty
            Dim rangeStart As Integer
            Dim rangeLast As Integer = Integer.MinValue
            rangeStart = Integer.MinValue
            ' Merges consecutive numbers into ranges. For example, 1,2,3,5,7,8 gives "1～3，5，7～8":
            ' a gap closes the open run with "～prev" when it spans more than one number, and the
            ' last row closes the final run. prev starts at Integer.MinValue, so the first row
            ' always opens a run.
            For i As Integer = 0 To sqlTable.Rows.Count - 1
                rangeLast = DirectCast(sqlTable.Rows(i)("Value"), Integer)
                If rangeLast > prev + 1 Then
                    If rangeStart >= 0 AndAlso (i - rangeStart) > 1 Then strRange &= "～" & prev.ToString
                    If strRange.Length > 0 Then strRange &= "，"
                    strRange &= rangeLast.ToString
                    rangeStart = i
                ElseIf i = sqlTable.Rows.Count - 1 Then
                    strRange &= "～" & rangeLast.ToString
                End If
                prev = rangeLast
            Next
            If strRange.Length > 0 Then
                Select Case intKind
                    Case enmTargetNumberKind.簿冊 : mLblInputNumberArea.Text = strRange & "簿冊まで"
                    Case enmTargetNumberKind.頁 : mLblInputNumberArea.Text = strRange & "頁まで"
                    Case enmTargetNumberKind.行 : mLblInputNumberArea.Text = strRange & "行まで"
                End Select
            Else
                ' With no numbers found the label says only a blank is valid, and that text is
                ' saved like a range.
                mLblInputNumberArea.Text = "空欄のみ有効"
            End If
            ' Saved under the kind's key, so a later call without bolIsChange shows it again.
            SaveSessionStr(strSessionArea, mLblInputNumberArea.Text)
            sqlTable.Dispose() : sqlTable = Nothing
        End If

        CloseConnection(sqlConnection)
        sqlConnection = Nothing

        If bolResult Then
            Return String.Empty
        Else
            Return strErr
        End If
    End Function

#Region " リストレイアウト設定 "

    ''' <summary>
    ''' Loads the list layout and derives ColumnHeaderRowsCount, the largest l_row. Outside
    ''' inspection each 行番号 item is replaced by one to four composite items stacked in the same
    ''' column; the composite depends on the header row count and on whether book numbers are used
    ''' for searching. Grid page size and pager labels follow from the header rows. The layout and
    ''' count go to the session for BindMainList and GetListSave.
    ''' </summary>
    Public Function SetListLayout(ByRef pConnection As SqlConnection, ByRef State As Int16) As String
        Dim strErr As String = String.Empty

        mList.PageIndex = 0
        If mPagerBase IsNot Nothing Then mPagerBase.Visible = False

        Dim strSql As String
        strSql = "SELECT [l_itemcd], [l_itemna], [l_itemdna]"
        strSql &= ", [l_col], [l_row], [l_haba], [l_takasa]"
        strSql &= ", [l_fsize], [l_bold], [l_font], [l_align]"
        strSql &= " FROM E_SENLAY"
        ' Rows without an item code or with no positive column are not part of the layout.
        strSql &= " WHERE NOT ([l_itemcd] IS NULL) AND NOT ([l_itemcd] = '')"
        strSql &= " AND NOT ([l_col] IS NULL) AND [l_col] > 0"
        strSql &= " ORDER BY [l_row] ASC, [l_col] ASC;"

        Dim wListLayout As DataTable = GetTable(strSql, pConnection, strErr)
        If wListLayout Is Nothing Then Return strErr
        If wListLayout.Rows.Count = 0 Then Return "リストレイアウトが設定されていません。"

        Dim drwMaxRow() As DataRow = wListLayout.Select("l_row = MAX(l_row) ")
        Dim wListHeadersRowsCount As Int32 = CInt(drwMaxRow(0)("l_row"))
        ColumnHeaderRowsCount = wListHeadersRowsCount

        Dim bolFlagShow As Boolean = False

        ' リスト選択項目見出し
        If State <> STATE_INSPECTION Then 'その他の場合、台帳、投票区、簿冊、頁、行
            Dim intUseBookNumber As Integer = 1
            ' An error from this settings read lands in strErr and is returned at the end, while
            ' the layout is still built.
            GetFlagShowAndUseKey(pConnection, strErr, intUseBookNumber, Integer.MinValue, Integer.MinValue)
            bolFlagShow = (intUseBookNumber = 1)
        End If

        If State <> STATE_INSPECTION Then
            ' Order By buffers every matching row before the first one is yielded, so adding rows
            ' and deleting the matched row inside the loop does not disturb it.
            Dim drwSorted = From p As DataRow In wListLayout _
                            Where (p("l_itemna").ToString = "行番号") _
                            Order By p("l_col") _
                            Select p
            For Each drw As DataRow In drwSorted
                If bolFlagShow Then
                    ' One header row puts the full ward-book-page-line number in the original row.
                    ' More rows split it: book use and two rows give ward-book over page-line. The
                    ' first new item keeps the original l_row, and the others get rows 2, 3 and 4.
                    Select Case wListHeadersRowsCount
                        Case 1
                            Dim drwData0101 As DataRow = wListLayout.NewRow
                            drwData0101.ItemArray = drw.ItemArray
                            drwData0101("l_itemna") = "行番号区簿頁行"
                            wListLayout.Rows.Add(drwData0101)
                        Case 2
                            Dim drwData0201 As DataRow = wListLayout.NewRow
                            drwData0201.ItemArray = drw.ItemArray
                            drwData0201("l_itemna") = "行番号区簿"
                            wListLayout.Rows.Add(drwData0201)
                            Dim drwData0202 As DataRow = wListLayout.NewRow
                            drwData0202.ItemArray = drw.ItemArray
                            drwData0202("l_itemna") = "行番号頁行"
                            drwData0202("l_row") = 2
                            wListLayout.Rows.Add(drwData0202)
                        Case 3
                            Dim drwData0301 As DataRow = wListLayout.NewRow
                            drwData0301.ItemArray = drw.ItemArray
                            drwData0301("l_itemna") = "行番号区簿"
                            wListLayout.Rows.Add(drwData0301)
                            Dim drwData0302 As DataRow = wListLayout.NewRow
                            drwData0302.ItemArray = drw.ItemArray
                            drwData0302("l_itemna") = "行番号頁"
                            drwData0302("l_row") = 2
                            wListLayout.Rows.Add(drwData0302)
                            Dim drwData0303 As DataRow = wListLayout.NewRow
                            drwData0303.ItemArray = drw.ItemArray
                            drwData0303("l_itemna") = "行番号行"
                            drwData0303("l_row") = 3
                            wListLayout.Rows.Add(drwData0303)
                        Case Else
                            Dim drwData0401 As DataRow = wListLayout.NewRow
                            drwData0401.ItemArray = drw.ItemArray
                            drwData0401("l_itemna") = "行番号区"
                            wListLayout.Rows.Add(drwData0401)
                            Dim drwData0402 As DataRow = wListLayout.NewRow
                            drwData0402.ItemArray = drw.ItemArray
                            drwData0402("l_itemna") = "行番号簿"
                            drwData0402("l_row") = 2
                            wListLayout.Rows.Add(drwData0402)
                            Dim drwData0403 As DataRow = wListLayout.NewRow
                            drwData0403.ItemArray = drw.ItemArray
                            drwData0403("l_itemna") = "行番号頁"
                            drwData0403("l_row") = 3
                            wListLayout.Rows.Add(drwData0403)
                            Dim drwData0404 As DataRow = wListLayout.NewRow
                            drwData0404.ItemArray = drw.ItemArray
                            drwData0404("l_itemna") = "行番号行"
                            drwData0404("l_row") = 4
                            wListLayout.Rows.Add(drwData0404)
                    End Select
                Else
                    ' Without book numbers the book part is dropped, so 1 row gives ward-page-line
                    ' and 3 or more rows give ward, page and line on rows 1 to 3.
                    Select Case wListHeadersRowsCount
                        Case 1
                            Dim drwData0101 As DataRow = wListLayout.NewRow
                            drwData0101.ItemArray = drw.ItemArray
                            drwData0101("l_itemna") = "行番号区頁行"
                            wListLayout.Rows.Add(drwData0101)
                        Case 2
                            Dim drwData0201 As DataRow = wListLayout.NewRow
                            drwData0201.ItemArray = drw.ItemArray
                            drwData0201("l_itemna") = "行番号区"
                            wListLayout.Rows.Add(drwData0201)
                            Dim drwData0202 As DataRow = wListLayout.NewRow
                            drwData0202.ItemArray = drw.ItemArray
                            drwData0202("l_itemna") = "行番号頁行"
                            drwData0202("l_row") = 2
                            wListLayout.Rows.Add(drwData0202)
                        Case Else
                            Dim drwData0301 As DataRow = wListLayout.NewRow
                            drwData0301.ItemArray = drw.ItemArray
                            drwData0301("l_itemna") = "行番号区"
                            wListLayout.Rows.Add(drwData0301)
                            Dim drwData0302 As DataRow = wListLayout.NewRow
                            drwData0302.ItemArray = drw.ItemArray
                            drwData0302("l_itemna") = "行番号頁"
                            drwData0302("l_row") = 2
                            wListLayout.Rows.Add(drwData0302)
                            Dim drwData0303 As DataRow = wListLayout.NewRow
                            drwData0303.ItemArray = drw.ItemArray
                            drwData0303("l_itemna") = "行番号行"
                            drwData0303("l_row") = 3
                            wListLayout.Rows.Add(drwData0303)
                    End Select
                End If
                ' Delete only marks the original item; AcceptChanges then removes it and commits
                ' the added rows.
                drw.Delete()
            Next
            wListLayout.AcceptChanges()
        End If

        Dim intLimitRowCount As Integer = GetLimitRowCount()
        ' Page size is the largest multiple of the header rows within the limit, so each record
        ' fills whole header rows. For example, limit 25 and 2 header rows give 12 records and a
        ' size of 24. A limit not above the header rows gives one record.
        If intLimitRowCount > ColumnHeaderRowsCount Then
            mList.PageSize = (intLimitRowCount \ ColumnHeaderRowsCount) * ColumnHeaderRowsCount
        Else
            mList.PageSize = ColumnHeaderRowsCount
        End If

        If mPagerBase IsNot Nothing Then
            ' Records per page replace "@" in the pager captions, for example 24 \ 2 = 12.
            Dim intPageRows As Integer = mList.PageSize \ ColumnHeaderRowsCount
            mPagerPrev.Text = BUTTON_TEXT_PREV.Replace("@", intPageRows.ToString)
            mPagerNext.Text = BUTTON_TEXT_NEXT.Replace("@", intPageRows.ToString)
        End If

        Session.Add(NAME_LIST_LAYOUT_TABLE, wListLayout.Copy)
        Session.Add(NAME_LIST_HEADERS_ROWS_COUNT, ColumnHeaderRowsCount)

        wListLayout.Clear() : wListLayout.Dispose() : wListLayout = Nothing

        Return strErr
    End Function

    Public Sub SaveSessionInt(ByVal strName As String, ByVal intValue As Integer)
        Try
            ' Failures are swallowed, so a value that cannot be stored is simply not stored.
            Session(strName) = intValue
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Public Sub SaveSessionStr(ByVal strName As String, ByVal strValue As String)
        Try
            Session(strName) = strValue
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Shrinks a point size so that intLength characters fit intWidth pixels minus 10 of padding,
    ''' converting points to pixels at 96/72. For example, size 12, width 110 and 10 characters give
    ''' 160 px over the limit of 100, so the size becomes 100 / 10 * 0.75 = 7.5 points, exactly 100
    ''' px. The FontUnit is built in points.
    ''' </summary>
    Private Function SetListLayout_SetFitFont(ByVal decSize As Decimal, ByVal intWidth As Integer, ByVal intLength As Double) As FontUnit
        Dim dblSize As Double = CDbl(decSize)
        Try
            Dim dblTextWidth As Double = CDbl(intLength)
            Dim dblLayoutWidth As Double = intWidth - 10.0
            If dblTextWidth * dblSize * (96 / 72) > dblLayoutWidth Then
                dblSize = dblLayoutWidth / dblTextWidth * 0.75
            End If
        Catch ex As Exception
            Exit Try
        End Try
        Return New FontUnit(dblSize)
    End Function

#End Region

    Private Function SetLogDir() As String
        ' With no configured folder, the default is a "log" folder under the physical path that
        ' MapPath gives for the page's resolved URL.
        If mDirListLog Is Nothing Then
            mDirListLog = mList.Page.Server.MapPath(mList.Page.ResolveClientUrl(String.Empty))
            mDirListLog = Path.Combine(mDirListLog, "log")
        End If

        If Directory.Exists(mDirListLog) = False Then
            Dim strMsg As String = String.Empty
            Try
                ' The folder is created when missing, and its full name replaces the stored path;
                ' failure returns the exception text or a fixed message.
                Dim wDirData As DirectoryInfo = Directory.CreateDirectory(mDirListLog)
                mDirListLog = wDirData.FullName
            Catch ex As Exception
                strMsg = ex.Message
                If strMsg.Length = 0 Then strMsg = "閲覧ログの出力先ディレクトリ設定中にエラーが発生しました。"
            End Try
            If strMsg.Length > 0 Then
                Return strMsg
            End If
        End If

        Return String.Empty

    End Function

#Region " Set Select Items "

    ''' <summary>
    ''' Reformats every Value code with the width of its kind, binds the grid and selects the first
    ''' row when the selection is unset or beyond the bound rows. The matching hidden field then
    ''' gets "0". An empty table returns before binding, so the grid keeps its old contents.
    ''' </summary>
    Public Sub SetSelectItems(ByRef pList As GridView, ByRef pTable As DataTable, ByVal intIndex As Integer)
        If pTable.Rows.Count < 1 Then Exit Sub

        Dim intPlace As Integer = 0
        If intIndex = TABLE_AREA_町丁目 Then
            intPlace = mPlaceCodeTown
        Else
            intPlace = mPlaceCodeWard
        End If

        Dim drwKar As DataRow
        For Each drwKar In pTable.Rows
            drwKar.Item("Value") = GetCodeValueSetting(drwKar.Item("Value").ToString, intPlace)
        Next

        pList.DataSource = pTable
        pList.DataBind()

        If 0 < pTable.Rows.Count And (pList.SelectedIndex = -1 Or pList.Rows.Count <= pList.SelectedIndex) Then
            pList.SelectedIndex = 0
            If intIndex = TABLE_AREA_町丁目 Then mTownSelectedIndex.Value = "0" Else mWardSelectedIndex.Value = "0"
        End If

    End Sub

#End Region

#Region "Show List"

    ''' <summary>
    ''' Runs a search over one ledger, or over every ledger in the personal way with bolAllEntry. It
    ''' loads settings and the lookup tables, checks the limits, reads the rows and lets
    ''' ShowList_SetList build the pages. intSampling holds the maximum count, the 1-based start and
    ''' the step. strLogData holds name and value pairs for the condition log. Success writes the
    ''' view and condition logs, saves the pages to the session and shows page 0; failure clears the
    ''' list. User messages go to pInfoMsg, system errors to the result.
    ''' </summary>
    Public Function ShowList( _
        ByVal strSQLWhere As String, _
        ByVal bolAllShow As Boolean, _
        ByVal bolAllEntry As Boolean, _
        ByVal intPageCount As Integer, _
        ByRef intSampling() As Integer, _
        ByRef strLogData() As String, _
        ByRef pInfoMsg As String, _
        Optional ByVal strCssNameAdd As String = "", _
        Optional ByVal strCssNameAddPage As String = "") As String

        ClearListSave()

        'データベース接続

        Dim bolResult As Boolean = True

        Dim strResultMsg As String = String.Empty
        Dim intMaxPage As Integer = 0
        Dim intFlagShow() As Integer = Nothing
        Dim intUsedCode() As Integer = Nothing
        Dim strMarkText() As String = Nothing

        Dim sqlConnection As SqlConnection = CreateConnection()
        strResultMsg = OpenConnection(sqlConnection)
        bolResult = (strResultMsg.Length = 0)
        ' Local time is the fallback when the server-time query below fails.
        Dim datExecuteTime As DateTime = DateTime.Now

        If bolResult Then
            Dim datTable As DataTable
            Dim strSql As String = "SELECT TOP 1 GetDate()AS[閲覧日時] FROM SENCOM;"
            ' Passing Nothing as the message discards any error of this time query.
            datTable = GetTable(strSql, sqlConnection, Nothing)
            If datTable IsNot Nothing Then
                If datTable.Rows.Count > 0 Then datExecuteTime = CDate(datTable.Rows(0)("閲覧日時"))
                datTable.Clear() : datTable.Dispose() : datTable = Nothing
            End If
        End If

        If bolResult Then
            ' Setting code 11 is received into intMaxPage and used below as the page limit.
            ' mDirListLog and mDateStyle are filled by the same call.
            intFlagShow = GetSettingDetailed(sqlConnection, False, strResultMsg, intMaxPage, Me.mDirListLog, Me.mDateStyle)
            bolResult = intFlagShow IsNot Nothing
        End If
        If bolResult Then
            ' The "* " mark is chosen from the configured DV and 十一条 flags before bolAllShow
            ' overrides them, so forcing all rows visible still marks them.
            ReDim strMarkText(intFlagShow.Length - 1)
            For iLoop As Integer = 0 To strMarkText.Length - 1
                strMarkText(iLoop) = String.Empty
                If mInspectWay = CODE_WAY_PERSONAL Then
                    Select Case iLoop
                        Case FLAG_SHOW_INDEX_DV該当, FLAG_SHOW_INDEX_十一条該当
                            If intFlagShow(iLoop) = FLAG_VIEW_DISPLAY Then strMarkText(iLoop) = "* "
                    End Select
                End If
                If bolAllShow And mInspectWay = CODE_WAY_PERSONAL Then
                    intFlagShow(iLoop) = FLAG_VIEW_DISPLAY
                End If
                ' Blank placeholders exist only in the inspection way; elsewhere an EMPTY setting
                ' hides the row instead.
                If mInspectWay <> CODE_WAY_INSPECTION Then
                    If intFlagShow(iLoop) = FLAG_VIEW_EMPTY Then intFlagShow(iLoop) = FLAG_VIEW_NONE
                End If
            Next
        End If

        ' The page limit applies only in the inspection way and only when it is set above 0. For
        ' example, a limit of 5 refuses the request once 5 pages have been viewed.
        If bolResult And mInspectWay = CODE_WAY_INSPECTION And intMaxPage > 0 And intPageCount >= intMaxPage Then
            pInfoMsg = "閲覧可能頁数を超えています。"
            bolResult = False
        End If

        If bolResult Then
            If mInspectWay = CODE_WAY_PERSONAL And bolAllEntry Then
                Dim wTable As DataTable = GetTableEntries(sqlConnection, strResultMsg)
                bolResult = (wTable IsNot Nothing)
                If bolResult Then
                    Try
                        ReDim intUsedCode(wTable.Rows.Count - 1)
                        For iLoop As Integer = 0 To intUsedCode.Length - 1
                            intUsedCode(iLoop) = CInt(wTable.Rows(iLoop)("Value"))
                        Next
                    Catch ex As Exception
                        bolResult = False
                        strResultMsg = ex.Message
                        If strResultMsg.Length = 0 Then strResultMsg = "使用する台帳の確認中にエラーが発生しました。"
                    Finally
                        wTable.Clear() : wTable.Dispose() : wTable = Nothing
                    End Try
                End If

            Else
                ' By default only the current ledger number is searched.
                ReDim intUsedCode(0)
                intUsedCode(0) = mEntryCount
            End If
        End If

        Dim intPageDataCount As Integer
        Dim alNumber As ArrayList = Nothing
        If bolResult Then
            ' Cap on records over all pages, counted in records rather than grid rows. For
            ' example, a limit of 1000 with 2 header rows allows 500.
            intPageDataCount = GetLimitRowDataCount() \ ColumnHeaderRowsCount
            alNumber = New ArrayList

            mListSave = New ArrayList
            mListPage = 0
            mListDataCount = 0
            ' Drops the rows merged by a previous search; ShowList_SetList adds each ledger's kept
            ' rows to it.
            Session.Remove(NAME_LIST_ALL_DATA)

            For iCount As Integer = 0 To intUsedCode.Length - 1
                Dim datChanges As DataTable = Nothing
                Dim datTown As DataTable = Nothing                              '町丁目コード
                Dim datTrans(TABLE_TRANS_属性) As DataTable
                Dim dvwTown As DataView = Nothing                               '町丁目コード
                Dim dtvTran(TABLE_TRANS_属性) As DataView                       '性別、続柄、属性
                Dim iTran As Integer

                Dim strListWhere As String = String.Empty                       'SQLWHERE文
                Dim datData As DataTable = Nothing                              'データテーブル
                If bolResult Then
                    ' Each ledger is read after ChangeUseDB with its number; the lookup tables are
                    ' then reloaded for that ledger.
                    strResultMsg = ChangeUseDB(intUsedCode(iCount), sqlConnection)
                    bolResult = strResultMsg.Length = 0
                End If

                If bolResult Then                        '削除等事由テーブル取得
                    datChanges = GetTableChanges(sqlConnection, strResultMsg)
                    bolResult = (datChanges IsNot Nothing)
                End If

                If bolResult Then
                    datTown = GetTableArea(sqlConnection, TABLE_AREA_町丁目, strResultMsg)
                    bolResult = (datTown IsNot Nothing)
                    If bolResult Then
                        dvwTown = New DataView(datTown)
                        dvwTown.Sort = "Value"
                    End If
                End If
                If bolResult Then
                    For iTran = 0 To datTrans.Length - 1                        '性別、続柄、属性テーブル取得
                        datTrans(iTran) = GetTableTranslate(sqlConnection, iTran, strResultMsg)
                        bolResult = (datTrans(iTran) IsNot Nothing)
                        If bolResult Then
                            dtvTran(iTran) = New DataView(datTrans(iTran))
                            dtvTran(iTran).Sort = "Value"
                        Else
                            Exit For    'ループを抜ける
                        End If
                    Next
                End If

                If bolResult Then strListWhere = GetAreaSqlWhere()              'SQLWHERE文取得
                If bolResult Then
                    ' Appended with AND, since GetAreaSqlWhere always starts with WHERE.
                    If strSQLWhere.Length > 0 Then
                        If strListWhere.Length = 0 Then
                            strListWhere = " WHERE "
                        Else
                            strListWhere &= " AND "
                        End If
                        strListWhere &= strSQLWhere
                    End If
                End If
                ' Inspection rows matching a hidden condition are removed in SQL, before counting.
                If bolResult And mInspectWay = CODE_WAY_INSPECTION Then
                    Dim strWhereAdd As String = GetListStateWhereSql(intFlagShow)
                    If strWhereAdd.Length > 0 Then strListWhere &= " AND " & strWhereAdd
                End If
                ' Inspection shows one ledger page at a time: the lowest ward, book and page group
                ' with matching rows is found and added to the filter.
                If bolResult And mInspectWay = CODE_WAY_INSPECTION Then    '選挙人カルテ（最初)の場所
                    Dim strWhere As String = GetListStateWhereSql(intFlagShow)
                    Dim strSql As String = "SELECT"
                    strSql &= " Min(CAST(d.[d_tou] AS Integer)) AS [投票区]"
                    strSql &= ",Min(CAST(d.[d_bo] AS Integer)) AS [簿冊]"
                    strSql &= ",Min(CAST(d.[d_pj] AS Integer)) AS [頁]"
                    strSql &= " FROM E_SENDAI d"
                    strSql &= strListWhere
                    If strWhere.Length > 0 Then
                        If strListWhere.Length = 0 Then
                            strSql &= " WHERE "
                        Else
                            strSql &= " AND "
                        End If
                        strSql &= strWhere
                    End If
                    strSql &= " GROUP BY d.[d_tou], d.[d_bo], d.[d_pj]"
                    strSql &= " ORDER BY CAST(d.[d_tou] AS Integer) ASC"
                    strSql &= ", CAST(d.[d_bo] AS Integer) ASC"
                    strSql &= ", CAST(d.[d_pj] AS Integer) ASC"
                    strSql &= ";"
                    Dim sqlTable As DataTable = GetTable(strSql, sqlConnection, strResultMsg)
                    bolResult = (sqlTable IsNot Nothing)
                    If bolResult AndAlso sqlTable.Rows.Count > 0 Then
                        ' Each number is turned back into code text of its width, or into IS NULL
                        ' for a group without a value.
                        strListWhere &= " AND d.[d_tou]" & ShowList_GetWhereValue(sqlTable.Rows(0)("投票区"), mPlaceCodeWard)
                        strListWhere &= " AND d.[d_bo]" & ShowList_GetWhereValue(sqlTable.Rows(0)("簿冊"), mPlaceNumBook)
                        strListWhere &= " AND d.[d_pj]" & ShowList_GetWhereValue(sqlTable.Rows(0)("頁"), mPlaceNumPage)
                    End If
                    sqlTable.Clear() : sqlTable.Dispose() : sqlTable = Nothing
                End If

                Dim intDataLimitCount As Integer = 0
                If bolResult Then
                    intDataLimitCount = CheckLimitDataGet(sqlConnection, strListWhere, pInfoMsg)
                    ' An overflow message from CheckLimitDataGet stops the search.
                    bolResult = (pInfoMsg.Length = 0)
                End If

                ' Only before anything is saved: sampling is checked against its requested maximum
                ' instead of the row count, unless it is Integer.MaxValue. For example, a maximum
                ' of 300 under a cap of 500 passes.
                If bolResult And mListDataCount = 0 Then
                    If mInspectWay = CODE_WAY_SAMPLING Then
                        If intSampling(0) <> Integer.MaxValue Then
                            intDataLimitCount = intSampling(0)
                        End If
                    End If
                    bolResult = ShowList_CheckDataCount(mListDataCount, intDataLimitCount, intPageDataCount, pInfoMsg)
                End If

                If bolResult Then                       '検索結果件数を取得、データテーブル作成
                    Dim strSql As String = ShowList_GetListSql(strListWhere, intUsedCode(iCount))
                    datData = GetTable(strSql, sqlConnection, strResultMsg)
                    bolResult = (datData IsNot Nothing)
                End If

                ' From the second ledger on, persons already listed are removed by personal number
                ' through a binary search of the sorted list, and the cap is checked again with
                ' the remaining rows.
                If bolResult AndAlso alNumber.Count > 0 Then
                    Dim iRow As Integer = 0
                    alNumber.Sort()
                    Do While iRow < datData.Rows.Count
                        If alNumber.BinarySearch(datData.Rows(iRow)("個人番号").ToString) >= 0 Then
                            datData.Rows.RemoveAt(iRow)
                        Else
                            iRow = iRow + 1
                        End If
                    Loop
                    bolResult = ShowList_CheckDataCount(mListDataCount, datData.Rows.Count, intPageDataCount, pInfoMsg)
                End If

                If bolResult Then   'リスト表示 
                    pInfoMsg = ShowList_SetList(datData, datChanges, datTown, dvwTown, datTrans, dtvTran, _
                                                intFlagShow, strMarkText, intSampling, intPageDataCount)
                    bolResult = (pInfoMsg.Length = 0)
                End If

                ' Personal numbers are collected only when several ledgers are searched.
                If bolResult And intUsedCode.Length > 1 Then
                    For i As Integer = 0 To datData.Rows.Count - 1
                        alNumber.Add(datData.Rows(i)("個人番号").ToString)
                    Next
                End If


                ' Every table of this ledger is released before the loop either continues or stops
                ' on failure.
                If datData IsNot Nothing Then datData.Clear() : datData.Dispose() : datData = Nothing


                For iTran = 0 To datTrans.Length - 1
                    If datTrans(iTran) IsNot Nothing Then
                        dtvTran(iTran).Dispose() : dtvTran(iTran) = Nothing
                        datTrans(iTran).Clear() : datTrans(iTran).Dispose() : datTrans(iTran) = Nothing
                    End If
                Next

                If datTown IsNot Nothing Then
                    dvwTown.Dispose() : dvwTown = Nothing
                    datTown.Clear() : datTown.Dispose() : datTown = Nothing
                End If
                If datChanges IsNot Nothing Then datChanges.Clear() : datChanges.Dispose() : datChanges = Nothing
                If bolResult = False Then Exit For
            Next
        End If

        ' An empty result is only a message; bolResult stays True, so the empty list is still
        ' saved and logged.
        If bolResult AndAlso mListDataCount < 1 Then
            pInfoMsg = "表示する情報がありません。"
        End If

        CloseConnection(sqlConnection)
        sqlConnection = Nothing

        If bolResult Then
            ' The view log for the first page is written before the condition log, and a failure
            ' of the first skips the second.
            strResultMsg = WriteListLog(mListPage)
            If strResultMsg.Length < 1 Then strResultMsg = WriteConditionLog(strLogData, datExecuteTime)
        End If

        If bolResult Then
            SaveListSave()
        Else
            ' Failure clears the grid, the in-memory pages and the session paging keys.
            ClearList()
        End If

        If bolResult Then
            mList.PageIndex = 0

            ' The pager appears only with more than one page; the list starts on page 0, so Prev
            ' starts disabled.
            If mListSave.Count > 1 Then
                mPagerBase.Visible = True
                mListBase.CssClass = "cssDivListBasePage"
                If strCssNameAddPage.Length > 0 Then mListBase.CssClass &= " " & strCssNameAddPage
                mPagerPrev.Enabled = False
                mPagerNext.Enabled = True
                SetButtonCssClass(mPagerPrev)
                SetButtonCssClass(mPagerNext)
            Else
                mPagerBase.Visible = False
                mListBase.CssClass = "cssDivListBase"
                If strCssNameAdd.Length > 0 Then mListBase.CssClass &= " " & strCssNameAdd
            End If
        End If

        Return strResultMsg
    End Function

    ''' <summary>
    ''' Tests whether adding intNewCount records keeps the total within the cap. On overflow it sets
    ''' the message and resets the caller's running count to 0. For example, 480 + 30 against 500
    ''' fails.
    ''' </summary>
    Private Function ShowList_CheckDataCount(ByRef intNowCount As Integer, ByRef intNewCount As Integer, ByRef intLimitCount As Integer, ByRef pInfoMsg As String) As Boolean
        Dim bolResult As Boolean = (intNowCount + intNewCount <= intLimitCount)
        If bolResult = False Then
            pInfoMsg = "検索結果が " & intLimitCount.ToString("#,0", CultureInfo.InvariantCulture) & " 件を超えています。検索条件を確認してください。"
            intNowCount = 0
        End If
        Return bolResult
    End Function

    Private Function ShowList_GetListSql(ByRef strSqlWhere As String, ByRef intEntryCount As Integer) As String

        Return GetDataSql(strSqlWhere, True, True, False, intEntryCount)

    End Function

    Private Function ShowList_GetWhereValue(ByRef pValue As Object, ByRef Place As Integer) As String
        ' A NULL group value becomes IS NULL, since comparing with = would match nothing.
        If IsDBNull(pValue) Then
            Return " IS NULL"
        End If
        Return "='" & GetCodeValueSetting(pValue.ToString, Place) & "'"
    End Function

    ''' <summary>
    ''' Walks the rows to save one entry per listed record, into pages of PageSize \
    ''' ColumnHeaderRowsCount records each. A landing that is not saved yet gets a blank entry if it
    ''' is EMPTY; then the scan moves forward, wrapping, to the next unsaved DISPLAY row and saves
    ''' it. Sampling steps by intCount(2) from intCount(1), with up to intCount(0) records. Example:
    ''' 10 rows, start 3, step 4, maximum 3 save rows 2, 6 and 0. The kept rows go to the session
    ''' for paging.
    ''' </summary>
    Private Function ShowList_SetList(ByRef dtlData As DataTable, ByRef dtlChanges As DataTable, ByRef dtlTown As DataTable, ByRef dvwTown As DataView, ByRef dtlTrans() As DataTable, ByRef dvwTrans() As DataView, ByRef intFlagShow() As Integer, ByRef strMarkText() As String, ByVal intCount() As Integer, ByRef intLimitDataCount As Integer) As String
        Dim returnMsg As String = String.Empty

        Dim numRows As Integer
        Dim idxTable As Integer

        Dim datStart As Integer
        Dim datCount As Integer

        Dim bolViewSave As Boolean() 'データを表示させるか否か
        Dim lstSaved As New List(Of Integer) ' the rows whose entries were saved, in walk order
        Dim intViewFlag As Integer() 'データを表示させるか否か

        Dim FormatJP As DateTimeFormatInfo
        Dim FormatGG As DateTimeFormatInfo

        If dtlData.Rows.Count < 1 Then Return String.Empty

        If (mInspectWay = CODE_WAY_SAMPLING) Then
            ' In sampling a step longer than the data fails. A start beyond the data is wrapped,
            ' so 10 rows with start 23 give 3.
            If dtlData.Rows.Count < intCount(2) Then
                Return "抽出間隔が大きすぎます。"
            ElseIf dtlData.Rows.Count < intCount(1) Then
                Do While intCount(1) >= dtlData.Rows.Count
                    intCount(1) -= dtlData.Rows.Count
                Loop
            End If
        End If

        FormatJP = GetFormatJP()
        FormatGG = GetFormatGG()

        '抽出開始位置、抽出間隔、抽出終了位置（最大件数）をセット
        If mInspectWay <> CODE_WAY_SAMPLING Then
            ' Without sampling every row is taken in order: no maximum, start 0 and step 1. These
            ' writes reach the caller's intSampling array, since arrays are passed as references.
            intCount(0) = Integer.MaxValue
            intCount(1) = 0
            intCount(2) = 1
        Else
            ' The start is converted from 1-based to 0-based.
            intCount(1) -= 1
            If intCount(1) < 0 Then
                intCount(1) = 0
            End If
        End If

        '表示対象データ数をセット
        datCount = dtlData.Rows.Count

        '表示件数を初期化
        numRows = 0

        '表示対象データ数だけ、ビット値を立てる
        ReDim bolViewSave(datCount - 1)
        For idxTable = 0 To bolViewSave.Length - 1
            bolViewSave(idxTable) = False
        Next

        '表示制御用データ作成
        ReDim intViewFlag(dtlData.Rows.Count - 1)
        For iRowCount As Integer = 0 To dtlData.Rows.Count - 1
            intViewFlag(iRowCount) = FLAG_VIEW_DISPLAY
            For iFlag As Integer = 0 To intFlagShow.Length - 1
                ' Flags are tested in index order, and the first NONE or EMPTY hit decides the
                ' row; a DISPLAY hit does not stop the scan.
                If CBool(dtlData.Rows(iRowCount)("条件該当" & iFlag.ToString)) = True Then
                    Select Case intFlagShow(iFlag)
                        Case FLAG_VIEW_NONE : intViewFlag(iRowCount) = FLAG_VIEW_NONE : Exit For
                        Case FLAG_VIEW_EMPTY : intViewFlag(iRowCount) = FLAG_VIEW_EMPTY : Exit For
                    End Select
                End If
            Next
            ' A NONE row saves nothing, and a walk whose step shares a factor with the row count
            ' may never land on it, so it is left out of datCount from the start.
            If intViewFlag(iRowCount) = FLAG_VIEW_NONE Then datCount -= 1
        Next

        '表示終了位置（最大件数）をデータ数に合わせる
        If intCount(0) > datCount Then intCount(0) = datCount

        '表示開始位置（現在の位置）設定
        datStart = intCount(1) - intCount(2)
        ' datStart sits one step before the start, so the first step lands on the start row.
        Dim iTableIndex As Integer = datStart

        '抽出順の設定
        Dim bolResult As Boolean = True

        Do While (numRows < datCount And numRows < intCount(0)) And bolResult
            '表示「位置」取得

            datStart += intCount(2) '開始位置取得
            ' Wraps the landing position, so 10 rows and position 12 give row 2.
            Do While datStart >= dtlData.Rows.Count
                datStart -= dtlData.Rows.Count
            Loop
            iTableIndex = datStart

            ' A landing on a row that must not be shown is still used up. FLAG_VIEW_EMPTY saves a
            ' blank entry and datCount drops by one so the loop bound shrinks with it;
            ' FLAG_VIEW_NONE saves nothing and is already out of datCount.
            If bolViewSave(iTableIndex) = False And (Not intViewFlag(iTableIndex) = FLAG_VIEW_DISPLAY) Then
                If intViewFlag(iTableIndex) = FLAG_VIEW_EMPTY Then
                    '空白データ作成
                    bolResult = mListDataCount < intLimitDataCount
                    If bolResult Then
                        ShowList_SetList_SaveEmptyRow(dtlData.Rows(iTableIndex))
                        lstSaved.Add(iTableIndex)
                        mListDataCount += 1
                    End If
                End If
                If bolResult Then
                    bolViewSave(iTableIndex) = True
                    If intViewFlag(iTableIndex) = FLAG_VIEW_EMPTY Then datCount -= 1
                End If
            End If

            'データがなくなるか町丁目テーブル１巡まで
            Dim resetCount As Integer = 0
            ' Moves from the landing to the next unsaved DISPLAY row, wrapping to row 0 at most
            ' twice so a full table cannot loop forever.
            Do While (bolViewSave(iTableIndex) = True Or (Not intViewFlag(iTableIndex) = FLAG_VIEW_DISPLAY)) _
                    And resetCount < 2 And bolResult
                '表示「位置」取得
                iTableIndex = iTableIndex + 1
                If iTableIndex = dtlData.Rows.Count Then
                    iTableIndex = 0
                    resetCount = resetCount + 1
                End If
            Loop

            If bolViewSave(iTableIndex) = False And bolResult Then
                '表示件数
                bolResult = mListDataCount < intLimitDataCount
                If bolResult Then
                    ShowList_SetList_SetTranslate(dtlData.Rows(iTableIndex), dtlTown, dvwTown, dtlTrans, dvwTrans)
                    ShowList_SetList_SaveDataRow(dtlData.Rows(iTableIndex), strMarkText, dtlChanges, FormatJP, FormatGG)
                    lstSaved.Add(iTableIndex)
                    mListDataCount += 1
                End If
                '表示対象
                If intViewFlag(iTableIndex) = FLAG_VIEW_DISPLAY Then
                    bolViewSave(iTableIndex) = True
                    numRows += 1
                End If
            End If
            ' On overflow the running count is reset, as ShowList_CheckDataCount does.
            If bolResult = False AndAlso mListDataCount >= intLimitDataCount Then
                returnMsg = "検索結果が " & intLimitDataCount.ToString("#,0", CultureInfo.InvariantCulture) & " 件を超えています。検索条件を確認してください。"
                mListDataCount = 0
            End If
        Loop

        If mListSave.Count > 0 And bolResult Then
            ' Clears the grid and stamps the time into the current page's keys before its rows are
            ' bound below.
            WriteSaveData(CType(mListSave(mListPage), ArrayList))
        End If

        ' After the walk only the rows whose entries were saved stay, in the order the walk saved
        ' them (a wrapped sampling walk is not in table order), so that FilteringDataPerPage pairs
        ' them with the saved entries page by page. EMPTY rows carry "*EMPTY*" in column 0, which
        ' EditMainListPageData uses to blank them.
        Dim dtlWalk As DataTable = dtlData.Clone
        For Each iRowCount As Integer In lstSaved
            ' The marker goes into column 0 of the source row before it is imported, so the copy
            ' carries it.
            If intViewFlag(iRowCount) = FLAG_VIEW_EMPTY Then dtlData.Rows(iRowCount)(0) = "*EMPTY*"
            dtlWalk.ImportRow(dtlData.Rows(iRowCount))
        Next
        dtlWalk.AcceptChanges()
        dtlData = dtlWalk

        ' The kept rows, after those of the ledgers read before in this ShowList, the mark texts and
        ' the reason table go to the session because FilteringDataPerPage and EditMainListPageData
        ' read them back on later page changes.
        Dim dtlAll As DataTable = dtlData.Copy
        ' Rows of later ledgers are appended after those already in the session, keeping the same
        ' order as the entries in mListSave.
        If Session.Contents(NAME_LIST_ALL_DATA) IsNot Nothing Then dtlAll = CType(Session.Contents(NAME_LIST_ALL_DATA), DataTable) : dtlAll.Merge(dtlData)
        Session.Add(NAME_LIST_ALL_DATA, dtlAll)
        Session.Add(NAME_LIST_MARKTEXT, strMarkText)

        ' A copy is stored because ShowList disposes dtlChanges after this ledger.
        Session.Add(NAME_LIST_DTLCHANGES, dtlChanges.Copy)

        FilteringDataPerPage(0, dtlAll)
        BindMainList()

        Return returnMsg
    End Function

    Private Sub ShowList_SetList_SaveEmptyRow(ByRef dtrRow As DataRow)
        ' A blank entry keeps only ward, book and page. Slot 0 stays empty, so WriteListLog skips
        ' it and WriteSaveData does not stamp it.
        ShowList_SetList_SaveDataRow(True, dtrRow, Nothing, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Fills the town, gender, relation and attribute texts from the code columns. A code not found
    ''' leaves its text empty. Any exception, such as a missing code column, is swallowed and stops
    ''' the remaining lookups.
    ''' </summary>
    Private Sub ShowList_SetList_SetTranslate(ByRef dtrRow As DataRow, ByRef dtlTown As DataTable, ByRef dvwTown As DataView, ByRef dtlTrans() As DataTable, ByRef dvwTrans() As DataView)

        Try
            Dim iLoop As Integer = dvwTown.Find(dtrRow("町丁目コード"))
            If iLoop >= 0 Then
                dtrRow("町丁目") = dtlTown.Rows(iLoop).Item("Text")
            End If

            iLoop = dvwTrans(TABLE_TRANS_性別).Find(dtrRow("性別コード"))
            If iLoop >= 0 Then dtrRow("性別") = dtlTrans(TABLE_TRANS_性別).Rows(iLoop).Item("Text")

            iLoop = dvwTrans(TABLE_TRANS_続柄).Find(dtrRow("続柄コード"))
            If iLoop >= 0 Then dtrRow("続柄") = dtlTrans(TABLE_TRANS_続柄).Rows(iLoop).Item("Text")

            iLoop = dvwTrans(TABLE_TRANS_属性).Find(dtrRow("属性コード"))
            If iLoop >= 0 Then dtrRow("属性") = dtlTrans(TABLE_TRANS_属性).Rows(iLoop).Item("Text")
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Appends one entry to the last page, starting a new page when that one is full. The text
    ''' table is allocated empty at header rows by grid columns, and the key holds the time as
    ''' HHmmss (a time of 14:05:09 gives "140509"), ledger, ward, book, page and line.
    ''' </summary>
    Private Sub ShowList_SetList_SaveDataRow(ByRef bolEmpty As Boolean, ByRef dtrRow As DataRow, ByRef strMarkText() As String, ByRef dtlChanges As DataTable, ByRef FormatJP As DateTimeFormatInfo, ByRef FormatGG As DateTimeFormatInfo)

        ShowList_SetList_SaveDataRow_SetSaveTable()
        Dim alValue As ArrayList = CType(mListSave(mListSave.Count - 1), ArrayList)
        Dim wTable(ColumnHeaderRowsCount - 1, mList.Columns.Count - 1) As String
        Dim wKey(5) As String

        If bolEmpty = False Then
            Try
                wKey(TAG_INDEX_閲覧時刻) = CDate(dtrRow("閲覧日時")).ToString("HHmmss", FormatGG)
            Catch ex As Exception
                ' An unreadable 閲覧日時 value falls back to the web server's current time.
                wKey(TAG_INDEX_閲覧時刻) = Now.ToString("HHmmss", FormatGG)
            End Try
            wKey(TAG_INDEX_台帳番号) = dtrRow("台帳番号").ToString
        End If
        wKey(TAG_INDEX_投票区) = dtrRow("投票区").ToString
        wKey(TAG_INDEX_簿冊番号) = dtrRow("簿冊番号").ToString
        wKey(TAG_INDEX_頁番号) = dtrRow("頁番号").ToString
        If bolEmpty = False Then
            wKey(TAG_INDEX_行番号) = dtrRow("行番号").ToString
        End If

        alValue.Add(wTable)
        alValue.Add(wKey)
    End Sub

    Private Sub ShowList_SetList_SaveDataRow(ByRef dtrRow As DataRow, ByRef strMarkText() As String, ByRef dtlChanges As DataTable, ByRef FormatJP As DateTimeFormatInfo, ByRef FormatGG As DateTimeFormatInfo)
        ShowList_SetList_SaveDataRow(False, dtrRow, strMarkText, dtlChanges, FormatJP, FormatGG)
    End Sub

    ''' <summary>
    ''' Formats a date as Japanese era text in the style of mDateStyle. INITIAL_DOT replaces the
    ''' four named eras with one letter and passes any other era to
    ''' CulJP.ReplaceEra2019NameJpToAlpha. The two-character styles keep the era text, with dots or
    ''' with 年月日. Case Else, which includes the default ONECHAR_DOT, keeps the first character of
    ''' the era and everything after the slash.
    ''' </summary>
    Private Function ShowList_SetList_SaveDataRow_GetDateText(ByRef DateValue As DateTime, ByRef FormatJP As DateTimeFormatInfo) As String

        Select Case mDateStyle
            Case FLAG_DATE_INITIAL_DOT
                Dim strYear As String = ToJP(DateValue, "ggyy.MM.dd", True)
                If strYear.IndexOf("明治") >= 0 Then
                    ShowList_SetList_SaveDataRow_GetDateText = strYear.Replace("明治", "M")
                ElseIf strYear.IndexOf("大正") >= 0 Then
                    ShowList_SetList_SaveDataRow_GetDateText = strYear.Replace("大正", "T")
                ElseIf strYear.IndexOf("昭和") >= 0 Then
                    ShowList_SetList_SaveDataRow_GetDateText = strYear.Replace("昭和", "S")
                ElseIf strYear.IndexOf("平成") >= 0 Then
                    ShowList_SetList_SaveDataRow_GetDateText = strYear.Replace("平成", "H")
                Else
                    ShowList_SetList_SaveDataRow_GetDateText = CulJP.ReplaceEra2019NameJpToAlpha(strYear)
                End If
            Case FLAG_DATE_TOWCHAR_DOT
                ShowList_SetList_SaveDataRow_GetDateText = ToJP(DateValue, "ggyy.MM.dd", True)
            Case FLAG_DATE_TOWCHAR_TEXT
                ShowList_SetList_SaveDataRow_GetDateText = ToJP(DateValue, "ggy年M月d日", True)
            Case Else
                Dim strYear As String = ToJP(DateValue, "gg/yy.MM.dd", True)
                ShowList_SetList_SaveDataRow_GetDateText = strYear.Substring(0, 1) & strYear.Substring(strYear.IndexOf("/"c) + 1)
        End Select

    End Function

    ''' <summary>
    ''' Opens a new page when there is none yet or the last one holds a full page of records. For
    ''' example, PageSize 24 with 2 header rows allows 12 records, so the 13th starts a page.
    ''' </summary>
    Private Sub ShowList_SetList_SaveDataRow_SetSaveTable()
        Dim bolTdSet As Boolean = True
        If mListSave.Count > 0 AndAlso CType(mListSave(mListSave.Count - 1), ArrayList).Count \ 2 < (mList.PageSize \ ColumnHeaderRowsCount) Then
            bolTdSet = False
        End If
        If bolTdSet Then mListSave.Add(New ArrayList)
    End Sub

#End Region

#Region "Write Log"

    ''' <summary>
    ''' Appends one line to SC&lt;apply day&gt;_&lt;apply count&gt;_&lt;inspect count&gt;.log in
    ''' Shift-JIS. The line holds the three name parts, the start day, the execution time, the
    ''' ledger number and the condition pairs. Even elements are condition names and are bracketed
    ''' in place, so {"町丁目","001"} is written as "[町丁目],001" and the caller's array keeps the
    ''' brackets. Logging off or no conditions writes nothing.
    ''' </summary>
    Private Function WriteConditionLog(ByVal strData() As String, ByRef datTime As DateTime) As String
        Dim strError As String
        Dim strData1 As String()
        Dim strFilePath As String

        If Not IsLogger() Then Return String.Empty
        If strData Is Nothing Then Return String.Empty
        If strData.Length < 1 Then Return String.Empty

        strError = SetLogDir()
        If strError.Length > 0 Then Return strError

        For ii As Integer = 0 To strData.Length - 1 Step 2
            strData(ii) = "[" & strData(ii) & "]"
        Next
        ReDim strData1(2)
        strData1(0) = mApplyDayString
        strData1(1) = mApplyCount.ToString("000")
        strData1(2) = mInspectCount.ToString("000")
        strFilePath = Path.Combine(mDirListLog, "SC" & String.Join("_", strData1) & ".log")

        Try
            Using objWriter As StreamWriter = New StreamWriter(strFilePath, True, System.Text.Encoding.GetEncoding("shift-jis"))
                objWriter.WriteLine(String.Join(",", strData1) & "," & mStartDayString & "," & datTime.ToString("HHmmss", GetFormatGG()) & "," & mEntryCount.ToString & "," & String.Join(",", strData))
                objWriter.Close()
            End Using
        Catch Ex As Exception
            strError = Ex.Message
            If strError.Length = 0 Then strError = "抽出条件ログの出力中にエラーが発生しました。"
        End Try

        Return strError

    End Function

    ''' <summary>
    ''' Appends one line per non-blank entry of the given page to &lt;apply day&gt;_&lt;apply
    ''' count&gt;_&lt;inspect count&gt;.log. A page index beyond the saved pages writes nothing, and
    ''' mListSave must not be Nothing.
    ''' </summary>
    Private Function WriteListLog(ByVal wPageIndex As Integer) As String
        Dim strError As String
        Dim strData1 As String()
        Dim strFilePath As String

        If Not IsLogger() Then Return String.Empty
        If mListSave.Count - 1 < wPageIndex Then Return String.Empty

        strError = SetLogDir()
        If strError.Length > 0 Then Return strError

        ReDim strData1(2)
        strData1(0) = mApplyDayString
        strData1(1) = mApplyCount.ToString("000")
        strData1(2) = mInspectCount.ToString("000")
        strFilePath = Path.Combine(mDirListLog, String.Join("_", strData1) & ".log")

        Try
            Using objWriter As StreamWriter = New StreamWriter(strFilePath, True, System.Text.Encoding.GetEncoding("shift-jis"))
                Dim alData As ArrayList
                Dim wRow As Integer
                Dim strTd As String()
                alData = CType(mListSave(wPageIndex), ArrayList)
                ' Stepping by 2 visits each record once, and the key array is read at the odd item
                ' that follows each text table.
                For wRow = 0 To alData.Count - 2 Step 2
                    strTd = CType(alData(wRow + 1), String())
                    ' Blank entries have an empty slot 0 and are not logged.
                    If Not String.IsNullOrEmpty(strTd(0)) Then
                        objWriter.WriteLine(String.Join(",", strData1) & "," & mStartDayString & "," & String.Join(",", strTd))
                    End If
                Next
                objWriter.Close()
            End Using
        Catch Ex As Exception
            strError = "閲覧ログの出力中にエラーが発生しました。(" & Ex.Message & ")"
        End Try

        Return strError
    End Function

#End Region


#Region " Sampling Show List "

    ''' <summary>
    ''' Shows a caller's table directly as one page, without saving paging to the session. The
    ''' layout is loaded as for inspection, so 行番号 is not split. mEntryDay is set to now, which is
    ''' the day ages are computed against. The rows need 台帳番号, 投票区, 簿冊番号, 頁番号 and 行番号 for the key
    ''' entries. The caller's table is cleared and disposed before the result is returned.
    ''' </summary>
    Public Function ShowSampleList(ByVal wSampleTable As DataTable) As String

        Dim pInfoMsg As String = String.Empty

        Dim bolResult As Boolean = True

        Dim pConnection As SqlConnection = CreateConnection()

        pInfoMsg = OpenConnection(pConnection)

        bolResult = (pInfoMsg.Length = 0)

        If bolResult Then
            ' リストレイアウト設定の読み込み
            pInfoMsg = SetListLayout(pConnection, STATE_INSPECTION)
            bolResult = (pInfoMsg.Length = 0)
        End If
        If bolResult Then
            ' Fills only mDateStyle; the other outputs go to temporaries made from the literals.
            GetSettingDetailed(pConnection, False, pInfoMsg, Integer.MinValue, Nothing, mDateStyle)
            bolResult = (pInfoMsg.Length = 0)
        End If

        Dim datChanges As DataTable
        Dim dtfFormatGG As DateTimeFormatInfo
        Dim dtfFormatJP As DateTimeFormatInfo
        Dim ExecNow As DateTime

        If bolResult Then
            ExecNow = DateTime.Now
            dtfFormatJP = GetFormatJP()
            dtfFormatGG = GetFormatGG()

            mListSave = New ArrayList
            mListPage = 0
            mListDataCount = 0

            ' LoginClear runs before mEntryDay is set, so the age reference is not cleared
            ' afterwards.
            LoginClear()
            mEntryDay = ExecNow

            datChanges = GetTableChanges(pConnection, pInfoMsg)

            For numRow As Integer = 0 To wSampleTable.Rows.Count - 1
                ShowList_SetList_SaveDataRow(wSampleTable.Rows(numRow), Nothing, datChanges, dtfFormatJP, dtfFormatGG)
            Next
            If mListSave.Count > 0 Then WriteSaveData(CType(mListSave(mListPage), ArrayList))

            ' All sample rows are passed and filtered against the entries built just above, so
            ' rows beyond the first page are dropped.
            FilteringDataPerPage(0, wSampleTable)
            BindMainList()

            ' The in-memory pages are discarded at once, since nothing was saved to the session
            ' for paging.
            ClearListSave()

            wSampleTable.Clear()
            wSampleTable.Dispose()
            wSampleTable = Nothing

            If datChanges IsNot Nothing Then
                datChanges.Clear()
                datChanges.Dispose()
                datChanges = Nothing
            End If
        End If

        CloseConnection(pConnection)
        pConnection = Nothing

        Return pInfoMsg

    End Function

#End Region

    ''' <summary>
    ''' Empties the grid, reads the database server time (or local time when that fails) and writes
    ''' it as HHmmss into the time slot of every non-blank key on the page. The key arrays are
    ''' shared with mListSave, so WriteListLog then logs this time. Blank entries are left
    ''' untouched.
    ''' </summary>
    Private Sub WriteSaveData(ByRef pDataSave As ArrayList)
        ClearList(False)

        Dim sqlConnection As SqlConnection = CreateConnection()
        Dim sqlTable As DataTable
        Dim datExecuteTime As DateTime = Now
        Dim strSql As String = "SELECT TOP 1 GetDate()AS[閲覧日時] FROM SENCOM;"
        sqlTable = GetTable(strSql, sqlConnection, Nothing)
        If sqlTable IsNot Nothing Then
            If sqlTable.Rows.Count > 0 Then datExecuteTime = CDate(sqlTable.Rows(0)("閲覧日時"))
            sqlTable.Clear() : sqlTable.Dispose() : sqlTable = Nothing
        End If
        sqlConnection.Dispose() : sqlConnection = Nothing

        Dim datWrite As String = datExecuteTime.ToString("HHmmss", GetFormatGG)

        Dim bolTdSet As Boolean
        Dim wTR As String()
        For iCount As Integer = 0 To pDataSave.Count - 1 Step 2
            bolTdSet = True
            With mList
                ' The grid was just emptied, so this bound holds for every entry and every key on
                ' the page is stamped.
                bolTdSet = (.Rows.Count - ColumnHeaderRowsCount) < .PageSize
            End With
            If bolTdSet = False Then Exit For
            wTR = CType(pDataSave(iCount + 1), String())
            If wTR(0) IsNot Nothing Then
                If wTR(0).Length > 0 Then
                    wTR(0) = datWrite
                End If
            End If
        Next
    End Sub

#Region "Make List Data"

    ''' <summary>
    ''' Shapes page rows for binding. Address columns are renamed to full-width digit names and the
    ''' composite, age, reason and destination columns are added. Blank-marked rows get their string
    ''' values emptied and are skipped. The composites join the integer values of ward, book, page
    ''' and line, so "001","02","3","15" gives "1-2-3-15", and a value that does not parse leaves
    ''' its part empty. Marks and reasons come from session copies stored by ShowList_SetList.
    ''' </summary>
    Public Sub EditMainListPageData(ByVal wTableDat As DataTable)

        wTableDat.Columns("現住所1").ColumnName = "現住所１"
        wTableDat.Columns("現住所2").ColumnName = "現住所２"

        wTableDat.Columns("異動先住所1").ColumnName = "異動先住所１"
        wTableDat.Columns("異動先住所2").ColumnName = "異動先住所２"

        wTableDat.Columns.Add("行番号区簿頁行", GetType(String))
        wTableDat.Columns.Add("行番号区頁行", GetType(String))
        wTableDat.Columns.Add("行番号区簿", GetType(String))
        wTableDat.Columns.Add("行番号頁行", GetType(String))
        wTableDat.Columns.Add("行番号区", GetType(String))
        wTableDat.Columns.Add("行番号簿", GetType(String))
        wTableDat.Columns.Add("行番号頁", GetType(String))
        wTableDat.Columns.Add("行番号行", GetType(String))
        wTableDat.Columns.Add("年齢", GetType(String))
        wTableDat.Columns.Add("異動日", GetType(String))
        wTableDat.Columns.Add("異動事由", GetType(String))
        wTableDat.Columns.Add("異動先自治体", GetType(String))

        Dim StrMarkText() As String = CType(Session.Contents(NAME_LIST_MARKTEXT), String())

        Dim dtlChanges As DataTable = CType(Session.Contents(NAME_LIST_DTLCHANGES), DataTable)

        Dim FormatJP As DateTimeFormatInfo = GetFormatJP()
        Dim FormatGG As DateTimeFormatInfo = GetFormatGG()
        For Each rowDat As DataRow In wTableDat.Rows
            If rowDat(0).ToString = "*EMPTY*" Then
                For iCol As Integer = 0 To wTableDat.Columns.Count - 1
                    ' Only values that are currently strings are emptied; DBNull cells, including
                    ' the new columns, stay DBNull.
                    If rowDat(iCol).GetType Is GetType(String) Then rowDat(iCol) = ""
                Next
                Continue For
            End If

            Dim strHeaders(3) As String
            Dim strHeaderName As String
            For ii As Integer = 0 To strHeaders.Length - 1
                Dim intHeader As Integer
                Select Case ii
                    Case 0 : strHeaderName = "投票区"
                    Case 1 : strHeaderName = "簿冊番号"
                    Case 2 : strHeaderName = "頁番号"
                    Case Else : strHeaderName = "行番号"
                End Select
                Dim strHeaderText As String = rowDat(strHeaderName).ToString
                If TryIntegerParse(strHeaderText, FormatGG, intHeader) Then
                    strHeaders(ii) = intHeader.ToString
                Else
                    strHeaders(ii) = String.Empty
                End If
            Next
            rowDat("行番号区簿頁行") = strHeaders(0) & "-" & strHeaders(1) & "-" & strHeaders(2) & "-" & strHeaders(3)
            rowDat("行番号区頁行") = strHeaders(0) & "-" & strHeaders(2) & "-" & strHeaders(3)
            rowDat("行番号区簿") = strHeaders(0) & "-" & strHeaders(1)
            rowDat("行番号頁行") = strHeaders(2) & "-" & strHeaders(3)
            rowDat("行番号区") = strHeaders(0)
            rowDat("行番号簿") = strHeaders(1)
            rowDat("行番号頁") = strHeaders(2)
            rowDat("行番号行") = strHeaders(3)
            ' 行番号 itself is overwritten with the bare line number.
            rowDat("行番号") = strHeaders(3)

            Dim strValue As String = rowDat("生年月日").ToString
            Dim datBirthday As DateTime
            Dim bolHasDate As Boolean = TryDateParse(strValue, FormatGG, datBirthday)
            If bolHasDate Then
                Dim intAge As Integer = mEntryDay.Year - datBirthday.Year
                ' And binds tighter than Or, so the age drops by one when the birthday is later in
                ' the same month or falls in a later month. For example, a birthday on month 6 day
                ' 20 and an entry day of month 6 day 19 give one year less.
                If mEntryDay.Month = datBirthday.Month And mEntryDay.Day < datBirthday.Day Or mEntryDay.Month < datBirthday.Month Then intAge = intAge - 1
                rowDat("年齢") = intAge.ToString
            End If
            ' The birth date is reformatted only after the age is computed, since the age needs
            ' the original parse.
            strValue = rowDat("生年月日").ToString
            Dim datTempData As DateTime
            If TryDateParse(strValue, FormatGG, datTempData) Then
                rowDat("生年月日") = ShowList_SetList_SaveDataRow_GetDateText(datTempData, FormatJP)
            End If

            If Not IsNothing(StrMarkText) Then
                ' Only the first condition hit adds its mark, and a hit with an empty mark still
                ' ends the loop.
                For iCnt As Integer = 0 To StrMarkText.Length - 1
                    If CBool(rowDat("条件該当" & iCnt.ToString)) = True Then
                        rowDat("生年月日") = StrMarkText(iCnt) & rowDat("生年月日").ToString
                        Exit For
                    End If
                Next
            End If

            If Not IsNothing(dtlChanges) Then
                ' Uses only the highest-priority reason, and always reads element 0, which
                ' GetChangesText guarantees.
                Dim tmpChanges As ArrayList = GetChangesText(rowDat, dtlChanges, True, FormatJP, FormatGG)
                Dim tmpValue As String() = CType(tmpChanges(0), String())
                rowDat("異動日") = tmpValue(1)
                rowDat("異動事由") = tmpValue(0)
            End If

            ' The destination column receives the raw code, not a name.
            rowDat("異動先自治体") = rowDat("異動先自治体コード")

        Next

    End Sub

    ''' <summary>
    ''' Keeps only the rows of pPageIndex from the all-data table. It relies on that table holding
    ''' one row per saved entry, in entry order across pages; for example, pages of 12, 12 and 5
    ''' entries keep rows 12 to 23 for page 1. It works on a copy, shapes it with
    ''' EditMainListPageData and stores it as the page data that BindMainList reads.
    ''' </summary>
    Private Sub FilteringDataPerPage(ByVal pPageIndex As Integer, Optional ByVal pTableDat As DataTable = Nothing)

        Dim pData As DataTable
        If IsNothing(pTableDat) Then pData = CType(Session.Contents(NAME_LIST_ALL_DATA), DataTable).Copy Else pData = pTableDat.Copy
        Dim intRow As Int32 = 0
        For intPage As Integer = 0 To mListSave.Count - 1
            Dim wData As ArrayList = CType(mListSave(intPage), ArrayList)
            Dim intPageCount As Int32 = wData.Count \ 2
            For intData As Integer = 0 To intPageCount - 1
                If Not intPage = pPageIndex Then
                    ' Delete only marks the row, so the row numbers stay stable until
                    ' AcceptChanges.
                    pData.Rows(intRow).Delete()
                End If
                intRow += 1
            Next
        Next
        pData.AcceptChanges()

        EditMainListPageData(pData)
        Session.Add(NAME_LIST_PAGE_DATA, pData.Copy)

    End Sub

    ''' <summary>
    ''' Builds one template column for each layout column, from 1 to the largest l_col, with the
    ''' column's items stacked by l_row for both header and item templates. Each column is its
    ''' widest item plus 4, or 104 when it has none; for example, items 80 and 60 wide give 84. Item
    ''' height is the largest l_takasa of the whole layout, or 18. It does nothing until page data
    ''' exists, and it needs the layout table that SetListLayout stored.
    ''' </summary>
    Public Sub BindMainList()

        If IsNothing(Session.Contents(NAME_LIST_PAGE_DATA)) Then
            Exit Sub
        End If

        mList.Columns.Clear()

        '列の数を取得
        Dim wLayout As DataTable = CType(Session.Contents(NAME_LIST_LAYOUT_TABLE), DataTable)
        Dim dRows1() As DataRow = wLayout.Select("l_col = MAX(l_col) ")
        Dim intKouCount As Int32 = CInt(dRows1(0)("l_col"))
        Dim dRows As DataRow() = wLayout.Select("l_takasa = MAX(l_takasa) ")
        Dim intTakasaFD As Int32 = 18
        If 0 < dRows.Length Then intTakasaFD = CInt(dRows(0)("l_takasa"))
        Dim wWidth As Integer = 0

        '列毎にheaderItemTemplateとitemTamplateを作成
        For i As Int32 = 1 To intKouCount
            Dim infoTable As DataTable = CreateItemInfoTable()

            '行項目の選択
            Dim wSortedLayout = From p As DataRow In wLayout _
                                Where (p("l_col").ToString = i.ToString) _
                                Order By p("l_row") _
                                Select p
            For Each row As DataRow In wSortedLayout
                AddItemInfoNewRow(infoTable, row)
            Next
            dRows1 = infoTable.Select("Width = MAX(Width) ")
            Dim intHabaFD As Int32 = 100
            If 0 < dRows1.Length Then intHabaFD = CInt(dRows1(0)("Width"))
            intHabaFD = intHabaFD + 4
            wWidth += intHabaFD

            Dim wField As TemplateField = New TemplateField()
            wField.HeaderStyle.Width = intHabaFD
            wField.HeaderTemplate = New CustomItemTemplate(ListItemType.Header, infoTable, 0)
            wField.ItemTemplate = New CustomItemTemplate(ListItemType.Item, infoTable, intTakasaFD)
            mList.Columns.Add(wField)
        Next

        mList.Width = wWidth

        Dim pData As DataTable
        pData = CType(Session.Contents(NAME_LIST_PAGE_DATA), DataTable)

        mList.DataSource = pData
        mList.DataBind()

        ' Selects the first row only when nothing is selected yet, keeping the hidden value in
        ' step.
        If 0 < pData.Rows.Count And mList.SelectedIndex = -1 Then
            mList.SelectedIndex = 0
            mSelectedIndex.Value = "0"
        End If

    End Sub
#End Region

    Private Function CreateItemInfoTable() As DataTable
        ' Per-item schema that AddItemInfoNewRow fills and the column templates receive.
        Dim IItemTable As New DataTable()

        IItemTable.Columns.Add("FieldName", GetType(String))
        IItemTable.Columns.Add("HeaderText", GetType(String))
        IItemTable.Columns.Add("Width", GetType(Integer))
        IItemTable.Columns.Add("FontSize", GetType(Integer))
        IItemTable.Columns.Add("FontName", GetType(String))
        IItemTable.Columns.Add("FontWeight", GetType(String))
        IItemTable.Columns.Add("CssName", GetType(String))

        Return IItemTable

    End Function

    Private Sub AddItemInfoNewRow(ByVal dt As DataTable, ByVal dr As DataRow)

        Dim infoRow As DataRow = dt.NewRow()

        ' l_itemna holds the data column name, including the composite names SetListLayout writes
        ' and EditMainListPageData adds; l_itemdna is the header text.
        infoRow("FieldName") = dr("l_itemna").ToString
        infoRow("HeaderText") = dr("l_itemdna").ToString

        ' Width and font size are converted with CInt, so a layout row with NULL l_haba or l_fsize
        ' fails here.
        infoRow("Width") = CInt(dr("l_haba"))
        infoRow("FontSize") = CInt(dr("l_fsize"))

        infoRow("FontName") = dr("l_font").ToString
        ' The bold and align fields are carried as text into FontWeight and CssName.
        infoRow("FontWeight") = dr("l_bold").ToString
        infoRow("CssName") = dr("l_align").ToString

        dt.Rows.Add(infoRow)

    End Sub

End Class
