Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Partial Public Class personal
    Inherits clsListPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each value is assigned to mtvPersonal.ActiveViewIndex, and DB_ERROR is also handed to the
    ''' base class at Init, so the numbering from 0 through 6 must follow the order of the views
    ''' inside that MultiView.
    ''' </summary>
    Private Enum enmViewIndex
        INPUT_SEARCH = 0
        PERSONAL_MAIN
        PERSONAL_INFO
        SELECT_TOWN
        SELECT_WARD
        PERSONAL_PAUSE
        DB_ERROR
    End Enum

    Private Enum enmHistoryCol
        登録日 = 0
        投票区
        簿冊
        頁
        行
    End Enum

    ''' <summary>
    ''' Titles set whenever the page returns to the search view or the personal info view; the main
    ''' list title is built at run time by GetMainViewTitle.
    ''' </summary>
    Private Const cViewTitleSearch As String = "特定個人検索条件"
    Private Const cViewTitleInfo As String = "特定個人"
    ''' <summary>
    ''' Paired by position with cSearchCharNew: in 清音 search, the character at index n of this
    ''' string is replaced by the character at index n of the other. Both strings must keep the same
    ''' length.
    ''' </summary>
    Private Const cSearchCharOld As String = "ｧｨｩｪｫｬｭｮｯ"
    Private Const cSearchCharNew As String = "ｱｲｳｴｵﾔﾕﾖﾂ"

    ''' <summary>
    ''' このページに付随する MultiView の初期化
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init

        ' Hands this page's controls to the clsListPage fields so its shared list, paging, error
        ' and number-search code works on them. This runs at Init, so the fields are set before
        ' Page_Load reads mMultiView and before any click handler runs.
        mMultiView = mtvPersonal
        ' When the base class shows a database error, it switches to this index and writes into
        ' lblDBErrorMsg; Page_Load checks the same index to skip all further work.
        mDBErrorIndex = enmViewIndex.DB_ERROR
        mDBErrorMsg = lblDBErrorMsg

        ''一覧表示用パーツの指定
        mList = sprList
        mListBase = pnlListBase
        mPagerBase = pnlListMovePage
        mPagerPrev = btnListPagePrev
        mPagerNext = btnListPageNext
        mResetScroll = hidResetScroll
        ' These hidden fields carry the selected rows of the result list and of the two selection
        ' grids across postbacks; Page_Load copies them back into the grids.
        mSelectedIndex = hidSelectedIndex
        mTownSelectedIndex = hidTownSelectedIndex
        mWardSelectedIndex = hidWardSelectedIndex

        ''番号検索用パーツの指定
        mTxtTown = txtTownCode
        ' The town, ward, book, page and line code boxes used by the shared number-search code;
        ' mLblInputNumberArea is where that code writes its message.
        mTxtWard = txtWardCode
        mTxtBook = txtBookNum
        mTxtPage = txtPageNum
        mTxtLine = txtLineNum
        mLblInputNumberArea = lblInputNumArea


    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Once the error view is active, nothing else runs on this request: no connection, no
        ' restore and no list rebind.
        If (mMultiView.ActiveViewIndex = mDBErrorIndex) Then

            ''DB接続エラー時、何もしない（終了処理も行わせない）

        ElseIf (Me.IsPostBack) Then

            ''データベースに接続してデータのやり取りをした後
            hidMessage.Value = Request.Form("hidMessage")

            '''
            ''クリア処理により無効化されることが考えられる選択インデックスを復元
            sprList.SelectedIndex = CInt(mSelectedIndex.Value)
            ' Each hidden field must hold an integer string, for example "-1" for no selection, or
            ' CInt throws. The indexes are restored before BindMainList so that rebinding keeps
            ' the rows the user had chosen.
            sprSelectTown.SelectedIndex = CInt(mTownSelectedIndex.Value)
            sprSelectWard.SelectedIndex = CInt(mWardSelectedIndex.Value)
            sprHistory.SelectedIndex = CInt(hidHistorySelectedIndex.Value)
            '''

            ''選択画面から戻った場合、名称を復元
            If (Request("txtTownName") IsNot Nothing) Then

                ' The town name is copied back only when the form actually posted that field;
                ' otherwise the control keeps its current text.
                txtTownName.Text = Request("txtTownName")

            End If

            ''一覧を再表示
            BindMainList()

        Else

            '''
            ''一覧からの結果クリック再検索に使うキーをクリア
            Me.Session.Add("S_LAST_BOOK_FIND", String.Empty)
            ' First visit only: the last-lookup keys that btnInputNum_Click compares against start
            ' as empty strings, so the first popup of each kind compares its key against "".
            Me.Session.Add("S_LAST_PAGE_FIND", String.Empty)
            Me.Session.Add("S_LAST_LINE_FIND", String.Empty)
            '''

            '''
            ''番号検索ポップアップのヘッダー表示インデックスをクリア
            Me.Session.Add("S_NUM_AREA_MESSAGE_BOOK", String.Empty)
            Me.Session.Add("S_NUM_AREA_MESSAGE_PAGE", String.Empty)
            Me.Session.Add("S_NUM_AREA_MESSAGE_LINE", String.Empty)
            '''

            '''
            ''エントリ日付を画面表示
            txtEntryDate.Text = mEntryDayStringJP

            ''データベースの接続
            Dim sqlTranConnect As SqlConnection

            ''例外が発生した場合に自動で表示するメッセージ
            Dim wErrMsg As String

            ''取得した台帳キー
            Dim intKeys() As Integer

            ''簿冊と町丁目の指定
            Dim intBookArea As Integer
            Dim intTownArea As Integer

            ''DBを操作する動作を中断するフラグ
            Dim blnContinue As Boolean = True

            wErrMsg = String.Empty
            Dim dtTown As DataTable = Nothing
            intKeys = Nothing
            ' Both area flags start at 1 and are passed to GetFlagShowAndUseKey; any value other
            ' than 1 after that call locks the town input or the book input further down.
            intTownArea = 1
            intBookArea = 1

            ''番号検索エリアのメッセージを非表示にする
            lblInputNumArea.Text = String.Empty
            lblInputNumArea.CssClass = "cssInputNumberArea"

            '''
            ''データベースの接続準備
            sqlTranConnect = CreateConnection()

            '''
            ''データベースへ接続
            wErrMsg = OpenConnection(sqlTranConnect)
            ' Each later step runs only while blnContinue is True, and a failing step leaves its
            ' message in wErrMsg. After the chain, that message is the one shown through
            ' SetDBError.
            blnContinue = wErrMsg.Length = 0

            '''
            ''表形式一覧のレイアウト設定
            If (blnContinue) Then

                ''一覧のレイアウト設定
                wErrMsg = SetListLayout(sqlTranConnect, STATE_PERSONAL)
                blnContinue = wErrMsg.Length = 0

            End If

            '''
            ''一覧指定を取得
            If (blnContinue) Then

                ' A Nothing result ends the chain; any message from the call is left in wErrMsg
                ' for the check at the end.
                intKeys = GetFlagShowAndUseKey(sqlTranConnect, wErrMsg, intBookArea, intTownArea, Integer.MinValue)
                blnContinue = intKeys IsNot Nothing

            End If

            '''
            ''エントリに設定
            If (blnContinue) Then

                ''エントリする台帳を設定
                wErrMsg = ChangeUseDB(mEntryCount, sqlTranConnect)
                ' Switches the open connection to the ledger numbered mEntryCount before the town
                ' and ward tables are read on that same connection.
                blnContinue = (wErrMsg.Length = 0)

            End If

            '''
            ''エントリ変更があった場合の表示設定
            If (blnContinue) Then

                ''町丁目を選択できないようにする
                If intTownArea <> 1 Then
                    ' Town selection is disabled, and the suffixes "DE" and "NU" are appended to
                    ' the existing CSS class names so the locked controls pick up their own style
                    ' classes. The code box becomes read-only rather than cleared.
                    btnSelectTown.Enabled = False
                    btnSelectTown.CssClass = btnSelectTown.CssClass & "DE"
                    txtTownCode.ReadOnly = True
                    txtTownCode.CssClass = txtTownCode.CssClass & "NU"
                    txtTownName.CssClass = txtTownName.CssClass & "NU"
                End If

                ''簿冊、頁、行を入力できないようにし、非表示にする
                If intBookArea <> 1 Then
                    ' Only the book button and box are disabled and hidden here; the page and line
                    ' inputs stay editable.
                    btnBook.Enabled = False
                    btnBook.Visible = False
                    txtBookNum.ReadOnly = True
                    txtBookNum.Visible = False
                End If

            End If

            '''
            ''ヘッダー表示に必要な町丁目情報の取得
            If blnContinue Then

                ' dtTown is reused for the ward table next, so after each fill it is disposed and
                ' set to Nothing.
                dtTown = GetTableArea(sqlTranConnect, TABLE_AREA_町丁目, wErrMsg)
                blnContinue = dtTown IsNot Nothing

                '''
                ''一覧に設定
                If blnContinue Then

                    ' Fills the town grid on first load. btnSelectEnd_Click and btnSearch_Click
                    ' later read the code from cell 1 and the name from cell 2 of its rows.
                    SetSelectItems(sprSelectTown, dtTown, TABLE_AREA_町丁目)
                    dtTown.Dispose()
                    dtTown = Nothing

                End If

            End If

            '''
            ''ヘッダー表示に必要な投票区情報の取得
            If blnContinue Then

                dtTown = GetTableArea(sqlTranConnect, TABLE_AREA_投票区, wErrMsg)
                blnContinue = dtTown IsNot Nothing

                '''
                ''一覧に設定
                If blnContinue Then

                    SetSelectItems(sprSelectWard, dtTown, TABLE_AREA_投票区)
                    dtTown.Dispose()
                    dtTown = Nothing

                End If

            End If

            '''
            ''他のページで必要としない変数をクリア
            CloseConnection(sqlTranConnect)
            ' The connection is closed whether or not a step failed; the error view is shown only
            ' after that, and only when a message was recorded.
            sqlTranConnect = Nothing

            If wErrMsg.Length > 0 Then

                SetDBError(wErrMsg)

            End If

        End If

    End Sub

    Protected Sub btnEnd_Click(sender As Object, e As EventArgs) Handles btnConfirmOk.Click

        ' Logs out, then clears the session and view state before redirecting, so none of the
        ' search keys or history lists kept in session survive to the next login.
        LoginSetOut()

        Me.Session.Clear()
        Me.ViewState.Clear()

        Me.Response.Redirect("login.aspx")

    End Sub


    ''' <summary>
    ''' Opens the personal info view for the selected result row, using the key array saved with the
    ''' current page of the list.
    ''' </summary>
    Protected Sub btnDetails_Click(sender As Object, e As EventArgs) Handles btnDetails.Click

        Dim wErrMsg As String
        Dim wInfoMsg As String

        Dim wList As ArrayList = Nothing

        Dim pKeys() As String = Nothing

        ' Only a selected row yields keys. With no selection, pKeys stays Nothing and the user
        ' gets the selection message instead of a database call.
        If (-1 < sprList.SelectedIndex) Then

            ''選択された行のキーを取得
            wList = CType(mListSave(mListPage), ArrayList)

            ' The saved page list holds two entries per row, and the key array is the second of
            ' each pair: row 3 of the page reads element 3*2+1 = 7.
            pKeys = CType(wList((sprList.SelectedIndex * 2) + 1), String())

        End If

        If (pKeys Is Nothing) Then

            hidMessage.Value = "表の選択を確認してください。"

        Else

            wInfoMsg = String.Empty
            ' SetDetailsView returns only database errors. A missing record comes back in
            ' wInfoMsg; the info view still opens, showing that message.
            wErrMsg = SetDetailsView(pKeys, wInfoMsg)
            If wErrMsg.Length > 0 Then

                SetDBError(wErrMsg)

            Else

                If (wInfoMsg.Length > 0) Then

                    hidMessage.Value = wInfoMsg

                End If

                mtvPersonal.ActiveViewIndex = enmViewIndex.PERSONAL_INFO
                Header.Title = cViewTitleInfo

            End If


        End If

    End Sub

    ''' <summary>
    ''' 詳細を閉じる
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnEndDetails_Click(sender As Object, e As EventArgs) Handles btnEndDetails.Click

        ' Clearing also removes the history session keys and disables the history button, so
        ' opening details for another row cannot show the previous person's history.
        ClearDetailsView()

        mtvPersonal.ActiveViewIndex = enmViewIndex.PERSONAL_MAIN
        Header.Title = GetMainViewTitle()

    End Sub

    ''' <summary>
    ''' 履歴を表示
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnHistory_Click(sender As Object, e As EventArgs) Handles btnHistory.Click

        ''データベースのエラー文
        Dim wErrMsg As String
        ''ユーザーへ伝達するメッセージ
        Dim wInfoMsg As String = String.Empty

        ' wInfoMsg receives reasons that are not errors, such as an empty or unavailable history
        ' list; those are shown while the info view stays as it is.
        wErrMsg = SetHistoryView(wInfoMsg)

        If wErrMsg.Length > 0 Then

            SetDBError(wErrMsg)

        Else

            ''エラーではないが、表示できないメッセージの伝達
            If (wInfoMsg.Length > 0) Then

                hidMessage.Value = wInfoMsg

            End If

            ''提示している情報ビューの上書きを許さない
            ChangeControlsEnabled(mtvPersonal.Views(enmViewIndex.PERSONAL_INFO), False)

            ''タイトルを書き換え　かつ　履歴を表示
            Header.Title = cViewTitleInfo
            ' While the history panel is open, the info view's controls stay disabled;
            ' btnEndHistory_Click re-enables them and hides the panel, so the two changes are
            ' always undone together.
            pnlHistory.Visible = True

        End If

    End Sub


    ''' <summary>
    ''' 履歴を閉じる
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnEndHistory_Click(sender As Object, e As EventArgs) Handles btnEndHistory.Click

        ''表示している履歴情報を削除
        ClearHistoryView()

        ''提示している情報ビューの上書きを許す
        ChangeControlsEnabled(mtvPersonal.Views(enmViewIndex.PERSONAL_INFO), True)

        ''タイトルを書き換え　かつ　履歴を閉じる（非表示）
        Header.Title = cViewTitleInfo
        ' Reverses btnHistory_Click: the history texts are cleared, the info view is re-enabled
        ' and the panel is hidden.
        pnlHistory.Visible = False

    End Sub


    Protected Sub btnInput_Click(sender As Object, e As EventArgs) Handles btnInputName.Click, btnInputBDay.Click, btnSelectTown.Click, btnSelectWard.Click

        ' One handler serves four buttons. The sender's identity picks either a popup or a
        ' selection view, and a sender matching none of them changes nothing.
        Dim Sender_Obj As Button = CType(sender, Button)

        ' The text and date popups first save the current code boxes and check boxes to session,
        ' because btnEndInput_Click restores them before applying the popup's value.
        If Sender_Obj Is btnInputName Then

            '''
            '''文字入力ポップアップ
            ''文字制限字数の変更
            txtInputText.MaxLength = txtName.MaxLength

            ''文字入力ポップアップに表示可能な状態のテキストを一時保存
            SaveShowText(True)

            ''文字入力ポップアップ表示
            pnlInputText.Visible = True

            ''暗にポップアップ出現中のビュー操作の禁止
            ChangeControlsEnabled(mtvPersonal.Views(enmViewIndex.INPUT_SEARCH), False)
            '''

        ElseIf Sender_Obj Is btnInputBDay Then

            '''
            '''日付入力ポップアップ

            ''入力可能な状態のテキストを一時保存
            SaveShowText(True)

            ''日付入力ポップアップ表示
            pnlInputDate.Visible = True

            ''暗にポップアップ出現中のビュー操作の禁止
            ChangeControlsEnabled(mtvPersonal.Views(enmViewIndex.INPUT_SEARCH), False)
            '''

        ElseIf Sender_Obj Is btnSelectTown Then

            '''
            '''町丁目固有選択ビュー
            ''変更
            mtvPersonal.ActiveViewIndex = enmViewIndex.SELECT_TOWN
            ' Town and ward selection are full views rather than popups; the cancel, clear and
            ' decide handlers all return to INPUT_SEARCH with its title.
            Me.Header.Title = "町丁目選択"
            '''

        ElseIf Sender_Obj Is btnSelectWard Then

            '''
            '''投票区固有選択ビュー
            ''変更
            mtvPersonal.ActiveViewIndex = enmViewIndex.SELECT_WARD
            Me.Header.Title = "投票区選択"
            '''

        End If

    End Sub

    Protected Sub btnInputNum_Click(sender As Object, e As EventArgs) Handles btnPage.Click, btnLine.Click, btnBook.Click

        ' Saves the current code boxes and check states to session first; btnEndInput_Click
        ' restores them with SaveShowText(False) before writing the popup's number.
        SaveShowText(True)

        Dim Sender_Obj As Button = CType(sender, Button)

        Dim wErrMsg As String
        Dim blnDiff As Boolean

        '''
        ''選択されたボタンからエリアを決定する
        Dim wIntArea As Integer = Integer.MinValue
        ' Equals on these controls compares references, so the pressed button alone chooses the
        ' number kind.
        If Sender_Obj.Equals(btnBook) Then

            wIntArea = enmTargetNumberKind.簿冊

        ElseIf Sender_Obj.Equals(btnPage) Then

            wIntArea = enmTargetNumberKind.頁

        ElseIf Sender_Obj.Equals(btnLine) Then

            wIntArea = enmTargetNumberKind.行

        End If
        '''

        Dim wInputNumSessKey As String = String.Empty
        ' Book, page and line each keep their own session key, so the last lookup key of each kind
        ' is compared separately.
        Select Case wIntArea
            Case enmTargetNumberKind.簿冊
                wInputNumSessKey = "S_LAST_BOOK_FIND"
            Case enmTargetNumberKind.頁
                wInputNumSessKey = "S_LAST_PAGE_FIND"
            Case enmTargetNumberKind.行
                wInputNumSessKey = "S_LAST_LINE_FIND"
        End Select
        Dim strTownCode As String
        Dim wFindKey As String
        Dim strNumberCodes() As String
        strTownCode = GetSearchTownCode()
        strNumberCodes = GetSearchNumberCodes()

        ' The lookup key is the town code followed by the codes ranked before the chosen kind,
        ' joined by dots; codes at or after that kind are blanked before being passed on. If the
        ' kind's value were 2 and the codes were 3, 12 and 5, the key would be town & ".3.12" and
        ' the array would become 3, 12, "".
        wFindKey = strTownCode
        For iKey As Integer = 0 To strNumberCodes.Length - 1
            If iKey < wIntArea Then
                wFindKey = wFindKey & "." & strNumberCodes(iKey)
            Else
                strNumberCodes(iKey) = String.Empty
            End If
        Next
        ' blnDiff is True when this key differs from the one saved at the previous popup of the
        ' same kind, for instance after the town or a higher-level code changed.
        blnDiff = Not GetSessionStr(wInputNumSessKey).Equals(wFindKey)
        wErrMsg = SetInputNumberAreaMessage(blnDiff, wIntArea, strTownCode, strNumberCodes(0), strNumberCodes(1), strNumberCodes(2))
        If (wErrMsg.Length > 0) Then

            SetDBError(wErrMsg)

        Else

            ' The key is saved only after the message step succeeds, so after a failure the next
            ' popup compares against the older key again.
            SaveSessionStr(wInputNumSessKey, wFindKey)

            ''表示桁数計算用の数値
            Dim intUpperBound As Integer
            ''表示可能状態の番号
            Dim intNumber As Integer = Integer.MinValue
            Dim txtTargetNum As TextBox = Nothing
            ''表示可能状態の番号（文字列）
            Dim strNumber As String

            ''入力されている番号のテキストボックスを特定
            Select Case wIntArea

                Case enmTargetNumberKind.簿冊

                    txtTargetNum = txtBookNum

                Case enmTargetNumberKind.頁

                    txtTargetNum = txtPageNum

                Case enmTargetNumberKind.行

                    txtTargetNum = txtLineNum

            End Select

            ' The popup is seeded from the current contents of the box for that number kind.
            strNumber = txtTargetNum.Text.Trim()

            ''文字列を数値に変換し、桁数内であればその数値
            ''桁数を越えている場合は、範囲内最大数値に再指定する
            ''その他の場合未入力状態となる
            If strNumber.Length > 0 AndAlso TryIntegerParse(strNumber, intNumber) Then

                ''表示桁数に該当する数値を取得（SQLに合わせて桁数に＋１）
                intUpperBound = CInt(Math.Pow(10, txtTargetNum.MaxLength + 1)) ''単純に入力可能な桁数を超しただけの数基準で処理
                ' Out-of-range numbers are pulled into range rather than rejected. With MaxLength
                ' 3 the bound is 10^(3+1) = 10000, so -5 becomes 0 and 123456 becomes 9999.
                Select Case intNumber

                    Case Is < 0
                        intNumber = 0
                    Case Is >= intUpperBound
                        intNumber = intUpperBound - 1
                    Case Else

                End Select

            End If

            ''表示可能数値ありなしで表示を分ける
            If intNumber = Integer.MinValue Then

                ' Integer.MinValue is the "no number" marker, so empty or unparsed text opens the
                ' popup blank.
                txtInputNum.Value = String.Empty

            Else

                txtInputNum.Value = intNumber.ToString()

            End If

            ''番号入力ポップアップの非表示中に入力可能桁数を変更する
            txtInputNum.MaxLength = txtTargetNum.MaxLength
            ''一覧中どの項目を入力するか
            lblInputNumTitle.Text = Sender_Obj.Text


            ''番号入力ポップアップを表示
            pnlInputNumber.Visible = True

            ''暗にポップアップ表示中は検索ビューの操作を停止
            ChangeControlsEnabled(mtvPersonal.Views(enmViewIndex.INPUT_SEARCH), False)

        End If

    End Sub

    ''' <summary>
    ''' 選択のキャンセル
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnSelectCancel_Click(sender As Object, e As EventArgs) Handles btnSelectCancelTown.Click, btnSelectCancelWard.Click

        ''検索ビューに切り替え
        mtvPersonal.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
        ''タイトルを検索ビューのものに
        Header.Title = cViewTitleSearch

    End Sub

    Protected Sub btnSelectClear_Click(sender As Object, e As EventArgs) Handles btnSelectClearTown.Click, btnSelectClearWard.Click

        ''初期化対象のテキスト
        Dim TextObj As String = Nothing

        ''選択されたボタンからテキストボックスを特定
        If CType(sender, Button).Equals(btnSelectClearTown) Then

            TextObj = txtTownCode.Text

        ElseIf CType(sender, Button).Equals(btnSelectClearWard) Then

            TextObj = txtWardCode.Text

        Else

            Exit Sub

        End If

        ''テキストを削除
        If CType(sender, Button).Equals(btnSelectClearTown) Then
            txtTownCode.Text = String.Empty
            txtTownName.Text = String.Empty
        ElseIf CType(sender, Button).Equals(btnSelectClearWard) Then
            txtWardCode.Text = String.Empty
        End If


        ''検索ビューに切り替え
        mtvPersonal.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
        ''タイトルを検索ビューのものに
        Header.Title = cViewTitleSearch

    End Sub

    Protected Sub btnSelectEnd_Click(sender As Object, e As EventArgs) Handles btnSelectDecisionTown.Click, btnSelectDecisionWard.Click

        ''選択されている一覧
        Dim showList As GridView = Nothing

        ''選択されたボタンから選択に使用される一覧を特定
        Dim TextObj As TextBox = Nothing
        Dim NameObj As TextBox = Nothing
        ' Each decide button maps to its grid and target boxes. Only the town side has a name box,
        ' so NameObj stays Nothing for the ward.
        If CType(sender, Button).Equals(btnSelectDecisionTown) Then

            showList = sprSelectTown
            TextObj = txtTownCode
            NameObj = txtTownName

        ElseIf CType(sender, Button).Equals(btnSelectDecisionWard) Then

            showList = sprSelectWard
            TextObj = txtWardCode

        Else

            Exit Sub

        End If

        ''コードの数値変換を試行

        Dim intCode As Integer = Integer.MinValue
        ' The format from GetFormatGG is passed to TryIntegerParse here and in btnEndInput_Click.
        ' With no selected row, the handler still returns to the search view and leaves the code
        ' boxes unchanged.
        Dim wFormat As System.Globalization.DateTimeFormatInfo = GetFormatGG()

        With TextObj

            TryIntegerParse(.Text, wFormat, intCode)

        End With

        ''一覧で選択可能な状態であること
        If (showList.SelectedIndex > -1) Then

            ''選択中の行がコードに対応している事を確認
            Dim value As Integer = Integer.MinValue
            ' The code in cell 1 of the selected row is copied as text only when it parses as an
            ' integer, so a cell with other text leaves both the code box and the name box
            ' untouched.
            With showList.SelectedRow.Cells(1)

                If TryIntegerParse(.Text, wFormat, value) Then

                    ''確認済みのコードをテキストボックスに流し込む
                    TextObj.Text = showList.SelectedRow.Cells(1).Text
                    If NameObj IsNot Nothing Then

                        ''町丁目の場合は名称も表示
                        NameObj.Text = showList.SelectedRow.Cells(2).Text

                    End If

                End If

            End With

        End If

        ''検索ビューに切り替え
        mtvPersonal.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
        ''タイトルを検索ビューのものに
        Header.Title = cViewTitleSearch

    End Sub

    ''' <summary>
    ''' Shared close handler for the three popups. SaveShowText(False) first puts back the saved
    ''' code boxes and check boxes, and only then is the popup's value written, so the popup result
    ''' replaces the restored text for the one field it edits.
    ''' </summary>
    Protected Sub btnEndInput_Click(sender As Object, e As EventArgs) Handles btnEndInputText.Click, btnEndInputDate.Click, btnEndInputNum.Click

        ''入力ポップアップに表示するデータを画面に表示可能にしておく
        SaveShowText(False)

        Dim Sender_Obj As Button = CType(sender, Button)

        ' For the date popup, the era, year, month and day fields are joined without separators;
        ' btnSearch_Click then reads the last character of txtBDay to decide between day, month
        ' and year precision.
        If Sender_Obj.Equals(btnEndInputText) Then

            ''表示用一時テキストを保存用テキストへ
            txtName.Text = txtInputText.Value

        ElseIf Sender_Obj.Equals(btnEndInputDate) Then

            ''表示用一時テキストを保存用テキストへ
            txtBDay.Text = txtInputDateG.Value & txtInputDateY.Value & txtInputDateM.Value & txtInputDateD.Value

        ElseIf Sender_Obj.Equals(btnEndInputNum) Then

            ''入力番号を示すオブジェクトを動的に指定
            Dim TextObj As TextBox = Nothing

            ''入力番号を示すオブジェクトとして適合する可能性のあるオブジェクト全てから、番号入力パネルに表示するオブジェクトを逆算
            If lblInputNumTitle.Text.Equals(btnBook.Text) Then
                ' The target box is recovered from the popup title, which btnInputNum_Click set to
                ' the pressed button's text. If the title matches none of the three button texts,
                ' no box is written.
                TextObj = txtBookNum
            ElseIf lblInputNumTitle.Text.Equals(btnPage.Text) Then
                TextObj = txtPageNum
            ElseIf lblInputNumTitle.Text.Equals(btnLine.Text) Then
                TextObj = txtLineNum
            End If

            ''入力番号を示すオブジェクトが決定された場合
            If (TextObj Is Nothing = False) Then

                ''入力番号を示すオブジェクトの表示可能状態の値保存用
                Dim intInputNum As Integer = Integer.MinValue

                ''入力番号を示すオブジェクトの状態を反映していない値入力用
                Dim intBoxNum As Integer = Integer.MinValue

                ''数値変換に使用する書式情報
                Dim wFormat As System.Globalization.DateTimeFormatInfo = GetFormatGG()

                ''入力可能な状態の入力となる番号から再変換
                TryIntegerParse(TextObj.Text, wFormat, intBoxNum)
                ''番号入力ポップアップのテキスト変換
                TryIntegerParse(txtInputNum.Value, wFormat, intInputNum)

                ''変更されていれば、その下位を未選択状態にする
                If intInputNum <> intBoxNum Then
                    ' The old and new numbers are compared after parsing rather than as text. When
                    ' they differ, the lower-level codes are blanked: a new book clears page and
                    ' line, a new page clears line, and a new line clears nothing.
                    If TextObj.Equals(txtBookNum) Then
                        txtPageNum.Text = String.Empty
                        txtLineNum.Text = String.Empty
                    ElseIf TextObj.Equals(txtPageNum) Then
                        txtLineNum.Text = String.Empty
                    End If
                End If


                ''入力確定された値をテキストボックスへ流し込む
                '''
                TextObj.Text = txtInputNum.Value

            End If

            ''番号入力ポップアップを非表示にする前に後片付け
            TextObj = Nothing

        End If

        ''ポップアップを表示していた間停止していた操作を再開
        ChangeControlsEnabled(mtvPersonal.Views(enmViewIndex.INPUT_SEARCH), True)

        ''文字入力ポップアップを非表示にする
        If pnlInputText.Visible Then
            ' All three panels are checked and hidden, so whichever popup was open gets closed
            ' without tracking which one; the search view is re-enabled just before this.
            pnlInputText.Visible = False
        End If

        ''日付入力ポップアップを非表示にする
        If pnlInputDate.Visible Then
            pnlInputDate.Visible = False
        End If

        ''番号入力ポップアップを非表示にする
        If pnlInputNumber.Visible Then
            pnlInputNumber.Visible = False
        End If

    End Sub

    Protected Sub btnPause_Click(sender As Object, e As EventArgs) Handles btnPause.Click, btnPause2.Click

        ' The view shown before pausing is stored by index in a hidden field so btnEndPause_Click
        ' can return to it. The pause view takes its title from the resume button's text.
        hidPauseKind.Value = mtvPersonal.ActiveViewIndex.ToString()
        mtvPersonal.ActiveViewIndex = enmViewIndex.PERSONAL_PAUSE
        Header.Title = btnEndPause.Text

    End Sub

    Protected Sub btnEndPause_Click(sender As Object, e As EventArgs) Handles btnEndPause.Click

        Dim wIntViewIndex As Integer = Integer.MinValue

        ' Only the main list and the info view are restored by index; any other stored index,
        ' including the selection views, returns to the search view.
        TryIntegerParse(hidPauseKind.Value, wIntViewIndex)

        Select Case wIntViewIndex

            Case enmViewIndex.PERSONAL_MAIN

                mtvPersonal.ActiveViewIndex = enmViewIndex.PERSONAL_MAIN
                Header.Title = GetMainViewTitle()

            Case enmViewIndex.PERSONAL_INFO

                mtvPersonal.ActiveViewIndex = enmViewIndex.PERSONAL_INFO
                Header.Title = cViewTitleInfo

            Case Else

                mtvPersonal.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
                Header.Title = cViewTitleSearch

        End Select

    End Sub

    ''' <summary>
    ''' 読み込み動作
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click

        '''取得した街区番号を格納
        Dim strTownCode As String = String.Empty

        '''取得した番号を格納する配列(投票区_簿冊_頁_行)
        Dim Number() As String = Nothing

        ''生年月日
        Dim bdayWhere() As String = Nothing

        ' blnContinue gates each step of the search. Once validation or the birthday check fails,
        ' the rest is skipped and hidMessage carries the reason.
        Dim blnContinue As Boolean = True

        Dim i As Integer

        Dim strTmpFindName As String
        Dim oldChar() As Char
        Dim newChar() As Char
        Dim intTmpCount As Integer
        Dim intIdx1 As Integer
        Dim fieldName As String

        Dim strListCaption() As String
        Dim wInfoMsg As String
        Dim strErrorMsg As String

        Dim wFormat As System.Globalization.DateTimeFormatInfo

        '''入力情報チェック
        wFormat = GetFormatGG()

        ' At least one condition is required: a name, a birthday, a town code (which does not
        ' count when all entries is checked), or any of ward, book, page or line. And and Or here
        ' evaluate every operand.
        If (String.IsNullOrEmpty(txtName.Text) And String.IsNullOrEmpty(txtBDay.Text) And _
            (String.IsNullOrEmpty(txtTownCode.Text.Trim) = True Or chkAllEntry.Checked = True) And _
             String.IsNullOrEmpty(txtWardCode.Text.Trim) And String.IsNullOrEmpty(txtBookNum.Text.Trim) And String.IsNullOrEmpty(txtPageNum.Text.Trim) And String.IsNullOrEmpty(txtLineNum.Text.Trim)) Then

            hidMessage.Value = "検索条件を入力してください。"
            blnContinue = False

        End If

        ''全エントリでなければ、街区コードを取得
        If (blnContinue = True And chkAllEntry.Checked = False) Then

            ' With all entries checked, the town code stays empty, so no d_maticd condition is
            ' added and the town part of the result header is cleared.
            strTownCode = GetSearchTownCode()

        End If

        '''番号の取得
        If (blnContinue) Then

            ' The codes are indexed by enmTargetNumberKind, which is the same index the WHERE loop
            ' below uses to choose the field name.
            Number = GetSearchNumberCodes()

        End If

        If blnContinue = True And txtBDay.Text.Length > 0 Then

            Dim oDate As Date = Date.MinValue

            ' The last character sets the precision: "日" parses as it stands, "月" gets day 1
            ' appended and "年" gets month 1, day 1, so every form parses as a full date. Any other
            ' ending is rejected.
            Select Case txtBDay.Text.Chars(txtBDay.Text.Length - 1)

                Case "日"c

                    blnContinue = TryDateParseJP(txtBDay.Text, oDate)

                Case "月"c

                    blnContinue = TryDateParseJP(String.Concat(txtBDay.Text, "1日"), oDate)

                Case "年"c

                    blnContinue = TryDateParseJP(String.Concat(txtBDay.Text, "1月1日"), oDate)

                Case Else

                    blnContinue = False

            End Select

            If (blnContinue) Then

                ' A full date matches exactly. A month becomes bounds ending in "MM00" and "MM99",
                ' and a year bounds ending in "0000" and "9999"; the query uses strict > and <, so
                ' every real day of that month or year falls between them as a string.
                Select Case txtBDay.Text.Chars(txtBDay.Text.Length - 1)

                    Case "日"c

                        bdayWhere = New String() {oDate.ToString("yyyyMMdd", wFormat)}

                    Case "月"c

                        bdayWhere = New String() {oDate.ToString("yyyyMM00", wFormat), (oDate.ToString("yyyyMM99", wFormat))}

                    Case "年"c

                        bdayWhere = New String() {oDate.ToString("yyyy0000", wFormat), (oDate.ToString("yyyy9999", wFormat))}

                End Select

            End If

            If (blnContinue = False) Then

                hidMessage.Value = "生年月日の入力を確認してください。"

            End If

        End If

        If (blnContinue = True) Then

            ''WHEREに設定する文字列
            Dim strSqlWhere As String = String.Empty


            ''名前が入力されている場合
            If (txtName.Text.Length > 0) Then

                ' The name is converted to narrow width so that the half-width marks and small
                ' kana handled below can be found in it. 清音 mode searches d_kanasei, while the
                ' other mode searches d_kana.
                strTmpFindName = StrConv(txtName.Text, VbStrConv.Narrow)

                ''清音検索か否か
                If (chkSeion.Checked = True) Then

                    strSqlWhere = "d.[d_kanasei]"

                    ' In 清音 mode the voiced mark, the semi-voiced mark and the long-vowel mark are
                    ' removed; for example ｶﾞｰﾃﾞﾝ becomes ｶﾃﾝ before the prefix match.
                    If (strTmpFindName.IndexOf("ﾞ"c) >= 0) Then

                        ''濁点を含む場合除去する
                        strTmpFindName = strTmpFindName.Replace("ﾞ", "")

                    End If

                    If (strTmpFindName.IndexOf("ﾟ"c) >= 0) Then

                        ''半濁点を含む場合除去する
                        strTmpFindName = strTmpFindName.Replace("ﾟ", "")

                    End If

                    If (strTmpFindName.IndexOf("ｰ"c) >= 0) Then

                        ''長音符を含む場合除去する
                        strTmpFindName = strTmpFindName.Replace("ｰ", "")

                    End If

                    oldChar = cSearchCharOld.ToCharArray
                    newChar = cSearchCharNew.ToCharArray

                    ''清音検索の場合は小文字が大文字に置き換わって検索される
                    intTmpCount = oldChar.Length - 1
                    ' Each character from cSearchCharOld that is present is replaced by the one at
                    ' the same index in cSearchCharNew, for example ｯ becomes ﾂ.
                    For intIdx1 = 0 To intTmpCount

                        If (strTmpFindName.IndexOf(oldChar(intIdx1)) >= 0) Then

                            ''小文字を大文字に置き換える
                            strTmpFindName = strTmpFindName.Replace(oldChar(intIdx1), newChar(intIdx1))

                        End If

                    Next

                Else

                    ''カナ検索
                    strSqlWhere = "d.[d_kana]"

                End If

                ''引用符をエスケープ
                strTmpFindName = strTmpFindName.Replace("'", "''")

                ' Quotes are doubled before embedding, and both branches are prefix matches. With
                ' a space in the input, the column is matched as stored, so "ﾔﾏﾀﾞ ﾀ" needs that
                ' space in the data. Without a space, spaces are stripped from the column first,
                ' so "ﾔﾏﾀﾞﾀ" finds "ﾔﾏﾀﾞ ﾀﾛｳ".
                If (strTmpFindName.IndexOf(" "c) >= 0) Then

                    strSqlWhere = String.Concat(strSqlWhere, " LIKE'", strTmpFindName, "%'")

                Else

                    strSqlWhere = String.Concat("REPLACE(", strSqlWhere, ",' ','')LIKE'", strTmpFindName, "%'")

                End If


            End If

            ''街区コードが入力されていれば
            If (strTownCode.Length > 0) Then

                ' Each condition adds " AND " only when something precedes it, so the clause never
                ' starts with AND. strSqlWhere carries no WHERE keyword and is passed to ShowList
                ' as it stands.
                If strSqlWhere.Length > 0 Then

                    strSqlWhere = strSqlWhere & " AND "

                End If

                ''街区 = 取得した街区番号
                strSqlWhere = String.Concat(strSqlWhere, "d.[d_maticd] = '", strTownCode.Replace("'", "''"), "'")

            End If

            ''番号の情報が取得されている場合
            If (Number IsNot Nothing) Then

                ' Empty codes add nothing. For example, ward "3" and page "12" with the other
                ' codes empty give d.[d_tou] = '3' AND d.[d_pj] = '12'.
                For i = 0 To Number.Length - 1

                    '' 文字列が空ではない場合
                    If (String.IsNullOrEmpty(Number(i)) = False) Then

                        ''～以前に選択されたもの
                        If (strSqlWhere.Length > 0) Then

                            strSqlWhere = strSqlWhere & " AND "

                        End If

                        fieldName = String.Empty

                        ''0：投票区
                        Select Case i

                            Case enmTargetNumberKind.投票区
                                fieldName = "d_tou"
                            Case enmTargetNumberKind.簿冊
                                fieldName = "d_bo"
                            Case enmTargetNumberKind.頁
                                fieldName = "d_pj"
                            Case enmTargetNumberKind.行
                                fieldName = "d_gyo"

                        End Select

                        ''（投票区、簿冊、頁、行）＝取得した値
                        strSqlWhere = String.Concat(strSqlWhere, "d.[", fieldName, "] = '", Number(i).Replace("'", "''"), "'")

                    End If

                Next

            End If

            ''生年月日
            If Not (bdayWhere Is Nothing) Then

                ''～以前に選択されたもの
                If (strSqlWhere.Length > 0) Then

                    strSqlWhere = strSqlWhere & " AND "

                End If

                ' A one-element array is the exact-date case; two elements are the month or year
                ' range.
                If bdayWhere.Length < 2 Then

                    strSqlWhere = String.Concat(strSqlWhere, "d.[d_bday]='", bdayWhere(0), "'")

                Else

                    strSqlWhere = String.Concat(strSqlWhere, "d.[d_bday]>'", bdayWhere(0), "' AND d.[d_bday]<'", bdayWhere(1), "'")

                End If

            End If

            ' Twelve entries, as label and value pairs that describe the search, are handed to
            ' ShowList along with the conditions.
            ReDim strListCaption(11)

            ''画面検索
            strListCaption(0) = "カナ"
            strListCaption(1) = txtName.Text
            strListCaption(2) = "清音検索"
            strListCaption(3) = DirectCast(IIf(chkSeion.Checked, "有", "無"), String)
            strListCaption(4) = "生年月日"
            strListCaption(5) = txtBDay.Text

            strListCaption(6) = "町丁目"
            strListCaption(7) = txtTownCode.Text
            strListCaption(8) = "全名簿"
            strListCaption(9) = DirectCast(IIf(chkAllEntry.Checked, "有", "無"), String)
            strListCaption(10) = "強制表示"
            strListCaption(11) = DirectCast(IIf(chkAllShow.Checked, "有", "無"), String)


            wInfoMsg = String.Empty

            ''一覧を作成
            Dim intPageFirstCount(2) As Integer
            ' Errors switch to the database error view. Info messages are put in hidMessage, and
            ' the list view still opens.
            strErrorMsg = ShowList(strSqlWhere, chkAllShow.Checked, chkAllEntry.Checked, Integer.MinValue, intPageFirstCount, strListCaption, wInfoMsg)
            If (strErrorMsg.Length > 0) Then

                SetDBError(strErrorMsg)

            Else

                If (wInfoMsg.Length > 0) Then

                    hidMessage.Value = wInfoMsg

                End If

                ' For example, 12345 rows show as "12,345人"; InvariantCulture keeps the comma
                ' grouping whatever the server culture. The details button is enabled only when
                ' there is at least one row.
                lblCount.Text = String.Concat(mListDataCount.ToString("#,0", System.Globalization.CultureInfo.InvariantCulture), "人")
                btnDetails.Enabled = mListDataCount > 0
                SetButtonCssClass(btnDetails)

                If (strTownCode.Length > 0) Then

                    ' Finds the town grid row whose code cell equals the searched code, fills in
                    ' the name and stores the index in the hidden field, so the Page_Load restore
                    ' keeps that row selected on later postbacks.
                    For i = 0 To sprSelectTown.Rows.Count - 1

                        If (strTownCode = sprSelectTown.Rows(i).Cells(1).Text) Then

                            txtTownName.Text = sprSelectTown.Rows(i).Cells(2).Text
                            sprSelectTown.SelectedIndex = i
                            mTownSelectedIndex.Value = i.ToString()

                            Exit For

                        End If

                    Next

                End If


                ' Literal controls render raw HTML, so user text is HTML-encoded. When a town code
                ' has no name, the code is shown in parentheses after &nbsp;.
                ltrName.Text = Server.HtmlEncode(txtName.Text)
                ltrBDay.Text = Server.HtmlEncode(txtBDay.Text)
                If Not (chkAllEntry.Checked) Then

                    ltrAdd.Text = Server.HtmlEncode(txtTownName.Text)
                    If (strTownCode.Length > 0 And ltrAdd.Text.Length = 0) Then

                        ltrAdd.Text = String.Concat("（町丁目コード&nbsp;", Server.HtmlEncode(txtTownCode.Text), "）")

                    End If

                Else

                    ltrAdd.Text = String.Empty

                End If

                ' The number summary joins the ward, book, page and line values that are present
                ' with &ensp;, each labelled with its button text, for example "<ward
                ' label>：3&ensp;<book label>：12".
                Dim wTmpString As String = String.Empty
                If (String.IsNullOrEmpty(txtWardCode.Text) = False) Then

                    wTmpString = String.Concat(btnSelectWard.Text, "：", Server.HtmlEncode(txtWardCode.Text.Trim))

                End If
                If (String.IsNullOrEmpty(txtBookNum.Text) = False) Then

                    If (String.IsNullOrEmpty(wTmpString) = False) Then

                        wTmpString = wTmpString & "&ensp;"

                    End If
                    wTmpString = String.Concat(wTmpString, btnBook.Text, "：", Server.HtmlEncode(txtBookNum.Text.Trim))

                End If
                If (String.IsNullOrEmpty(txtPageNum.Text) = False) Then

                    If (String.IsNullOrEmpty(wTmpString) = False) Then

                        wTmpString = wTmpString & "&ensp;"

                    End If
                    wTmpString = String.Concat(wTmpString, btnPage.Text, "：", Server.HtmlEncode(txtPageNum.Text.Trim))

                End If
                If (String.IsNullOrEmpty(txtLineNum.Text) = False) Then

                    If (String.IsNullOrEmpty(wTmpString) = False) Then

                        wTmpString = wTmpString & "&ensp;"

                    End If
                    wTmpString = String.Concat(wTmpString, btnLine.Text, "：", Server.HtmlEncode(txtLineNum.Text.Trim))

                End If

                ltrNumber.Text = wTmpString

                ' Only a successful search switches to the main list view; failed validation stays
                ' on the search view with its message.
                mtvPersonal.ActiveViewIndex = enmViewIndex.PERSONAL_MAIN
                Header.Title = GetMainViewTitle()

            End If


        End If

    End Sub

    Protected Sub btnInputSearch_Click(sender As Object, e As EventArgs) Handles btnInputSearch.Click

        ''一覧のクリア
        ClearList()

        ''一覧から検索表示画面に変更します。
        mtvPersonal.ActiveViewIndex = enmViewIndex.INPUT_SEARCH
        Header.Title = cViewTitleSearch

    End Sub

    ''' <summary>
    ''' ページ送りボタンの処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnListPagePrev_Click(sender As Object, e As EventArgs) Handles btnListPagePrev.Click, btnListPageNext.Click

        ''データベースのエラー文
        Dim wErrMsg As String
        ''ユーザーへ伝達するメッセージ
        Dim wInfoMsg As String = String.Empty

        ' The sender is passed through because this one handler serves both the previous and the
        ' next button.
        wErrMsg = ActionListPageButton(sender, wInfoMsg)

        If wErrMsg.Length > 0 Then

            Me.SetDBError(wErrMsg)

        Else

            ''ここで処理の差異は表すべきではないため、文字列の有無のみで判定
            If wInfoMsg.Length > 0 Then

                ''エラーではないが、表示できないメッセージの伝達
                Me.hidMessage.Value = wInfoMsg

            End If

        End If

    End Sub


    ''' <summary>
    ''' Parses the text with the GetFormatGG format and rewrites it through ToJP with an era
    ''' pattern. Text that does not parse yields an empty string, leaving the target box blank.
    ''' </summary>
    Private Function ChangeDate(ByRef strDate As String, ByRef FormatGG As System.Globalization.DateTimeFormatInfo, ByRef FormatJP As System.Globalization.DateTimeFormatInfo, ByRef bolWide As Boolean) As String

        Dim pDate As Date = Nothing

        Dim strResult As String = String.Empty

        If (TryDateParse(strDate, FormatGG, pDate)) Then

            strResult = ToJP(pDate, "ggy年M月d日", True)

        End If

        Return strResult

    End Function

    Private Sub ClearDetailsView()

        ' With these keys removed, SetHistoryView reports that the information cannot be retrieved
        ' until a later SetDetailsView stores them again.
        Me.Session.Remove("S_PERSONAL_HISTORY_AREA")
        Me.Session.Remove("S_PERSONAL_HISTORY_NUMBER")

        txtDetails01.Text = String.Empty
        txtDetails02.Text = String.Empty
        txtDetails03.Text = String.Empty
        txtDetails04.Text = String.Empty
        txtDetails05.Text = String.Empty
        txtDetails06.Text = String.Empty
        txtDetails07.Text = String.Empty
        txtDetails08.Text = String.Empty
        txtDetails09.Text = String.Empty
        txtDetails10.Text = String.Empty
        txtDetails11.Text = String.Empty
        txtDetails12.Text = String.Empty
        txtDetails13.Text = String.Empty
        txtDetails14a.Text = String.Empty
        txtDetails14b.Text = String.Empty
        txtDetails15a.Text = String.Empty
        txtDetails15b.Text = String.Empty
        txtDetails16a.Text = String.Empty
        txtDetails16b.Text = String.Empty
        txtDetails17.Text = String.Empty
        txtDetails18.Text = String.Empty
        txtDetails19.Text = String.Empty
        txtDetails20a.Text = String.Empty
        txtDetails20b.Text = String.Empty

        ' The history button stays disabled until SetDetailsView finishes all of its steps without
        ' a failure.
        btnHistory.Enabled = False
        SetButtonCssClass(btnHistory)

    End Sub

    ''' <summary>
    ''' 履歴を消す
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearHistoryView()

        txtHistory00.Text = String.Empty
        txtHistory01.Text = String.Empty
        txtHistory02.Text = String.Empty

        With sprHistory

        End With

    End Sub


    ''' <summary>
    ''' ヘッダータイトル生成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMainViewTitle() As String

        ' The title is "特定個人一覧 ", then the entry day text, then "登録選挙人名簿".
        Return "特定個人一覧 " & mEntryDayStringJP & "登録選挙人名簿"

    End Function

    ''' <summary>
    ''' 一時的に表示不可能な状態にしている表示可能文字列を保存／読込
    ''' </summary>
    ''' <param name="bolSave"></param>
    ''' <remarks></remarks>
    Private Sub SaveShowText(bolSave As Boolean)

        ' A True call must come before the matching False call, since the restore reads whatever
        ' the last save left in session; the popup handlers open with True and btnEndInput_Click
        ' closes with False.
        If bolSave = True Then

            '''入力後にテキストは表示可能な状態にされるため、退避
            Session("S_PERSONAL_TOWN_CODE") = txtTownCode.Text
            Session("S_PERSONAL_WARD_CODE") = txtWardCode.Text
            Session("S_PERSONAL_BOOK_NUMBER") = txtBookNum.Text
            Session("S_PERSONAL_PAGE_NUMBER") = txtPageNum.Text
            Session("S_PERSONAL_LINE_NUMBER") = txtLineNum.Text

            ''チェック状態の退避
            Session("S_PERSONAL_SEION_CHECK") = chkSeion.Checked
            Session("S_PERSONAL_ALLENTRY_CHECK") = chkAllEntry.Checked

        Else

            ''入力後表示可能になったテキストと、退避している前の状態のテキストを再結合
            txtTownCode.Text = DirectCast(Session("S_PERSONAL_TOWN_CODE"), String)
            txtWardCode.Text = DirectCast(Session("S_PERSONAL_WARD_CODE"), String)
            txtBookNum.Text = DirectCast(Session("S_PERSONAL_BOOK_NUMBER"), String)
            txtPageNum.Text = DirectCast(Session("S_PERSONAL_PAGE_NUMBER"), String)
            txtLineNum.Text = DirectCast(Session("S_PERSONAL_LINE_NUMBER"), String)

            ''チェック状態の復帰
            chkSeion.Checked = DirectCast(Session("S_PERSONAL_SEION_CHECK"), Boolean)
            chkAllEntry.Checked = DirectCast(Session("S_PERSONAL_ALLENTRY_CHECK"), Boolean)

        End If

    End Sub

    ''' <summary>
    ''' 詳細情報ビューの更新
    ''' </summary>
    ''' <param name="pKeys"></param>
    ''' <remarks></remarks>
    Private Function SetDetailsView(ByRef pKeys() As String, ByRef pInfoMsg As String) As String

        ''内容クリア
        ClearDetailsView()

        ''情報用メッセージを初期化
        pInfoMsg = String.Empty

        ''SQL時に発生するメッセージの受け皿
        Dim wErrMsg As String = String.Empty

        ' biFlg gates each step the same way blnContinue does elsewhere. The function opens its
        ' own connection and closes it at the end on every path.
        Dim biFlg As Boolean = True

        Dim FormatJP As System.Globalization.DateTimeFormatInfo = GetFormatJP()
        Dim FormatGG As System.Globalization.DateTimeFormatInfo = GetFormatGG()

        ''処理専用接続
        Dim sqlConnect As SqlConnection

        ''変数の初期化
        Dim TableEntry As DataTable = Nothing
        Dim intEntryNo As Integer
        Dim intEntryIndex As Integer
        Dim TableChanges As DataTable
        Dim intUseCount As Integer

        Dim strKojin As String
        Dim strSql As String

        Dim wTable As DataTable

        ''データベース接続関連作業
        sqlConnect = CreateConnection()
        wErrMsg = OpenConnection(sqlConnect)
        biFlg = wErrMsg.Length = 0

        If biFlg Then
            TableEntry = GetTableEntries(sqlConnect, wErrMsg)
            biFlg = TableEntry IsNot Nothing
        End If

        intEntryIndex = Integer.MinValue
        ' Finds the ledger row whose Value equals the key's ledger number; that row's date text
        ' fills txtDetails00, and its index is where the scan below starts. If no row matches,
        ' intEntryIndex stays Integer.MinValue and the scan ends at once.
        If (biFlg AndAlso TryIntegerParse(pKeys(TAG_INDEX_台帳番号), FormatGG, intEntryNo)) Then

            ''台帳キー
            For i As Integer = 0 To TableEntry.Rows.Count - 1

                ''台帳キーを探し日付のみ取得
                If (CInt(TableEntry.Rows(i).Item("Value")) = intEntryNo) Then

                    txtDetails00.Text = ChangeDate(TableEntry.Rows(i).Item("Text").ToString, FormatGG, FormatJP, True)
                    intEntryIndex = i
                    Exit For

                End If

            Next

        End If

        ''キーに使用された台帳が使われているか
        intUseCount = Integer.MinValue
        If (biFlg) Then

            Try
                ' CInt throws on a non-numeric key. The exception message, or a fixed text when
                ' that message is empty, becomes the error, just as a ChangeUseDB failure would.
                intUseCount = CInt(pKeys(TAG_INDEX_台帳番号))
                wErrMsg = ChangeUseDB(intUseCount, sqlConnect)
            Catch ex As Exception
                wErrMsg = ex.Message
                If (wErrMsg.Length = 0) Then
                    wErrMsg = "使用する台帳番号の取得中にエラーが発生しました。"
                End If
            End Try

            ''台帳接続を変更
            biFlg = wErrMsg.Length = 0

        End If


        TableChanges = Nothing
        If biFlg Then

            ' TableChanges is read from the selected ledger and later passed to GetChangesText for
            ' the change log.
            TableChanges = GetTableChanges(sqlConnect, wErrMsg)
            biFlg = TableChanges IsNot Nothing

        End If

        wTable = Nothing
        strSql = String.Empty
        If (biFlg) Then

            ''選択された行の個人情報を取得
            strSql = String.Concat(" WHERE d.[d_tou] = '", pKeys(TAG_INDEX_投票区), "'")
            strSql = String.Concat(strSql, " AND d.[d_bo] = '", pKeys(TAG_INDEX_簿冊番号), "'")
            strSql = String.Concat(strSql, " AND d.[d_pj] = '", pKeys(TAG_INDEX_頁番号), "'")
            strSql = String.Concat(strSql, " AND d.[d_gyo] = '", pKeys(TAG_INDEX_行番号), "'")

            wTable = GetTable(GetPersonalSql(strSql, intUseCount), sqlConnect, wErrMsg)

            biFlg = wTable IsNot Nothing

        End If

        strKojin = String.Empty

        If (biFlg) Then

            ' Only the first row is used. An empty result is not an error: the message goes back
            ' through pInfoMsg, and biFlg becomes False, so neither the ledger scan nor the
            ' history button follows.
            If wTable.Rows.Count > 0 Then

                strKojin = wTable.Rows(0).Item("個人番号").ToString

                txtDetails03.Text = wTable.Rows(0).Item("自治体コード").ToString
                txtDetails04.Text = wTable.Rows(0).Item("投票区").ToString
                txtDetails05.Text = wTable.Rows(0).Item("簿冊番号").ToString
                txtDetails06.Text = wTable.Rows(0).Item("頁番号").ToString
                txtDetails07.Text = wTable.Rows(0).Item("行番号").ToString

                txtDetails08.Text = wTable.Rows(0).Item("個人番号").ToString
                txtDetails09.Text = wTable.Rows(0).Item("カナ氏名").ToString
                txtDetails10.Text = wTable.Rows(0).Item("漢字氏名").ToString


                txtDetails11.Text = ChangeDate(wTable.Rows(0).Item("生年月日").ToString, FormatGG, FormatJP, True)

                txtDetails12.Text = wTable.Rows(0).Item("性別").ToString
                txtDetails13.Text = wTable.Rows(0).Item("世帯コード").ToString

                txtDetails14a.Text = wTable.Rows(0).Item("続柄コード").ToString
                txtDetails14b.Text = wTable.Rows(0).Item("続柄").ToString

                txtDetails15a.Text = wTable.Rows(0).Item("町丁目コード").ToString
                txtDetails15b.Text = wTable.Rows(0).Item("町丁目").ToString

                txtDetails16a.Text = wTable.Rows(0).Item("現住所1").ToString
                txtDetails16b.Text = wTable.Rows(0).Item("現住所2").ToString

                ' Each change entry is a string array. An entry with a non-empty element 0 adds
                ' "element 3：element 1" and "element 2：element 0" on two lines, with a line break
                ' before it when earlier entries exist.
                Dim wListChange As ArrayList = GetChangesText(wTable.Rows(0), TableChanges, False, FormatJP, FormatGG)
                For iLog As Integer = 0 To wListChange.Count - 1

                    Dim wLog As String() = CType(wListChange(iLog), String())

                    If wLog(0).Length > 0 Then

                        If txtDetails17.Text.Length > 0 Then txtDetails17.Text = String.Concat(txtDetails17.Text, vbCrLf)

                        txtDetails17.Text = txtDetails17.Text & wLog(3) & "：" & wLog(1) & vbCrLf & wLog(2) & "：" & wLog(0)

                    End If

                Next
                wListChange.Clear()
                wListChange = Nothing

                ''属性
                txtDetails18.Text = wTable.Rows(0).Item("属性").ToString
                ''異動先自治体コード
                txtDetails19.Text = wTable.Rows(0).Item("異動先自治体コード").ToString

                ''異動先住所１
                txtDetails20a.Text = wTable.Rows(0).Item("異動先住所1").ToString
                ''異動先住所２
                txtDetails20b.Text = wTable.Rows(0).Item("異動先住所2").ToString

            Else

                ''エラーではないが、主画面に戻って表示されるメッセージ
                pInfoMsg = "指定された情報が存在しません。"
                biFlg = False

            End If

        End If

        ''使用した変数の破棄と初期化

        If wTable IsNot Nothing Then

            wTable.Clear()
            wTable.Dispose()
            wTable = Nothing

        End If

        If TableChanges IsNot Nothing Then
            TableChanges.Clear()
            TableChanges.Dispose()
            TableChanges = Nothing
        End If


        ' Scans the ledger rows outward from the person's current ledger, first toward index 0 and
        ' then toward the end, checking whether the person number is in E_ELNOLIO. The backward
        ' scan sets intNewestIndex and the forward scan sets intOldestIndex, each at the last
        ' consecutive hit.
        If biFlg Then

            Dim intOldestIndex As Integer = Integer.MinValue
            Dim intNewestIndex As Integer = Integer.MinValue

            Dim intStep As Integer

            Dim Move As Integer

            Dim intPos As Integer
            Dim bolPrevSame As Boolean
            Dim IsSame As Boolean
            Dim bolFound As Boolean

            Dim u As Integer

            For Move = 0 To 1

                ''戻り方向の検索で台帳を参照できなかった場合は進み方向を検索しない
                If (Not biFlg) Then Exit For

                intPos = intEntryIndex

                If Move = 0 Then

                    ''戻り方向の検索
                    intStep = -1

                Else

                    intStep = 1

                End If

                IsSame = False
                bolPrevSame = False
                bolFound = False

                ' Example with rows 0–4, the current ledger at 2 and the person present in 1–3:
                ' going backward, row 0 misses after a hit, so intNewestIndex = 0 - (-1) = 1;
                ' going forward, row 4 misses after a hit, so intOldestIndex = 4 - 1 = 3. Reaching
                ' either end while still hitting uses that end's index.
                Do Until intPos < 0 _
                        Or intPos >= TableEntry.Rows.Count _
                                Or bolFound = True

                    IsSame = False
                    If intEntryIndex <> intPos Then

                        ' Every other scanned ledger switches the shared connection before its
                        ' query; the current ledger counts as a hit without querying.
                        wErrMsg = ChangeUseDB(CInt(TableEntry.Rows(intPos).Item("Value")), sqlConnect)
                        biFlg = wErrMsg.Length = 0
                        If (biFlg) Then

                            strSql = String.Concat("SELECT [d_kojin] FROM E_ELNOLIO WHERE [d_kojin] = '", strKojin, "';")

                            wTable = GetTable(strSql, sqlConnect, wErrMsg)
                            biFlg = wTable IsNot Nothing

                            If (biFlg) Then

                                IsSame = (wTable.Rows.Count > 0)

                                wTable.Clear()
                                wTable.Dispose()
                                wTable = Nothing

                            End If

                        End If

                        If (Not biFlg) Then
                            ' On a failed switch or query, intPos becomes Integer.MinValue, which
                            ' ends this loop, and the For loop then exits before the other
                            ' direction.
                            intPos = Integer.MinValue
                        End If

                    Else

                        IsSame = True

                    End If

                    If (biFlg) Then

                        If (intStep < 0) Then

                            If ((Not IsSame And bolPrevSame)) Then

                                intNewestIndex = intPos - intStep

                            ElseIf (IsSame And intPos = 0) Then

                                intNewestIndex = intPos

                            End If

                            bolFound = intNewestIndex <> Integer.MinValue

                        Else

                            If ((Not IsSame And bolPrevSame)) Then

                                intOldestIndex = intPos - intStep

                            ElseIf (IsSame And intPos = TableEntry.Rows.Count - 1) Then

                                intOldestIndex = intPos
                            End If

                            bolFound = intOldestIndex <> Integer.MinValue

                        End If

                        bolPrevSame = IsSame
                        intPos = intPos + intStep

                    End If

                Loop

            Next


            If (biFlg) Then

                If (intOldestIndex <> Integer.MinValue) Then

                    txtDetails01.Text = ChangeDate(TableEntry.Rows(intOldestIndex).Item("Text").ToString, FormatGG, FormatJP, True)

                End If

                ' The newest date is filled only when its index is above 0, so a range reaching
                ' row 0 leaves txtDetails02 blank.
                If (intNewestIndex <> Integer.MinValue And intNewestIndex > 0) Then

                    txtDetails02.Text = ChangeDate(TableEntry.Rows(intNewestIndex).Item("Text").ToString, FormatGG, FormatJP, True)

                End If

                Dim RirekiArea As New ArrayList
                If intOldestIndex <> Integer.MinValue Then

                    ' Collects ledger Text and Value from the oldest index down to the newest, so
                    ' RirekiArea runs oldest first; in the example above that is rows 3, 2, 1.
                    ' With no range found the list stays empty, and SetHistoryView then reports
                    ' that no history is registered.
                    For u = intOldestIndex To intNewestIndex Step -1

                        RirekiArea.Add(New String() {TableEntry.Rows(u).Item("Text").ToString, TableEntry.Rows(u).Item("Value").ToString})

                    Next

                End If

                ' The list and the person number stay in session for the history button until
                ' ClearDetailsView removes them.
                Session.Add("S_PERSONAL_HISTORY_AREA", RirekiArea)
                Session.Add("S_PERSONAL_HISTORY_NUMBER", strKojin)

            End If

        End If

        If TableEntry IsNot Nothing Then
            TableEntry.Clear()
            TableEntry.Dispose()
            TableEntry = Nothing

        End If

        CloseConnection(sqlConnect)
        sqlConnect = Nothing

        ' The history button is enabled only when every step, including the ledger scan,
        ' succeeded.
        If (biFlg) Then

            ''履歴を表示可能に
            btnHistory.Enabled = True
            SetButtonCssClass(btnHistory)

        End If

        ''該当データがない場合でも詳細ビューへは遷移するため、処理中に発生した例外のみ返却する
        Return wErrMsg


    End Function

    ''' <summary>
    ''' 履歴表示
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetHistoryView(ByRef pInfoMsg As String) As String

        ''戻り値格納用
        Dim wOutStr As String = String.Empty

        ''連続処理用接続
        Dim sqlConnect As SqlConnection

        Dim blnContinue As Boolean = True

        ClearHistoryView()

        ''履歴に表示する一覧取得
        Dim wList As ArrayList = Nothing
        Try

            ' A missing session list makes Count throw, which reaches the Catch and shows a
            ' different message than the one for an empty list.
            wList = CType(Session("S_PERSONAL_HISTORY_AREA"), ArrayList)
            If wList.Count < 1 Then

                ''エラーではないが、表示できないメッセージの伝達
                pInfoMsg = "指定された履歴情報は登録されていません。"
                blnContinue = False

            End If

        Catch ex As Exception

            ''エラーではないが、表示できないメッセージの伝達
            pInfoMsg = "指定された履歴情報を取得できません。"
            blnContinue = False

        End Try

        ''最後に表示していた情報の取得
        Dim wKojin As String = Nothing
        Try

            wKojin = DirectCast(Session("S_PERSONAL_HISTORY_NUMBER"), String)

        Catch ex As Exception

            ''エラーではないが、表示できないメッセージの伝達
            pInfoMsg = "指定された情報を取得できません。"
            blnContinue = False

        End Try

        If blnContinue = False Then

            SetHistoryView = wOutStr
            Exit Function

        End If

        ' The history header repeats the person number and the two names already shown in the
        ' details view.
        txtHistory00.Text = txtDetails08.Text
        txtHistory01.Text = txtDetails09.Text
        txtHistory02.Text = txtDetails10.Text


        ''接続
        sqlConnect = CreateConnection(CType(CType(wList(0), String())(1), Integer))
        wOutStr = OpenConnection(sqlConnect)
        blnContinue = wOutStr.Length = 0

        If blnContinue Then

            ''SQL文の生成
            Dim strSql As String = _
                "SELECT [d_tou]AS[投票区],[d_bo]AS[簿冊番号],[d_pj]AS[頁番号],[d_gyo]AS[行番号]"
            ' The same query runs against every ledger in the list and returns the person's ward,
            ' book, page and line in that ledger.
            strSql = strSql & " FROM E_ELNOLIO WHERE [d_kojin]='" & wKojin & "';"

            Dim dt As DataTable = Nothing
            Dim hisList As DataTable = New DataTable
            Dim wFormatJP As System.Globalization.DateTimeFormatInfo = GetFormatJP()
            Dim wFormatGG As System.Globalization.DateTimeFormatInfo = GetFormatGG()

            For i As Integer = 0 To wList.Count - 1

                Dim wItem As String() = CType(wList(i), String())

                ''データベース接続関連作業
                '''2件目以降は対象の台帳に接続を切り替える
                If (i > 0) Then

                    wOutStr = ChangeUseDB(CInt(wItem(1)), sqlConnect)
                    blnContinue = wOutStr.Length < 1

                End If

                If (blnContinue = True) Then

                    ''SQL実行
                    dt = GetTable(strSql, sqlConnect, wOutStr)
                    blnContinue = dt IsNot Nothing

                End If

                If (blnContinue) Then

                    ' A ledger without the person adds nothing. For a hit, a 登録日 column is added,
                    ' the first row gets the ledger's date through ChangeDate, and Merge appends
                    ' the rows to hisList, whose columns come from the first table merged.
                    If 0 < dt.Rows.Count Then

                        ''登録日整形列を追加
                        dt.Columns.Add("登録日", GetType(String))

                        ''日付を日本語整形で設定
                        dt.Rows(0).Item("登録日") = ChangeDate(wItem(0), wFormatGG, wFormatJP, True)
                        ''履歴一覧に追加
                        hisList.Merge(dt)

                    End If

                    ''使い終わったら破棄
                    dt.Clear()
                    dt.Dispose()
                    dt = Nothing

                End If

                ''処理が失敗していれば一覧表示は中断
                If Not (blnContinue) Then Exit For

            Next

            ''一覧表示
            sprHistory.DataSource = hisList
            sprHistory.DataBind()

            ' The first history row is preselected, and the hidden field is updated so Page_Load
            ' restores that selection on the next postback.
            If (0 < hisList.Rows.Count) Then

                sprHistory.SelectedIndex = 0
                hidHistorySelectedIndex.Value = "0"

            End If

        End If

        ' Every path that reached the connection setup closes it here; the early exit on missing
        ' session data returns before any connection exists.
        CloseConnection(sqlConnect)
        sqlConnect = Nothing

        With sprHistory

            If .Rows.Count > 0 Then

            End If

        End With

        ' Returns only database errors; reasons shown to the user come back through pInfoMsg.
        Return wOutStr

    End Function


    ''' <summary>
    ''' 一覧の各行ごとに行われる処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub sprList_RowCreated(sender As Object, e As GridViewRowEventArgs) Handles sprList.RowCreated, sprHistory.RowCreated

        '一覧に作成されている行の種類を判断
        Select Case e.Row.RowType

            ' Setting TableSection makes the GridView render its rows inside thead, tbody and
            ' tfoot; this handler serves both the result list and the history grid.
            Case DataControlRowType.Header

                '見出しが作成されるとき
                e.Row.TableSection = TableRowSection.TableHeader

            Case DataControlRowType.DataRow

                'データ行が作成されるとき
                e.Row.TableSection = TableRowSection.TableBody

            Case DataControlRowType.Footer

                'フッターが作成されるとき
                e.Row.TableSection = TableRowSection.TableFooter

        End Select

    End Sub

End Class
