'###################################################################################################
''*　機能 : 画面項目の設定 (F17)  gudt項目Data(2..11) を一覧で編集し、保存で DialogResult.Yes
'###################################################################################################
Public Class frmSK0302_設定
    Inherits Form

    ''' <summary>
    ''' The grid gets its nine columns and ten fixed rows in the constructor. Rows cannot be added
    ''' or deleted, so grid row r always corresponds to gudt項目Data(r + 2).
    ''' </summary>
    Private mdgv項目 As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, _
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AllowUserToResizeRows = False, _
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private mlblMsg As New Label With {.AutoSize = True, .ForeColor = Color.Red, .Margin = New Padding(3, 10, 12, 0)}

    Public Sub New()
        Dim pnl下 As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 40, .FlowDirection = FlowDirection.RightToLeft}
        Dim btn保存 As New Button With {.Text = "保存", .Size = New Size(88, 28)}
        Dim btnCancel As New Button With {.Text = "キャンセル", .Size = New Size(88, 28), .DialogResult = DialogResult.Cancel}
        Text = "画面項目の設定"
        ClientSize = New Size(760, 320)
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False : MaximizeBox = False : ShowInTaskbar = False
        CancelButton = btnCancel
        For Each str見出し As String In {"項目名", "レベル", "初期化", "順序", "TabStop", "Focus", "初期値", "メモ1", "メモ2"}
            mdgv項目.Columns.Add(str見出し, str見出し)
        Next
        ' The name column is read-only because sub保存 never writes strName back. It only labels the
        ' rows and the error message.
        mdgv項目.Columns(0).ReadOnly = True
        mdgv項目.Columns(0).DefaultCellStyle.BackColor = SystemColors.Control
        ' Indices 2 to 11 match the KeyCtrl values, so the rows appear in header-item order.
        For i As Integer = 2 To 11
            With gudt項目Data(i)
                mdgv項目.Rows.Add(.strName, .intLevel, .intInit, .intIndex, .intTabStop, .intFocus, .strNewSet, .strMemo1, .strMemo2)
            End With
        Next
        pnl下.Controls.AddRange({btnCancel, btn保存, mlblMsg})
        Controls.AddRange({mdgv項目, pnl下})
        ' The save button has no DialogResult, so the dialog stays open when validation fails.
        ' Only a successful sub保存 sets Yes.
        AddHandler btn保存.Click, Sub() sub保存()
    End Sub

    Private Sub sub保存()
        '数値項目は整数のみ、文字項目はカンマ不可 (XML の区切り)
        Dim strEdit As String = If(mdgv項目.IsCurrentCellInEditMode, mdgv項目.EditingControl.Text, Nothing)
        mdgv項目.EndEdit()
        '編集中の文字を確定 (Mono は入力を始めた 1 文字だけでは確定しない)
        If strEdit IsNot Nothing Then mdgv項目.CurrentCell.Value = strEdit
        For Each row As DataGridViewRow In mdgv項目.Rows
            For c As Integer = 1 To 8
                ' Columns 1 to 5 must parse as an Integer, so "" and "1.5" fail and "3" passes.
                ' Columns 6 to 8 accept any text without a comma.
                If If(c <= 5, Not Integer.TryParse("" & row.Cells(c).Value, Nothing), ("" & row.Cells(c).Value).Contains(",")) Then
                    mlblMsg.Text = row.Cells(0).Value & " の " & mdgv項目.Columns(c).HeaderText & " が正しくありません"
                    ' The first bad cell is selected and the sub returns before any gudt項目Data
                    ' entry is changed, so nothing is partly saved.
                    mdgv項目.CurrentCell = row.Cells(c)
                    Exit Sub
                End If
            Next
        Next
        ' This runs only after every cell has passed validation, so CInt here gets text that
        ' TryParse already accepted.
        For i As Integer = 2 To 11
            With mdgv項目.Rows(i - 2)
                gudt項目Data(i).intLevel = CInt(.Cells(1).Value)
                gudt項目Data(i).intInit = CInt(.Cells(2).Value)
                gudt項目Data(i).intIndex = CInt(.Cells(3).Value)
                gudt項目Data(i).intTabStop = CInt(.Cells(4).Value)
                gudt項目Data(i).intFocus = CInt(.Cells(5).Value)
                gudt項目Data(i).strNewSet = "" & .Cells(6).Value
                gudt項目Data(i).strMemo1 = "" & .Cells(7).Value
                gudt項目Data(i).strMemo2 = "" & .Cells(8).Value
            End With
        Next
        ' Setting DialogResult on the modal form closes it, and ShowDialog returns Yes.
        DialogResult = DialogResult.Yes
    End Sub

End Class
