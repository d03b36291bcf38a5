' Loads the era master rows from the database and turns them into the stEraInfo list that
' JapaneseCulture expects. GetTableEra queries the rows, splits their columns into four
' index-aligned ArrayLists and stores them on the caller page through ViewStateAdd. GetEraInfo
' reads the same four entries back and rebuilds one stEraInfo per index. GetTableEra must
' therefore have run for the caller page before GetEraInfo returns anything, and the four lists
' must keep equal lengths.
Imports Microsoft.VisualBasic
Imports System.Web.UI

Public Class MasterEra
    Inherits clsBasePage

    ''' <summary>
    ''' Four parallel lists in which index i of each holds one column of the same master row.
    ''' </summary>
    Private Structure stEraMaster
        Public Number As ArrayList
        Public Japanese As ArrayList
        Public FirstDate As ArrayList
        Public Alphabetical As ArrayList
    End Structure

    ''' <summary>
    ''' The page whose state storage holds the lists; all saving and restoring goes through it.
    ''' </summary>
    Private mCallerPage As clsBasePage

    Public Sub New(ByVal callerPage As clsBasePage)
        MyBase.New()

        Me.mCallerPage = callerPage

    End Sub

    '--------------------------------------------------------------------------------
    'v2019改元対応 - getTableEra()
    '   v2019年号マスター【元号】設定ワークアイテムへセット
    '   v2019年号マスター取得
    '   キーは年号開始日降順
    '   SENCOM T50フォーマット C_ID="38" C_KEY > 4 降順で取得。
    '   index = 0 が最新の和暦の日となる
    '--------------------------------------------------------------------------------
    Public Sub GetTableEra(ByRef pErrMsg As String)
        Dim objSqlConnection As SqlClient.SqlConnection
        Dim EraMaster As stEraMaster

        ' SENCOM JointMaster 元号

        EraMaster.Number = New ArrayList()
        EraMaster.Japanese = New ArrayList()
        EraMaster.FirstDate = New ArrayList()
        EraMaster.Alphabetical = New ArrayList()

        objSqlConnection = CreateConnection()
        Dim errMsg As String = OpenConnection(objSqlConnection)
        Dim dt As DataTable
        Dim i As Integer
        Dim sqlSelect As String = "SELECT * FROM SENCOM"
        ' Only rows with c_hd '50', c_id '38' and c_key above '4' are read, highest key first; the
        ' JapaneseCulture EraInfo setter sorts them by number again.
        sqlSelect &= " WHERE c_hd = '50' AND c_id = '38' AND c_key > '4'"
        sqlSelect &= " ORDER BY c_key DESC;"

        ' Rows are copied only when pErrMsg is still empty after this call.
        dt = GetTable(sqlSelect, objSqlConnection, pErrMsg)

        If pErrMsg.Length = 0 Then
            For i = 0 To dt.Rows.Count - 1
                ' v2019年号マスター【元号】設定ワークアイテムへセット
                EraMaster.Number.Add(dt.Rows.Item(i)("c_key").ToString)
                EraMaster.Japanese.Add(dt.Rows.Item(i)("c_data").ToString)
                ' Start dates are kept as text here and parsed only in GetEraInfo.
                EraMaster.FirstDate.Add(dt.Rows.Item(i)("c_sdata").ToString)
                EraMaster.Alphabetical.Add(dt.Rows.Item(i)("c_ssdata").ToString)

            Next
        End If

        ' The lists are saved even after an error, in which case they are stored empty.
        saveEraMaster(EraMaster)

        If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
        End If
        CloseConnection(objSqlConnection)
        objSqlConnection = Nothing

    End Sub

    Public Function GetEraInfo() As List(Of JapaneseCulture.stEraInfo)
        Dim EraMaster As New stEraMaster
        Dim EraInfo As New List(Of JapaneseCulture.stEraInfo)

        ' v2019年号マスター【元号】設定ワークアイテムから取得
        restoreEraMaster(EraMaster)

        ' If nothing was stored, the Number list is Nothing and an empty list is returned.
        If EraMaster.Number IsNot Nothing Then
            For i As Integer = 0 To EraMaster.Number.Count - 1
                Dim wk As New JapaneseCulture.stEraInfo
                wk.Number = EraMaster.Number(i).ToString()
                wk.Japanese = EraMaster.Japanese(i).ToString()
                ' A start date that does not parse leaves FirstDate at DateTime.MinValue, so that
                ' era matches any date in IsEra2019Date.
                Date.TryParse(EraMaster.FirstDate(i).ToString(),
                              wk.FirstDate)
                wk.Alphabetical = EraMaster.Alphabetical(i).ToString()
                EraInfo.Add(wk)
            Next
        End If

        Return EraInfo
    End Function

    Private Sub saveEraMaster(ByRef EraMaster As stEraMaster)
        Me.mCallerPage.ViewStateAdd(NAME_MASTER_ERA_Number, EraMaster.Number)
        Me.mCallerPage.ViewStateAdd(NAME_MASTER_ERA_Japanese, EraMaster.Japanese)
        Me.mCallerPage.ViewStateAdd(NAME_MASTER_ERA_FirstDate, EraMaster.FirstDate)
        Me.mCallerPage.ViewStateAdd(NAME_MASTER_ERA_Alphabetical, EraMaster.Alphabetical)
    End Sub
    ''' <summary>
    ''' Reads the four lists under the same keys saveEraMaster wrote; ByRef is needed because the
    ''' structure is a value type and the restored lists must reach the caller's copy.
    ''' </summary>
    Private Sub restoreEraMaster(ByRef EraMaster As stEraMaster)
        EraMaster.Number = Me.mCallerPage.ViewStateGetArrayList(NAME_MASTER_ERA_Number)
        EraMaster.Japanese = Me.mCallerPage.ViewStateGetArrayList(NAME_MASTER_ERA_Japanese)
        EraMaster.FirstDate = Me.mCallerPage.ViewStateGetArrayList(NAME_MASTER_ERA_FirstDate)
        EraMaster.Alphabetical = Me.mCallerPage.ViewStateGetArrayList(NAME_MASTER_ERA_Alphabetical)
    End Sub


End Class
