Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Start page: signs the user in for one inspection application and one election, then sends the
''' user to the page of the application's way.
''' Rights: there is no user store, so the level is the chosen way's LEVEL_ bit (sampling also gets
''' LEVEL_OUTPUT for the Excel export), plus LEVEL_NOLOGGER for USER_NOLOGGER, who writes no logs.
''' </summary>
Partial Public Class login
    Inherits clsBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private Enum enmViewIndex As Integer
        LOGIN_MAIN = 0
        DB_ERROR = 1
    End Enum

    ''' <summary>
    ''' Hands the base page its multi-view, the index of the error view and the label for its
    ''' message; Page_Load tests that index, so these must be set in Init, before Load runs.
    ''' </summary>
    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        mMultiView = mtvLogin
        mDBErrorIndex = enmViewIndex.DB_ERROR
        mDBErrorMsg = lblDBErrorMsg
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Header.Title = "ログイン"
        ' On postback the lists already hold their items and the user's choice, so filling them
        ' again would add duplicates; once the error view is active there is nothing to fill.
        If IsPostBack Or mMultiView.ActiveViewIndex = mDBErrorIndex Then Exit Sub

        '*　申立て（E_SENSIN）と選挙（E_SENJYO）の一覧
        Dim sqlConnection As SqlConnection = CreateConnection()
        Dim strErrMsg As String = Nothing
        Dim tblApply As DataTable = GetTable("SELECT [s_sday], [s_renban], [s_houcd] FROM E_SENSIN ORDER BY [s_sday] DESC, [s_renban] ASC;", sqlConnection, strErrMsg)
        Dim tblEntry As DataTable = Nothing
        ' The entry list is read only if the first query worked, so tblEntry is Nothing whenever
        ' either read failed, and the one test below covers both cases.
        If tblApply IsNot Nothing Then tblEntry = GetTableEntries(sqlConnection, strErrMsg)
        CloseConnection(sqlConnection)
        If tblEntry Is Nothing Then
            SetDBError(strErrMsg)
            Exit Sub
        End If

        For Each row As DataRow In tblApply.Rows
            ' The text joins s_sday and s_renban with a dash; the value joins them and s_houcd
            ' with commas in that order, and btnLogin_Click relies on this when it splits the
            ' value and reads index 2 as the way code.
            lstApply.Items.Add(New ListItem(row("s_sday").ToString & "-" & row("s_renban").ToString,
                                            row("s_sday").ToString & "," & row("s_renban").ToString & "," & row("s_houcd").ToString))
        Next
        Dim datEntry As DateTime
        For Each row As DataRow In tblEntry.Rows
            Dim strText As String = row("Text").ToString
            ' Only the shown text takes the era form; the value keeps the raw Text after the comma
            ' so btnLogin_Click can parse the date again.
            If TryDateParse(strText, datEntry) Then strText = ToJP(datEntry, "ggy年M月d日")
            lstEntry.Items.Add(New ListItem(strText, row("Value").ToString & "," & row("Text").ToString))
        Next
    End Sub

    Protected Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        lblMessage.Text = String.Empty
        If txtUserID.Text.Trim.Length = 0 Then
            lblMessage.Text = "利用者IDを入力してください。"
            Exit Sub
        End If
        If lstApply.SelectedIndex < 0 Or lstEntry.SelectedIndex < 0 Then
            lblMessage.Text = "申立てと選挙を選択してください。"
            Exit Sub
        End If

        Dim strApply() As String = lstApply.SelectedValue.Split(","c)
        Dim strEntry() As String = lstEntry.SelectedValue.Split(","c)
        Dim shtWay As Short = CShort(strApply(2))

        mUserID = txtUserID.Text.Trim
        Select Case shtWay
            Case CODE_WAY_INSPECTION : mLevel = LEVEL_INSPECTION
            Case CODE_WAY_PERSONAL : mLevel = LEVEL_PERSONAL
            Case CODE_WAY_SAMPLING : mLevel = LEVEL_SAMPLING Or LEVEL_OUTPUT
            Case Else : mLevel = LEVEL_NONE
        End Select
        If mUserID = USER_NOLOGGER Then mLevel = mLevel Or LEVEL_NOLOGGER
        mApplyDayString = strApply(0)
        mApplyCount = CInt(strApply(1))
        mStartDate = DateTime.Now
        ' Login date and time are kept as eight- and four-digit strings, and InsertLoginLog writes
        ' these strings as the start of the log row.
        mStartDayString = mStartDate.ToString("yyyyMMdd", GetFormatGG())
        mStartTimeString = mStartDate.ToString("HHmm", GetFormatGG())
        mEntryCount = CInt(strEntry(0))
        TryDateParse(strEntry(1), mEntryDay)
        mEntryDayStringJP = ToJP(mEntryDay, "ggy年M月d日")
        mEntryDayStringGG = mEntryDay.ToString("yyyy年M月d日", GetFormatGG())

        '*　点検回数：この申立ての最大回数の次
        Dim strErrMsg As String = String.Empty
        Dim sqlConnection As SqlConnection = CreateConnection()
        Try
            sqlConnection.Open()
            Using cmdSend As SqlCommand = sqlConnection.CreateCommand
                cmdSend.CommandText = "SELECT MAX([l_erenban]) FROM E_SENLOG WHERE [l_sday] = @sday AND [l_renban] = @renban;"
                cmdSend.Parameters.AddWithValue("@sday", mApplyDayString)
                cmdSend.Parameters.AddWithValue("@renban", mApplyCount)
                Dim objMax As Object = cmdSend.ExecuteScalar()
                ' MAX over no rows gives NULL, which arrives as DBNull, so the first inspection of
                ' an application gets 1; if the highest logged count is 4, this login gets 5.
                mInspectCount = If(IsDBNull(objMax) OrElse objMax Is Nothing, 0, CInt(objMax)) + 1
            End Using
        Catch ex As Exception
            strErrMsg = ex.Message
        Finally
            CloseConnection(sqlConnection)
        End Try

        ' Each step runs only while no error is recorded: the count query, then saving the
        ' session, then the log row, which is skipped when IsLogger is false; any message ends on
        ' the error view.
        If strErrMsg.Length = 0 AndAlso LoginSaveSession() = False Then strErrMsg = "ログイン情報を保存できませんでした。"
        If strErrMsg.Length = 0 AndAlso IsLogger() Then strErrMsg = InsertLoginLog()
        If strErrMsg.Length > 0 Then
            SetDBError(strErrMsg)
            Exit Sub
        End If

        ' The user id and page state are stored before Redirect, because Redirect ends the
        ' response and nothing after it in this method runs.
        Session(NAME_LOGIN_USER) = mUserID
        ' The page is chosen by mInspectWay, not by the local shtWay, so it depends on that
        ' member's value at this point.
        Select Case mInspectWay
            Case CODE_WAY_INSPECTION
                Session(NAME_PAGE_STATE) = STATE_INSPECTION
                Response.Redirect("inspection.aspx")
            Case CODE_WAY_PERSONAL
                Session(NAME_PAGE_STATE) = STATE_PERSONAL
                Response.Redirect("personal.aspx")
            Case CODE_WAY_SAMPLING
                Session(NAME_PAGE_STATE) = STATE_SAMPLING
                Response.Redirect("sampling.aspx")
            Case Else
                lblMessage.Text = "点検の種類が不明です。"
        End Select
    End Sub

    '*　ログインログ（E_SENLOG）：終了時刻は LoginSetOut が書く
    Private Function InsertLoginLog() As String
        ' Writes the start of this login to E_SENLOG and returns an empty string on success or the
        ' exception's message, which btnLogin_Click treats as a database error; the connection is
        ' closed in every case.
        Dim sqlConnection As SqlConnection = CreateConnection()
        Try
            sqlConnection.Open()
            Using cmdSend As SqlCommand = sqlConnection.CreateCommand
                cmdSend.CommandText = "INSERT INTO E_SENLOG ([l_sday], [l_renban], [l_erenban], [l_userid], [l_sdate], [l_stim]) VALUES (@sday, @renban, @erenban, @userid, @sdate, @stim);"
                cmdSend.Parameters.AddWithValue("@sday", mApplyDayString)
                cmdSend.Parameters.AddWithValue("@renban", mApplyCount)
                cmdSend.Parameters.AddWithValue("@erenban", mInspectCount)
                cmdSend.Parameters.AddWithValue("@userid", mUserID)
                cmdSend.Parameters.AddWithValue("@sdate", mStartDayString)
                cmdSend.Parameters.AddWithValue("@stim", mStartTimeString)
                cmdSend.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Return ex.Message
        Finally
            CloseConnection(sqlConnection)
        End Try
        Return String.Empty
    End Function

End Class
