Imports System.IO

''' <summary>
''' J7 担当者切替 / J8 画面設定 / J9 検索 / J10 カレンダー / J11 伝票日付ロック
''' </summary>
Public Class J7LookupTests
    Implements IDisposable

    Public Sub New()
        subClearSlips()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        subRestoreINI()
    End Sub

#Region " 画面への応答 "
    ''' <summary>画面の中の T 型のコントロール（入れ子も）</summary>
    Private Shared Function fncCtl(Of T As Control)(ByVal ctl As Control) As List(Of T)
        ' Walks depth-first, adding each control before its children, so controls inside nested
        ' containers are found too.
        Dim lst As New List(Of T)
        For Each c As Control In ctl.Controls
            If TypeOf c Is T Then lst.Add(CType(c, T))
            lst.AddRange(fncCtl(Of T)(c))
        Next
        Return lst
    End Function

    Private Shared Function fncClick(ByVal f As Form, ByVal strButton As String) As Boolean
        ' First throws when no button has that text, which fails the test.
        fncCtl(Of Button)(f).First(Function(b) b.Text = strButton).PerformClick()
        Return True
    End Function

    ''' <summary>検索画面：一覧のコードを記録し、strCD の行を選んで OK（Nothing ならキャンセル）</summary>
    Private Shared Function fncPick(ByVal f As Form, ByVal strCD As String, Optional ByVal lstCD As List(Of String) = Nothing) As Boolean
        Dim dgv As DataGridView = fncCtl(Of DataGridView)(f).First
        ' Every row's code is recorded before choosing, even when the search is cancelled.
        If lstCD IsNot Nothing Then lstCD.AddRange(dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value.ToString))
        If strCD Is Nothing Then Return fncClick(f, "キャンセル")
        ' First throws if the code is not in the list.
        dgv.CurrentCell = dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value.ToString = strCD).Cells(0)
        Return fncClick(f, "OK")
    End Function

    ''' <summary>パスワード画面：入力して OK</summary>
    Private Shared Function fncPass(ByVal f As Form, ByVal strPass As String) As Boolean
        fncCtl(Of TextBox)(f).First.Text = strPass
        Return fncClick(f, "OK")
    End Function
#End Region

    <Theory>
    <InlineData("1234", "山田", 1)>
    <InlineData("1111", "管理者", 2)>
    Public Sub J7_F13で担当者を選び_パスワードが合えば切り替わる(ByVal strPass As String, ByVal strName As String, ByVal intSearchMax As Integer)
        ' intSearch counts search forms only; the password form is not counted.
        Dim intSearch As Integer = 0
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer(Function(f)
                                   If TypeOf f Is cls共通処理.frmPassWord Then Return fncPass(f, strPass)
                                   intSearch += 1
                                   ' The first search picks code 2, and any later search is
                                   ' cancelled.
                                   Return fncPick(f, If(intSearch = 1, "2", Nothing))
                               End Function)
                     subFkey(frm, 13)
                     ' With the right password the name switches. With the wrong one, a message is
                     ' shown, a second search is opened and cancelled, and the name stays as
                     ' before.
                     Assert.Equal(strName, frm.CntHP.mcntHP_NAME(9))
                     Assert.Equal(intSearchMax, intSearch)
                     If intSearchMax = 2 Then Assert.Equal({"パスワードが違います。担当者入力できません"}, mlstMsg.ToArray)
                 End Sub)
    End Sub

    <Fact>
    Public Sub J7_設定の担当者が未登録なら開始時に担当者を検索する()
        ' The configured staff code 99 is not registered.
        subSetINI("SKCOMMON.xml", "Xml担当者", "99")
        subRunUI(Sub()
                     ' The answer is set before fncStartForm because the search appears during
                     ' start-up.
                     subAnswer(Function(f) fncPick(f, "3"))
                     Dim frm = fncStartForm()
                     Assert.Equal("佐藤", frm.CntHP.mcntHP_NAME(9))
                     Assert.Equal("3", frm.txtTanto.Text)
                     Assert.Equal("佐藤", frm.lblTantoNM.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub J8_F17で初期値とガイドを変えるとXMLと画面に反映される()
        ' F17 writes to this file, so it is backed up here and restored in Finally even if an
        ' assertion fails.
        Dim strXML As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "INI", "SK0302_単品仕入入力.xml")
        Dim strSaved As String = File.ReadAllText(strXML)
        Try
            subRunUI(Sub()
                         Dim frm = fncStartForm()
                         Dim strDenp As String = frm.txtDenp.Text
                         subAnswer(Function(f)
                                       ' Cells 6 and 7 of the chosen row get "1" and a guide text,
                                       ' and then the form is saved.
                                       With fncCtl(Of DataGridView)(f).First.Rows(4 - 2)
                                           .Cells(6).Value = "1"
                                           .Cells(7).Value = "印刷の案内"
                                       End With
                                       Return fncClick(f, "保存")
                                   End Function)
                         subFkey(frm, 17)
                         Assert.True(frm.chkPrint.Checked)
                         ' The slip number is unchanged by applying the settings.
                         Assert.Equal(strDenp, frm.txtDenp.Text)
                         frm.chkPrint.Focus()
                         ' Messages are pumped after focusing so the focus-driven guide text
                         ' reaches the status area.
                         subPump()
                         Assert.Equal("印刷の案内", frm.CntFP.mcntFPstrMsg)
                     End Sub)
            ' The saved INI entry carries the two edited values as its last fields.
            Assert.Equal("伝票印刷,0001,0001,0002,0001,00000,       1,印刷の案内,", fncGetINI("SK0302_単品仕入入力.xml", "Xml伝票印刷"))
            ' A fresh start reads the file again, and the box now starts ticked.
            subRunUI(Sub()
                         Dim frm = fncStartForm()
                         Assert.True(frm.chkPrint.Checked)
                     End Sub)
        Finally
            File.WriteAllText(strXML, strSaved)
        End Try
    End Sub

    <Fact>
    Public Sub J9_Homeで店舗とブランドを検索し_JANはそのブランドの商品から選ぶ()
        Dim lstJAN As New List(Of String)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     frm.cboKUBUN.SelectedIndex = 0
                     subAnswer(Function(f) fncPick(f, "2"))
                     ' Home opens the search. The picked code fills the name, and focus moves to
                     ' the next input.
                     subKey(frm.txtTenpo, Keys.Home)
                     Assert.Equal("2", frm.txtTenpo.Text)
                     Assert.Equal("駅前店", frm.lblTenpoNM.Text)
                     Assert.Same(frm.txtSiire, frm.ActiveControl)
                     subAnswer(Function(f) fncPick(f, "103"))
                     subKey(frm.txtSiire, Keys.Home)
                     Assert.Equal("103", frm.txtSiire.Text)
                     Assert.Equal("ブランドＣ", frm.lblSiireNM.Text)
                     Assert.Equal("内税", frm.lblSOUGAKU.Text)
                     Assert.Same(frm.txtTanto, frm.ActiveControl)
                     subAnswer(Function(f) fncPick(f, "3"))
                     subKey(frm.txtTanto, Keys.Home)
                     Assert.Equal("3", frm.txtTanto.Text)
                     Assert.Equal("佐藤", frm.lblTantoNM.Text)
                     subKey(frm.txtDDate, Keys.Enter)
                     ' lstJAN collects every code that the product search lists.
                     subAnswer(Function(f) fncPick(f, "4901234000087", lstJAN))
                     subKey(frm.mrsMEISAI, Keys.Home)
                     Assert.Equal("4901234000087", frm.mrsMEISAI(0, "JAN").Value.ToString)
                     Assert.Equal("パーカー", frm.mrsMEISAI(0, "NM_JAN").Value)
                     Assert.Equal("KOSU", frm.mrsMEISAI.ActiveCellKey)
                 End Sub)
        ' The list holds only the chosen product, so the search is limited to brand 103.
        Assert.Equal({"4901234000087"}, lstJAN.ToArray)
    End Sub

    <Fact>
    Public Sub J9_コンボでコードと名称が入る()
        ' SelectionChangeCommitted is raised only by user changes, not by setting SelectedIndex in
        ' code, so its handler is invoked through reflection.
        Dim mtdCommit = GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     For Each cbo As ComboBox In {frm.cboTenpo, frm.cboSiire, frm.cboTanto}
                         ' Index 2 is the third entry in each combo: codes 3, 103 and 3.
                         cbo.SelectedIndex = 2
                         mtdCommit.Invoke(cbo, {EventArgs.Empty})
                     Next
                     subPump()
                     Assert.Equal({"3", "郊外店", "103", "ブランドＣ", "内税", "3", "佐藤"},
                                  {frm.txtTenpo.Text, frm.lblTenpoNM.Text, frm.txtSiire.Text, frm.lblSiireNM.Text, frm.lblSOUGAKU.Text, frm.txtTanto.Text, frm.lblTantoNM.Text})
                 End Sub)
    End Sub

    <Fact>
    Public Sub J10_Homeでカレンダーの日付が入り次へ移る()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer(Function(f)
                                   ' The date set on the calendar is confirmed with OK.
                                   fncCtl(Of MonthCalendar)(f).First.SetDate(#12/20/2026#)
                                   Return fncClick(f, "OK")
                               End Function)
                     subKey(frm.txtSDate, Keys.Home)
                     ' The chosen date comes back as yyyy/MM/dd text, and focus moves on to
                     ' txtDDate.
                     Assert.Equal("2026/12/20", frm.txtSDate.Text)
                     Assert.Same(frm.txtDDate, frm.ActiveControl)
                 End Sub)
    End Sub

    <Theory>
    <InlineData("2026/01/31", "仕入ロック日 2026/01/31 以前は入力出来ません")>
    <InlineData("2026/02/01", Nothing)>
    Public Sub J11_ロック日以前の伝票日付は入力できない(ByVal strDate As String, ByVal strMsg As String)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subInput(frm.txtDDate, strDate)
                     ' The lock date itself is refused and the following day is accepted, so the
                     ' lock includes that day.
                     Assert.Equal(If(strMsg Is Nothing, New String() {}, {strMsg}), mlstMsg.ToArray)
                     ' Focus stays on the date only when the date is refused.
                     Assert.Equal(strMsg IsNot Nothing, frm.ActiveControl Is frm.txtDDate)
                 End Sub)
    End Sub

End Class
