' Builds the cell contents of a templated grid column from a table of item definitions, with one
' definition row for each value stacked in the cell. InstantiateIn emits one title span per
' definition for a header cell. For an item cell it emits one Label per definition, named Label1,
' Label2 and so on in row order. Each Label's DataBinding event runs OnDataBinding, which recovers
' the definition row from the number in the Label's ID and copies the matching field of the grid
' row's data into the label. ItemInfoDt must therefore keep the same rows in the same order from
' instantiation to binding.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class CustomItemTemplate
    Implements ITemplate

    ' テーブルのセルのタイプ
    Public TemplateType As ListItemType
    ''' <summary>
    ''' Each row describes one stacked value; the columns read are HeaderText, CssName, FontSize,
    ''' FontName, FontWeight and FieldName.
    ''' </summary>
    Private _ItemInfoDt As DataTable
    ''' <summary>
    ''' Line height in pixels, applied only to the first label; zero or less adds no style.
    ''' </summary>
    Private _RowHeight As Integer
    ' 項目情報テーブル
    Public Property ItemInfoDt() As DataTable
        Get
            Return _ItemInfoDt
        End Get
        Set(ByVal Value As DataTable)
            _ItemInfoDt = Value
        End Set
    End Property
    Public Property RowHeight() As Integer
        Get
            Return _RowHeight
        End Get
        Set(ByVal Value As Integer)
            _RowHeight = Value
        End Set
    End Property
    ' テーブルのセルのタイプ、項目情報テーブル、行の高さ
    Public Sub New(ByVal templateType As ListItemType, ByVal dt As DataTable, Optional rowHeight As Integer = 0)

        ' 変数を初期化
        Me.TemplateType = templateType
        Me.ItemInfoDt = dt
        Me.RowHeight = rowHeight

    End Sub 'New

    ' このメソッドは、htmlテーブルのセル内部のすべてのサーバー側コントロールを作成し、
    ' セルに対応する TemplateType プロパティを使用してコントロールを初期化するためにテ
    ' ンプレートをホストするコントロールをパラメータ化されたコンテナ変収によって受け取
    ' るために ITemplate インターフェイスによって呼び出されます
    Public Sub InstantiateIn(ByVal container As System.Web.UI.Control) Implements ITemplate.InstantiateIn

        Dim i As Integer
        ' Only header and item cells get content; edit, footer and any other cell types stay
        ' empty.
        Select Case Me.TemplateType

            Case ListItemType.Header
                ' タイトルの作成
                For i = 0 To ItemInfoDt.Rows.Count - 1
                    container.Controls.Add(New LiteralControl("<span style=""font-size:10pt;font-weight:normal;white-space:nowrap;"">" & ItemInfoDt.Rows(i).Item("HeaderText").ToString() & "</span>"))
                    container.Controls.Add(New LiteralControl("<br/>"))
                Next

            Case ListItemType.Item

                Dim lblItem As Label

                For i = 0 To ItemInfoDt.Rows.Count - 1
                    ' ListItemType.Item
                    lblItem = New Label
                    ' The number after "Label" is the one-based definition row, which
                    ' OnDataBinding parses back; for i = 0 the ID is Label1.
                    lblItem.ID = "Label" & (i + 1)
                    lblItem.CssClass = GetAlign(ItemInfoDt.Rows(i).Item("CssName").ToString())

                    lblItem.Font.Size = FontUnit.Parse(ItemInfoDt.Rows(i).Item("FontSize").ToString())
                    lblItem.Font.Name = ItemInfoDt.Rows(i).Item("FontName").ToString()
                    ' Any FontWeight text other than "0" makes the label bold, including an empty
                    ' value.
                    If ItemInfoDt.Rows(i).Item("FontWeight").ToString() <> "0" Then
                        lblItem.Font.Bold = True
                    End If

                    If i = 0 And RowHeight > 0 Then
                        lblItem.Style.Add("line-height", RowHeight & "px")
                    End If

                    AddHandler lblItem.DataBinding, New EventHandler(AddressOf Me.OnDataBinding)
                    container.Controls.Add(lblItem)
                    container.Controls.Add(New LiteralControl("<br/>"))
                Next


            Case ListItemType.EditItem

            Case Else
                ' テンプレート タイプを処理しません。
                ' たとえば、ListItemType.Footer の場合などです。
        End Select

    End Sub 'InstantiateIn

    ' このハンドラは、ItemTemplate タイプのテーブル セルに含まれているコントロールに
    ' 対する、有効なフィールドにコントロールをバインドする必要があるため DataBinding イベントに
    ' よって配置されます。データベース列は、Label コントロールに繋がれます。
    Public Sub OnDataBinding(ByVal sender As Object, ByVal e As EventArgs)

        ' The casts of NamingContainer to GridViewRow and of its DataItem to DataRowView mean this
        ' handler needs a GridView row bound to DataRowView items.
        Dim ctrl As Label
        Dim container As GridViewRow
        Dim i As Integer


        ' バインドされているコントロールを初期化します
        ctrl = CType(sender, Label)

        ' コントロールが含まれるグリッド行を取得します
        container = CType(ctrl.NamingContainer, GridViewRow)

        ' Stripping "Label" from the ID gives the one-based index, so Label3 reads definition row
        ' 2 and binds the data column named in its FieldName.
        i = CInt(ctrl.ID.Replace("Label", ""))


        ' グリッド上の行に正しいデータ値を設定します (encoded: the value is text, not markup)
        ctrl.Text = System.Web.HttpUtility.HtmlEncode(CType(container.DataItem, DataRowView)(ItemInfoDt.Rows(i - 1).Item("FieldName").ToString()).ToString)

        ' The value is encoded before this check, so an empty value gets the entity set here and
        ' renders as a non-breaking space rather than nothing.
        If ctrl.Text.Length = 0 Then ctrl.Text = "&nbsp;"

    End Sub 'OnDataBinding

    ''' <summary>
    ''' Maps the CssName code "0", "1" or "2" to a fixed CSS class name; any other code, including
    ''' an empty one, gives no class.
    ''' </summary>
    Private Function GetAlign(ByVal lalign As String) As String
        Select Case lalign
            Case "0"
                GetAlign = "AlgCen"
            Case "1"
                GetAlign = "AlgLef"
            Case "2"
                GetAlign = "AlgRgh"
            Case Else
                GetAlign = ""
        End Select
        Return GetAlign
    End Function
End Class
