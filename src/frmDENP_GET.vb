Imports System.Data.OracleClient

'###################################################################################################
''*　機能 : 仕入伝票検索 (登録済・未削除の伝票を新しい順に一覧し、選んだ伝票のキーを返す)
'###################################################################################################
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class frmDENP_GET
    Inherits System.Windows.Forms.Form

#Region " 変数定義 "
    Public mcnnMate As OracleConnection
    ''' <summary>入力: 0 は任意 (日付・番号は 99999999 も任意)</summary>
    Public gintInMode, gintInDenpNo, gintInIKaisya, gintIn区分, gintIn処理日付, gintIn伝票日付, gintIn店舗, gintIn伝票番号, gintIn仕入先 As Integer
    ''' <summary>
    ''' Held as a Long and filtered against TANTO under the same 0 and 99999999 "any" rule as the
    ''' Integer inputs.
    ''' </summary>
    Public glngIn担当者 As Long
    ''' <summary>出力: gblnOutFlag = True のとき選ばれた伝票のキー</summary>
    Public gblnOutFlag As Boolean
    ''' <summary>
    ''' Filled only in sub決定, together with gblnOutFlag = True. Otherwise they keep earlier values.
    ''' </summary>
    Public gintOut区分, gintOut処理日付, gintOut伝票日付, gintOut店舗, gintOut伝票番号, gintOut仕入先, gintOut連番 As Integer

    Private components As System.ComponentModel.IContainer
    Friend WithEvents dgvDENP As System.Windows.Forms.DataGridView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
#End Region

#Region " Windows フォーム デザイナーで生成されたコード "
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgvDENP = New System.Windows.Forms.DataGridView
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.dgvDENP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvDENP
        '
        Me.dgvDENP.AllowUserToAddRows = False
        Me.dgvDENP.AllowUserToDeleteRows = False
        Me.dgvDENP.AllowUserToResizeRows = False
        Me.dgvDENP.AutoGenerateColumns = False
        Me.dgvDENP.Location = New System.Drawing.Point(8, 8)
        Me.dgvDENP.MultiSelect = False
        Me.dgvDENP.Name = "dgvDENP"
        Me.dgvDENP.ReadOnly = True
        Me.dgvDENP.RowHeadersVisible = False
        Me.dgvDENP.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvDENP.Size = New System.Drawing.Size(624, 360)
        Me.dgvDENP.TabIndex = 0
        For Each strCol() As String In New String()() {New String() {"S_DATE", "処理日付", "90", "0000/00/00"}, _
                New String() {"DDATE", "伝票日付", "90", "0000/00/00"}, New String() {"TENPO_NM", "店舗", "110", ""}, _
                New String() {"SIIRE_NM", "ブランド", "130", ""}, New String() {"DENP", "伝票番号", "80", "0"}, _
                New String() {"SEQ", "連番", "40", "0"}, New String() {"GOKEI", "合計", "80", "#,##0"}}
            Dim col As New System.Windows.Forms.DataGridViewTextBoxColumn
            col.DataPropertyName = strCol(0)
            col.HeaderText = strCol(1)
            col.Width = CInt(strCol(2))
            col.DefaultCellStyle.Format = strCol(3)
            If strCol(3) <> "" Then col.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
            col.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
            If strCol(0) = "SIIRE_NM" Then col.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
            Me.dgvDENP.Columns.Add(col)
        Next
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(440, 376)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(92, 28)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "決定(Enter)"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(540, 376)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(92, 28)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "取消(Esc)"
        '
        'frmDENP_GET
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(640, 412)
        Me.Controls.Add(Me.dgvDENP)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDENP_GET"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "仕入伝票検索"
        CType(Me.dgvDENP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
#End Region

#Region " 一覧・選択 "
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        '表示のたびに選択をクリアして一覧を読み直す
        If Visible Then
            ' Resetting and reloading on each show lets the caller change the inputs and show the
            ' same instance again.
            gblnOutFlag = False
            subList()
        End If
        MyBase.OnVisibleChanged(e)
    End Sub

    Private Sub subList()
        '###############################################################################################
        ''*　機能 : 条件 (0・99999999 は任意) に合う登録済の伝票を新しい順に一覧
        ''##############################################################################################
        Dim strCol() As String = {"KUBN", "TENPO", "SIIRE", "S_DATE", "DDATE", "DENP", "TANTO"}
        ' Paired with strCol by index, so the value at position i filters column strCol(i). The
        ' Integer inputs widen to Long here.
        Dim lngVal() As Long = {gintIn区分, gintIn店舗, gintIn仕入先, gintIn処理日付, gintIn伝票日付, gintIn伝票番号, glngIn担当者}
        Dim cmd As New OracleCommand("", mcnnMate)
        ' Only undeleted slips (DELDATE = 0) of the given company are read. GOKEI is TDKEIN plus
        ' TAXKIN. Each name column is the code, a space and the name. With no master row, Oracle's
        ' || treats the NULL name as empty, leaving just the code and a space.
        Dim strSQL As String = "SELECT T.KUBN, T.S_DATE, T.DDATE, T.TENPO, T.SIIRE, T.DENP, T.SEQ, T.TDKEIN + T.TAXKIN AS GOKEI," & _
            " T.TENPO || ' ' || C.NM AS TENPO_NM, T.SIIRE || ' ' || D.NM AS SIIRE_NM" & _
            " FROM SITZT T LEFT JOIN TENPO C ON C.KAISYA = T.KAISYA AND C.CD = T.TENPO" & _
            " LEFT JOIN SIIRE D ON D.KAISYA = T.KAISYA AND D.CD = T.SIIRE WHERE T.KAISYA = :KAISYA AND T.DELDATE = 0"
        Dim dtb As New DataTable

        cmd.Parameters.AddWithValue(":KAISYA", gintInIKaisya)
        For i As Integer = 0 To strCol.Length - 1
            ' Both 0 and 99999999 mean "any". For example, 店舗 3 with every other input 0 adds AND
            ' T.TENPO = :TENPO bound to 3; each parameter is named after its column.
            If lngVal(i) <> 0 AndAlso lngVal(i) <> 99999999 Then
                strSQL &= " AND T." & strCol(i) & " = :" & strCol(i)
                cmd.Parameters.AddWithValue(":" & strCol(i), lngVal(i))
            End If
        Next
        ' Newest first: by processing date, then slip date, slip number and sequence, all
        ' descending.
        cmd.CommandText = strSQL & " ORDER BY T.S_DATE DESC, T.DDATE DESC, T.DENP DESC, T.SEQ DESC"
        Call New OracleDataAdapter(cmd).Fill(dtb)
        ' The grid columns bind by DataPropertyName, so KUBN, TENPO and SIIRE stay in the table
        ' without being shown; sub決定 reads them from the DataRowView.
        dgvDENP.DataSource = dtb
        ActiveControl = dgvDENP
    End Sub

    Private Sub sub決定()
        '選択行のキーを返して閉じる
        If dgvDENP.CurrentRow Is Nothing Then Exit Sub
        Dim r As DataRowView = CType(dgvDENP.CurrentRow.DataBoundItem, DataRowView)
        gintOut区分 = CInt(r("KUBN"))
        gintOut処理日付 = CInt(r("S_DATE"))
        gintOut伝票日付 = CInt(r("DDATE"))
        gintOut店舗 = CInt(r("TENPO"))
        gintOut伝票番号 = CInt(r("DENP"))
        gintOut仕入先 = CInt(r("SIIRE"))
        gintOut連番 = CInt(r("SEQ"))
        gblnOutFlag = True
        ' Setting DialogResult closes the modal form, so callers see DialogResult.OK together with
        ' gblnOutFlag = True.
        DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Enter chooses the current row from anywhere except the cancel button. There the key is
        ' left to normal handling, so it acts on that button.
        If keyData = Keys.Enter AndAlso ActiveControl IsNot btnCancel Then
            sub決定()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        sub決定()
    End Sub

    Private Sub dgvDENP_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvDENP.CellDoubleClick
        ' RowIndex -1 is the header row, which must not choose anything.
        If e.RowIndex >= 0 Then sub決定()
    End Sub
#End Region

End Class
