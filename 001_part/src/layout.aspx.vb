' Builds a layout preview of the extract search list by filling the grid with generated sample
' rows instead of search results. Page_Init hands this page's multiview, grid, pager buttons and
' hidden fields to the shared list-page base so its members can drive them. On the first request,
' Page_Load calls CreateSampleData. That method reads area, translation and change-code tables
' over one connection to shape placeholder rows, and Page_Load then passes the table to
' ShowSampleList. On postbacks it restores the selected row and rebinds the list. RowCreated puts
' header, body and footer rows into separate table sections.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports Zaltetor.Db
Imports Zaltetor.Db.Common
Imports Zaltetor.Db.BookViewer

''' <summary>抄本検索（新画面）クラス</summary>
Partial Public Class layout
    Inherits clsListPage
    Implements System.Web.SessionState.IRequiresSessionState

#Region "列挙"

    ''' <summary>0ビュー</summary>
    Private Enum enmViewIndex As Integer

        ''' <summary>レイアウト表示</summary>
        LAYOUT_MAIN = 0

        ''' <summary>DB接続エラー</summary>
        DB_ERROR = 1

    End Enum

#End Region

    ''' <summary>ページ初期処理</summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントデータ</param>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init

        ' マルチビュー参照
        Me.mMultiView = Me.mtvLayout
        ' The DB error view sits at index 1 of the multiview, and this value must stay in step
        ' with the enum's DB_ERROR member.
        Me.mDBErrorIndex = enmViewIndex.DB_ERROR

        ' データベースエラーメッセージ参照
        Me.mDBErrorMsg = Me.lblDBErrorMsg

        ' 一覧参照
        Me.mList = Me.sprList
        ' The grid and the panel around it are given to the base separately, and the pager panel
        ' and its previous and next buttons follow the same pattern.
        Me.mListBase = Me.pnlListBase

        ' 一覧ページャ参照
        Me.mPagerBase = Me.pnlListMovePage
        Me.mPagerPrev = Me.btnListPagePrev
        Me.mPagerNext = Me.btnListPageNext

        ' JavaScript制御値参照
        Me.mResetScroll = Me.hidResetScroll
        ' These hidden fields carry client-side state between requests, and on postback Page_Load
        ' reads mSelectedIndex to restore the grid selection.
        Me.mSelectedIndex = Me.hidSelectedIndex
        Me.mTownSelectedIndex = Me.hidTownSelectedIndex
        Me.mWardSelectedIndex = Me.hidWardSelectedIndex

    End Sub

    ''' <summary>ページロード処理</summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントデータ</param>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' ヘッダーにタイトル設定
        Me.Header.Title = "抄本検索（レイアウト表示）"

        If Me.IsPostBack Then

            ' ポストバック時の処理
            Me.hidMessage.Value = Me.Request.Form("hidMessage")
            ' The hidden field must hold a numeric string on every postback, because CInt converts
            ' it directly with no fallback.
            Me.sprList.SelectedIndex = CInt(Me.mSelectedIndex.Value)

            ' 一覧を改めて表示
            Me.BindMainList()

        Else

            ' レイアウト表示
            Dim strErrMsg As String
            ' Ten rows are generated, and that same number is shown as the data count only when
            ' ShowSampleList returns an empty message.
            Dim intDataCount As Integer = 10
            Dim tblSample As DataTable = Me.CreateSampleData(intDataCount)
            strErrMsg = Me.ShowSampleList(tblSample)
            If strErrMsg.Length = 0 Then
                ' The "#,0" format with the invariant culture groups thousands, so 10 shows as
                ' "10" and 1234 would show as "1,234".
                Me.ltrAreaDataCount.Text = intDataCount.ToString("#,0", CultureInfo.InvariantCulture)
            End If

            ' DBエラー
            If strErrMsg.Length > 0 Then Me.SetDBError(strErrMsg)

        End If

    End Sub

    ''' <summary>サンプルデータ作成</summary>
    ''' <param name="intDataCount">生成件数</param>
    ''' <returns>レイアウト一覧 DataTable</returns>
    Private Function CreateSampleData(ByVal intDataCount As Integer) As DataTable

        Dim strErrMsg As String = String.Empty
        Dim tblSample As DataTable = Nothing
        Dim drSample As DataRow
        Dim drRow As DataRow
        ' One connection serves every lookup below and is closed only after all rows are built.
        Dim cnnLayout As SqlConnection = Me.CreateConnection()
        Dim tblChanges As DataTable
        Dim tblTranslates() As DataTable
        Dim intTable As Integer

        ' DB接続
        strErrMsg = Me.OpenConnection(cnnLayout)

        Dim nowDateTime As DateTime = DateTime.Now
        Dim gg As DateTimeFormatInfo = Me.GetFormatGG()
        Dim randInt As Random = New Random()
        Dim intAge As Integer = 0
        Dim tblArea As DataTable
        Dim strZero As String
        Dim intIndex As Integer
        Dim intColoum As Integer

        ' 一覧テーブル作成
        tblSample = New DataTable()
        ' The table has 31 columns, all strings except 閲覧日時 (DateTime) and 台帳番号 (Int32), and the
        ' template and sample rows fill them by these names.
        tblSample.Columns.Add("自治体コード", Type.GetType("System.String"))
        tblSample.Columns.Add("投票区", Type.GetType("System.String"))
        tblSample.Columns.Add("簿冊番号", Type.GetType("System.String"))
        tblSample.Columns.Add("頁番号", Type.GetType("System.String"))
        tblSample.Columns.Add("行番号", Type.GetType("System.String"))
        tblSample.Columns.Add("カナ氏名", Type.GetType("System.String"))
        tblSample.Columns.Add("漢字氏名", Type.GetType("System.String"))
        tblSample.Columns.Add("性別", Type.GetType("System.String"))
        tblSample.Columns.Add("生年月日", Type.GetType("System.String"))
        tblSample.Columns.Add("個人番号", Type.GetType("System.String"))
        tblSample.Columns.Add("世帯コード", Type.GetType("System.String"))
        tblSample.Columns.Add("続柄コード", Type.GetType("System.String"))
        tblSample.Columns.Add("続柄", Type.GetType("System.String"))
        tblSample.Columns.Add("町丁目コード", Type.GetType("System.String"))
        tblSample.Columns.Add("町丁目", Type.GetType("System.String"))
        tblSample.Columns.Add("現住所1", Type.GetType("System.String"))
        tblSample.Columns.Add("現住所2", Type.GetType("System.String"))
        tblSample.Columns.Add("属性", Type.GetType("System.String"))
        tblSample.Columns.Add("転出異動日", Type.GetType("System.String"))
        tblSample.Columns.Add("選管異動日1", Type.GetType("System.String"))
        tblSample.Columns.Add("選管異動日2", Type.GetType("System.String"))
        tblSample.Columns.Add("住基異動日", Type.GetType("System.String"))
        tblSample.Columns.Add("転出異動事由", Type.GetType("System.String"))
        tblSample.Columns.Add("選管異動事由1", Type.GetType("System.String"))
        tblSample.Columns.Add("選管異動事由2", Type.GetType("System.String"))
        tblSample.Columns.Add("住基異動事由", Type.GetType("System.String"))
        tblSample.Columns.Add("異動先自治体コード", Type.GetType("System.String"))
        tblSample.Columns.Add("異動先住所1", Type.GetType("System.String"))
        tblSample.Columns.Add("異動先住所2", Type.GetType("System.String"))
        tblSample.Columns.Add("閲覧日時", Type.GetType("System.DateTime"))
        tblSample.Columns.Add("台帳番号", Type.GetType("System.Int32"))

        ' ベーステーブル
        drSample = tblSample.NewRow()
        ' This template row holds placeholder values, and every generated row starts as a copy of
        ' it, so any column not overwritten later keeps these values.
        drSample("自治体コード") = "00000"
        drSample("投票区") = "00"
        drSample("簿冊番号") = "00"
        drSample("頁番号") = "000"
        drSample("行番号") = "000"
        drSample("カナ氏名") = "###### ######"
        drSample("漢字氏名") = "○○○ ○○○"
        drSample("性別") = String.Empty
        drSample("生年月日") = "00000101"
        drSample("個人番号") = "00000000000"
        drSample("世帯コード") = "0000000000"
        drSample("続柄コード") = "0000"
        drSample("続柄") = String.Empty
        drSample("町丁目コード") = "000000"
        drSample("町丁目") = "○○○町"
        drSample("現住所1") = "○○○町○○番○○号"
        drSample("現住所2") = "○○○○○○"
        drSample("属性") = String.Empty
        drSample("転出異動日") = "00000000"
        drSample("選管異動日1") = "00000000"
        drSample("選管異動日2") = "00000000"
        drSample("住基異動日") = "00000000"
        drSample("転出異動事由") = String.Empty
        drSample("選管異動事由1") = String.Empty
        drSample("選管異動事由2") = String.Empty
        drSample("住基異動事由") = String.Empty
        drSample("異動先自治体コード") = String.Empty
        drSample("異動先住所1") = String.Empty
        drSample("異動先住所2") = String.Empty
        drSample("閲覧日時") = nowDateTime
        drSample("台帳番号") = 0

        ' Each area table in this constant range resizes a placeholder code so its width matches
        ' the real codes.
        For intTable = TABLE_AREA_町丁目 To TABLE_AREA_投票区

            ' 自治体の最終コードの桁数を取得する
            tblArea = Me.GetTableArea(cnnLayout, intTable, Nothing, "")

            If tblArea IsNot Nothing Then

                If tblArea.Rows.Count > 0 Then
                    ' The trimmed length of the last row's Value gives the number of zeros, so a
                    ' last code of "123" yields "000".
                    strZero = New StringBuilder().Append("0"c, tblArea.Rows(tblArea.Rows.Count - 1)("Value").ToString().Trim().Length).ToString()

                    If intTable = TABLE_AREA_町丁目 Then
                        ' 町丁目コードの場合
                        drSample("町丁目コード") = strZero
                    Else
                        ' Every table in the range other than the 町丁目 table writes to 投票区.
                        drSample("投票区") = strZero
                    End If
                End If

                ' Each area table is released inside the loop before the next one is fetched.
                tblArea.Clear()
                tblArea.Dispose()
                tblArea = Nothing
            End If
        Next intTable

        ' 性別,続柄等の空テーブル作成
        ReDim tblTranslates(TABLE_TRANS_属性)
        ' There is one cursor per translation table in three slots, so translation indices must
        ' stay between 0 and 2, and each cursor keeps its position across sample rows.
        Dim arrIndex(2) As Integer

        ' After the ReDim, the array has TABLE_TRANS_属性 + 1 entries, one per translation index
        ' starting at 0.
        For intTable = 0 To tblTranslates.Length - 1
            tblTranslates(intTable) = Me.GetTableTranslate(cnnLayout, intTable, Nothing)
        Next intTable

        ' 住所異動訂正データチェック
        tblChanges = Me.GetTableChanges(cnnLayout, strErrMsg)

        Dim intCode As Integer
        Dim intChangeCode As Integer
        ' Each pass clones the template and then overrides the birth date, the translated values
        ' and, on even rows, the move-out data.
        For intIndex = 0 To intDataCount - 1

            ' インスタンス作成
            drRow = tblSample.NewRow()

            ' コピー
            For intColoum = 0 To tblSample.Columns.Count - 1
                ' Copying by column position carries over every template value, including the area
                ' placeholders sized above.
                drRow(intColoum) = drSample(intColoum)
            Next intColoum

            ' 生年月日対応
            intAge = randInt.Next(20, 100)
            ' Random.Next(20, 100) returns 20 to 99, so an age of 45 yields the year 45 years
            ' before the current one followed by "0101".
            drRow("生年月日") = String.Concat((nowDateTime.Year - intAge).ToString("0000"), "0101")

            ' 性別,続柄等対応
            For intTable = 0 To tblTranslates.Length - 1

                ' 存在する場合 
                If tblTranslates(intTable) IsNot Nothing AndAlso tblTranslates(intTable).Rows.Count > 0 Then

                    ' データ行を超えている場合
                    If arrIndex(intTable) >= tblTranslates(intTable).Rows.Count Then arrIndex(intTable) = 0

                    ' 該当セット
                    Select Case intTable
                        ' Only gender, relationship and attribute indices are handled, and 続柄
                        ' fills both the code and the text from the same row.
                        Case TABLE_TRANS_性別
                            ' 性別の場合
                            drRow("性別") = tblTranslates(intTable).Rows(arrIndex(intTable))("Text").ToString()
                        Case TABLE_TRANS_続柄
                            ' 続柄の場合
                            drRow("続柄コード") = tblTranslates(intTable).Rows(arrIndex(intTable))("Value").ToString()
                            drRow("続柄") = tblTranslates(intTable).Rows(arrIndex(intTable))("Text").ToString()
                        Case TABLE_TRANS_属性
                            ' 属性の場合
                            drRow("属性") = tblTranslates(intTable).Rows(arrIndex(intTable))("Text").ToString()
                    End Select

                    ' The cursor advances after each use and wraps to 0 once it reaches the row
                    ' count, so a two-row table gives rows 0, 1, 0, 1 and so on. Null or empty
                    ' tables are skipped and leave the template's empty string.
                    arrIndex(intTable) += 1
                End If
            Next intTable

            ' 住所異動訂正対応
            If intIndex Mod 2 = 0 AndAlso tblChanges IsNot Nothing Then

                ' Only even indexes are changed: an index that is 0 mod 4 (0, 4, 8) picks 県外転出,
                ' one that is 2 mod 4 (2, 6) picks 県内転出, and odd rows keep the template's move
                ' data.
                Select Case intIndex Mod 4
                    Case 0
                        intChangeCode = CODE_CHANGES_県外転出
                    Case Else
                        intChangeCode = CODE_CHANGES_県内転出
                End Select

                For intTable = 0 To tblChanges.Rows.Count - 1

                    intCode = 0

                    ' Change rows are scanned for the first Value that parses to the chosen code,
                    ' and if none does, the row keeps the "00000000" date and the empty reason.
                    If Me.TryIntegerParse(tblChanges.Rows(intTable)("Value").ToString(), gg, intCode) AndAlso intCode = intChangeCode Then
                        drRow("転出異動事由") = tblChanges.Rows(intTable)("Value").ToString()
                        ' The move-out date falls 15 to 89 days before now, because the random
                        ' upper bound is exclusive, and it is written as yyyyMMdd with the gg
                        ' format info.
                        drRow("転出異動日") = nowDateTime.AddDays(0 - randInt.Next(15, 90)).ToString("yyyyMMdd", gg)
                        drRow("異動先自治体コード") = "00000"

                        Select Case intChangeCode
                            Case CODE_CHANGES_県外転出
                                drRow("異動先住所1") = "□□県□□市□□□町□□番□□号"
                                drRow("異動先住所2") = "□□□□□□"
                            Case CODE_CHANGES_県内転出
                                drRow("異動先住所1") = "△△市△△△町△△番△△号"
                                drRow("異動先住所2") = "△△△△△△"
                        End Select

                        ' Stopping at the first match means duplicate codes in the change table
                        ' never overwrite an earlier fill.
                        Exit For
                    End If
                Next intTable
            End If

            tblSample.Rows.Add(drRow)

        Next intIndex

        ' Close
        Me.CloseConnection(cnnLayout)
        ' The connection is closed once, after all lookups, and the reference is dropped.
        cnnLayout = Nothing

        ' Sessionに保持
        Me.Session.Add("S_LIST_MARKTEXT", Nothing)
        ' The change table is kept in session under this key for later requests, and the mark text
        ' entry is set to Nothing.
        Me.Session.Add("S_LIST_DTLCHANGES", tblChanges)

        Return tblSample
    End Function

    ''' <summary>一覧行作成</summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントデータ</param>
    Protected Sub sprList_RowCreated(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles sprList.RowCreated
        ' Setting TableSection lets the GridView render header, data and footer rows inside thead,
        ' tbody and tfoot instead of one flat table body.
        Select Case e.Row.RowType
            Case DataControlRowType.Header
                e.Row.TableSection = TableRowSection.TableHeader
            Case DataControlRowType.DataRow
                e.Row.TableSection = TableRowSection.TableBody
            Case DataControlRowType.Footer
                e.Row.TableSection = TableRowSection.TableFooter
        End Select
    End Sub

End Class
