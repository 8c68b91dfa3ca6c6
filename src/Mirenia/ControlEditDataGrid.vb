' Extends the grid with a context menu for cut, copy, paste, clear, row insert and row delete, a
' color picker for color button cells, 1-based row header numbers, and a one-shot Editing
' notification. Every change path (cell edit end, rows added or removed, paste, cut, clear, color
' pick, row insert and delete) ends in setEditing. setEditing sets mIsEdit and raises Editing only
' on the first change; setting IsEdit to False re-arms it. Clipboard copy mode is fixed to
' header-less text, so copied cells become tab- and newline-separated text that the paste handler
' splits back into cells. Each pasted value goes through setCellPaste, which converts it by cell
' type and sends check cells through setCheckCell.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Mirenia
''' <summary>
''' The constructor builds the menu and color dialog and attaches the menu as the grid's
''' ContextMenuStrip. The overrides and menu handlers below share the mIsEdit flag.
''' </summary>
Public Class ControlEditDataGrid
    Inherits DataGridView

    '発行イベント
    Public Event Editing(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Created in createInnerControl and released in Dispose, like every item below.
    ''' </summary>
    Private WithEvents CmsData As ContextMenuStrip
    ''' <summary>
    ''' Cut, Copy and Clear share one Click handler that branches on the sender. Paste, row insert
    ''' and row delete each have their own handler.
    ''' </summary>
    Private WithEvents TsiCut As ToolStripMenuItem
    Private WithEvents TsiCopy As ToolStripMenuItem
    Private WithEvents TsiPaste As ToolStripMenuItem
    Private WithEvents TsiClear As ToolStripMenuItem
    ''' <summary>
    ''' Separates the clipboard items from the row items in the menu.
    ''' </summary>
    Private WithEvents TssLine As ToolStripSeparator
    Private WithEvents TsiRowInsert As ToolStripMenuItem
    Private WithEvents TsiRowDelete As ToolStripMenuItem

    'カラーダイアログ
    Private WithEvents DlgColor As ColorDialog

    ''' <summary>
    ''' The flag that setEditing sets. Only the IsEdit setter can clear it.
    ''' </summary>
    Private mIsEdit As Boolean = False
    ''' <summary>
    ''' createInnerControl must run before the ContextMenuStrip assignment, because CmsData is
    ''' Nothing until then.
    ''' </summary>
    Public Sub New()
        '基底クラスのコンストラクタのコール
        MyBase.New()

        'コピーモードはヘッダなし
        MyBase.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

        '内部コントロールを作成
        createInnerControl()

        'ContextMenuStripを設定
        Me.ContextMenuStrip = CmsData
    End Sub

    ''' <summary>編集されたかを取得/設定する</summary>
    Public Property IsEdit() As Boolean
        Get
            Return mIsEdit
        End Get
        Set(ByVal value As Boolean)
            ' Setting True goes through setEditing, so Editing is raised only if the flag was
            ' still False. Setting True a second time raises nothing.
            If value Then
                setEditing()
            Else
                ' Clearing the flag raises no event. It re-arms the notification, so the next edit
                ' raises Editing again.
                mIsEdit = value
            End If
        End Set
    End Property

    'コピー設定の変更を禁止する
    Public Property ClipboardCopyMode() As DataGridViewClipboardCopyMode
        Get
            ' Reports header-less text whatever the base value is. The setter below ignores the
            ' value passed, so the mode can never change.
            Return DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End Get
        Set(ByVal value As DataGridViewClipboardCopyMode)
            ' Header rows in copied text would be pasted back as data, which is why any requested
            ' mode is replaced.
            MyBase.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End Set
    End Property

    ''' <summary>
    ''' リソースを解放する
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' After the first Dispose the fields are Nothing, so a second call skips the child Dispose
        ' calls instead of failing on them.
        If CmsData IsNot Nothing Then
            CmsData.Dispose()
            TsiCut.Dispose()
            TsiCopy.Dispose()
            TsiPaste.Dispose()
            TsiClear.Dispose()
            TssLine.Dispose()
            TsiRowInsert.Dispose()
            TsiRowDelete.Dispose()
            DlgColor.Dispose()
        End If

        ' Clearing the fields makes the null check above act as a "disposed already" marker.
        CmsData = Nothing
        TsiCut = Nothing
        TsiCopy = Nothing
        TsiPaste = Nothing
        TsiClear = Nothing
        TssLine = Nothing
        TsiRowInsert = Nothing
        TsiRowDelete = Nothing
        DlgColor = Nothing

        ' The base grid is disposed last, after its own menu and dialog.
        MyBase.Dispose(disposing)
    End Sub

#Region "コントロールイベント処理"
    ''' <summary>
    ''' セルのコンテンツがクリックされた時
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCellContentClick(ByVal e As DataGridViewCellEventArgs)
        'デフォルト処理
        MyBase.OnCellContentClick(e)

        'ガード条件
        If (e.ColumnIndex < 0) Or (e.ColumnIndex >= Me.ColumnCount) Then Exit Sub
        ' Together with the column check above, this ignores header clicks (index -1) and any
        ' out-of-range index.
        If (e.RowIndex < 0) Or (e.RowIndex >= Me.RowCount) Then Exit Sub

        'ColorButtonCell型のセル以外は処理しない
        If Me.Columns(e.ColumnIndex).CellType IsNot GetType(ControlEditDataGridColorButtonCell) Then Exit Sub

        'ColorButtonCell型への型変換
        Dim colorCell As ControlEditDataGridColorButtonCell = DirectCast(Me.Rows(e.RowIndex).Cells(e.ColumnIndex), ControlEditDataGridColorButtonCell)

        'デフォルト色を取得
        Dim defaultColor As Color = Color.Empty
        ' A new-row placeholder has no stored color, so the dialog keeps whatever color it last
        ' showed. Only after OK is the placeholder turned into a real row.
        If Not Me.Rows(e.RowIndex).IsNewRow Then
            defaultColor = colorCell.Color
        End If

        'デフォルト色が設定されている時にはダイアログに設定
        If Not defaultColor.Equals(Color.Empty) Then
            ' An Empty cell color also leaves the dialog's previous color in place.
            DlgColor.Color = defaultColor
        End If

        'カラーダイアログの表示
        If DlgColor.ShowDialog(Me) = DialogResult.OK Then
            '必要なら行を増やす
            If Me.Rows(e.RowIndex).IsNewRow Then colorCell = DirectCast(Me.Rows(Me.Rows.Add()).Cells(e.ColumnIndex), ControlEditDataGridColorButtonCell)

            '色を設定
            colorCell.Color = DlgColor.Color

            '編集された通知
            setEditing()
        End If
    End Sub

    ''' <summary>
    ''' セル編集後処理
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)
        'デフォルト処理
        MyBase.OnCellEndEdit(e)

        '編集された通知
        setEditing()
    End Sub

    ''' <summary>
    '''  行が追加された時
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnRowsAdded(ByVal e As DataGridViewRowsAddedEventArgs)
        'デフォルト処理
        MyBase.OnRowsAdded(e)

        'ヘッダ文字列の設定
        setRowHeaderValue(e.RowIndex)

        '編集された通知
        setEditing()
    End Sub

    ''' <summary> 
    ''' 行が削除された時
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnRowsRemoved(ByVal e As DataGridViewRowsRemovedEventArgs)
        'デフォルト処理
        MyBase.OnRowsRemoved(e)

        'ヘッダ文字列の設定
        setRowHeaderValue(e.RowIndex)

        '編集された通知
        setEditing()
    End Sub

    ''' <summary>
    ''' コンテクストメニュー表示前処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmsData_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles CmsData.Opening
        ' Hit-tests the current mouse position. The menu opens only when the point is on a cell,
        ' row header or column header that is already selected.
        Dim ctrlPoint As Point = Me.PointToClient(MousePosition)
        Dim hti As DataGridView.HitTestInfo = Me.HitTest(ctrlPoint.X, ctrlPoint.Y)
        Dim isSel As Boolean = False
        ' Other hit types, such as empty space or the top-left header, leave isSel False and
        ' cancel the menu.
        Select Case hti.Type
            Case DataGridViewHitTestType.Cell
                isSel = Me.Rows(hti.RowIndex).Cells(hti.ColumnIndex).Selected
            Case DataGridViewHitTestType.RowHeader
                isSel = Me.Rows(hti.RowIndex).Selected
            Case DataGridViewHitTestType.ColumnHeader
                isSel = Me.Columns(hti.ColumnIndex).Selected
        End Select
        If Not isSel Then
            e.Cancel = True
        Else
            '有効/無効の設定
            TsiPaste.Enabled = Clipboard.ContainsText()
            ' Row insert needs at least one fully selected row, because the insert handler works
            ' from SelectedRows.
            TsiRowInsert.Enabled = (Me.SelectedRows.Count > 0)
            ' Delete is enabled for two or more selected rows. With exactly one, it is enabled
            ' only if that row is not the new-row placeholder, so selecting only the placeholder
            ' disables it.
            TsiRowDelete.Enabled = (Me.SelectedRows.Count > 1)
            If Me.SelectedRows.Count = 1 Then
                TsiRowDelete.Enabled = Not Me.SelectedRows(0).IsNewRow
            End If
        End If
    End Sub

    ''' <summary>
    ''' コピー
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TsiCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TsiCut.Click, TsiCopy.Click, TsiClear.Click
        ' Cut and Copy fill the clipboard and Clear does not. At the end of this branch the
        ' clipboard is set again to just its plain-text form, to unify line endings.
        If Not sender.Equals(TsiClear) Then
            'セルが編集中の時の処理
            If Me.IsCurrentCellInEditMode Then
                ' While a text cell is being edited, only the text selected in its editor is
                ' copied.
                If Me.CurrentCell.IsInEditMode And TypeOf Me.CurrentCell Is DataGridViewTextBoxCell Then
                    Dim editHost As DataGridViewTextBoxEditingControl = DirectCast(Me.EditingControl, DataGridViewTextBoxEditingControl)
                    Clipboard.SetDataObject(editHost.SelectedText)
                ElseIf Me.CurrentCell.EditedFormattedValue IsNot Nothing Then
                    ' Other editors copy the whole edited value as text.
                    Clipboard.SetDataObject(Me.CurrentCell.EditedFormattedValue.ToString())
                Else
                    ' An empty string is still set, so the later text re-read finds a value.
                    Clipboard.SetDataObject(String.Empty)
                End If
            Else
                'セルがコピートリムされている値を一旦設定しておく
                'これをしないと、クリア機能が使えない
                Clipboard.SetDataObject(Me.GetClipboardContent())
            End If

            '改行コードを統一するため一旦クリップボードに退避させる
            Clipboard.SetDataObject(Clipboard.GetData(DataFormats.Text))
        End If

        ' Cut and Clear empty every selected cell, even when a cell was in edit mode and only part
        ' of its text was copied.
        If Not sender.Equals(TsiCopy) Then
            'セルの値を削除する
            For Each cell As DataGridViewCell In Me.SelectedCells
                ' Skips cells with a -1 row or column index.
                If cell.ColumnIndex >= 0 And cell.RowIndex >= 0 Then
                    ' Each cell is reset by type: a color cell to Empty, a check cell to False,
                    ' and any other cell to an empty string.
                    If TypeOf cell Is ControlEditDataGridColorButtonCell Then
                        DirectCast(cell, ControlEditDataGridColorButtonCell).Color = Color.Empty
                    ElseIf TypeOf cell Is DataGridViewCheckBoxCell Then
                        ' Goes through setCheckCell so that a check cell being edited shows the
                        ' new value at once.
                        setCheckCell(cell.RowIndex, cell.ColumnIndex, False)
                    Else
                        cell.Value = String.Empty
                    End If
                End If
            Next cell
        End If

        ' Copy alone is not an edit. Cut and Clear mark the grid as edited.
        If Not sender.Equals(TsiCopy) Then
            setEditing()
        End If
    End Sub

    ''' <summary>
    ''' 貼り付け
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TsiPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TsiPaste.Click
        'ガード条件
        Dim clipText As String = Clipboard.GetText()
        ' An empty clipboard leaves the grid unchanged.
        If String.IsNullOrEmpty(clipText) Then Exit Sub

        'セルが編集中の時の処理
        If Me.IsCurrentCellInEditMode Then
            ' In edit mode the whole text goes to the current cell. For a text cell it is inserted
            ' at the caret.
            setCellPaste(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex, clipText)
        Else
            ' MaxValue is a sentinel. If no valid cell is found it survives, and the guard below
            ' exits.
            Dim topRowIndex As Integer = Integer.MaxValue
            Dim topColIndex As Integer = Integer.MaxValue
            ' With whole rows selected, pasting starts at column 0 of the topmost selected row.
            If Me.SelectedRows.Count > 0 Then
                For rowIndex As Integer = 0 To Me.SelectedRows.Count - 1
                    ' Skips rows with a negative index.
                    If Me.SelectedRows(rowIndex).Index >= 0 Then
                        topRowIndex = Math.Min(topRowIndex, Me.SelectedRows(rowIndex).Index)
                    End If
                Next rowIndex
                topColIndex = 0
            Else
                ' Otherwise the anchor is the minimum row and the minimum column, taken
                ' separately. For example, cells (3,2) and (1,5) give the anchor row 1, column 2.
                For Each cell As DataGridViewCell In Me.SelectedCells
                    If cell.RowIndex >= 0 And cell.ColumnIndex >= 0 Then
                        topRowIndex = Math.Min(topRowIndex, cell.RowIndex)
                        topColIndex = Math.Min(topColIndex, cell.ColumnIndex)
                    End If
                Next cell
            End If

            'ガード条件
            If topRowIndex >= Me.RowCount Or topColIndex >= Me.ColumnCount Then Exit Sub

            '改行と"TAB"で分割
            Dim linCells() As String = Split(clipText, vbNewLine)

            '行の追加
            For iRowIndex As Integer = 0 To linCells.Length - 1
                'ガード条件
                If topRowIndex + iRowIndex >= Me.RowCount Then Exit For
                ' Splitting is on CR+LF. A blank line, such as the one after a trailing newline,
                ' is skipped but still uses up a row offset. For "a<TAB>b<CRLF>c", a and b go to
                ' the anchor row and c to the row below it.
                If String.IsNullOrEmpty(linCells(iRowIndex)) Then Continue For

                '列毎にセルに値設定
                Dim cols() As String = Split(linCells(iRowIndex), vbTab)
                ' Columns past the last grid column are dropped. Rows past RowCount end the paste.
                ' When a line lands on the new-row placeholder, setCellPaste adds a row, so
                ' RowCount grows and the next line can still be pasted.
                For iColIndex As Integer = 0 To cols.Length - 1
                    If topColIndex + iColIndex < Me.ColumnCount Then
                        setCellPaste(topRowIndex + iRowIndex, topColIndex + iColIndex, cols(iColIndex))
                    End If
                Next iColIndex
            Next iRowIndex

            ' The grid is marked edited once the paste loop runs, whether or not any cell changed.
            setEditing()
        End If
    End Sub

    ''' <summary>
    ''' 行の削除
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TsiRowDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TsiRowDelete.Click
        ' Skips the new-row placeholder. Raises UserDeletingRow and UserDeletedRow the same way a
        ' keyboard delete does.
        For Each row As DataGridViewRow In Me.SelectedRows
            If Not row.IsNewRow Then
                ' A handler can cancel the delete through arg.Cancel, and that row then stays.
                Dim arg As New DataGridViewRowCancelEventArgs(row)
                Me.OnUserDeletingRow(arg)
                If Not arg.Cancel Then
                    Me.Rows.Remove(row)
                    ' The removed row is passed to listeners after it leaves the grid.
                    Me.OnUserDeletedRow(New DataGridViewRowEventArgs(row))
                End If
            End If
        Next row

        ' The grid is marked edited even if every deletion was cancelled.
        setEditing()
    End Sub

    ''' <summary>
    ''' 行の挿入
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TsiRowInsert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TsiRowInsert.Click
        ' Finds the topmost selected row. New rows are inserted above it, as many as there are
        ' selected rows.
        Dim topRowIndex As Integer = Integer.MaxValue
        For rowIndex As Integer = 0 To Me.SelectedRows.Count - 1
            topRowIndex = Math.Min(topRowIndex, Me.SelectedRows(rowIndex).Index)
        Next rowIndex

        'ガード条件
        If topRowIndex >= Me.RowCount Then Exit Sub

        'First行への行追加はエラーとなるため
        Me.Rows.Insert(topRowIndex, Me.SelectedRows.Count)
        ' Resets the newly inserted rows. For example, with rows 2 and 5 selected, rows 2 and 3
        ' are new and the old row 2 moves to row 4.
        For rowIndex As Integer = topRowIndex To topRowIndex + Me.SelectedRows.Count - 1
            For colIndex As Integer = 0 To Me.ColumnCount - 1
                ' A color cell gets Empty, a check cell False, a combo cell Nothing, and any other
                ' cell an empty string.
                If TypeOf Me.Rows(rowIndex).Cells(colIndex) Is ControlEditDataGridColorButtonCell Then
                    DirectCast(Me.Rows(rowIndex).Cells(colIndex), ControlEditDataGridColorButtonCell).Color = Color.Empty
                ElseIf TypeOf Me.Rows(rowIndex).Cells(colIndex) Is DataGridViewCheckBoxCell Then
                    setCheckCell(rowIndex, colIndex, False)
                ElseIf TypeOf Me.Rows(rowIndex).Cells(colIndex) Is DataGridViewComboBoxCell Then
                    ' A combo cell gets Nothing, where text cells get an empty string.
                    Me.Rows(rowIndex).Cells(colIndex).Value = Nothing
                Else
                    Me.Rows(rowIndex).Cells(colIndex).Value = String.Empty
                End If
            Next colIndex
        Next rowIndex

        ' The grid is marked edited after every insert that reaches this line.
        setEditing()
    End Sub
#End Region

#Region "Privateメソッド"
    ''' <summary> 
    ''' コントロールを生成する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub createInnerControl()
        '色選択のダイアログ
        Me.DlgColor = New ColorDialog

        'コンテクストメニュー
        Me.CmsData = New ContextMenuStrip
        Me.TsiCut = New ToolStripMenuItem
        Me.TsiCopy = New ToolStripMenuItem
        Me.TsiPaste = New ToolStripMenuItem
        Me.TsiClear = New ToolStripMenuItem
        Me.TssLine = New ToolStripSeparator
        Me.TsiRowInsert = New ToolStripMenuItem
        Me.TsiRowDelete = New ToolStripMenuItem
        ' This order is the order the items appear in the menu, with the separator between the
        ' clipboard items and the row items.
        Me.CmsData.Items.AddRange(New ToolStripItem() {Me.TsiCut, Me.TsiCopy, Me.TsiPaste, Me.TsiClear, Me.TssLine, Me.TsiRowInsert, Me.TsiRowDelete})
        Me.CmsData.Name = "CmsData"
        ' The menu and item sizes are fixed here rather than measured from their text.
        Me.CmsData.Width = 153
        Me.CmsData.Height = 164
        Me.TsiCut.Name = "TsiCut"
        ' The Ctrl+X, Ctrl+C and Ctrl+V shortcuts are set on the Cut, Copy and Paste items.
        Me.TsiCut.ShortcutKeys = (CType((Keys.Control Or Keys.X), Keys))
        Me.TsiCut.Width = 152
        Me.TsiCut.Height = 22
        Me.TsiCut.Text = "切り取り"
        Me.TsiCopy.Name = "TsiCopy"
        Me.TsiCopy.ShortcutKeys = (CType((Keys.Control Or Keys.C), Keys))
        Me.TsiCopy.Width = 152
        Me.TsiCopy.Height = 22
        Me.TsiCopy.Text = "コピー"
        Me.TsiPaste.Name = "TsiPaste"
        Me.TsiPaste.ShortcutKeys = (CType((Keys.Control Or Keys.V), Keys))
        Me.TsiPaste.Width = 152
        Me.TsiPaste.Height = 22
        Me.TsiPaste.Text = "貼り付け"
        ' Clear has no shortcut key.
        Me.TsiClear.Name = "TsiClear"
        Me.TsiClear.Width = 152
        Me.TsiClear.Height = 22
        Me.TsiClear.Text = "内容の消去"
        Me.TssLine.Name = "TssLine"
        Me.TssLine.Width = 149
        Me.TssLine.Height = 6
        Me.TsiRowInsert.Name = "TsiRowInsert"
        Me.TsiRowInsert.Width = 152
        Me.TsiRowInsert.Height = 22
        Me.TsiRowInsert.Text = "行の挿入"
        Me.TsiRowDelete.Name = "TsiRowDelete"
        Me.TsiRowDelete.Width = 152
        Me.TsiRowDelete.Height = 22
        Me.TsiRowDelete.Text = "行の削除"

        Me.CmsData.SuspendLayout()
    End Sub

    ''' <summary>
    ''' コピペ値をセルに設定
    ''' </summary>
    ''' <param name="intRowIndex"></param>
    ''' <param name="intColIndex"></param>
    ''' <param name="strText"></param>
    ''' <remarks></remarks>
    Private Sub setCellPaste(ByRef intRowIndex As Integer, ByRef intColIndex As Integer, ByRef strText As String)
        'ガード条件
        If (intRowIndex < 0) Or (intRowIndex >= Me.RowCount) Then Exit Sub
        ' Out-of-range indexes make this a no-op. Pasting relies on this to drop cells that fall
        ' outside the grid.
        If (intColIndex < 0) Or (intColIndex >= Me.ColumnCount) Then Exit Sub

        '行がnewRowの時には行を追加
        If Me.Rows(intRowIndex).IsNewRow Then
            ' The placeholder row becomes a real row before the write, and the row index then
            ' refers to the added row.
            Me.Rows.Add()
        End If

        'セルタイプによって、処理を分岐
        Dim cell As DataGridViewCell = Me.Rows(intRowIndex).Cells(intColIndex)
        ' A color cell gets the raw text as its Value, without any parsing.
        If TypeOf cell Is ControlEditDataGridColorButtonCell Then
            'ColorButtonCell
            'VBのヘルプにStringから16進数色コード文字列への変換メソッドがない
            '仕方ないので、設定されているはずの値をそのまま文字列で格納
            DirectCast(cell, ControlEditDataGridColorButtonCell).Value = strText
        ElseIf TypeOf cell Is DataGridViewCheckBoxCell Then
            'CheckBoxCell
            Dim boolText As Boolean = False
            ' Empty or unparseable text becomes False. Convert.ToBoolean accepts "True" or "false"
            ' but throws on "1", so "1" is stored as False.
            If Not String.IsNullOrEmpty(strText) Then
                Try
                    boolText = Convert.ToBoolean(strText)
                Catch ex As Exception
                    boolText = False
                End Try
            End If
            ' Goes through setCheckCell so that a check cell being edited shows the new value.
            setCheckCell(intRowIndex, intColIndex, boolText)
        ElseIf TypeOf cell Is DataGridViewComboBoxCell Then
            'ComboBoxCell
            cell.Value = Nothing

            'ガード条件
            If String.IsNullOrEmpty(strText) Then Exit Sub

            ' The cell keeps its Nothing value unless its data source is a CodeItemInteger array.
            Dim cbo As DataGridViewComboBoxCell = DirectCast(cell, DataGridViewComboBoxCell)
            If cbo.DataSource Is Nothing Then Exit Sub
            If Not TypeOf cbo.DataSource Is CodeItemInteger() Then Exit Sub

            Dim codes As CodeItemInteger() = DirectCast(cbo.DataSource, CodeItemInteger())

            'テキストと名称が同一のコードを検索
            For iCode As Integer = 0 To codes.Length - 1
                ' Display text is matched first, and the first item whose Text equals the pasted
                ' text wins.
                If codes(iCode).Text.Equals(strText) Then
                    cell.Value = codes(iCode).Code
                    Exit Sub
                End If
            Next iCode

            'コードとしての検索
            Dim id As Integer = Integer.MaxValue
            ' Falls back to reading the text as a code number, which is stored only if some item
            ' has that Code. For example, "3" with no item named "3" but an item with Code 3
            ' stores 3. Otherwise the cell stays Nothing.
            If AppGlobal.Format.TryParseInteger(strText, id) Then
                For iCode As Integer = 0 To codes.Length - 1
                    If codes(iCode).Code = id Then
                        cell.Value = id
                        Exit Sub
                    End If
                Next iCode
            End If
        ElseIf TypeOf cell Is DataGridViewTextBoxCell Then
            '文字入力セル
            Dim cellText As DataGridViewTextBoxCell = DirectCast(cell, DataGridViewTextBoxCell)
            ' Text longer than MaxInputLength is truncated, both in edit mode and out of it.
            Dim inputMaxLen As Integer = cellText.MaxInputLength
            ' In edit mode the text is pasted into the editor at the caret, so it replaces the
            ' current selection.
            If cell.IsInEditMode Then
                Dim editText As DataGridViewTextBoxEditingControl = DirectCast(EditingControl, DataGridViewTextBoxEditingControl)
                ' The selected text will be replaced, so it does not count against the limit. For
                ' example, with a limit of 10, 8 characters present and 3 selected, 5 remain, so a
                ' 7-character paste keeps its first 5.
                Dim inputRemainLen = inputMaxLen - (editText.TextLength - editText.SelectionLength)
                If strText.Length > inputRemainLen Then
                    editText.Paste(strText.Substring(0, inputRemainLen))
                Else
                    editText.Paste(strText)
                End If
            Else
                ' Outside edit mode the text replaces the whole value, cut to MaxInputLength.
                If strText.Length > inputMaxLen Then
                    cell.Value = strText.Substring(0, inputMaxLen)
                Else
                    cell.Value = strText
                End If
            End If
        Else
            '上の型以外の時には、処理対象外なので何もしない
        End If
    End Sub

    ''' <summary>
    ''' チェックセルチェック
    ''' </summary>
    ''' <param name="intRowIndex"></param>
    ''' <param name="intColIndex"></param>
    ''' <param name="isSelect"></param>
    ''' <remarks></remarks>
    Private Sub setCheckCell(ByRef intRowIndex As Integer, ByRef intColIndex As Integer, ByRef isSelect As Boolean)
        'ガード条件
        If ((intRowIndex < 0) Or (intRowIndex >= Me.RowCount)) Then Return
        If ((intColIndex < 0) Or (intColIndex >= Me.ColumnCount)) Then Return

        ' The value is written directly, even while the cell's editor is open.
        Dim selCell As DataGridViewCell = Me.Rows(intRowIndex).Cells(intColIndex)
        selCell.Value = isSelect
        If selCell.IsInEditMode Then
            ' When the cell is being edited, moving CurrentCell to a neighbour and back makes the
            ' editor show the new value. The code tries the cell below, then the left one, then
            ' the right one. A single-cell grid has no neighbour, and the cell is only reassigned.
            If intRowIndex < Me.RowCount - 1 Then
                'チェックした直後に下へカーソルが移動する現象の回避
                Me.CurrentCell = Me.Rows(intRowIndex + 1).Cells(intColIndex)
            ElseIf intColIndex > 0 Then
                Me.CurrentCell = Me.Rows(intRowIndex).Cells(intColIndex - 1)
            ElseIf intColIndex < Me.ColumnCount - 1 Then
                Me.CurrentCell = Me.Rows(intRowIndex).Cells(intColIndex + 1)
            End If
            ' Moves the current cell back to the cell that was changed.
            Me.CurrentCell = selCell
        End If
    End Sub

    ''' <summary>
    ''' 編集されたかの状態を管理する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setEditing()
        ' Editing is raised only when the flag goes from False to True. Later edits stay silent
        ' until IsEdit is set to False.
        If Not mIsEdit Then
            mIsEdit = True
            RaiseEvent Editing(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' 行ヘッダに通し番号を表示する
    ''' </summary>
    ''' <param name="intTopRowIndex">変更開始行Index</param>
    ''' <remarks>intTopRowIndex以降のヘッダを再設定する</remarks>
    Private Sub setRowHeaderValue(ByRef intTopRowIndex As Integer)
        ' Rows from the changed index to the end get 1-based numbers, because adding or removing a
        ' row shifts every row below it. For example, removing row 2 of 5 relabels indexes 2 and 3
        ' as "3" and "4". The placeholder row gets no number. The header width is then resized to
        ' fit the labels.
        For iRowIndex As Integer = Math.Max(0, intTopRowIndex) To Me.RowCount - 1
            If Not Me.Rows(iRowIndex).IsNewRow Then
                Me.Rows(iRowIndex).HeaderCell.Value = (iRowIndex + 1).ToString
            End If
        Next iRowIndex

        'ヘッダ幅の自動調整
        Me.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders)
    End Sub
#End Region

End Class
End Namespace
