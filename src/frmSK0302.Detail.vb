' Handles the detail entry on this form. The header controls are a staff combo and two date
' fields, and each one moves focus along the header. The mrsMEISAI multi-row grid checks each line
' item as the cursor leaves a cell. That check runs from LeaveCell or Validated into
' fncCheckSet_MrsValue, which picks a branch by column key: fncCell_JAN looks up the product and
' department masters, and the quantity and price branches recalculate the line. The line is then
' redisplayed and the footer totals are recomputed. Grid row n is stored in gudtMeisai(n + 1) and
' gudtIniValue(n + 1). The last grid row is a blank entry row marked "*", and a new one is
' appended once a product code is accepted on it.
Imports GrapeCity.Win.ElTabelle

Partial Public Class frmSK0302
    Inherits System.Windows.Forms.Form

    '---------------------------------------------------------------------------
    Private Sub cboTanto_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTanto.DropDown

        ' Widens the combo by the name label's width while the list is open, so longer entries
        ' fit; DropDownClosed subtracts the same width to restore it.
        cboTanto.Width += lblTantoNM.Width

    End Sub
    '---------------------------------------------------------------------------
    Private Sub cboTanto_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTanto.DropDownClosed

        ' Undoes the widening done in cboTanto_DropDown, so the two handlers must stay paired or
        ' the combo grows on every open.
        cboTanto.Width -= lblTantoNM.Width

        txtBiko.Focus()

    End Sub

    '---------------------------------------------------------------------------
    Private Sub cboTanto_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTanto.SelectionChangeCommitted

        ' Uses the combo's SelectedIndex as a row index into gdtbTANTO, so the combo items must be
        ' in the same order as that table's rows.
        txtTanto.Text = gdtbTANTO.Rows(cboTanto.SelectedIndex).Item("CD").ToString
        lblTantoNM.Text = gdtbTANTO.Rows(cboTanto.SelectedIndex).Item("NM").ToString

        txtBiko.Focus()

    End Sub

    '---------------------------------------------------------------------------
    Private Sub txtSDate_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSDate.DoubleClick

        ' mblnOutFlag on the calendar form is checked afterwards; focus moves to the next date
        ' field only when a date was actually chosen.
        Call subShowCalendar(sender)

        If mFrmMCalender.mblnOutFlag Then txtDDate.Focus()

    End Sub

    '---------------------------------------------------------------------------
    Private Sub lblSDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSDate.Click

        ' Clicking the caption label opens the calendar for the text box, not for the label
        ' itself.
        Call subShowCalendar(txtSDate)

        If mFrmMCalender.mblnOutFlag Then txtDDate.Focus()

    End Sub

    '---------------------------------------------------------------------------
    Private Sub txtSDate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSDate.KeyDown

        ' The Home key opens the calendar, the same as a double-click or a click on the label.
        If e.KeyCode = Keys.Home Then
            Call subShowCalendar(sender)

            If mFrmMCalender.mblnOutFlag Then txtDDate.Focus()

        End If

    End Sub

    '---------------------------------------------------------------------------
    Private Sub txtDDate_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDate.DoubleClick

        ' The second date field works like the first, but after a chosen date focus moves on to
        ' the slip number field.
        Call subShowCalendar(txtDDate)

        If mFrmMCalender.mblnOutFlag Then txtDenp.Focus()

    End Sub

    '---------------------------------------------------------------------------
    Private Sub lblDDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDDate.Click

        Call subShowCalendar(txtDDate)

        If mFrmMCalender.mblnOutFlag Then txtDenp.Focus()

    End Sub

    '---------------------------------------------------------------------------
    Private Sub txtDDate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDDate.KeyDown

        ' Home opens the calendar; Enter is only handled here when slip numbers are auto-assigned,
        ' and otherwise it falls through to the default behaviour.
        If e.KeyCode = Keys.Home Then
            Call subShowCalendar(sender)

            If mFrmMCalender.mblnOutFlag Then txtDenp.Focus()

        ElseIf gblnDenpAuto AndAlso e.KeyCode = Keys.Enter Then
            '伝票番号が自動採番なら、新規時は伝票番号への移動ではなく明細入力に移る

            If gblnDenpAuto AndAlso genmMode = 処理Mode.新規 Then
                ' Processes pending window messages before starting detail entry, so the header
                ' repaints before sub新規表入力 runs.
                My.Application.DoEvents()
                Call sub新規表入力()
            Else
                ' In edit mode the slip number field still gets focus even when numbering is
                ' automatic.
                txtDenp.Focus()
            End If

        End If

    End Sub

    '---------------------------------------------------------------------------
    Private Sub mrsMEISAI_CellNotify(ByVal sender As Object, ByVal e As GrapeCity.Win.ElTabelle.MCellNotifyEventArgs) Handles mrsMEISAI.CellNotify

        ' The grid row of the checkbox that raised the notification; the matching array slot is
        ' intMRow + 1.
        Dim intMRow As Integer = mrsMEISAI.ActiveMRowIndex

        Select Case e.Name

            Case CellNotifyEvents.MCheckBoxClick

            Case CellNotifyEvents.MCheckBoxCheckStateChanged
                ' Reads the current check value and writes its opposite to both the grid cell and
                ' gudtMeisai, keeping the cell and the array flag identical; for example, 0
                ' becomes 1 in both places.
                If CInt(mrsMEISAI(intMRow, "chkDelete").Value) = 0 Then
                    mrsMEISAI(intMRow, "chkDelete").Value = 1
                    gudtMeisai(intMRow + 1).intchkDelete = 1
                Else
                    mrsMEISAI(intMRow, "chkDelete").Value = 0
                    gudtMeisai(intMRow + 1).intchkDelete = 0
                End If
                ' Recomputes the footer totals right away, because the delete flag changes which
                ' lines are counted.
                Call subTotal_Mrs(True)

            Case CellNotifyEvents.MReadOnlyTextBoxClick

        End Select

    End Sub

    '---------------------------------------------------------------------------
    Private Sub mrsMEISAI_EnterEdit(ByVal sender As Object, ByVal e As GrapeCity.Win.ElTabelle.MEnterEditEventArgs) Handles mrsMEISAI.EnterEdit
        ' Clears the error flag that mrsMEISAI_Validated sets when a check fails, so each new edit
        ' starts clean.
        mblnFlgMrsNG = False
        ' Picks the guide message shown on the function key panel according to the column being
        ' edited.
        Select Case mrsMEISAI.ActiveCellKey
            Case "JAN"          '商品コード
                CntFP.mcntFPstrMsg = "商品コードを入力して下さい。 Homeｷｰ 又は ﾀﾞﾌﾞﾙｸﾘｯｸ で商品検索"
            Case "KOSU"         '数量
                CntFP.mcntFPstrMsg = "数量を確認、入力して下さい"
            Case "UKIN"         '上代
                CntFP.mcntFPstrMsg = "上代を確認、入力して下さい"
            Case "DKIN"         '下代
                CntFP.mcntFPstrMsg = "原価を確認、入力してください"
            Case "chkDelete"    '削除チェック
                ' In new mode a checked row is simply not registered; in edit mode it marks an
                ' existing line for deletion, so the prompt differs.
                If genmMode = 処理Mode.新規 Then
                    CntFP.mcntFPstrMsg = "この行を取り消す（登録しない）場合、チェックして下さい"
                Else
                    CntFP.mcntFPstrMsg = "この行を削除する場合、チェックして下さい"
                End If

        End Select

        ' Redisplays the function key panel after the message has been set, so the new text
        ' appears.
        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.Ｆ予備_編集無)

    End Sub

    '---------------------------------------------------------------------------
    Private Sub mrsMEISAI_MRowInserted(ByVal sender As Object, ByVal e As GrapeCity.Win.ElTabelle.MRowInsertedEventArgs) Handles mrsMEISAI.MRowInserted

    End Sub

    '---------------------------------------------------------------------------
    Private Sub mrsMEISAI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mrsMEISAI.KeyDown

        Dim intMRow As Integer = mrsMEISAI.ActiveMRowIndex
        Dim strMsg As String

        ' A negative active row means the grid has no current row, so no key handling is
        ' attempted.
        If intMRow < 0 Then Exit Sub

        Select Case e.KeyCode
            Case Keys.Left
            Case Keys.Right
            Case Keys.Up
            Case Keys.Down
            Case Keys.Home
                Select Case mrsMEISAI.ActiveCellKey

                    Case "JAN"
                        ' Opens the product search limited to this company and store, with the
                        ' supplier range From and To both set to the supplier on the header, so
                        ' only that supplier's products are offered.
                        With gFrmSyohn_Get
                            .mintInKaisya = gintIni会社
                            .mintInTenpo = fncCheck_CInt(txtTenpo.Text)
                            .mlngInCond1_From = fncCheck_CInt(txtSiire.Text)
                            .mlngInCond1_To = fncCheck_CInt(txtSiire.Text)
                            .ShowDialog()
                            ' Repaints the form after the modal search closes so no leftover image
                            ' of the dialog remains.
                            Me.Refresh()

                            If .mblnOutFlag Then
                                ' Writes the chosen code into the JAN cell and jumps to the
                                ' quantity column; leaving the JAN cell then fires LeaveCell,
                                ' which looks the product up.
                                mrsMEISAI.ActiveCell.Text = .mlngOutCD.ToString
                                mrsMEISAI.ActiveCellKey = "KOSU"

                            End If
                        End With

                End Select
            Case Keys.Enter
            Case Keys.End
                Select Case mrsMEISAI.ActiveCellKey

                    Case "JAN"
                        ' End on a product code with a positive numeric value asks gobj共通JAN to
                        ' append a check digit, and the longer code replaces the cell text.
                        If CLng(mrsMEISAI.ActiveCell.Text) > 0 Then
                            gobj共通JAN.mlngInJAN = mrsMEISAI.ActiveCell.Text
                            If gobj共通JAN.fncＪＡＮ_Chk_Add Then
                                mrsMEISAI.ActiveCell.Text = gobj共通JAN.mlngOutJAN.ToString
                            Else
                                ' Failing to add the check digit only shows a message; the cell
                                ' keeps what was typed.
                                strMsg = "チェックディジットの付加エラー"
                                MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    Case Else
                End Select

        End Select

    End Sub

    '---------------------------------------------------------------------------
    Private Sub mrsMEISAI_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mrsMEISAI.DoubleClick

        ' The search is offered only when the grid has at least one row, so a double-click on an
        ' empty grid does nothing.
        If mrsMEISAI.MaxMRows > 0 Then
            Select Case mrsMEISAI.ActiveCellKey

                Case "JAN"
                    With gFrmSyohn_Get
                        .mintInKaisya = gintIni会社
                        .mintInTenpo = fncCheck_CInt(txtTenpo.Text)
                        .mlngInCond1_From = fncCheck_CInt(txtSiire.Text)
                        .mlngInCond1_To = fncCheck_CInt(txtSiire.Text)
                        .ShowDialog()
                        Me.Refresh()

                        If .mblnOutFlag Then
                            mrsMEISAI.ActiveCell.Text = .mlngOutCD.ToString
                            mrsMEISAI.ActiveCellKey = "KOSU"

                        End If
                    End With

            End Select
        End If

    End Sub

    '---------------------------------------------------------------------------
    Private Sub mrsMEISAI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mrsMEISAI.Click

        Dim intMRow As Integer = mrsMEISAI.ActiveMRowIndex

        If intMRow < 0 Then Exit Sub

    End Sub

    '---------------------------------------------------------------------------
    Private Sub mrsMEISAI_LeaveCell(ByVal sender As Object, ByVal e As GrapeCity.Win.ElTabelle.MLeaveCellEventArgs) Handles mrsMEISAI.LeaveCell
        'データチェック
        Dim intMRow As Integer = mrsMEISAI.ActiveMRowIndex
        Dim bln矢印key As Boolean = False

        ' Any move that is not a Home move counts as an arrow-key move; fncCheckSet_MrsValue uses
        ' this flag to skip reprocessing values that did not change.
        If e.MoveStatus <> GrapeCity.Win.ElTabelle.MoveStatus.Home Then bln矢印key = True

        ' On success the row is redrawn from gudtMeisai and the totals refreshed; on failure the
        ' move is cancelled so the cursor stays in the bad cell.
        If fncCheckSet_MrsValue(sender, bln矢印key) Then
            'アレイ表示＆構成項目の計算 
            Call subDisp_MeisaiArray(intMRow)
            'フッター計算追加
            Call subTotal_Mrs(True)
        Else
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Repeats the LeaveCell check when focus leaves the grid entirely, where no LeaveCell event
    ''' supplies a move status.
    ''' </summary>
    Private Sub mrsMEISAI_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles mrsMEISAI.Validated

        ' Always passed as True here, so an unchanged product code is not reloaded from the
        ' master.
        Dim bln矢印key As Boolean = True

        ' ｱｸﾃｨﾌﾞ行が 0未満 OR(論理和) ｷｬﾝｾﾙ中なら、抜ける
        Dim intMRow As Integer = mrsMEISAI.ActiveMRowIndex
        ' mblnChk_Cancel is the state that also suppresses messages in fncCheckSet_MrsValue; while
        ' it is set, nothing is checked.
        If intMRow < 0 Or mblnChk_Cancel Then Exit Sub

        'データチェック
        If fncCheckSet_MrsValue(sender, bln矢印key) Then
            'アレイ表示＆構成項目の計算 
            Call subDisp_MeisaiArray(intMRow)
            'フッター計算追加
            Call subTotal_Mrs(True)
        Else
            ' Focus is forced back only for rows above the last one; the last row is the blank
            ' entry row. For example, with MaxMRows 5, a failure on row 4 lets focus leave.
            If intMRow + 1 < mrsMEISAI.MaxMRows Then
                mrsMEISAI.Focus()
                ' Records that the grid failed its check, for code that runs after focus has
                ' moved; EnterEdit clears it again.
                mblnFlgMrsNG = True
            End If
        End If


    End Sub

    '-----------------------------------------------------------   '
    Private Function fncCheckSet_MrsValue(ByVal sender As Object, ByVal bln矢印key As Boolean) As Boolean

        Dim intMRow As Integer = mrsMEISAI.ActiveMRowIndex
        Dim strMsg As String = ""


        ' Rows are limited to 100. An active index of 100 would be the 101st row, the entry row
        ' after a 100th line; like any blank entry row ("0"), it can still be left.
        If 100 <= intMRow AndAlso mrsMEISAI.ActiveCell.Text <> "0" Then
            strMsg = "登録は最大 " & 100 & "行までです。  追加出来ません。"
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Moves the cursor on before returning False, so the caller cancels the change without
            ' keeping the user stuck in the rejected cell.
            mrsMEISAI.KeyAction(MKeyAction.Next)
            Return False
        End If

        ' The arrays are read at intMRow + 1, which can reach MaxMRows, so they must hold more
        ' than MaxMRows slots. For example, with MaxMRows 10 and 10 slots, both arrays grow to an
        ' upper bound of 15. Preserve keeps the existing lines.
        If gudtMeisai.Length <= mrsMEISAI.MaxMRows Then
            ReDim Preserve gudtMeisai(mrsMEISAI.MaxMRows + 5)
            ReDim Preserve gudtIniValue(mrsMEISAI.MaxMRows + 5)
        End If

        Select Case mrsMEISAI.ActiveCellKey

            Case "JAN"
                ' A JAN of "0" means the cell is blank. It may only be left blank on the last,
                ' entry row; on an earlier row the blank is rejected.
                If mrsMEISAI.ActiveCell.Text = "0" Then

                    If intMRow = mrsMEISAI.MaxMRows - 1 Then
                        Return True
                    Else
                        Return False
                    End If

                Else
                    If fncCheckJAN_Tool(mrsMEISAI.ActiveCell.Text, mblnChk_Cancel) = False Then Return False
                End If

                ' If the code equals what gudtMeisai already holds for this row and the move was
                ' an arrow-key move, the master lookup is skipped so the row's edited values are
                ' not reset.
                If gudtMeisai(intMRow + 1).lngJAN = CLng(mrsMEISAI.ActiveCell.Value) Then
                    If bln矢印key Then Return True
                End If

                '定型処理 マスタから当該品のデータ取得
                strMsg = fncCell_JAN(intMRow)
                If strMsg <> "" Then

                    ' While a cancel is in progress the failure is returned silently.
                    If mblnChk_Cancel = False Then
                        MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If

                    Return False

                ElseIf intMRow + 1 = mrsMEISAI.MaxMRows AndAlso mrsMEISAI.MaxMRows <= 100 Then

                    mrsMEISAI.RowHeaders(intMRow, 0, 0).Caption = (intMRow + 1).ToString
                    mrsMEISAI.MaxMRows += 1
                    mrsMEISAI.RowHeaders(mrsMEISAI.MaxMRows - 1, 0, 0).Caption = "*"

                End If

            Case "KOSU"
                ' Quantity, cost and retail cells are recalculated without further checks, and the
                ' function returns True for them.
                Call subCell_KOSU(intMRow, CDec(mrsMEISAI.ActiveCell.Text))

            Case "DKIN"
                Call subCell_DKIN(intMRow, mrsMEISAI.ActiveCell.Text, bln矢印key)

            Case "UKIN"
                Call subCell_UKIN(intMRow, mrsMEISAI.ActiveCell.Text, bln矢印key)

        End Select

        Return True

    End Function

    '---------------------------------------------------------------------------------------------------------------------------------------------------'
    '　処理内容：JANにより商品マスターから読込
    '　関数名　：fncCell_JAN
    '　機能　　：
    '---------------------------------------------------------------------------------------------------------------------------------------------------'
    Private Function fncCell_JAN(ByVal intMRow As Integer) As String

        ' Loads the product master for the code in the active cell, checks that it fits the header
        ' conditions, fills the descriptive columns from the product and department masters, and
        ' passes the record to subSet_MeisaiArray. Every rejection returns a message string and
        ' leaves gudtMeisai unchanged.
        With gobjSYOHN
            '商品マスタからデータ取得

            ReDim .mudtSYOHN(0)

            With .mudtSYOHN(0)

                .mintKAISYA = gintIni会社
                .mintTENPO = fncCheck_CInt(txtTenpo.Text)
                .mlngCD = mrsMEISAI.ActiveCell.Text

            End With

            ' An unknown code stops here, before any grid cell is written.
            If Not gobjSYOHN.fnc商品_get Then
                Return gstrMsg商品未登録
            End If

            ' The product must belong to the supplier entered on the header.
            If .mudtSYOHN(0).mintSIIRE <> fncCheck_CInt(txtSiire.Text) Then
                Return "ブランドが異なります。 登録出来ません。"
            End If

            ' The consignment check applies only while the checkbox is visible. When it is, a
            ' checked box accepts only products with mintITAK 1, and an unchecked box rejects
            ' them.
            If chkItaku.Visible Then
                If chkItaku.Checked Then
                    '委託ならば、委託商品のみから入力可能
                    If .mudtSYOHN(0).mintITAK = 0 Then
                        Return "委託商品ではありません。 登録出来ません。"
                    End If

                Else
                    '委託でなければ、委託商品は入力不可
                    If .mudtSYOHN(0).mintITAK = 1 Then
                        Return "委託商品です。 登録出来ません。"
                    End If
                End If
            End If

            '部門名取得 
            ReDim gobjBumon.mudtBUMON(0)
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = .mudtSYOHN(0).mintBUMON

            If Not gobjBumon.fnc部門_get Then
                Return "アイテム区分 未登録"
            End If

            mrsMEISAI(intMRow, "ITEM").Value = gobjBumon.mudtBUMON(0).mstrNM

            '明細部　カラー
            If gintColor_Select = 0 Then
                mrsMEISAI(intMRow, "COLOR").Value = fncGetNM_MyTable(gdtbCOLOR, gobjSYOHN.mudtSYOHN(0).mintCOLONO)
            Else
                mrsMEISAI(intMRow, "COLOR").Value = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
            End If

            '明細部　サイズ
            If gintSize_Select = 0 Then
                mrsMEISAI(intMRow, "SIZE").Value = fncGetSIZE_NM(gobjBumon.mudtBUMON(0).mintSIZEKUBN, .mudtSYOHN(0).mintSIZENO, 0)
            Else
                mrsMEISAI(intMRow, "SIZE").Value = .mudtSYOHN(0).mstrSSIZE
            End If


            '明細部　商品名
            mrsMEISAI(intMRow, "NM_JAN").Value = .mudtSYOHN(0).mstrNM

            '明細部　季節
            mrsMEISAI(intMRow, "KISETU").Value = fncGetNM_MyTable(gdtb季節, .mudtSYOHN(0).mintKISETU)

            Dim intTaxKubn As Integer
            ' A non-blank total-amount label forces tax class 1. Otherwise the product's own class
            ' is used, and the value 9 on the product defers to the department's class.
            If lblSOUGAKU.Text.Trim <> "" Then
                intTaxKubn = 1
            Else
                If .mudtSYOHN(0).mintSIRTAX = 9 Then
                    intTaxKubn = gobjBumon.mudtBUMON(0).mintSIRTAX
                Else
                    intTaxKubn = .mudtSYOHN(0).mintSIRTAX
                End If
            End If

            ' Sets the master retail price that subCell_UKIN later compares against. Class 0 uses
            ' the tax-excluded price, classes 1 and 2 use the tax-included one, and any other
            ' class rejects the product.
            Select Case intTaxKubn
                Case 0  '非課税 税込＝税抜き
                    gudtIniValue(intMRow + 1).decUKINN = .mudtSYOHN(0).mdecUKIN
                Case 1
                    gudtIniValue(intMRow + 1).decUKINN = .mudtSYOHN(0).mdecUKINS
                Case 2  '内税
                    gudtIniValue(intMRow + 1).decUKINN = .mudtSYOHN(0).mdecUKINS
                Case Else
                    Return gstrMsg税区分不正
            End Select

            '---------------------------------------------'
            '上代（固定）
            gudtIniValue(intMRow + 1).decUKIN = .mudtSYOHN(0).mdecUKIN
            gudtIniValue(intMRow + 1).decUKINS = .mudtSYOHN(0).mdecUKINS
            ' Writes the resolved tax class back into the product record, so subSet_MeisaiArray
            ' works with the class chosen above rather than the raw master value.
            gobjSYOHN.mudtSYOHN(0).mintSIRTAX = intTaxKubn

            '行表示内容⇒MeisaiArray          ----		----		----		'

            Call subSet_MeisaiArray(intMRow, .mudtSYOHN(0), gint発注方法)

            Return ""

        End With


    End Function

    Private Sub subCell_KOSU(ByVal intMRow As Integer, ByVal decKOSU As Decimal)

        ' Grid row intMRow is stored at slot intMRow + 1 of gudtMeisai.
        Dim intRow As Integer = intMRow + 1

        With gudtMeisai(intRow)

            .decKOSU = decKOSU

            ' Recomputes every extended amount from the stored unit prices. For example, a cost of
            ' 1000 at quantity 3 gives 3000, and the KKEI totals copy the cost totals.
            .decDKEI = .decDKIN * .decKOSU          '下代　　　　　　　　　・・・下代１桁の計
            .decDKEIS = .decDKINS * .decKOSU
            .decUKEI = .decUKIN * .decKOSU
            .decUKEIS = .decUKINS * .decKOSU
            .decDKEIN = .decDKINN * .decKOSU
            .decUKEIN = .decUKINN * .decKOSU

            .decKKEI = .decDKEI
            .decKKEIS = .decDKEIS
            .decKKEIN = .decDKEIN

        End With
    End Sub

    ''' <summary>
    ''' The typed cost is always stored as DKINN, the displayed value, and the tax class decides
    ''' whether it is the tax-excluded or the tax-included price.
    ''' </summary>
    Private Sub subCell_DKIN(ByVal intMRow As Integer, ByVal decDKINN As Decimal, ByVal bln矢印key As Boolean)

        Dim intRow As Integer = intMRow + 1
        Dim strMSG As String

        With gudtMeisai(intRow)

            .decDKINN = decDKINN
            '下代な の？　税込みなの？　外税なの内税なの非課税なの？


            Select Case .intTAXKUBN
                ' Class 0 treats the entry as the tax-excluded cost and derives DKINS from it
                ' using the rounding rule gint端数処理 and the line's department.
                Case 0  '非課税 税込＝税抜き
                    ' When the value is unchanged and the move came from an arrow key, the derived
                    ' price is left as it is; otherwise it is recomputed.
                    If .decDKIN = decDKINN Then             '処理速度向上
                        If bln矢印key = False Then
                            .decDKIN = decDKINN
                            .decDKINS = fncGet税込額(.decDKIN, gint端数処理, .intBUMON)      '非課税
                        End If
                    Else
                        .decDKIN = decDKINN
                        .decDKINS = fncGet税込額(.decDKIN, gint端数処理, .intBUMON)      '非課税
                    End If
                ' Class 1 treats the entry as tax-included and derives the tax-excluded cost from
                ' it.
                Case 1
                    If .decDKINS = decDKINN Then            '処理速度向上
                        If bln矢印key = False Then
                            .decDKINS = decDKINN
                            .decDKIN = fncGet税抜額(.decDKINS, gint端数処理, .intBUMON)
                        End If
                    Else
                        .decDKINS = decDKINN
                        .decDKIN = fncGet税抜額(.decDKINS, gint端数処理, .intBUMON)
                    End If
                ' Class 2 stores the same figure for both prices.
                Case 2  '内税
                    .decDKINS = decDKINN
                    .decDKIN = decDKINN
                ' An unknown class only shows a message; the cost totals below are still
                ' recalculated from the unit prices already stored.
                Case Else
                    strMSG = "税区分データが不正です。  TAXKUBN = " & .intTAXKUBN.ToString
                    MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Select

            ' Only cost totals are refreshed here; the retail totals depend on the retail price
            ' and quantity, which this method does not change.
            .decDKEI = .decDKIN * .decKOSU          '下代　　　　　　　　　・・・下代１桁の計
            .decDKEIS = .decDKINS * .decKOSU
            .decDKEIN = .decDKINN * .decKOSU

            .decKKEI = .decDKEI
            .decKKEIS = .decDKEIS
            .decKKEIN = .decDKEIN

        End With
    End Sub

    Private Sub subCell_UKIN(ByVal intMRow As Integer, ByVal decUKINN As Decimal, ByVal bln矢印key As Boolean)

        Dim intRow As Integer = intMRow + 1
        Dim strMSG As String

        With gudtMeisai(intRow)

            ' Works like subCell_DKIN for the retail price. The difference is that an entry equal
            ' to the master value in gudtIniValue copies the master's other price instead of
            ' deriving it, so the pair matches the master exactly.
            .decUKINN = decUKINN
            '上代な の？　税込みなの？　外税なの内税なの非課税なの？

            Select Case .intTAXKUBN
                Case 0  '非課税 税込＝税抜き
                    If .decUKIN = decUKINN Then             '処理速度向上
                        If bln矢印key = False Then
                            .decUKIN = decUKINN
                            ' For example, if the master gave 1000 as UKINN and 1000 is typed,
                            ' UKINS is taken from gudtIniValue instead of being recalculated
                            ' through fncGet税込額.
                            If gudtIniValue(intRow).decUKINN = decUKINN Then        '元の値と参照する行に合わせる
                                .decUKINS = gudtIniValue(intRow).decUKINS
                            Else
                                .decUKINS = fncGet税込額(.decUKIN, gint端数処理, .intBUMON)      '非課税
                            End If
                        End If
                    Else
                        .decUKIN = decUKINN
                        If gudtIniValue(intRow).decUKINN = decUKINN Then        '元の値と参照する行に合わせる
                            .decUKINS = gudtIniValue(intRow).decUKINS
                        Else
                            .decUKINS = fncGet税込額(.decUKIN, gint端数処理, .intBUMON)      '非課税
                        End If
                    End If
                ' Class 1 treats the entry as tax-included and fills the tax-excluded price either
                ' from the master or through fncGet税抜額.
                Case 1
                    If .decUKINS = decUKINN Then            '処理速度向上
                        If bln矢印key = False Then
                            .decUKINS = decUKINN
                            If gudtIniValue(intRow).decUKINN = decUKINN Then        '元の値と参照する行に合わせる
                                .decUKIN = gudtIniValue(intRow).decUKIN
                            Else
                                .decUKIN = fncGet税抜額(.decUKINS, gint端数処理, .intBUMON)
                            End If
                        End If
                    Else
                        .decUKINS = decUKINN
                        If gudtIniValue(intRow).decUKINN = decUKINN Then        '元の値と参照する行に合わせる
                            .decUKIN = gudtIniValue(intRow).decUKIN
                        Else
                            .decUKIN = fncGet税抜額(.decUKINS, gint端数処理, .intBUMON)
                        End If
                    End If
                Case 2  '内税
                    .decUKINS = decUKINN
                    .decUKIN = decUKINN
                ' As with cost, an unknown tax class only shows a message, and the totals below
                ' use the prices already stored.
                Case Else
                    strMSG = "税区分データが不正です。  TAXKUBN = " & .intTAXKUBN.ToString
                    MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Select

            ' Only retail totals are refreshed; the KKEI totals follow cost and are left
            ' untouched.
            .decUKEI = .decUKIN * .decKOSU          '上代　　　　　　　　　・・・上代１桁の計
            .decUKEIS = .decUKINS * .decKOSU
            .decUKEIN = .decUKINN * .decKOSU

        End With
    End Sub

End Class
