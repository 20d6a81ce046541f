''' <summary>
''' J2 登録（F12）/ J3 変更（F7）/ J4 削除（F8）：伝票のキー入力と F11 伝票検索、パスワード
''' </summary>
Public Class J3SlipTests
    Implements IDisposable

    ''' <summary>
    ''' Each test starts with no slips, and Dispose restores any INI value changed with subSetINI.
    ''' </summary>
    Public Sub New()
        subClearSlips()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        subRestoreINI()
    End Sub

#Region " 画面操作 "
    ''' <summary>新規伝票（返品・店舗 1・ブランド 101、2 行）を F12 で登録し、その伝票番号を返す</summary>
    Private Function fncSave(ByVal frm As SK0302.frmSK0302) As String
        ' The number is read before F12 because a successful save replaces it with the next
        ' number.
        Dim strDenp As String = frm.txtDenp.Text
        ' The print box and memo are set first, so the stored slip carries DENPR 1 and a memo that
        ' later tests read back.
        frm.chkPrint.Checked = True
        frm.txtBiko.Text = "メモ"
        subNewHeader(frm, "1", "101")
        subLine(frm, "4901234000018", "2")
        subLine(frm, "4901234000032", "1")
        subFkey(frm, 12)
        Return strDenp
    End Function

    ''' <summary>伝票のキー（区分・店舗・ブランド・伝票番号）を入れて伝票番号で Enter</summary>
    Private Sub subKeys(ByVal frm As SK0302.frmSK0302, ByVal strDenp As String)
        ' Index 0 must be the division fncSave stores. Otherwise Enter on the slip number finds no
        ' slip.
        frm.cboKUBUN.SelectedIndex = 0
        subInput(frm.txtTenpo, "1")
        subInput(frm.txtSiire, "101")
        subInput(frm.txtDenp, strDenp)
        subKey(frm.txtDenp, Keys.Enter)
    End Sub

    ''' <summary>伝票検索（F11）：一覧の行数を返し、先頭行を選んで決定（行がなければ取消）</summary>
    Private Function fncF11(ByVal frm As SK0302.frmSK0302) As Integer
        ' The function returns -1 when the search form never appears, and 0 when it opens with an
        ' empty list.
        Dim intRows As Integer = -1
        subAnswer(Function(f)
                      Dim dgv = CType(f.Controls("dgvDENP"), DataGridView)
                      intRows = dgv.RowCount
                      If intRows > 0 Then dgv.CurrentCell = dgv(0, 0)
                      ' If there are rows, the first one is confirmed, which loads that slip. With
                      ' no rows, Cancel closes the search.
                      CType(f.Controls(If(intRows > 0, "btnOK", "btnCancel")), Button).PerformClick()
                      Return True
                  End Function)
        subFkey(frm, 11)
        Return intRows
    End Function

    ''' <summary>表示中の明細（商品名・数量）と合計（数量・伝票合計）</summary>
    Private Function fncShown(ByVal frm As SK0302.frmSK0302) As String()
        ' Reads grid rows 0 and 1, so the displayed slip must have at least two lines.
        Return {frm.mrsMEISAI(0, "NM_JAN").Text, frm.mrsMEISAI(0, "KOSU").Text, frm.mrsMEISAI(1, "NM_JAN").Text,
                frm.mrsMEISAI(1, "KOSU").Text, frm.lblTkosu.Text, frm.txtGoukei.Text}
    End Function
#End Region

    <Fact>
    Public Sub 登録すると画面が消えて次の伝票番号が出る()
        Dim strDenp As String = ""
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     strDenp = fncSave(frm)
                     Assert.Equal("伝票番号 :   " & strDenp & " を新規登録しました。", frm.CntFP.mcntFPstrMsg)
                     ' The next number is the saved one plus 1.
                     Assert.Equal(CStr(CInt(strDenp) + 1), frm.txtDenp.Text)
                     Assert.Equal({"", "", "", "0", "0"}, {frm.txtTenpo.Text, frm.txtSiire.Text, frm.txtBiko.Text, frm.lblTkosu.Text, frm.txtGoukei.Text})
                     Assert.Equal(0, frm.mrsMEISAI.MaxMRows)
                     Assert.True(frm.txtSiire.Enabled)
                 End Sub)
        ' TKOSU 3 = 2 + 1 and TDKEIN 4000 is the cost total. DENPR 1 comes from the ticked print
        ' box. CDec followed by ToString turns each numeric column into plain digits.
        Assert.Equal("2,1,101,1,3,4000,1", String.Join(",", {"KUBN", "TENPO", "SIIRE", "TANTO", "TKOSU", "TDKEIN", "DENPR"}.Select(
                     Function(c) CDec(fncScalar("SELECT " & c & " FROM SITZT WHERE DENP = " & strDenp)).ToString)))
    End Sub

    <Fact>
    Public Sub 明細なし_合計額違い_同じキーの伝票は登録しない()
        ' With the total check on, txtGoukei becomes editable and F12 compares it with the
        ' computed total.
        subSetINI("SKCOMMON.xml", "Xml合計検証", "1")
        subSetINI("SK0302_単品仕入入力.xml", "Xml伝票番号", "伝票番号:,0001,0001,0009,0001,00000,       0,伝票番号を入力してください,")
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subKeys(frm, "5")
                     ' F12 on a slip with no lines is refused before anything else is checked.
                     subFkey(frm, 12)
                     Assert.Equal({"データが完全に入力されていません。 処理を中止します。"}, mlstMsg.ToArray)
                     subLine(frm, "4901234000018", "2")
                     Assert.False(frm.txtGoukei.ReadOnly)
                     subInput(frm.txtGoukei, "1,000")
                     subAnswer()
                     subFkey(frm, 12)
                     ' 1,000 is refused because the computed total is 1,320 (two units at 600,
                     ' plus 120 tax), and nothing reaches SITZT.
                     Assert.Equal({"伝票合計額が計算額と異なります。" & vbCrLf & "      処理を中止します。"}, mlstMsg.ToArray)
                     Assert.Equal(0, CInt(fncScalar("SELECT COUNT(*) FROM SITZT")))
                     subInput(frm.txtGoukei, "1,320")
                     subFkey(frm, 12)
                     Assert.Equal(1, CInt(fncScalar("SELECT COUNT(*) FROM SITZT")))
                     subAnswer()
                     ' Keying slip 5 again, now that it is saved, is refused and the grid stays
                     ' empty. The count after the run remains one.
                     subKeys(frm, "5")
                     Assert.Equal({"既にこの伝票はあります。 処理を中止します。"}, mlstMsg.ToArray)
                     Assert.Equal(0, frm.mrsMEISAI.MaxMRows)
                 End Sub)
        Assert.Equal(1, CInt(fncScalar("SELECT COUNT(*) FROM SITZT")))
    End Sub

    <Theory>
    <InlineData(7, "Xml伝票変更Pass", "変更入力")>
    <InlineData(8, "Xml伝票削除Pass", "削除入力")>
    Public Sub 設定ありのF7_F8はパスワードが合うときだけモードが変わる(ByVal intKey As Integer, ByVal strItem As String, ByVal strMode As String)
        subSetINI("SKCOMMON.xml", strItem, "1")
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     Dim strPass As String = "1111"
                     subAnswer(Function(f)
                                   ' The Tag marks a form that has already been answered, so each
                                   ' password form is handled once and a repeat call for it
                                   ' returns False.
                                   If f.Tag IsNot Nothing Then Return False
                                   f.Tag = 1
                                   ' strPass is captured by the closure, so changing it before the
                                   ' second F-key changes the text that gets typed.
                                   f.Controls.OfType(Of TextBox).First.Text = strPass
                                   ' The click is posted with BeginInvoke, so it runs only after
                                   ' this callback has returned.
                                   f.BeginInvoke(New Action(AddressOf CType(f.AcceptButton, Button).PerformClick))
                                   Return True
                               End Function)
                     subFkey(frm, intKey)
                     Assert.Equal({"パスワードが違います。"}, mlstMsg.ToArray)
                     Assert.Equal("新規入力", frm.lbl処理区分.Text)
                     strPass = "0302"
                     subFkey(frm, intKey)
                     Assert.Equal(strMode, frm.lbl処理区分.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub F7で伝票を呼び出し_明細を変えてF12で変更登録する()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     Dim strDenp As String = fncSave(frm)
                     subFkey(frm, 7)
                     ' F7 empties the slip number, so the slip to change has to be keyed.
                     Assert.Equal("", frm.txtDenp.Text)
                     subKeys(frm, strDenp)
                     Assert.Equal({"ブランドＡ", "1", Format(Today, "yyyy/MM/dd"), "メモ", "True"},
                                  {frm.lblSiireNM.Text, frm.txtTanto.Text, frm.txtSDate.Text, frm.txtBiko.Text, frm.chkPrint.Checked.ToString})
                     Assert.Equal({"ＴシャツＷ", "2", "デニムパンツ", "1", "3", "4,400"}, fncShown(frm))
                     Assert.Equal("JAN", frm.mrsMEISAI.ActiveCellKey)
                     ' One move goes from JAN to KOSU, so "5" replaces the first line's quantity
                     ' of 2.
                     subCell(frm, Nothing)
                     subCell(frm, "5")
                     subFkey(frm, 12)
                     Assert.Equal("伝票番号 :   " & strDenp & " を変更登録しました。", frm.CntFP.mcntFPstrMsg)
                     Assert.Equal(0, frm.mrsMEISAI.MaxMRows)
                     Assert.Equal(1, fncF11(frm))
                     ' Quantity 6 = 5 + 1. The total 6,380 = 4,400 + 3 × 660: three more units at
                     ' 600 cost plus 10% tax each.
                     Assert.Equal({"ＴシャツＷ", "5", "デニムパンツ", "1", "6", "6,380"}, fncShown(frm))
                     Assert.Equal(New String() {}, mlstMsg.ToArray)
                 End Sub)
        Assert.Equal(6D, CDec(fncScalar("SELECT SUM(KOSU) FROM SITZM")))
    End Sub

    <Fact>
    Public Sub F8でF11から選んだ伝票をF12で削除すると検索にも出ず呼び出せない()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     Dim strDenp As String = fncSave(frm)
                     subFkey(frm, 8)
                     ' In delete mode the slip is picked through F11 rather than keyed.
                     Assert.Equal(1, fncF11(frm))
                     Assert.Equal({strDenp, "3"}, {frm.txtDenp.Text, frm.lblTkosu.Text})
                     subFkey(frm, 12)
                     Assert.Equal("伝票番号 :   " & strDenp & " を削除しました。", frm.CntFP.mcntFPstrMsg)
                     ' After deletion the search lists no rows, so fncF11 takes the Cancel branch
                     ' and returns 0.
                     Assert.Equal(0, fncF11(frm))
                     subAnswer()
                     subKeys(frm, strDenp)
                     Assert.Equal({"この仕入伝票はありません。" & vbCrLf & "     処理を中止します"}, mlstMsg.ToArray)
                     Assert.Equal(0, frm.mrsMEISAI.MaxMRows)
                 End Sub)
        ' The count covers only rows whose DELDATE is 0, and none of them remain.
        Assert.Equal(0, CInt(fncScalar("SELECT COUNT(*) FROM SITZT WHERE DELDATE = 0")))
    End Sub

End Class
