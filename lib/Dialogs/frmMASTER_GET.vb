Imports System.Data.OracleClient

'###################################################################################################
''*　機能 : マスター検索 (frmMASTER_GET) ・ 商品検索 (frmSYOHN_GET)
''*　       名称の部分一致で絞り込み、OK・Enter・ダブルクリックでコードと名称を返す
'###################################################################################################
Namespace frmMASTER_GET

    ''' <summary>検索画面の共通部分 (条件行・名称入力・一覧・OK/キャンセル)</summary>
    Public MustInherit Class frm検索共通
        Inherits Form

        Public mcnnMate As OracleConnection
        ''' <summary>
        ''' Set True only in sub選択 and reset on every show. sub選択 ends with Close(), which leaves a
        ''' modal DialogResult of Cancel, so callers must test this flag for the outcome.
        ''' </summary>
        Public mblnOutFlag As Boolean
        ''' <summary>
        ''' mlngOutCD and mstrOutNM come from columns 0 and 1 of the chosen row, so every subclass
        ''' query must select the code first and the name second.
        ''' </summary>
        Public mlngOutCD As Long
        Public mstrOutNM As String = ""

        Protected mlbl条件 As New Label With {.Location = New Point(8, 36), .AutoSize = True}
        Protected mtxtNM As New TextBox With {.Location = New Point(60, 8), .Width = 220}
        Protected mdgv一覧 As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .MultiSelect = False, _
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, _
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        Private mpnl上 As New Panel With {.Dock = DockStyle.Top}
        Private mstr見出し() As String

        ''' <summary>SQL (名称の条件 :NM 付き) と条件の引数をコマンドに設定し、条件行の文字を返す</summary>
        Protected MustOverride Function fnc検索条件(ByVal cmd As OracleCommand) As String

        Protected Sub New(ByVal strTitle As String, ByVal str見出し() As String)
            Dim pnl下 As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 40, .FlowDirection = FlowDirection.RightToLeft}
            Dim btnOK As New Button With {.Text = "OK", .Size = New Size(88, 28)}
            Dim btnCancel As New Button With {.Text = "キャンセル", .Size = New Size(88, 28), .DialogResult = DialogResult.Cancel}
            Text = strTitle
            mstr見出し = str見出し
            ClientSize = New Size(480, 440)
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False : MaximizeBox = False : ShowInTaskbar = False
            CancelButton = btnCancel
            pnl下.Controls.AddRange({btnCancel, btnOK})
            mpnl上.Controls.AddRange({New Label With {.Text = "名称", .Location = New Point(8, 11), .AutoSize = True}, mtxtNM, mlbl条件})
            Controls.AddRange({mdgv一覧, mpnl上, pnl下})
            AddHandler btnOK.Click, Sub() sub選択()
            ' RowIndex is -1 for a header double-click, which must not select anything.
            AddHandler mdgv一覧.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then sub選択()
            ' Every change in the name box reruns the query.
            AddHandler mtxtNM.TextChanged, Sub() sub読込()
        End Sub

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            '表示のたびに結果を初期化して読み直す
            If Visible Then
                mblnOutFlag = False
                ' Assigning an empty string raises TextChanged only when the text actually
                ' changes, so an already-empty box would not reload. The direct call covers that
                ' case; otherwise clearing the box triggers the reload.
                If mtxtNM.Text = "" Then sub読込() Else mtxtNM.Text = ""
                ActiveControl = mtxtNM
            End If
            MyBase.OnVisibleChanged(e)
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            'Enter: 名称入力中は一覧へ、一覧では選択
            If keyData = Keys.Enter Then
                ' In the name box, Enter reloads and moves focus to the grid only if rows came
                ' back; anywhere else it selects the current row. Returning True keeps the key
                ' from reaching the grid's own Enter handling.
                If ActiveControl Is mtxtNM Then
                    sub読込()
                    If mdgv一覧.RowCount > 0 Then mdgv一覧.Focus()
                Else
                    sub選択()
                End If
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Private Sub sub読込()
            Dim dtb As New DataTable
            ' A new command is built on every load. fnc検索条件 sets the SQL and its parameters, and
            ' :NM is added afterwards here, so each subclass's SQL must contain :NM.
            Dim cmd As New OracleCommand("", mcnnMate)
            mlbl条件.Text = fnc検索条件(cmd)
            ' The top panel is 36 high when there is no condition text; otherwise it is 40 plus
            ' the label height, so every condition line stays visible.
            mpnl上.Height = If(mlbl条件.Text = "", 36, 40 + mlbl条件.PreferredHeight)
            ' The trimmed text wrapped in % matches names containing it anywhere. An empty box
            ' gives %%, which lists every named row allowed by the other conditions.
            cmd.Parameters.AddWithValue(":NM", "%" & mtxtNM.Text.Trim & "%")
            ' DbDataAdapter.Fill opens a closed connection for the query and closes it again
            ' afterwards.
            Call New OracleDataAdapter(cmd).Fill(dtb)
            mdgv一覧.DataSource = dtb
            For i As Integer = 0 To mstr見出し.Length - 1
                mdgv一覧.Columns(i).HeaderText = mstr見出し(i)
            Next
        End Sub

        Private Sub sub選択()
            ' Does nothing when the grid has no current row, for example when it is empty.
            If mdgv一覧.CurrentRow Is Nothing Then Exit Sub
            ' The grid is bound to a DataTable, so each bound item is a DataRowView.
            With CType(mdgv一覧.CurrentRow.DataBoundItem, DataRowView).Row
                mlngOutCD = CLng(.Item(0))
                mstrOutNM = .Item(1).ToString
            End With
            mblnOutFlag = True
            Close()
        End Sub

        ''' <summary>
        ''' Builds one condition line ending in CRLF. For example, ("部門", 100, 199) gives 部門 100 ～
        ''' 199; callers trim the final CRLF.
        ''' </summary>
        Protected Shared Function fnc範囲(ByVal strName As String, ByVal lngFrom As Long, ByVal lngTo As Long) As String
            Return strName & " " & lngFrom & " ～ " & lngTo & vbCrLf
        End Function

    End Class

    ''' <summary>マスター検索 (3 店舗 / 5 部門 / 8 ブランド / 14 担当者 / 31 仕入事業部)</summary>
    Public Class frmMASTER_GET
        Inherits frm検索共通

        ''' <summary>
        ''' Chooses the table: 5 reads BUMON, 8 reads SIIRE and 14 reads TANTO. Any other value,
        ''' including 0, reads TENPO.
        ''' </summary>
        Public mintInMaster As Integer
        Public mintInKaisya As Integer
        ''' <summary>
        ''' When its flag is True, each condition limits CD to the inclusive From–To range and adds
        ''' a line to the condition label. The Name is used only for display.
        ''' </summary>
        Public mblnInCond1_Flag As Boolean
        Public mstrInCond1_Name As String = ""
        Public mlngInCond1_From As Long
        Public mlngInCond1_To As Long
        Public mblnInCond2_Flag As Boolean
        Public mstrInCond2_Name As String = ""
        Public mlngInCond2_From As Long
        Public mlngInCond2_To As Long

        Public Sub New()
            MyBase.New("マスター検索", {"コード", "名称"})
        End Sub

        Protected Overrides Function fnc検索条件(ByVal cmd As OracleCommand) As String
            Dim strTable As String = "TENPO"
            Dim str条件 As String = ""
            Select Case mintInMaster
                Case 5 : strTable = "BUMON"
                Case 8 : strTable = "SIIRE"
                Case 14 : strTable = "TANTO"
            End Select
            ' The table name is joined into the SQL but can only be one of the fixed Select Case
            ' choices; every value goes in as a parameter.
            cmd.CommandText = "SELECT CD, NM FROM " & strTable & " WHERE KAISYA = :KAISYA AND NM LIKE :NM"
            cmd.Parameters.AddWithValue(":KAISYA", mintInKaisya)
            If mblnInCond1_Flag Then
                cmd.CommandText &= " AND CD BETWEEN :FROM1 AND :TO1"
                cmd.Parameters.AddWithValue(":FROM1", mlngInCond1_From)
                cmd.Parameters.AddWithValue(":TO1", mlngInCond1_To)
                str条件 = fnc範囲(mstrInCond1_Name, mlngInCond1_From, mlngInCond1_To)
            End If
            If mblnInCond2_Flag Then
                cmd.CommandText &= " AND CD BETWEEN :FROM2 AND :TO2"
                cmd.Parameters.AddWithValue(":FROM2", mlngInCond2_From)
                cmd.Parameters.AddWithValue(":TO2", mlngInCond2_To)
                str条件 &= fnc範囲(mstrInCond2_Name, mlngInCond2_From, mlngInCond2_To)
            End If
            cmd.CommandText &= " ORDER BY CD"
            ' With both conditions on, the label has two lines. TrimEnd removes only the trailing
            ' CRLF, and an empty result leaves the panel at its short height.
            Return str条件.TrimEnd
        End Function

    End Class

    ''' <summary>商品検索 (会社・店舗、ブランドの範囲で JAN を探す)</summary>
    Public Class frmSYOHN_GET
        Inherits frm検索共通

        Public mintInKaisya As Integer
        Public mintInTenpo As Integer
        ''' <summary>
        ''' The brand range is always applied. If both ends are left at 0, only products whose SIIRE
        ''' is 0 are listed.
        ''' </summary>
        Public mlngInCond1_From As Long
        Public mlngInCond1_To As Long

        Public Sub New()
            MyBase.New("商品検索", {"JAN", "商品名", "品番", "ブランド"})
            ClientSize = New Size(640, 440)
        End Sub

        Protected Overrides Function fnc検索条件(ByVal cmd As OracleCommand) As String
            ' The LEFT JOIN keeps products with no matching SIIRE row; their brand cell is empty.
            ' The four columns match the four headers, with CD and NM first as sub選択 requires.
            cmd.CommandText = "SELECT S.CD, S.NM, S.HINBAN, B.NM AS SIIRE_NM FROM SYOHN S" & _
                " LEFT JOIN SIIRE B ON B.KAISYA = S.KAISYA AND B.CD = S.SIIRE" & _
                " WHERE S.KAISYA = :KAISYA AND S.TENPO = :TENPO AND S.SIIRE BETWEEN :FROM1 AND :TO1 AND S.NM LIKE :NM ORDER BY S.CD"
            cmd.Parameters.AddWithValue(":KAISYA", mintInKaisya)
            cmd.Parameters.AddWithValue(":TENPO", mintInTenpo)
            cmd.Parameters.AddWithValue(":FROM1", mlngInCond1_From)
            cmd.Parameters.AddWithValue(":TO1", mlngInCond1_To)
            Return "店舗: " & mintInTenpo & "　" & fnc範囲("ブランド:", mlngInCond1_From, mlngInCond1_To).TrimEnd
        End Function

    End Class

End Namespace
