'###############################################################################################
''*　スタンドイン : GrapeCity El Tabelle の MultiRowSheet の代用品。本物ではない。
''*　機能 : DataGridView 上のマルチロウシート (1 マルチロウ = 1 行、テンプレートのセル = 列)
''##############################################################################################
Namespace GrapeCity.Win.ElTabelle

    ''' <summary>
    ''' In this stub a MultiRow is one DataGridView row with one column per template cell. In El
    ''' Tabelle, by contrast, a template can spread a record's cells over several lines, and the
    ''' sheet draws itself rather than wrapping a DataGridView.
    ''' </summary>
    Public Class MultiRowSheet
        Inherits UserControl
        Implements ComponentModel.ISupportInitialize

        Public Event CellNotify(ByVal sender As Object, ByVal e As MCellNotifyEventArgs)
        Public Event EnterEdit(ByVal sender As Object, ByVal e As MEnterEditEventArgs)
        Public Event MRowInserted(ByVal sender As Object, ByVal e As MRowInsertedEventArgs)
        Public Event LeaveCell(ByVal sender As Object, ByVal e As MLeaveCellEventArgs)

        Friend ReadOnly mgrd As Grid
        Private ReadOnly mtxt As New TextBox With {.BorderStyle = BorderStyle.None, .Visible = False}
        Private mtplTemplate As Template
        Private mdatData As TemplateData
        Private menmEdit As EditType = EditType.ReadWrite
        Private mblnSet As Boolean                  '内部で編集テキストを操作中
        Private mblnLeave As Boolean                'LeaveCell 実行中
        Private mblnAlt As Boolean
        Private mcolPattern() As Color

        Public ReadOnly Property Shortcuts As New MShortcuts
        Public ReadOnly Property RowFooters As New MRowFooters
        Public ReadOnly Property RowHeaders As MRowHeaders
        Public ReadOnly Property ColumnHeaders As MColumnHeaders
        Public Property KeepHighlighted As Boolean = True
        Public Property HighlightEditText As Boolean
        Public Property ExitOnArrows As Boolean
        Public Property AllowUserToAddMRows As Boolean
        Public Property VScrollUnit As Integer = 1

        Public Sub New()
            mgrd = New Grid(Me) With {.Dock = DockStyle.Fill, .ReadOnly = True, .EditMode = DataGridViewEditMode.EditProgrammatically,
                .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False, .MultiSelect = False,
                .SelectionMode = DataGridViewSelectionMode.CellSelect, .RowHeadersWidth = 36}
            mgrd.DefaultCellStyle.SelectionBackColor = Color.FromArgb(255, 255, 170)
            mgrd.DefaultCellStyle.SelectionForeColor = Color.Black
            mtxt.BackColor = mgrd.DefaultCellStyle.SelectionBackColor
            RowHeaders = New MRowHeaders(mgrd)
            ColumnHeaders = New MColumnHeaders(Me)
            mgrd.Controls.Add(mtxt)
            Controls.Add(mgrd)
            AddHandler mgrd.CurrentCellChanged, Sub() subShowEdit()
            AddHandler mgrd.Scroll, Sub() subPlaceEdit()
            AddHandler mgrd.Click, Sub() OnClick(EventArgs.Empty)
            AddHandler mgrd.DoubleClick, Sub() OnDoubleClick(EventArgs.Empty)
            AddHandler mtxt.DoubleClick, Sub() OnDoubleClick(EventArgs.Empty)
            AddHandler mgrd.CellFormatting, Sub(s As Object, e As DataGridViewCellFormattingEventArgs)
                                                 e.Value = Convert.ToString(e.Value) : e.FormattingApplied = True
                                             End Sub
            AddHandler mgrd.CellPainting, AddressOf subPaintCell
            AddHandler mtxt.TextChanged, Sub()
                                             If Not mblnSet AndAlso mgrd.CurrentCell IsNot Nothing Then mgrd.CurrentCell.Value = mtxt.Text
                                         End Sub
            AddHandler mtxt.KeyPress, Sub(s As Object, e As KeyPressEventArgs)
                                          If fncCell.Kind = "N" AndAlso Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) OrElse "-.".Contains(e.KeyChar)) Then e.Handled = True
                                      End Sub
        End Sub

#Region "プロパティ"
        Public Property Data As TemplateData
            Get
                Return mdatData
            End Get
            Set(ByVal value As TemplateData)
                mdatData = value
                Template = value.Template
            End Set
        End Property

        ' [機能] テンプレート設定: 列を作り、見出し・幅・配置を反映
        Public Property Template As Template
            Get
                Return mtplTemplate
            End Get
            Set(ByVal value As Template)
                mtplTemplate = value
                If mgrd.Columns.Count <> value.mlstCells.Count Then
                    mgrd.Rows.Clear()
                    mgrd.Columns.Clear()
                    For Each c As TemplateCell In value.mlstCells
                        mgrd.Columns.Add(New DataGridViewTextBoxColumn With {.Name = c.Key, .SortMode = DataGridViewColumnSortMode.NotSortable})
                    Next
                End If
                For i As Integer = 0 To value.mlstCells.Count - 1
                    Dim c As TemplateCell = value.mlstCells(i)
                    mgrd.Columns(i).HeaderText = c.Text
                    mgrd.Columns(i).Width = c.Width
                    mgrd.Columns(i).DefaultCellStyle.Alignment = If(c.Kind = "N", DataGridViewContentAlignment.MiddleRight, If(c.Kind = "C", DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft))
                Next
            End Set
        End Property

        ' 行の増減中（コードから）は編集を始めない
        Private mblnRowChange As Boolean

        ' [機能] マルチロウ数: 増やした行はテンプレートの初期値で埋める
        Public Property MaxMRows As Integer
            Get
                Return mgrd.RowCount
            End Get
            Set(ByVal value As Integer)
                mblnRowChange = True
                Do While mgrd.RowCount > value
                    If mgrd.CurrentCellAddress.Y = mgrd.RowCount - 1 Then subHideEdit()
                    mgrd.Rows.RemoveAt(mgrd.RowCount - 1)
                Loop
                Do While mgrd.RowCount < value
                    Dim intRow As Integer = mgrd.Rows.Add()
                    subInitRow(intRow)
                    RaiseEvent MRowInserted(Me, New MRowInsertedEventArgs(intRow))
                Loop
                mblnRowChange = False
            End Set
        End Property

        Public Property EditType As EditType
            Get
                Return menmEdit
            End Get
            Set(ByVal value As EditType)
                menmEdit = value
                If value = EditType.Normal Then subHideEdit()
            End Set
        End Property

        Public Property ScrollBars As ScrollBars
            Get
                Return mgrd.ScrollBars
            End Get
            Set(ByVal value As ScrollBars)
                mgrd.ScrollBars = value
            End Set
        End Property

        Public Property AlternateMRowColor As Boolean
            Get
                Return mblnAlt
            End Get
            Set(ByVal value As Boolean)
                mblnAlt = value : subColors()
            End Set
        End Property

        Public Property MRowColorPattern As Color()
            Get
                Return mcolPattern
            End Get
            Set(ByVal value As Color())
                mcolPattern = value : subColors()
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal intMRow As Integer, ByVal strKey As String) As MCell
            Get
                Return New MCell(Me, intMRow, fncCol(strKey))
            End Get
        End Property

        Public ReadOnly Property ActiveCell As MCell
            Get
                If mgrd.CurrentCell Is Nothing Then Return Nothing
                Return New MCell(Me, mgrd.CurrentCellAddress.Y, mgrd.CurrentCellAddress.X)
            End Get
        End Property

        Public ReadOnly Property ActiveMRowIndex As Integer
            Get
                Return If(mgrd.CurrentCell Is Nothing, -1, mgrd.CurrentCellAddress.Y)
            End Get
        End Property

        ' [機能] 現在セルのキー。設定すると (LeaveCell を MoveStatus.Home で起こして) 移動する
        Public Property ActiveCellKey As String
            Get
                If mgrd.CurrentCell Is Nothing Then Return ""
                Return mtplTemplate.mlstCells(mgrd.CurrentCellAddress.X).Key
            End Get
            Set(ByVal value As String)
                If mgrd.RowCount = 0 OrElse value = ActiveCellKey Then Return
                fncMove(-1, Math.Max(ActiveMRowIndex, 0), fncCol(value), MoveStatus.Home, True)
            End Set
        End Property
#End Region

#Region "メソッド"
        Public Sub Clear()
            For i As Integer = 0 To mgrd.RowCount - 1
                subInitRow(i)
                mgrd.Rows(i).HeaderCell.Value = Nothing
            Next
        End Sub

        Public Sub KeyAction(ByVal enmAction As MKeyAction)
            fncMove(enmAction, 0, 0, MoveStatus.Home, False)
        End Sub

        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub
#End Region

#Region "内部処理"
        Private Function fncCol(ByVal strKey As String) As Integer
            Return mtplTemplate.mlstCells.FindIndex(Function(c) c.Key = strKey)
        End Function

        Private Function fncCell() As TemplateCell
            Return mtplTemplate.mlstCells(mgrd.CurrentCellAddress.X)
        End Function

        Private Sub subInitRow(ByVal intRow As Integer)
            For i As Integer = 0 To mtplTemplate.mlstCells.Count - 1
                Dim c As TemplateCell = mtplTemplate.mlstCells(i)
                mgrd(i, intRow).Value = If(c.Kind = "C", CInt(c.InitValue), If(c.InitValue = "", Nothing, CObj(c.InitValue)))
            Next
        End Sub

        Friend Sub subSetValue(ByVal intRow As Integer, ByVal intCol As Integer, ByVal objValue As Object)
            mgrd(intCol, intRow).Value = objValue
            If mtxt.Visible AndAlso mgrd.CurrentCellAddress = New Point(intCol, intRow) Then
                mblnSet = True : mtxt.Text = Convert.ToString(objValue) : mblnSet = False
            End If
        End Sub

        Private Sub subColors()
            If mblnAlt AndAlso mcolPattern IsNot Nothing AndAlso mcolPattern.Length > 1 Then
                mgrd.RowsDefaultCellStyle.BackColor = mcolPattern(0)
                mgrd.AlternatingRowsDefaultCellStyle.BackColor = mcolPattern(1)
            End If
        End Sub

        ' [機能] 動作の移動先 (x=列, y=行)。無ければ x=-1
        Private Function fncTarget(ByVal intAct As Integer) As Point
            Dim intRow As Integer = Math.Max(ActiveMRowIndex, 0)
            Dim intCol As Integer = If(mgrd.CurrentCell Is Nothing, -1, mgrd.CurrentCellAddress.X)
            Dim lstAct As List(Of Integer) = Enumerable.Range(0, mtplTemplate.mlstCells.Count).Where(Function(i) mtplTemplate.mlstCells(i).CanActivate).ToList
            Dim intPos As Integer = lstAct.IndexOf(intCol)
            Select Case intAct
                Case MKeyAction.NextCell
                    If intPos >= 0 AndAlso intPos < lstAct.Count - 1 Then Return New Point(lstAct(intPos + 1), intRow)
                    intRow += 1 : intCol = lstAct(0)
                Case MKeyAction.PreviousCell
                    If intPos > 0 Then Return New Point(lstAct(intPos - 1), intRow)
                    intRow -= 1 : intCol = lstAct(lstAct.Count - 1)
                Case MKeyAction.Next : intRow += 1 : intCol = lstAct(0)
                Case MKeyAction.Previous : intRow -= 1 : intCol = lstAct(0)
                Case MKeyAction.Up : intRow -= 1
                Case MKeyAction.Down : intRow += 1
                Case MKeyAction.FirstCellInMRow : intCol = lstAct(0)
                Case MKeyAction.LastCellInMRow : intCol = lstAct(lstAct.Count - 1)
            End Select
            If intRow < 0 OrElse intRow >= mgrd.RowCount OrElse intCol < 0 Then Return New Point(-1, -1)
            Return New Point(intCol, intRow)
        End Function

        ' [機能] 現在セルを移動する。blnEvent なら先に LeaveCell (Cancel で留まる)。intAct<0 なら (intRow, intCol) へ
        Private Function fncMove(ByVal intAct As Integer, ByVal intRow As Integer, ByVal intCol As Integer, ByVal enmStatus As MoveStatus, ByVal blnEvent As Boolean) As Boolean
            If mgrd.RowCount = 0 Then Return False
            subFixEmpty()
            If blnEvent AndAlso Not mblnLeave AndAlso mgrd.CurrentCell IsNot Nothing Then
                Dim e As New MLeaveCellEventArgs(enmStatus)
                mblnLeave = True
                Try
                    RaiseEvent LeaveCell(Me, e)
                Finally
                    mblnLeave = False
                End Try
                subRefocus()
                If e.Cancel Then
                    If mtxt.Visible AndAlso ContainsFocus Then mtxt.Focus()
                    Return False
                End If
            End If
            If intAct >= 0 Then
                Dim pt As Point = fncTarget(intAct)
                intCol = pt.X : intRow = pt.Y
            End If
            If intCol < 0 OrElse intRow >= mgrd.RowCount Then Return False
            mgrd.CurrentCell = mgrd(intCol, intRow)
            Return True
        End Function

        ' [機能] 現在セルが編集可能な文字セルなら編集用テキストを重ねる。EnterEdit を起こす
        Private Sub subShowEdit()
            subHideEdit()
            If mblnRowChange Then Return
            If mgrd.CurrentCell Is Nothing OrElse menmEdit = EditType.Normal OrElse Not fncCell.CanActivate Then Return
            If fncCell.Kind <> "C" Then
                mblnSet = True : mtxt.Text = Convert.ToString(mgrd.CurrentCell.Value) : mblnSet = False
                mtxt.TextAlign = If(fncCell.Kind = "N", HorizontalAlignment.Right, HorizontalAlignment.Left)
                mtxt.Font = mgrd.Font
                subPlaceEdit()
                mtxt.Visible = True
                If ContainsFocus Then mtxt.Focus()
                If HighlightEditText Then mtxt.SelectAll() Else mtxt.SelectionStart = mtxt.TextLength
            End If
            RaiseEvent EnterEdit(Me, New MEnterEditEventArgs)
        End Sub

        ' [機能] モーダル画面 (メッセージ・検索) から戻ったとき、フォームの入力先がシートなら入力を戻す
        Private Sub subRefocus()
            If Not ContainsFocus AndAlso FindForm()?.ActiveControl Is Me Then
                If Not mtxt.Visible Then mgrd.Focus() : Return
                mtxt.Focus()
                If HighlightEditText Then mtxt.SelectAll()
            End If
        End Sub

        Private Sub subHideEdit()
            mblnSet = True
            If mtxt.Focused Then mgrd.Focus()
            mtxt.Visible = False
            mblnSet = False
        End Sub

        Private Sub subPlaceEdit()
            If mgrd.CurrentCell Is Nothing Then Return
            Dim rc As Rectangle = mgrd.GetCellDisplayRectangle(mgrd.CurrentCellAddress.X, mgrd.CurrentCellAddress.Y, True)
            mtxt.SetBounds(rc.X + 1, rc.Y + Math.Max(0, (rc.Height - mtxt.Height) \ 2), Math.Max(0, rc.Width - 3), 0, BoundsSpecified.Location Or BoundsSpecified.Width)
        End Sub

        Private Sub subNotifyCheck()
            If menmEdit = EditType.Normal OrElse fncCell.Kind <> "C" Then Return
            RaiseEvent CellNotify(Me, New MCellNotifyEventArgs(CellNotifyEvents.MCheckBoxClick))
            RaiseEvent CellNotify(Me, New MCellNotifyEventArgs(CellNotifyEvents.MCheckBoxCheckStateChanged))
        End Sub

        Private Sub subPaintCell(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex >= 0 AndAlso e.ColumnIndex < 0 Then       '行見出し: 見出し文字を右寄せ
                e.PaintBackground(e.CellBounds, False)
                TextRenderer.DrawText(e.Graphics, Convert.ToString(e.Value), mgrd.Font, e.CellBounds, Color.Black, TextFormatFlags.VerticalCenter Or TextFormatFlags.Right)
                e.Handled = True
            End If
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse mtplTemplate.mlstCells(e.ColumnIndex).Kind <> "C" Then Return
            e.PaintBackground(e.CellBounds, True)
            ControlPaint.DrawCheckBox(e.Graphics, New Rectangle(e.CellBounds.X + (e.CellBounds.Width - 13) \ 2, e.CellBounds.Y + (e.CellBounds.Height - 13) \ 2, 13, 13),
                                      If(Convert.ToString(e.Value) = "1", ButtonState.Checked, ButtonState.Normal))
            e.Handled = True
        End Sub

        ' [機能] マウス: 読取専用セルは通知のみ、他は LeaveCell を経て移動、チェックボックスは通知
        Friend Sub subClickCell(ByVal intRow As Integer, ByVal intCol As Integer)
            If intCol < 0 Then intCol = fncTarget(MKeyAction.FirstCellInMRow).X
            If Not mtplTemplate.mlstCells(intCol).CanActivate Then
                RaiseEvent CellNotify(Me, New MCellNotifyEventArgs(CellNotifyEvents.MReadOnlyTextBoxClick))
                Return
            End If
            If mgrd.CurrentCellAddress <> New Point(intCol, intRow) AndAlso Not fncMove(-1, intRow, intCol, MoveStatus.Mouse, True) Then Return
            If mtxt.Visible Then mtxt.Focus() Else mgrd.Focus()
            subNotifyCheck()
        End Sub

        ' [機能] キー (中の DataGridView・編集テキストから): KeyDown を起こす
        Friend Function fncCmdKey(ByVal keyData As Keys) As Boolean
            Dim e As New KeyEventArgs(keyData)
            OnKeyDown(e)
            Return e.Handled
        End Function

        ' [機能] KeyDown の後、処理されていなければショートカット・Tab・矢印で移動する
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            Dim ptCur As Point = mgrd.CurrentCellAddress
            MyBase.OnKeyDown(e)
            subRefocus()
            If e.Handled OrElse ptCur <> mgrd.CurrentCellAddress Then
                e.Handled = True
            ElseIf mgrd.CurrentCell IsNot Nothing Then
                e.Handled = fncNavigate(e.KeyData)
            End If
        End Sub

        Private Function fncNavigate(ByVal keyData As Keys) As Boolean
            Dim intActs() As Integer = Nothing
            If Shortcuts.mdicKeys.TryGetValue(keyData, intActs) AndAlso intActs.Any(Function(a) a >= 0) Then
                For Each intAct As Integer In intActs
                    If intAct >= 0 Then fncMove(intAct, 0, 0, If(intAct = MKeyAction.PreviousCell, MoveStatus.PreviousCell, MoveStatus.NextCell), True)
                Next
                Return True
            End If
            Select Case keyData
                Case Keys.Tab : fncMove(MKeyAction.NextCell, 0, 0, MoveStatus.NextCell, True)
                Case Keys.Shift Or Keys.Tab : fncMove(MKeyAction.PreviousCell, 0, 0, MoveStatus.PreviousCell, True)
                Case Keys.Left, Keys.Right
                    If mtxt.Focused AndAlso Not ExitOnArrows Then Return False
                    If keyData = Keys.Left Then fncMove(MKeyAction.PreviousCell, 0, 0, MoveStatus.Left, True) Else fncMove(MKeyAction.NextCell, 0, 0, MoveStatus.Right, True)
                Case Keys.Up : fncMove(MKeyAction.Up, 0, 0, MoveStatus.Up, True)
                Case Keys.Down : fncMove(MKeyAction.Down, 0, 0, MoveStatus.Down, True)
                Case Keys.Space
                    If fncCell.Kind <> "C" Then Return False
                    subNotifyCheck()
                Case Else : Return Not mtxt.Focused AndAlso {Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown, Keys.Left, Keys.Right, Keys.Up, Keys.Down}.Contains(keyData And Keys.KeyCode)
            End Select
            Return True
        End Function

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            subRefocus()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If mtxt.Visible Then mtxt.Focus() Else mgrd.Focus()
        End Sub

        ' [機能] 空・数でない数値セルは 0 として確定する
        Private Sub subFixEmpty()
            If mtxt.Visible AndAlso fncCell.Kind = "N" AndAlso Not IsNumeric(mtxt.Text) Then subSetValue(mgrd.CurrentCellAddress.Y, mgrd.CurrentCellAddress.X, "0")
        End Sub

        Protected Overrides Sub OnValidating(ByVal e As ComponentModel.CancelEventArgs)
            subFixEmpty()
            MyBase.OnValidating(e)
        End Sub
#End Region

        ' [機能] 中の DataGridView: マウスとキーをシートへ回す
        Friend Class Grid
            Inherits DataGridView
            Private ReadOnly msht As MultiRowSheet
            Friend Sub New(ByVal sht As MultiRowSheet)
                msht = sht
            End Sub
            Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
                Dim objHit As HitTestInfo = HitTest(e.X, e.Y)
                If e.Button = MouseButtons.Left AndAlso objHit.RowIndex >= 0 AndAlso (objHit.Type = DataGridViewHitTestType.Cell OrElse objHit.Type = DataGridViewHitTestType.RowHeader) Then
                    msht.subClickCell(objHit.RowIndex, objHit.ColumnIndex)
                Else
                    MyBase.OnMouseDown(e)
                End If
            End Sub
            Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
                MyBase.OnGotFocus(e)
                If msht.mtxt.Visible AndAlso Not msht.mblnSet Then msht.mtxt.Focus()
            End Sub
            Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
                If (msg.Msg = &H100 OrElse msg.Msg = &H104) AndAlso msht.fncCmdKey(keyData) Then Return True
                Return MyBase.ProcessCmdKey(msg, keyData)
            End Function
        End Class

    End Class

End Namespace
