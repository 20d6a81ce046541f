Imports System.Reflection

''' <summary>
''' J2 新規伝票：明細入力と合計 / J9 JAN セルの商品検索・チェックディジット
''' </summary>
Public Class J2LineTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test here starts with the
    ''' slips cleared. Dispose then undoes any subSetINI change the test made, so an override never
    ''' carries into the next test.
    ''' </summary>
    Public Sub New()
        subClearSlips()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        subRestoreINI()
    End Sub

    ''' <summary>
    ''' gudtMeisai is read one-based: grid row 0 maps to element 1 and row 1 to element 2. Tests can
    ''' therefore pass the same zero-based row index they use for mrsMEISAI.
    ''' </summary>
    Private Shared Function fncM(ByVal intMRow As Integer) As clsSITZ.ClsSITZ.Data_M
        Return SK0302.modSK0302.gudtMeisai(intMRow + 1)
    End Function

    <Fact>
    Public Sub 明細を入力すると合計が出る()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subNewHeader(frm, "1", "101")
                     Assert.Equal("JAN", frm.mrsMEISAI.ActiveCellKey)
                     subLine(frm, "4901234000018", "2")
                     subLine(frm, "4901234000032", "1")
                     Assert.Equal("ＴシャツＷ", frm.mrsMEISAI(0, "NM_JAN").Value)
                     Assert.Equal("3", frm.lblTkosu.Text)
                     ' Quantities add to 2 + 1 = 3. The first JAN costs 600 and sells at 1000 (see
                     ' the next test), giving 1,200 cost and 2,000 sale. That leaves 2,800 cost
                     ' and 5,000 sale for the second line inside the 4,000 and 7,000 totals.
                     Assert.Equal("4,000", frm.lblTDkei.Text)
                     Assert.Equal("7,000", frm.lblTUkei.Text)
                     Assert.Equal(New String() {}, mlstMsg.ToArray)
                 End Sub)
    End Sub

    <Fact>
    Public Sub 伝票番号のEnterでヘッダーを固定し最初のJANへ()
        ' The slip-number entry is overridden in the INI for this test only.
        subSetINI("SK0302_単品仕入入力.xml", "Xml伝票番号", "伝票番号:,0001,0001,0009,0001,00000,       0,伝票番号を入力してください,")
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subNewHeader(frm, "1", "101")
                     Assert.True(frm.txtSiire.Enabled)
                     subInput(frm.txtDenp, "77")
                     ' Enter on the slip number fixes the header. Afterwards all four header
                     ' inputs are disabled and focus sits inside the grid.
                     subKey(frm.txtDenp, Keys.Enter)
                     Assert.Equal(New String() {}, mlstMsg.ToArray)
                     Assert.False(frm.txtTenpo.Enabled OrElse frm.txtSiire.Enabled OrElse frm.cboKUBUN.Enabled OrElse frm.chkItaku.Enabled)
                     Assert.Equal("JAN", frm.mrsMEISAI.ActiveCellKey)
                     Assert.Equal(0, frm.mrsMEISAI.ActiveMRowIndex)
                     ' "*" marks the row still waiting for input. Once a JAN is entered, that row
                     ' is numbered "1" and the "*" moves to row 1, as the next test asserts.
                     Assert.Equal("*", frm.mrsMEISAI.RowHeaders(0, 0, 0).Caption)
                     Assert.True(frm.mrsMEISAI.ContainsFocus)
                 End Sub)
    End Sub

    <Fact>
    Public Sub JANで商品の項目が入り_税区分の違う明細と削除チェックで合計が変わる()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subNewHeader(frm, "1", "101")
                     subCell(frm, "4901234000018")
                     With frm.mrsMEISAI
                         ' A valid JAN alone fills the name, item, colour, size, season and both
                         ' unit prices from the product master.
                         Assert.Equal({"ＴシャツＷ", "トップス", "ホワイト", "M", "夏", "1000", "600"},
                                      {"NM_JAN", "ITEM", "COLOR", "SIZE", "KISETU", "UKIN", "DKIN"}.Select(Function(k) .Item(0, k).Text).ToArray)
                         Assert.Equal({"1", "*"}, {.RowHeaders(0, 0, 0).Caption, .RowHeaders(1, 0, 0).Caption})
                         subCell(frm, "2")
                         ' Quantity 2 multiplies both unit prices: 2 × 1000 = 2000 sale and 2 ×
                         ' 600 = 1200 cost.
                         Assert.Equal({"2000", "1200"}, {.Item(0, "UKEI").Text, .Item(0, "DKEI").Text})
                     End With
                     ' From the quantity cell, the three empty moves pass through the sale-price,
                     ' cost and delete cells and land on the next row's JAN. The second line then
                     ' needs only two moves after its quantity to reach chkDelete.
                     subCell(frm, Nothing) : subCell(frm, Nothing) : subCell(frm, Nothing)
                     subCell(frm, "4901234000049") : subCell(frm, "1") : subCell(frm, Nothing) : subCell(frm, Nothing)
                     ' The footer order is count, cost, sale, tax, total. Here 3,400 = 1,200 +
                     ' 2,200 cost, and 3,520 = 3,400 + 120 tax.
                     Assert.Equal(New String() {"3", "3,400", "6,400", "120", "3,520"}, fncFooter(frm))
                     Assert.Equal("chkDelete", frm.mrsMEISAI.ActiveCellKey)
                     ' Space ticks the second line's delete box. That drops 1 piece, 2,200 cost
                     ' and 4,400 sale, but the tax stays at 120, so all of the tax came from the
                     ' first line. The second Space restores every total.
                     subKey(frm.mrsMEISAI, Keys.Space)
                     Assert.Equal(New String() {"2", "1,200", "2,000", "120", "1,320"}, fncFooter(frm))
                     subKey(frm.mrsMEISAI, Keys.Space)
                     Assert.Equal(New String() {"3", "3,400", "6,400", "120", "3,520"}, fncFooter(frm))
                     Assert.Equal(New String() {}, mlstMsg.ToArray)
                 End Sub)
    End Sub

    ''' <summary>
    ''' The order matches the expected arrays: count, cost total, sale total, tax, slip total.
    ''' </summary>
    Private Shared Function fncFooter(ByVal frm As SK0302.frmSK0302) As String()
        Return {frm.lblTkosu.Text, frm.lblTDkei.Text, frm.lblTUkei.Text, frm.txtTAX.Text, frm.txtGoukei.Text}
    End Function

    <Theory>
    <InlineData("4901234000094", False, "商品未登録")>
    <InlineData("4901234000063", False, "ブランドが異なります。 登録出来ません。")>
    <InlineData("4901234000056", False, "委託商品です。 登録出来ません。")>
    <InlineData("4901234000018", True, "委託商品ではありません。 登録出来ません。")>
    Public Sub 登録できないJANはメッセージを出しセルに留まる(ByVal strJAN As String, ByVal blnItaku As Boolean, ByVal strMsg As String)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     ' The consignment flag is set before the header, so it is already in force
                     ' when the JAN is checked. The last case shows an ordinary product being
                     ' refused while the flag is on.
                     frm.chkItaku.Checked = blnItaku
                     subNewHeader(frm, "1", "101")
                     subCell(frm, strJAN)
                     ' The message is awaited before it is read, so the assertion does not run
                     ' ahead of the dialog.
                     subWait(Function() mlstMsg.Count > 0)
                     Assert.Equal(strMsg, mlstMsg.Single)
                     Assert.Equal("JAN", frm.mrsMEISAI.ActiveCellKey)
                     Assert.True(frm.mrsMEISAI.ContainsFocus)
                     ' A refused JAN adds no row: MaxMRows stays at the single input row and the
                     ' count stays at 0.
                     Assert.Equal(1, frm.mrsMEISAI.MaxMRows)
                     Assert.Equal("0", frm.lblTkosu.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub 明細100行で101行目の入力行は空なら抜けられ_入力は断り_100行を登録する()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subNewHeader(frm, "1", "101")
                     For intI As Integer = 1 To 100
                         subLine(frm, "4901234000018", "1")
                     Next
                     ' After 100 lines the grid holds 101 rows, the last being the empty input row
                     ' at zero-based index 100.
                     Assert.Equal({101, 100}, {frm.mrsMEISAI.MaxMRows, frm.mrsMEISAI.ActiveMRowIndex})
                     ' Leaving the empty 101st row raises no message. Only typing a JAN into it
                     ' does, and even then the row count is unchanged.
                     subKey(frm.mrsMEISAI, Keys.Up)
                     Assert.Equal(99, frm.mrsMEISAI.ActiveMRowIndex)
                     Assert.Equal(New String() {}, mlstMsg.ToArray)
                     subKey(frm.mrsMEISAI, Keys.Down)
                     subCell(frm, "4901234000018")
                     Assert.Equal({"登録は最大 100行までです。  追加出来ません。"}, mlstMsg.ToArray)
                     Assert.Equal({101, 100}, {frm.mrsMEISAI.MaxMRows, frm.mrsMEISAI.ActiveMRowIndex})
                     ' The refused row's cell is overwritten with "0" before F12. The count after
                     ' the run shows that only the 100 accepted lines reached SITZM.
                     frm.mrsMEISAI.ActiveCell.Text = "0"
                     subFkey(frm, 12)
                 End Sub)
        Assert.Equal(100, CInt(fncScalar("SELECT COUNT(*) FROM SITZM")))
    End Sub

    <Fact>
    Public Sub JANのEndでチェックディジットが付き_数でない数量は0になる()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subNewHeader(frm, "1", "101")
                     ' Twelve digits plus End appends the EAN-13 check digit. The weights 1,3,1,3…
                     ' over 4 9 0 1 2 3 4 0 0 0 0 1 sum to 52, and (10 − 52 mod 10) mod 10 = 8,
                     ' giving …0018.
                     frm.mrsMEISAI.ActiveCell.Text = "490123400001"
                     subKey(frm.mrsMEISAI, Keys.End)
                     Assert.Equal("4901234000018", frm.mrsMEISAI.ActiveCell.Text)
                     subCell(frm, Nothing)
                     ' A non-numeric quantity such as "-" is stored as "0", and focus still moves
                     ' on to UKIN.
                     subCell(frm, "-")
                     Assert.Equal({"0", "UKIN"}, {frm.mrsMEISAI(0, "KOSU").Text, frm.mrsMEISAI.ActiveCellKey})
                 End Sub)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Home_ダブルクリックの商品検索で選んだJANが入り数量へ(ByVal blnHome As Boolean)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subNewHeader(frm, "1", "101")
                     ' The answer stands in for the product-search form: it sets the chosen code
                     ' and the OK flag, closes the form and reports it as handled.
                     subAnswer(Function(f)
                                   Dim frmS = CType(f, frmMASTER_GET.frmSYOHN_GET)
                                   frmS.mlngOutCD = 4901234000049
                                   frmS.mblnOutFlag = True
                                   f.Close()
                                   Return True
                               End Function)
                     If blnHome Then
                         subKey(frm.mrsMEISAI, Keys.Home)
                     Else
                         ' OnDoubleClick is protected on Control, so it is invoked through
                         ' reflection to raise the grid's double-click without a mouse.
                         GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.mrsMEISAI, {EventArgs.Empty})
                     End If
                     ' Both ends of the search's first condition are the header's brand 101, so
                     ' the search is limited to that brand.
                     Assert.Equal({101L, 101L}, {SK0302.modSK0302.gFrmSyohn_Get.mlngInCond1_From, SK0302.modSK0302.gFrmSyohn_Get.mlngInCond1_To})
                     Assert.Equal("KOSU", frm.mrsMEISAI.ActiveCellKey)
                     Assert.True(frm.mrsMEISAI.ContainsFocus)
                     Assert.Equal("4901234000049", frm.mrsMEISAI(0, "JAN").Text)
                     Assert.Equal("ニット", frm.mrsMEISAI(0, "NM_JAN").Text)
                     ' Picking a product fills row 0 and appends a fresh input row, hence 2 rows.
                     Assert.Equal(2, frm.mrsMEISAI.MaxMRows)
                 End Sub)
    End Sub

    <Fact>
    Public Sub 下代表示0で原価のセルと合計欄を隠す()
        subSetINI("SKCOMMON.xml", "Xml下代表示", "0")
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subNewHeader(frm, "1", "101")
                     subCell(frm, "4901234000018")
                     subCell(frm, "2")
                     subCell(frm, Nothing)
                     ' With the display setting at "0", DKIN is skipped. One move after the
                     ' quantity passes UKIN and lands on chkDelete, one step earlier than in the
                     ' totals test, and both cost cells stay blank.
                     Assert.Equal("chkDelete", frm.mrsMEISAI.ActiveCellKey)
                     Assert.Equal("", frm.mrsMEISAI(0, "DKIN").Text & frm.mrsMEISAI(0, "DKEI").Text)
                     Assert.False(frm.lblDKEI.Visible OrElse frm.lblTDkei.Visible OrElse frm.txtTAX.Visible OrElse frm.txtGoukei.Visible)
                 End Sub)
    End Sub

    <Theory>
    <InlineData("4901234000018", "101", 600, 660, 1000, "705", 705, 775, "1210", 1210, 1331)>
    <InlineData("4901234000049", "101", 2000, 2200, 4400, "2316", 2105, 2316, "4405", 4004, 4405)>
    <InlineData("4901234000087", "103", 3181, 3500, 6600, "3300", 3000, 3300, "7700", 7000, 7700)>
    <InlineData("4901234000070", "102", 250, 250, 550, "300", 300, 300, "600", 600, 600)>
    Public Sub 税区分ごとに原価と売価の税抜_税込を求める(ByVal strJAN As String, ByVal strSiire As String,
                                         ByVal decDKIN As Decimal, ByVal decDKINS As Decimal, ByVal decUKINN As Decimal,
                                         ByVal strDKIN As String, ByVal decDKIN2 As Decimal, ByVal decDKINS2 As Decimal,
                                         ByVal strUKIN As String, ByVal decUKIN2 As Decimal, ByVal decUKINS2 As Decimal)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     subNewHeader(frm, "1", strSiire)
                     subCell(frm, strJAN)
                     ' Right after the JAN, the master prices are loaded with their taxed forms.
                     ' For example, in the first case a cost of 600 becomes 660 with 10% tax.
                     Assert.Equal({decDKIN, decDKINS, decUKINN}, {fncM(0).decDKIN, fncM(0).decDKINS, fncM(0).decUKINN})
                     subCell(frm, "2")
                     subCell(frm, strUKIN)
                     subCell(frm, strDKIN)
                     ' In the first case, 705 is treated as tax-exclusive: 705 × 1.1 = 775.5,
                     ' truncated to 775. In the second, 2316 is treated as tax-inclusive: 2316 ÷
                     ' 1.1 = 2105.45, truncated to 2105. The fourth case carries no tax (300 and
                     ' 300).
                     Assert.Equal({decDKIN2, decDKINS2, decUKIN2, decUKINS2}, {fncM(0).decDKIN, fncM(0).decDKINS, fncM(0).decUKIN, fncM(0).decUKINS})
                     ' Line totals use the tax-exclusive unit prices times the quantity 2 entered
                     ' above.
                     Assert.Equal({decDKIN2 * 2, decUKIN2 * 2}, {fncM(0).decDKEI, fncM(0).decUKEI})
                 End Sub)
    End Sub

    <Theory>
    <InlineData(0, 775, 2105)>
    <InlineData(1, 776, 2105)>
    <InlineData(2, 776, 2106)>
    Public Sub 端数処理_切捨_四捨五入_切上(ByVal int端数 As Integer, ByVal dec税込 As Decimal, ByVal dec税抜 As Decimal)
        ' The functions are called directly here, outside any form, so the shared rate is set to
        ' 10 first.
        SK0302.modSK0302.gdec消費税率 = 10
        ' Modes 0, 1 and 2 truncate, round half up and round up. So 705 × 1.1 = 775.5 gives 775,
        ' 776 and 776, and 2316 ÷ 1.1 = 2105.45 gives 2105, 2105 and 2106.
        Assert.Equal(dec税込, SK0302.modSK0302.fncGet税込額(705, int端数, 0))
        Assert.Equal(dec税抜, SK0302.modSK0302.fncGet税抜額(2316, int端数, 0))
        ' A negative amount gives the exact negation: -705 yields -775 or -776, so rounding works
        ' on the magnitude.
        Assert.Equal(-dec税込, SK0302.modSK0302.fncGet税込額(-705, int端数, 0))
    End Sub

End Class
