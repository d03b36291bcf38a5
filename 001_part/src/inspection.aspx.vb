' Drives a search page over the E_ELNOLIO table that narrows records by town code, ward, book
' number and page number and shows them in a paged list through helpers inherited from
' clsListPage. Page_Init hands this page's controls to the inherited fields. On first load,
' Page_Load prepares session keys, the selection grids and any disabled controls; on a postback it
' restores grid selections and rebinds the list. Edits, selection dialogs and the number-entry
' panel mark the list stale by clearing it and highlighting the Search button, and DoSearch then
' builds the filter and fills the list. Prev/next buttons look up the neighbouring existing ward,
' book or page, and session keys S_PAGE and S_LAST_* carry state between postbacks.
Imports System.Globalization
Imports System.Web
Imports System.Web.Profile
Imports System.Web.UI.WebControls

Partial Public Class inspection
    Inherits clsListPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each searchable level owns two consecutive values, SECTION_NUMBER + 2 × level index: the
    ''' even value is its previous button and the odd value its next button. btnSearchMove_Click
    ''' depends on this layout. A value that is &gt;= a SECTION_* value means the move is at that
    ''' level or a finer one; for example, BOOK_INCREASE 13 is &gt;= SECTION_BOOK 12 but &lt;
    ''' SECTION_PAGE 14.
    ''' </summary>
    Private Enum enmSearchAction
        NORMAL = 0

        SECTION_NUMBER = 10
        SECTION_WARD = 10
        WARD_DECREASE = 10
        WARD_INCREASE = 11
        SECTION_BOOK = 12
        BOOK_DECREASE = 12
        BOOK_INCREASE = 13
        SECTION_PAGE = 14
        PAGE_DECREASE = 14
        PAGE_INCREASE = 15
    End Enum
    ''' <summary>
    ''' These are the positions of the views inside mtvInspection. They are assigned to
    ''' ActiveViewIndex and used to index Views, so they must follow the order of the views in that
    ''' MultiView.
    ''' </summary>
    Private Enum enmViewIndex
        INSPECTION_MAIN = 0
        SELECT_TOWN = 1
        SELECT_WARD = 2
        INSPECTION_PAUSE = 3
        DB_ERROR = 4
    End Enum

    ''' <summary>
    ''' The active class highlights the Search button whenever the criteria changed and the list was
    ''' cleared. DoSearch restores the normal class when a search runs.
    ''' </summary>
    Private Const cCssSearchNormal = "cssSearch"
    Private Const cCssSearchActive = "cssSearchAC"

    ''' <summary>
    ''' SetFlagDirectSearch loads both flags together from one configuration value. They start False
    ''' on each request, so they must be loaded in the same request before btnSearchMove_Click or
    ''' btnSelectEnd_Click reads them.
    ''' </summary>
    Private mIsDirectSearchOfMovePage As Boolean = False
    Private mIsDirectSearchOfWardButton As Boolean = False

    '''<summary>
    '''Profile プロパティ。
    '''</summary>
    '''<value></value>
    '''<returns></returns>
    '''<remarks>
    '''自動生成されたプロパティ。
    '''</remarks>
    Protected Overloads ReadOnly Property Profile() As DefaultProfile
        Get
            Return CType(Context.Profile, DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance プロパティ。
    '''</summary>
    '''<value></value>
    '''<returns></returns>
    '''<remarks>
    '''自動生成されたプロパティ。
    '''</remarks>
    Protected Shadows ReadOnly Property ApplicationInstance() As HttpApplication
        Get
            Return CType(Context.ApplicationInstance, HttpApplication)
        End Get
    End Property

    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init

        ' Binds this page's controls to the fields declared in clsListPage. Doing it in Init means
        ' they are set before Page_Load reads mMultiView and mDBErrorIndex and before any click
        ' handler calls the inherited list helpers.
        mMultiView = mtvInspection
        mDBErrorIndex = enmViewIndex.DB_ERROR
        mDBErrorMsg = lblDBErrorMsg

        mList = sprList
        mListBase = pnlListBase
        mPagerBase = pnlListMovePage
        mPagerPrev = btnListPagePrev
        mPagerNext = btnListPageNext

        mResetScroll = hidResetScroll
        mSelectedIndex = hidSelectedIndex

        mTownSelectedIndex = hidTownSelectedIndex
        mWardSelectedIndex = hidWardSelectedIndex

        mTxtTown = txtTownCode
        mTxtWard = txtWardCode
        mTxtBook = txtBookNum
        mTxtPage = txtPageNum
        mLblInputNumberArea = lblInputNumArea

    End Sub

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' The title is set on every request, before the early exit, so the error view also carries
        ' the main title.
        Me.Header.Title = GetMainViewTitle()

        ' Once the error view is active the page stays there, and no data is loaded or rebound.
        If mMultiView.ActiveViewIndex = mDBErrorIndex Then
            Exit Sub
        End If

        If Not Page.IsPostBack Then

            Dim sqlConnection As SqlClient.SqlConnection = Nothing
            Dim message As String = String.Empty
            Dim success As Boolean = True

            Dim showAndUseKeys() As Integer
            ' Both values default to 1 (usable). The town and book controls below are disabled
            ' only when a value other than 1 is present after GetFlagShowAndUseKey.
            Dim useTownCode As Integer = 1
            Dim useBookNumber As Integer = 1
            Dim dtArea As DataTable = Nothing
            Dim useAddCodeEda As Integer
            showAndUseKeys = Nothing

            btnSearch.CssClass = cCssSearchNormal

            lblInputNumArea.Text = String.Empty
            lblInputNumArea.CssClass = "cssInputNumberArea"

            ' Session state for this screen is reset on every first load. S_PAGE starts at 0 and
            ' DoSearch adds one after each successful search. The S_LAST_* keys remember the
            ' filters last used, so later clicks can skip repeated loads and checks. Session.Add
            ' replaces an existing key, so reopening the page starts from these values.
            Me.Session.Add("S_PAGE", 0)

            Me.Session.Add("S_LAST_TOWN_FIND", String.Empty)
            Me.Session.Add("S_LAST_WARD_FIND", String.Empty)
            Me.Session.Add("S_LAST_BOOK_FIND", String.Empty)
            Me.Session.Add("S_LAST_PAGE_FIND", String.Empty)

            Me.Session.Add("S_NUM_AREA_MESSAGE_BOOK", String.Empty)
            Me.Session.Add("S_NUM_AREA_MESSAGE_PAGE", String.Empty)

            sqlConnection = CreateConnection()
            message = OpenConnection(sqlConnection)
            success = (message.Length = 0)

            If success Then
                message = SetListLayout(sqlConnection, STATE_INSPECTION)
                success = (message.Length = 0)
            End If

            If success Then
                useAddCodeEda = Integer.MinValue
                showAndUseKeys = GetFlagShowAndUseKey(sqlConnection, message, useBookNumber, useTownCode, useAddCodeEda)
                success = Not showAndUseKeys Is Nothing
            End If

            If success Then
                ' Unusable entries are disabled, and their CSS classes get DE/NU suffixes.
                ' btnEndInputNum_Click looks for DE to keep these buttons disabled after it
                ' re-enables the whole main view.
                If useTownCode <> 1 Then
                    btnSelectTown.Enabled = False
                    btnSelectTown.CssClass = btnSelectTown.CssClass & "DE"
                    txtTownCode.ReadOnly = True
                    txtTownCode.CssClass = txtTownCode.CssClass & "NU"
                    txtTownName.CssClass = txtTownName.CssClass & "NU"
                End If
                If useBookNumber <> 1 Then
                    btnBook.Enabled = False
                    btnBook.CssClass = btnBook.CssClass & "DE"
                    btnSearchBookPrev.Enabled = False
                    btnSearchBookPrev.CssClass = btnSearchBookPrev.CssClass & "DE"
                    btnSearchBookNext.Enabled = False
                    btnSearchBookNext.CssClass = btnSearchBookNext.CssClass & "DE"
                    txtBookNum.ReadOnly = True
                    txtBookNum.CssClass = txtBookNum.CssClass & "NU"
                End If
            End If

            If success Then
                message = ChangeUseDB(mEntryCount, sqlConnection)
                success = (message.Length = 0)
            End If

            If success Then
                ' Both selection grids are first filled with an empty filter. This matches the
                ' empty S_LAST_TOWN_FIND and S_LAST_WARD_FIND values, so btnSelect_Click reloads a
                ' grid only once a different filter appears.
                dtArea = GetTableArea(sqlConnection, TABLE_AREA_町丁目, message, "")
                success = dtArea IsNot Nothing

                If (success) Then

                    SetSelectItems(sprSelectTown, dtArea, TABLE_AREA_町丁目)
                    dtArea.Dispose()
                    dtArea = Nothing
                End If

            End If

            If success Then
                dtArea = GetTableArea(sqlConnection, TABLE_AREA_投票区, message, "")
                success = (dtArea IsNot Nothing)

                If (success) Then
                    SetSelectItems(sprSelectWard, dtArea, TABLE_AREA_投票区)
                    dtArea.Dispose()
                    dtArea = Nothing
                End If

            End If

            If success Then
                message = ShowAreaDataCount(sqlConnection)
                success = (message.Length < 1)
            End If

            ' The connection is closed whatever happened above. The error is judged afterwards
            ' from message, so any step that produced text stops the page in the error view.
            CloseConnection(sqlConnection)
            sqlConnection = Nothing

            If (message.Length > 0) Then
                SetDBError(message)
                Exit Sub
            End If

        Else
            ' postback
            hidMessage.Value = Me.Request.Form("hidMessage")
            ' Selections come back from hidden fields, which DoSearch also updates, and are
            ' applied before the list is rebound.
            sprList.SelectedIndex = CInt(mSelectedIndex.Value)

            sprSelectTown.SelectedIndex = CInt(mTownSelectedIndex.Value)
            sprSelectWard.SelectedIndex = CInt(mWardSelectedIndex.Value)

            ' The posted town name overwrites the box only when the form actually sent that field.
            If (Request("txtTownName") IsNot Nothing) Then
                txtTownName.Text = Request("txtTownName")
            End If

            BindMainList()
        End If

    End Sub

    Protected Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click

        ' Every code box and the list are emptied, and the Search button returns to normal because
        ' nothing is left to search.
        txtTownCode.Text = String.Empty
        txtTownName.Text = String.Empty
        txtWardCode.Text = String.Empty
        txtBookNum.Text = String.Empty
        txtPageNum.Text = String.Empty
        btnSearch.CssClass = cCssSearchNormal

        ClearList()

    End Sub

    Protected Sub btnPause_Click(sender As Object, e As EventArgs) Handles btnPause.Click

        ' Pause switches to a separate view whose title comes from the resume button text.
        ' btnEndPause_Click restores the main view and title.
        Me.mtvInspection.ActiveViewIndex = enmViewIndex.INSPECTION_PAUSE
        Me.Header.Title = btnEndPause.Text

    End Sub

    Protected Sub btnEndPause_Click(sender As Object, e As EventArgs) Handles btnEndPause.Click

        Me.mtvInspection.ActiveViewIndex = enmViewIndex.INSPECTION_MAIN

        Me.Header.Title = GetMainViewTitle()

    End Sub

    Protected Sub btnEnd_Click(sender As Object, e As EventArgs) Handles btnConfirmOk.Click

        ' The list is cleared and the login released before session and view state are wiped, and
        ' then the browser is sent to login.aspx.
        ClearList()

        LoginSetOut()

        Me.Session.Clear()
        Me.ViewState.Clear()

        Me.Response.Redirect("login.aspx")

    End Sub

    Protected Sub btnNumber_Click(sender As Object, e As EventArgs) Handles btnBook.Click, btnPage.Click

        Dim numButton As Button = DirectCast(sender, Button)
        Dim messageNumArea As String
        Dim isChanged As Boolean

        Dim findKey As String

        Dim codeNumbers() As String
        Dim findSessionKey As String

        ' iNumIndex serves as the number kind and as the count of higher levels kept in findKey by
        ' the loop below.
        Dim iNumIndex As Integer = Integer.MinValue
        If numButton.Equals(btnBook) Then
            iNumIndex = enmTargetNumberKind.簿冊
        ElseIf numButton.Equals(btnPage) Then
            iNumIndex = enmTargetNumberKind.頁
        End If

        findSessionKey = String.Empty
        Select Case iNumIndex
            Case enmTargetNumberKind.簿冊
                findSessionKey = "S_LAST_BOOK_FIND"
            Case enmTargetNumberKind.頁
                findSessionKey = "S_LAST_PAGE_FIND"
        End Select

        ' findKey holds the town code plus only the levels above the one being entered. Lower
        ' codes are blanked. Example: town "012" with ward "3" and book "15" gives "012.3" for the
        ' book button and "012.3.15" for the page button.
        Dim selectedTownCode As String = GetSearchTownCode()
        codeNumbers = GetSearchNumberCodes()
        findKey = selectedTownCode
        For i As Integer = 0 To (codeNumbers.Length - 1)
            If i < iNumIndex Then
                findKey = findKey & "." & codeNumbers(i)
            Else
                ' Codes from the entered level down are blanked in the array itself, so
                ' SetInputNumberAreaMessage sees only the higher levels.
                codeNumbers(i) = String.Empty
            End If
        Next

        ' isChanged is True when the key differs from the one stored at the last successful
        ' opening of this panel for the same kind. It is passed on together with the blanked
        ' codes.
        isChanged = (GetSessionStr(findSessionKey).Equals(findKey) = False)

        messageNumArea = SetInputNumberAreaMessage(isChanged, iNumIndex, selectedTownCode, codeNumbers(0), codeNumbers(1))

        ' A non-empty result is shown in the error view. The key is remembered only on success, so
        ' a failed check is repeated on the next click.
        If messageNumArea.Length > 0 Then
            SetDBError(messageNumArea)
        Else
            SaveSessionStr(findSessionKey, findKey)

            ' textのデフォルト値セット	txtbooknum/pagenum
            Dim defaultInputValue As Integer = Integer.MinValue
            Dim defaultStr As String
            Dim numMax As Integer
            Dim defaultMaxValue As Integer
            Dim txtPageBook As TextBox = Nothing
            Select Case iNumIndex
                Case enmTargetNumberKind.簿冊
                    txtPageBook = txtBookNum
                Case enmTargetNumberKind.頁
                    txtPageBook = txtPageNum
            End Select

            ' The panel is prefilled with the current box value, clamped into 0 ..
            ' 10^(MaxLength+1) - 1. For example, MaxLength 3 gives defaultMaxValue 10000, so -5
            ' becomes 0 and 12345 becomes 9999. An empty or unparsable box leaves
            ' Integer.MinValue, which shows an empty field.
            defaultStr = txtPageBook.Text.Trim
            If defaultStr.Length > 0 AndAlso TryIntegerParse(defaultStr, defaultInputValue) Then
                numMax = txtPageBook.MaxLength
                defaultMaxValue = CInt(Math.Pow(10, numMax + 1))

                Select Case defaultInputValue
                    Case Is < 0
                        defaultInputValue = 0
                    Case Is >= defaultMaxValue
                        defaultInputValue = defaultMaxValue - 1
                End Select

            End If

            If defaultInputValue = Integer.MinValue Then
                txtInputNum.Value = String.Empty
            Else
                txtInputNum.Value = defaultInputValue.ToString
            End If

            txtInputNum.MaxLength = txtPageBook.MaxLength
            lblInputNumTitle.Text = numButton.Text
            pnlInputNumber.Visible = True

            ' The panel acts as a modal dialog: the main view's controls stay disabled until
            ' btnEndInputNum_Click enables them again.
            ChangeControlsEnabled(mtvInspection.Views(enmViewIndex.INSPECTION_MAIN), False)

        End If
    End Sub
    Protected Sub btnEndInputNum_Click(sender As Object, e As EventArgs) Handles btnEndInputNum.Click

        Dim valueNew As Integer = Integer.MinValue
        Dim valueOld As Integer = Integer.MinValue
        Dim formatGG As DateTimeFormatInfo = GetFormatGG()
        Dim text As String
        Dim txtPageBook As TextBox


        ' The panel title, copied from the pressed button in btnNumber_Click, tells which box is
        ' being edited. TryIntegerParse gets the text and the text it leaves is written back to
        ' the box.
        If lblInputNumTitle.Text.Equals(btnBook.Text) Then
            txtPageBook = txtBookNum
            text = txtPageBook.Text
            TryIntegerParse(text, formatGG, valueOld)
            txtPageBook.Text = text
        Else
            txtPageBook = txtPageNum
            text = txtPageBook.Text
            TryIntegerParse(text, formatGG, valueOld)
            txtPageBook.Text = text
        End If
        With txtInputNum
            text = .Value
            TryIntegerParse(text, formatGG, valueNew)
            .Value = text
        End With

        ' Only a change in the numeric value makes the list stale. If neither text parses, both
        ' stay Integer.MinValue and nothing is cleared.
        If valueNew <> valueOld Then
            ClearList()
            btnSearch.CssClass = cCssSearchActive
        End If

        If lblInputNumTitle.Text.Equals(btnBook.Text) Then
            txtBookNum.Text = txtInputNum.Value
        Else
            txtPageNum.Text = txtInputNum.Value
        End If

        ChangeControlsEnabled(mtvInspection.Views(enmViewIndex.INSPECTION_MAIN), True)

        ' ChangeControlsEnabled(True) enables everything in the view, so the buttons marked DE in
        ' Page_Load are disabled again here.
        If btnSelectTown.CssClass.IndexOf("DE") >= 0 Then
            btnSelectTown.Enabled = False
        End If
        If btnBook.CssClass.IndexOf("DE") >= 0 Then
            btnBook.Enabled = False
            btnSearchBookPrev.Enabled = False
            btnSearchBookNext.Enabled = False
        End If

        pnlInputNumber.Visible = False
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click

        DoSearch()

    End Sub
    Protected Sub btnSearchMove_Click(sender As Object, e As EventArgs) Handles btnSearchWardPrev.Click, btnSearchWardNext.Click,
                                                                                btnSearchBookPrev.Click, btnSearchBookNext.Click,
                                                                                btnSearchPagePrev.Click, btnSearchPageNext.Click
        ' Any move makes the current list stale first, so the Search button is highlighted even
        ' when no neighbour is found.
        ClearList()
        btnSearch.CssClass = cCssSearchActive

        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim message As String

        Dim nMove As enmSearchAction = enmSearchAction.NORMAL
        Dim bSuccess As Boolean
        Dim buttonMove As Button = DirectCast(sender, Button)
        If buttonMove.Equals(btnSearchWardPrev) Then
            nMove = enmSearchAction.WARD_DECREASE
        ElseIf buttonMove.Equals(btnSearchWardNext) Then
            nMove = enmSearchAction.WARD_INCREASE
        ElseIf buttonMove.Equals(btnSearchBookPrev) Then
            nMove = enmSearchAction.BOOK_DECREASE
        ElseIf buttonMove.Equals(btnSearchBookNext) Then
            nMove = enmSearchAction.BOOK_INCREASE
        ElseIf buttonMove.Equals(btnSearchPagePrev) Then
            nMove = enmSearchAction.PAGE_DECREASE
        ElseIf buttonMove.Equals(btnSearchPageNext) Then
            nMove = enmSearchAction.PAGE_INCREASE
        Else
            Exit Sub
        End If

        Dim selectedTownCode As String = GetSearchTownCode()
        Dim codeNumbers() As Integer = GetSearchNumbers()

        ' Codes of levels finer than the moving one are set to Integer.MinValue. A book move drops
        ' the page, and a ward move drops both book and page.
        Select Case nMove
            Case Is >= enmSearchAction.SECTION_PAGE
                ' Do Nothing
            Case Is >= enmSearchAction.SECTION_BOOK
                codeNumbers(2) = Integer.MinValue
            Case Is >= enmSearchAction.SECTION_WARD
                codeNumbers(1) = Integer.MinValue
                codeNumbers(2) = Integer.MinValue
        End Select

        bSuccess = True
        message = String.Empty

        Dim allShowAndUseKeys() As Integer
        allShowAndUseKeys = Nothing

        Dim isDirectSearch As Boolean

        Dim upperBound As Integer


        sqlConnection = CreateConnection()
        message = OpenConnection(sqlConnection)
        bSuccess = (message.Length = 0)

        If (bSuccess) Then
            ' The show keys feed GetListStateWhereSql below. The direct-search flag is reloaded
            ' here for the check at the end of this handler.
            allShowAndUseKeys = GetFlagShow(sqlConnection, message)
            bSuccess = (allShowAndUseKeys IsNot Nothing)
        End If

        If (bSuccess) Then
            message = SetFlagDirectSearch(sqlConnection)
            bSuccess = (message.Length = 0)
        End If

        If (bSuccess) Then
            message = ChangeUseDB(mEntryCount, sqlConnection)
            bSuccess = (message.Length = 0)
        End If

        isDirectSearch = False

        Dim castColumns() As String
        Dim minNumber() As Integer

        Dim numIndex As Integer
        Dim whereCode As String
        Dim dtSearch As DataTable
        Dim sortType() As String

        If (bSuccess) Then
            ' The columns are cast to integers so that the < and > bounds compare numerically
            ' rather than as text.
            ReDim castColumns(2)
            castColumns(0) = " CAST(d.[d_tou] AS Integer) "
            castColumns(1) = " CAST(d.[d_bo] AS Integer) "
            castColumns(2) = " CAST(d.[d_pj] AS Integer) "

            ReDim sortType(2)

            ' upperBound is an exclusive limit taken from the text box length of the moving level;
            ' for example, MaxLength 3 gives 10^4 = 10000.
            Select Case nMove
                Case Is >= enmSearchAction.SECTION_PAGE
                    upperBound = CInt(Math.Pow(10, txtPageNum.MaxLength + 1))
                Case Is >= enmSearchAction.SECTION_BOOK
                    upperBound = CInt(Math.Pow(10, txtBookNum.MaxLength + 1))
                Case Else
                    upperBound = CInt(Math.Pow(10, txtWardCode.MaxLength + 1))
            End Select

            ' These are the smallest valid values: ward 0, book 1, page 1. A code below its
            ' minimum, such as Integer.MinValue, counts as having no current value.
            ReDim minNumber(2)
            minNumber(0) = 0
            minNumber(1) = 1
            minNumber(2) = 1

            Dim sqlCommand As String
            ' A TOP 1 query picks the nearest existing ward/book/page combination within the area,
            ' list-state and town conditions.
            sqlCommand = "SELECT TOP 1"
            sqlCommand = sqlCommand & castColumns(0) & "AS [投票区]"
            sqlCommand = sqlCommand & "," & castColumns(1) & "AS [簿冊]"
            sqlCommand = sqlCommand & "," & castColumns(2) & "AS [頁]"
            sqlCommand = sqlCommand & " FROM E_ELNOLIO d"
            sqlCommand = sqlCommand & GetAreaSqlWhere()

            whereCode = GetListStateWhereSql(allShowAndUseKeys)

            If (whereCode.Length > 0) Then sqlCommand = sqlCommand & " AND " & whereCode

            If (selectedTownCode.Length > 0) Then sqlCommand = sqlCommand & " AND d.[d_maticd] = '" & selectedTownCode.Replace("'", "''") & "'"

            For nNumIndex As Integer = 0 To codeNumbers.Length - 1

                ' numIndex is 10, 12 and 14 for ward, book and page. A move equal to numIndex is
                ' previous at this level, numIndex+1 is next, and numIndex+2 or more belongs to a
                ' finer level, so this level is held by equality. For example, BOOK_INCREASE 13
                ' with ward 3 and book 15 gives ward = 3 and book > 15, sorted ascending, so TOP 1
                ' is the next larger book and its lowest page.
                numIndex = enmSearchAction.SECTION_NUMBER + (nNumIndex * 2)
                Select Case nMove
                    Case numIndex ' 前ボタン

                        ' With a current value, rows strictly below it sorted DESC give the
                        ' nearest smaller one, so page 5 yields page 4 if it exists. Without a
                        ' value, the smallest existing one is taken. Both branches also require at
                        ' least minNumber.
                        If codeNumbers(nNumIndex) >= minNumber(nNumIndex) Then
                            sqlCommand = sqlCommand & " AND" & castColumns(nNumIndex) & "< " & codeNumbers(nNumIndex).ToString
                            sortType(nNumIndex) = "DESC"
                        Else
                            sqlCommand = sqlCommand & " AND" & castColumns(nNumIndex) & "< " & upperBound.ToString
                            sortType(nNumIndex) = "ASC"
                        End If
                        sqlCommand = sqlCommand & " AND" & castColumns(nNumIndex) & "> " & (minNumber(nNumIndex) - 1).ToString

                    Case numIndex + 1 ' 次ボタン

                        ' With a current value, the nearest larger one is taken. Without one, the
                        ' smallest value not below minNumber is taken.
                        If codeNumbers(nNumIndex) >= minNumber(nNumIndex) Then
                            sqlCommand = sqlCommand & " AND" & castColumns(nNumIndex) & "> " & codeNumbers(nNumIndex).ToString
                        Else
                            sqlCommand = sqlCommand & " AND" & castColumns(nNumIndex) & "> " & (minNumber(nNumIndex) - 1).ToString
                        End If
                        sqlCommand = sqlCommand & " AND" & castColumns(nNumIndex) & "< " & upperBound.ToString
                        sortType(nNumIndex) = "ASC"

                    Case Is >= numIndex + 2
                        sqlCommand = sqlCommand & " AND" & castColumns(nNumIndex) & "= " & codeNumbers(nNumIndex).ToString
                        sortType(nNumIndex) = "ASC"
                End Select
            Next
            ' GROUP BY reduces duplicate rows to distinct triples. The trailing space inside each
            ' cast column separates it from the following ORDER BY keyword and sort words. Finer
            ' levels with no sort word sort ascending.
            sqlCommand = sqlCommand & " GROUP BY" & castColumns(0)
            sqlCommand = sqlCommand & "," & castColumns(1)
            sqlCommand = sqlCommand & "," & castColumns(2)

            sqlCommand = sqlCommand & "ORDER BY" & castColumns(0) & sortType(0)
            sqlCommand = sqlCommand & "," & castColumns(1) & sortType(1)
            sqlCommand = sqlCommand & "," & castColumns(2) & sortType(2)

            sqlCommand = sqlCommand & ";"

            dtSearch = GetTable(sqlCommand, sqlConnection, message)

            bSuccess = (dtSearch IsNot Nothing)

            If (bSuccess) Then
                If dtSearch.Rows.Count >= 1 Then

                    codeNumbers(0) = CInt(dtSearch.Rows(0).Item("投票区"))
                    codeNumbers(1) = CInt(dtSearch.Rows(0).Item("簿冊"))
                    codeNumbers(2) = CInt(dtSearch.Rows(0).Item("頁"))

                Else
                    ' When no neighbour exists, a message goes to the browser through hidMessage
                    ' and the text boxes keep their values.
                    Select Case nMove
                        Case enmSearchAction.WARD_DECREASE
                            hidMessage.Value = "前の投票区の情報は存在しません。"
                        Case enmSearchAction.WARD_INCREASE
                            hidMessage.Value = "次の投票区の情報は存在しません。"
                        Case enmSearchAction.BOOK_DECREASE
                            hidMessage.Value = "前の簿冊の情報は存在しません。"
                        Case enmSearchAction.BOOK_INCREASE
                            hidMessage.Value = "次の簿冊の情報は存在しません。"
                        Case enmSearchAction.PAGE_DECREASE
                            hidMessage.Value = "前の頁の情報は存在しません。"
                        Case enmSearchAction.PAGE_INCREASE
                            hidMessage.Value = "次の頁の情報は存在しません。"
                    End Select
                    bSuccess = False
                End If
                dtSearch.Clear()
                dtSearch.Dispose()
                dtSearch = Nothing

                If (bSuccess) Then
                    txtWardCode.Text = GetCodeValueSetting(codeNumbers(0).ToString, mPlaceCodeWard)
                    txtBookNum.Text = GetCodeValueSetting(codeNumbers(1).ToString, mPlaceNumBook)
                    txtPageNum.Text = GetCodeValueSetting(codeNumbers(2).ToString, mPlaceNumPage)
                End If

                ' isDirectSearch follows any query that ran, with or without a result row. When no
                ' row matched, a direct search uses the unchanged boxes.
                isDirectSearch = True
            End If

        End If

        CloseConnection(sqlConnection)
        sqlConnection = Nothing

        If (message.Length > 0) Then
            SetDBError(message)
        End If

        ' The search runs at once only when the value read by SetFlagDirectSearch is 1. Otherwise
        ' the user presses the highlighted Search button.
        If isDirectSearch And mIsDirectSearchOfMovePage Then
            DoSearch()
        End If

    End Sub
    Protected Sub btnListPagePrev_Click(sender As Object, e As EventArgs) Handles btnListPagePrev.Click, btnListPageNext.Click

        Dim message As String
        Dim messageInfo As String = String.Empty

        ' ActionListPageButton separates a database error, shown in the error view, from an
        ' informational message, which reaches the browser through hidMessage.
        message = ActionListPageButton(sender, messageInfo, "")
        If (message.Length > 0) Then
            SetDBError(message)
        Else
            If (messageInfo.Length > 0) Then
                hidMessage.Value = messageInfo
            End If
        End If

    End Sub
    Protected Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelectTown.Click, btnSelectWard.Click

        Dim success As Boolean
        Dim selectedCode As String
        Dim isTown As Boolean
        Dim selectedCodeOld As String

        ' Each grid is filtered by the other code: the town grid by the ward code (number code 0)
        ' and the ward grid by the town code. A grid is reloaded only when that filter differs
        ' from the one saved after its last load. For example, right after Page_Load an empty ward
        ' code matches the empty S_LAST_TOWN_FIND, so the town grid is reused.
        isTown = DirectCast(sender, Button).Equals(btnSelectTown)
        If (isTown) Then
            selectedCodeOld = GetSessionStr("S_LAST_TOWN_FIND")
            selectedCode = GetSearchNumberCode(0)
        Else
            selectedCodeOld = GetSessionStr("S_LAST_WARD_FIND")
            selectedCode = GetSearchTownCode()
        End If

        success = (selectedCode.Equals(selectedCodeOld) = False)

        If (success) Then

            Dim sqlConnection As SqlClient.SqlConnection = Nothing
            Dim message As String
            sqlConnection = CreateConnection(mEntryCount)
            message = OpenConnection(sqlConnection)
            success = (message.Length = 0)
            Dim dtArea As DataTable = Nothing

            If (success And isTown) Then
                dtArea = GetTableArea(sqlConnection, TABLE_AREA_町丁目, message, selectedCode)
                success = (dtArea IsNot Nothing)

                If (success) Then
                    SetSelectItems(sprSelectTown, dtArea, TABLE_AREA_町丁目)
                    dtArea.Dispose()
                    dtArea = Nothing
                    ' The filter is saved only after a successful load, so a failed load is
                    ' retried on the next click.
                    SaveSessionStr("S_LAST_TOWN_FIND", selectedCode)
                End If
            End If

            If (success And Not isTown) Then
                dtArea = GetTableArea(sqlConnection, TABLE_AREA_投票区, message, selectedCode)
                success = (dtArea IsNot Nothing)

                If (success) Then
                    SetSelectItems(sprSelectWard, dtArea, TABLE_AREA_投票区)
                    dtArea.Dispose()
                    dtArea = Nothing
                    SaveSessionStr("S_LAST_WARD_FIND", selectedCode)
                End If
            End If

            CloseConnection(sqlConnection)
            sqlConnection = Nothing


            ' On failure the view does not change, and an error is shown only when a message was
            ' produced.
            If (success = False) Then
                If (message.Length > 0) Then
                    SetDBError(message)
                End If
                Exit Sub
            End If

        End If

        If (isTown) Then

            mtvInspection.ActiveViewIndex = enmViewIndex.SELECT_TOWN
            Me.Header.Title = "町丁目選択"

        Else

            mtvInspection.ActiveViewIndex = enmViewIndex.SELECT_WARD
            Me.Header.Title = "投票区選択"

        End If

    End Sub

    Protected Sub btnSelectCancel_Click(sender As Object, e As EventArgs) Handles btnSelectCancelTown.Click, btnSelectCancelWard.Click

        ' Cancelling returns to the main view without touching the code boxes or the list.
        mtvInspection.ActiveViewIndex = enmViewIndex.INSPECTION_MAIN
        Me.Header.Title = GetMainViewTitle()

    End Sub

    Protected Sub btnSelectClear_Click(sender As Object, e As EventArgs) Handles btnSelectClearTown.Click, btnSelectClearWard.Click

        Dim selectedCode As String = Nothing
        If (DirectCast(sender, Button).Equals(btnSelectClearTown)) Then
            selectedCode = txtTownCode.Text
        ElseIf (DirectCast(sender, Button).Equals(btnSelectClearWard)) Then
            selectedCode = txtWardCode.Text
        Else
            GoTo Fin
        End If

        If (DirectCast(sender, Button).Equals(btnSelectClearTown)) Then
            txtTownCode.Text = String.Empty
            txtTownName.Text = String.Empty
        ElseIf (DirectCast(sender, Button).Equals(btnSelectClearWard)) Then
            txtWardCode.Text = String.Empty
        End If

        ' The code was captured before clearing, so the list is made stale only when the box held
        ' a value. Clearing an already empty box leaves the list as it is, and the grid's selected
        ' row is not reset.
        If (selectedCode.Length > 0) Then
            ClearList()
            btnSearch.CssClass = cCssSearchActive
        End If

        mtvInspection.ActiveViewIndex = enmViewIndex.INSPECTION_MAIN
        Me.Header.Title = GetMainViewTitle()

Fin:
    End Sub
    Protected Sub btnSelectEnd_Click(sender As Object, e As EventArgs) Handles btnSelectDecisionTown.Click, btnSelectDecisionWard.Click

        Dim currentCode As Integer
        Dim success As Boolean
        Dim textBoxCode As TextBox
        Dim textBoxName As TextBox
        Dim selection As GridView = Nothing
        textBoxCode = Nothing
        textBoxName = Nothing

        If (DirectCast(sender, Button).Equals(btnSelectDecisionTown)) Then
            selection = sprSelectTown
            textBoxCode = txtTownCode
            textBoxName = txtTownName
        ElseIf (DirectCast(sender, Button).Equals(btnSelectDecisionWard)) Then
            selection = sprSelectWard
            textBoxCode = txtWardCode
        Else
            GoTo Fin
        End If

        currentCode = Integer.MinValue
        Dim formatGG As DateTimeFormatInfo = GetFormatGG()
        Dim code As String
        Dim isSelected As Boolean


        ' currentCode holds the code that is in the box now. It is compared with the selected
        ' row to decide whether the list becomes stale.
        With textBoxCode
            code = .Text
            TryIntegerParse(code, formatGG, currentCode)
            .Text = code
        End With

        isSelected = False

        ' A row counts as selected when SelectedIndex is 0 or more. Cell 1 holds its code and, for
        ' towns, cell 2 the name. The code is used only if it parses as an integer, and the cell
        ' text that TryIntegerParse leaves is what goes into the box.
        If (-1 < selection.SelectedIndex) Then
            Dim selectedCode As Integer = Integer.MinValue

            With selection.SelectedRow.Cells(1)
                code = .Text
                success = TryIntegerParse(code, formatGG, selectedCode)
                .Text = code
            End With

            If success Then
                textBoxCode.Text = selection.SelectedRow.Cells(1).Text
                isSelected = True
                If textBoxName IsNot Nothing Then
                    textBoxName.Text = selection.SelectedRow.Cells(2).Text
                End If

                ' The list is made stale only when the numeric code changed. For example, current
                ' 5 with selected 5 keeps the list, while a box without a number
                ' (Integer.MinValue) clears it for any selected code.
                If currentCode <> selectedCode Then
                    ClearList()
                    btnSearch.CssClass = cCssSearchActive
                End If
            End If
        End If


        ' After a ward choice the direct-search flag is reloaded. On failure the handler stops
        ' before switching back to the main view, and the error is shown through SetDBError.
        If sender.Equals(btnSelectDecisionWard) Then
            Dim sqlConnection As SqlClient.SqlConnection = Nothing
            Dim message As String
            sqlConnection = CreateConnection()
            message = OpenConnection(sqlConnection)
            success = (message.Length = 0)
            If success Then
                message = SetFlagDirectSearch(sqlConnection)
                success = (message.Length = 0)
            End If
            CloseConnection(sqlConnection)
            sqlConnection = Nothing
            If (message.Length > 0) Then
                SetDBError(message)
                Exit Sub
            End If

        End If


        mtvInspection.ActiveViewIndex = enmViewIndex.INSPECTION_MAIN

        Me.Header.Title = GetMainViewTitle()


        ' With direct search enabled, choosing a ward empties book and page so that DoSearch
        ' covers the whole ward. It runs even when the same ward was chosen again.
        If mIsDirectSearchOfWardButton And sender.Equals(btnSelectDecisionWard) Then
            If isSelected Then
                txtBookNum.Text = String.Empty
                txtPageNum.Text = String.Empty
                DoSearch()
            End If
        End If

Fin:
    End Sub

    Protected Sub txtCodeNum_TextChanged(sender As Object, e As EventArgs) Handles txtTownCode.TextChanged, txtWardCode.TextChanged,
                                                                                    txtBookNum.TextChanged, txtPageNum.TextChanged
        ' Any typed change to a code makes the shown list stale, so the list is emptied and the
        ' Search button highlighted until DoSearch runs.
        ClearList()
        btnSearch.CssClass = cCssSearchActive

    End Sub
    Private Sub DoSearch()

        btnSearch.CssClass = cCssSearchNormal

        Dim selectedTownCode As String = GetSearchTownCode()
        Dim codeNumbers() As String = GetSearchNumberCodes()
        Dim whereSql As String = String.Empty
        Dim message As String
        Dim messageInfo As String

        ' Each non-empty code adds an equality on its column, joined by AND, with apostrophes
        ' doubled. For example, town 012 and ward 3 with empty book and page give d.[d_maticd] =
        ' '012' AND d.[d_tou] = '3'. Unlike the prev/next query, these compare text rather than
        ' integers.
        If selectedTownCode.Length > 0 Then
            whereSql = "d.[d_maticd] = '" & selectedTownCode.Replace("'", "''") & "'"
        End If
        If codeNumbers(0).Length > 0 Then
            If whereSql.Length > 0 Then whereSql = whereSql & " AND "
            whereSql = whereSql & "d.[d_tou] = '" & codeNumbers(0).Replace("'", "''") & "'"
        End If
        If codeNumbers(1).Length > 0 Then
            If whereSql.Length > 0 Then whereSql = whereSql & " AND "
            whereSql = whereSql & "d.[d_bo] = '" & codeNumbers(1).Replace("'", "''") & "'"
        End If
        If codeNumbers(2).Length > 0 Then
            If whereSql.Length > 0 Then whereSql = whereSql & " AND "
            whereSql = whereSql & "d.[d_pj] = '" & codeNumbers(2).Replace("'", "''") & "'"
        End If

        ' A negative S_PAGE value means the count could not be read, and nothing is searched.
        ' After a successful ShowList it is increased by one.
        Dim nPage As Integer = GetSessionInt("S_PAGE")

        If nPage < 0 Then
            hidMessage.Value = "表示済みページ数の情報が取得できません。"
            Exit Sub
        End If

        messageInfo = String.Empty

        Dim searchNumbers(2) As Integer
        ' searchCodes alternates label and code for town, ward, book and page, and searchNumbers
        ' stays all zero.
        Dim searchCodes() As String = {"町丁目", selectedTownCode, "投票区", codeNumbers(0), "簿冊", codeNumbers(1), "頁", codeNumbers(2)}
        message = ShowList(whereSql, False, False, nPage, searchNumbers, searchCodes, messageInfo, "", "")

        If (message.Length > 0) Then
            SetDBError(message)
        ElseIf (messageInfo.Length > 0) Then
            hidMessage.Value = messageInfo
        Else
            SaveSessionInt("S_PAGE", nPage + 1)

            ' When rows are shown, the ward, book and page boxes are filled from the string array
            ' at position 1 of the current page's saved entry in mListSave.
            With sprList
                If (.Rows.Count > 0) Then
                    Dim pageEntries As ArrayList = DirectCast(mListSave(mListPage), ArrayList)
                    Dim firstKeys() As String = DirectCast(pageEntries(1), String())
                    If (firstKeys IsNot Nothing) Then
                        txtWardCode.Text = firstKeys(TAG_INDEX_投票区)
                        txtBookNum.Text = firstKeys(TAG_INDEX_簿冊番号)
                        txtPageNum.Text = firstKeys(TAG_INDEX_頁番号)
                    End If
                End If
            End With
        End If

        ' Grid selections are synced to the codes and stored in the hidden fields that Page_Load
        ' reads on the next postback. The first row whose code cell matches exactly is taken, and
        ' the town name also comes from that row. Without a match, the previous selection stays.
        If selectedTownCode.Length > 0 Then
            ' search text box (textBoxCode) for match Number code in sprSelectTown BoundField 1
            Dim codeNumber As String
            For i As Integer = 0 To sprSelectTown.Rows.Count - 1
                codeNumber = sprSelectTown.Rows(i).Cells(1).Text
                If codeNumber = selectedTownCode Then
                    txtTownCode.Text = codeNumber
                    txtTownName.Text = sprSelectTown.Rows(i).Cells(2).Text
                    sprSelectTown.SelectedIndex = i
                    mTownSelectedIndex.Value = i.ToString
                    Exit For
                End If
            Next
        End If
        If txtWardCode.Text.Length > 0 Then
            ' search text box (txtWardCode) for match Number code in sprSelectWard BoundField 1
            Dim codeNumber As String
            For i As Integer = 0 To sprSelectWard.Rows.Count - 1
                codeNumber = sprSelectWard.Rows(i).Cells(1).Text
                If codeNumber = txtWardCode.Text Then
                    sprSelectWard.SelectedIndex = i
                    mWardSelectedIndex.Value = i.ToString
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Function GetMainViewTitle() As String

        ' The title combines the fixed search label with mEntryDayStringJP. It is restored
        ' whenever the main view is shown again.
        Return "抄本検索 " & mEntryDayStringJP & "登録選挙人名簿"
    End Function

    ' アクションフラグから 各ボタン使用 可能を要求するプログラム
    Private Function SetFlagDirectSearch(ByRef sqlConnection As SqlClient.SqlConnection) As String

        Dim message As String = String.Empty

        ' Both flags are cleared first, so a missing row, a failed query or a bad value all leave
        ' direct search off. Only a stored value of exactly 1 turns both on.
        mIsDirectSearchOfMovePage = False
        mIsDirectSearchOfWardButton = False
        ' db セットフラグを取得
        Dim strSQL As String = "SELECT CAST([c_sb1] AS Integer)AS[Value] FROM SENCOM WHERE [c_hd]='50' AND [c_id]='14' AND [c_key]='12';"
        Dim dtFlag As DataTable
        dtFlag = GetTable(strSQL, sqlConnection, message)
        If dtFlag IsNot Nothing Then
            Try
                If dtFlag.Rows.Count > 0 Then

                    mIsDirectSearchOfMovePage = (CInt(dtFlag.Rows(0).Item("Value")) = 1)
                    mIsDirectSearchOfWardButton = mIsDirectSearchOfMovePage

                End If
            Catch ex As Exception
                ' A value that cannot be converted is reported by appending to message, which
                ' callers treat as a database error.
                message = message & "動作条件の取得に失敗しました。"
                mIsDirectSearchOfMovePage = False
                mIsDirectSearchOfWardButton = False
            End Try
        End If

        Return message

    End Function

    Private Function ShowAreaDataCount(ByRef pConnection As SqlClient.SqlConnection) As String

        Dim sqlCommand As String
        Dim message As String

        ' Counts the rows of the current area given by GetAreaSqlWhere and shows them with group
        ' separators; for example, 12345 becomes 12,345 under the invariant culture. An empty
        ' result shows 0, and the return value is the message left by GetTable.
        sqlCommand = "SELECT COUNT(*)AS [件数] FROM E_ELNOLIO d"

        sqlCommand = sqlCommand & GetAreaSqlWhere()

        sqlCommand = sqlCommand & ";"
        message = Nothing

        Dim dtCount As DataTable
        Dim iCount As Integer
        dtCount = GetTable(sqlCommand, pConnection, message)
        If dtCount IsNot Nothing Then
            iCount = 0
            If dtCount.Rows.Count > 0 Then iCount = CInt(dtCount.Rows(0).Item("件数"))
            dtCount.Clear()
            dtCount.Dispose()
            dtCount = Nothing
            ltrAreaDataCount.Text = iCount.ToString("#,0", System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return message

    End Function

    Protected Sub sprList_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles sprList.RowCreated

        ' Setting TableSection makes the GridView render header, data and footer rows inside
        ' thead, tbody and tfoot elements.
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
