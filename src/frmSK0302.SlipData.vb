' Loads purchase-slip detail lines into the shared detail array gudtMeisai and the multi-row grid
' mrsMEISAI, totals them into gudtGoukei and the footer, and builds the array that is saved
' through gobjSITZ. The array is indexed from 1 while grid rows start at 0, so grid row r always
' maps to gudtMeisai(r + 1). Loading runs fncGet_1伝票 (or the search dialog) and then sub表示_1伝票,
' which copies gobjSITZ.mudtM into gudtMeisai, fills the grid and recalculates the totals. Saving
' runs fncMake仕入Data, which hands gudtMeisai back to gobjSITZ. The grid always keeps one extra
' trailing input row, which the totals, the duplicate check and the save loop skip.
Option Strict On
Option Explicit On

Imports GrapeCity.Win.MultiRow
Imports System.Data.OracleClient
Imports GrapeCity.Win.ElTabelle

Partial Public Class frmSK0302
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナーで生成されたコード "

#End Region

#Region "一覧表関連処理"

    ''' <summary>
    ''' Fills one detail entry from a product master record after a product is entered on grid row
    ''' intMRow. The quantity is not set here, so the line totals use whatever decKOSU the entry
    ''' already holds.
    ''' </summary>
    Private Sub subSet_MeisaiArray(ByVal intMRow As Integer, _
                                    ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                                    ByVal intHAHOU As Integer)


        ' Grid rows are 0-based and gudtMeisai is 1-based, so grid row 0 writes entry 1.
        Dim intRow As Integer = intMRow + 1

        gudtMeisai(intRow).intLine = intMRow + 1           'Ｇ行数
        gudtMeisai(intRow).intMKUBN = udtSYOHN.mintSETKUB  'セット区分
        gudtMeisai(intRow).intBGYO = 0                     '部コード 行
        gudtMeisai(intRow).lngTANTO = fncCheck_CInt(txtTanto.Text)           '担当者コード  
        gudtMeisai(intRow).intMAKER = udtSYOHN.mintMAKER   'メーカー
        gudtMeisai(intRow).intBUMON = udtSYOHN.mintBUMON   '部門コード
        gudtMeisai(intRow).lngJAN = udtSYOHN.mlngCD        'JANコード
        gudtMeisai(intRow).intHAHOU = intHAHOU             '発注方法
        gudtMeisai(intRow).intITAK = udtSYOHN.mintITAK     '委託区分
        gudtMeisai(intRow).intTAXKUBN = udtSYOHN.mintSIRTAX

        ' Picks which master cost is taken as given and derives the other through the tax helpers,
        ' using the global rounding mode and the line's department.
        Select Case gudtMeisai(intRow).intTAXKUBN
            ' Code 0 takes the master cost as the pre-tax figure and computes the tax-included
            ' cost from it.
            Case 0                                              '内税の場合 = 商品テーブルセット
                gudtMeisai(intRow).decDKIN = udtSYOHN.mintGENKA      'マスター登録されている税抜金額
                gudtMeisai(intRow).decDKINS = fncGet税込額(gudtMeisai(intRow).decDKIN, gint端数処理, gudtMeisai(intRow).intBUMON)
                ' 売価
                gudtMeisai(intRow).decUKINN = udtSYOHN.mdecUKIN      ' 単価/税抜(丸めなし)
            ' Code 1 takes the master cost as tax-included and computes the pre-tax cost from it.
            Case 1
                gudtMeisai(intRow).decDKINS = udtSYOHN.mintGENKA      'マスター登録されている金額
                gudtMeisai(intRow).decDKIN = fncGet税抜額(gudtMeisai(intRow).decDKINS, gint端数処理, gudtMeisai(intRow).intBUMON)
                ' 売価
                gudtMeisai(intRow).decUKINN = udtSYOHN.mdecUKINS     ' 単価/税抜(丸めなし)
            ' Code 2 is non-taxable, so both cost figures equal the master cost.
            Case 2                                              '非課税の場合
                gudtMeisai(intRow).decDKINS = udtSYOHN.mintGENKA      'マスター登録されている非課税金額
                gudtMeisai(intRow).decDKIN = udtSYOHN.mintGENKA      'マスター登録されている非課税金額
                ' 売価
                gudtMeisai(intRow).decUKINN = udtSYOHN.mdecUKINS     ' 単価/税抜(丸めなし)
        End Select

        gudtMeisai(intRow).decUKIN = udtSYOHN.mdecUKIN        ' 単価/込み 丸め
        gudtMeisai(intRow).decUKINS = udtSYOHN.mdecUKINS      ' 単価/込(丸めなし)
        gudtMeisai(intRow).decDKINN = udtSYOHN.mintGENKA ' 単価/抜(丸めなし)

        ' Each total is unit price times the quantity already in the entry; for example, a unit
        ' cost of 100 with decKOSU 3 gives 300, and a quantity of 0 gives 0.
        gudtMeisai(intRow).decDKEIN = gudtMeisai(intRow).decDKINN * gudtMeisai(intRow).decKOSU 'show
        gudtMeisai(intRow).decUKEIN = gudtMeisai(intRow).decUKINN * gudtMeisai(intRow).decKOSU 'show

        gudtMeisai(intRow).decDKEI = gudtMeisai(intRow).decDKIN * gudtMeisai(intRow).decKOSU 'show 金額計
        gudtMeisai(intRow).decDKEIS = gudtMeisai(intRow).decDKINS * gudtMeisai(intRow).decKOSU

        gudtMeisai(intRow).decUKEI = gudtMeisai(intRow).decUKIN * gudtMeisai(intRow).decKOSU  'show
        gudtMeisai(intRow).decUKEIS = gudtMeisai(intRow).decUKINS * gudtMeisai(intRow).decKOSU

        ' マスターより取得した商品情報
        gudtMeisai(intRow).strHINBAN = udtSYOHN.mstrHINBAN    '品番
        gudtMeisai(intRow).intCOLONO = udtSYOHN.mintCOLONO    '色コード
        gudtMeisai(intRow).intSIZENO = udtSYOHN.mintSIZENO    'サイズ
        gudtMeisai(intRow).intKISETU = udtSYOHN.mintKISETU    '季節

        ' The color and size names are stored only when the matching select flag is 1; otherwise
        ' subDisp_MrsGrid looks them up from code tables.
        If gintColor_Select = 1 Then gudtMeisai(intRow).strCOLONAME = udtSYOHN.mstrCOLOR
        If gintSize_Select = 1 Then gudtMeisai(intRow).strSIZENAME = udtSYOHN.mstrSSIZE

        gudtMeisai(intRow).decKKEI = gudtMeisai(intRow).decDKEI    '原価計
        gudtMeisai(intRow).decKKEIS = gudtMeisai(intRow).decDKEIS  '原価計
        gudtMeisai(intRow).decKKEIN = gudtMeisai(intRow).decDKEIN  '在庫明細計
        gudtMeisai(intRow).decPKEIN = 0                         '日計
        gudtMeisai(intRow).intHDenp = 0                         '発注伝票番号
        gudtMeisai(intRow).intJAN_Flag = 0                      'jan dataerror
        gudtMeisai(intRow).intHINBAN_Flag = 0                   '品番 dataerror
        gudtMeisai(intRow).intTAG_Flag = 0                      'Tag dataerror

        ' Only entries whose intGYO is 0 have their sale flags and the saved comparison values
        ' reset; entries with a nonzero intGYO keep them.
        If gudtMeisai(intRow).intGYO = 0 Then
            gudtMeisai(intRow).intTOKUBAI = 0    '特売
            gudtMeisai(intRow).intZKOSIN = 0     '在庫補正
            gudtMeisai(intRow).intNDATE = 0      '入荷日
            gudtMeisai(intRow).lngJan_Old = 0       '比較用 Old Jan
            gudtMeisai(intRow).decZKOSU_Old = 0     '比較用 Old Kosu
            gudtMeisai(intRow).decZDKEI_Old = 0     '比較用 Old 下代計
            gudtMeisai(intRow).decZUKEI_Old = 0     '比較用 Old 上代計
        End If

    End Sub

    ''' <summary>
    ''' Writes one entry back to its grid row after an edit, showing the unrounded price and total
    ''' fields.
    ''' </summary>
    Private Sub subDisp_MeisaiArray(ByVal intMRow As Integer)

        Dim intRow As Integer = intMRow + 1
        ' Jan品番更新処理

        mrsMEISAI(intMRow, "JAN").Value = gudtMeisai(intRow).lngJAN             ' ＪＡＮ

        mrsMEISAI(intMRow, "HINBAN_CD").Value = gudtMeisai(intRow).strHINBAN   '品番
        mrsMEISAI(intMRow, "KOSU").Value = gudtMeisai(intRow).decKOSU           'Kosuu

        mrsMEISAI(intMRow, "UKIN").Value = gudtMeisai(intRow).decUKINN         '売上単価
        mrsMEISAI(intMRow, "UKEI").Value = gudtMeisai(intRow).decUKEIN         '売上金額

        ' Cost columns are written only when the cost-display setting is above 0.
        If gintIni下代表示 > 0 Then
            mrsMEISAI(intMRow, "DKIN").Value = gudtMeisai(intRow).decDKINN         '原価単価
            mrsMEISAI(intMRow, "DKEI").Value = gudtMeisai(intRow).decDKEIN         '原価金額
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from gudtMeisai entries 1..intReadMax after a slip is read, and
    ''' records the as-read values of each line.
    ''' </summary>
    Private Sub subDisp_MrsGrid(ByVal udtkey As clsSITZ.ClsSITZ.Data_Key, _
                                ByVal intReadMax As Integer)

        Dim intLoopCount As Integer         '取得件数
        Dim intPnt As Integer               '表示行数
        Dim blnItemFind As Boolean          '商品登録チェック戻り値

        'Grid配列初期化
        mrsMEISAI.MaxMRows = intReadMax + 1

        ' MaxMRows was just set to intReadMax + 1, so the loop fills rows 0..intReadMax - 1 and
        ' leaves the last row empty for input.
        For intLoopCount = 1 To intReadMax

            intPnt = intLoopCount - 1                         '表示件数カウント
            gudtMeisai(intLoopCount).intLine = intLoopCount               '行

            ' For kubun 3 the quantity is derived from amount divided by unit price, because
            ' fncMake仕入Data saves returns with a quantity of 0; for example, 1500 / 500 gives 3,
            ' and a price of 0 gives 0 so the division never runs.
            If udtkey.intKUBN = 3 Then '返品
                If gudtMeisai(intLoopCount).decUKINN = 0 Then
                    gudtMeisai(intLoopCount).decKOSU = 0
                Else
                    ' 個数
                    gudtMeisai(intLoopCount).decKOSU = gudtMeisai(intLoopCount).decUKEIN / gudtMeisai(intLoopCount).decUKINN
                End If
            End If


            ' The department object is reused for every row, so its one-element data array is
            ' replaced before each lookup.
            gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}               'データ領域確保
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社         '会社
            gobjBumon.mudtBUMON(0).mintCD = gudtMeisai(intLoopCount).intBUMON               '部門コード ｸﾞﾘｯﾄﾞに設定

            ' When the department is not found, the item name is not written, and with
            ' gintSize_Select = 0 the size name is not written either.
            If gobjBumon.fnc部門_get Then
                mrsMEISAI(intPnt, "ITEM").Value = gobjBumon.mudtBUMON(0).mstrNM
                If gintSize_Select = 0 Then
                    mrsMEISAI(intPnt, "SIZE").Value = fncGetSIZE_NM(gobjBumon.mudtBUMON(0).mintSIZEKUBN, gudtMeisai(intLoopCount).intSIZENO, 0)
                End If
            End If
            ' A nonzero size select shows the size name stored on the line instead of the one
            ' derived from the department's size class.
            If gintSize_Select <> 0 Then
                mrsMEISAI(intPnt, "SIZE").Value = gudtMeisai(intLoopCount).strSIZENAME
            End If

            If gintColor_Select = 0 Then
                mrsMEISAI(intPnt, "COLOR").Value = fncGetNM_MyTable(gdtbCOLOR, gudtMeisai(intLoopCount).intCOLONO)       '色名 
            Else
                mrsMEISAI(intPnt, "COLOR").Value = gudtMeisai(intLoopCount).strCOLONAME
            End If

            mrsMEISAI(intPnt, "JAN").Value = gudtMeisai(intLoopCount).lngJAN             ' ＪＡＮ

            mrsMEISAI(intPnt, "HINBAN_CD").Value = gudtMeisai(intLoopCount).strHINBAN   '品番
            mrsMEISAI(intPnt, "KOSU").Value = gudtMeisai(intLoopCount).decKOSU           'Kosuu

            mrsMEISAI(intPnt, "UKIN").Value = gudtMeisai(intLoopCount).decUKINN         '売上単価
            mrsMEISAI(intPnt, "UKEI").Value = gudtMeisai(intLoopCount).decUKEIN         '売上金額


            mrsMEISAI(intPnt, "KISETU").Value = fncGetNM_MyTable(gdtb季節, gudtMeisai(intLoopCount).intKISETU)             ' 季節
            If gintIni下代表示 > 0 Then
                mrsMEISAI(intPnt, "DKIN").Value = gudtMeisai(intLoopCount).decDKINN         '原価単価
                mrsMEISAI(intPnt, "DKEI").Value = gudtMeisai(intLoopCount).decDKEIN         '原価金額
            End If

            ' The product master is read by company, store and JAN only to show the product name;
            ' a missing product shows the not-registered message instead.
            With gobjSYOHN
                .mintKaisya = udtkey.intKAISYA
                .mintTenpo = udtkey.intTENPO
                .mlngCd = gudtMeisai(intLoopCount).lngJAN 'JANコードをセット
                blnItemFind = .fncSyohn_Check    '商品マスターの読込
                '名称をセットする
                If blnItemFind Then
                    mrsMEISAI(intPnt, "NM_JAN").Value = .mstrSyohn_Name
                Else
                    mrsMEISAI(intPnt, "NM_JAN").Value = gstrMsg商品未登録
                End If
            End With

            ' 2004/06/05 POSと比較するフィールドを編集する
            gudtMeisai(intLoopCount).lngJan_Old = gudtMeisai(intLoopCount).lngJAN
            ' These as-read values are kept so a later comparison can tell what changed on each
            ' line.
            gudtMeisai(intLoopCount).decZKOSU_Old = gudtMeisai(intLoopCount).decKOSU
            gudtMeisai(intLoopCount).decZDKEI_Old = gudtMeisai(intLoopCount).decDKEI
            gudtMeisai(intLoopCount).decZUKEI_Old = gudtMeisai(intLoopCount).decUKEI

            ' 2004/06/01 IniFileValue 保存
            gudtIniValue(intLoopCount).decUKIN = gudtMeisai(intLoopCount).decUKIN      '単価
            ' The unit prices as read are saved in gudtIniValue at the same 1-based index as the
            ' line.
            gudtIniValue(intLoopCount).decUKINS = gudtMeisai(intLoopCount).decUKINS     '単価
            gudtIniValue(intLoopCount).decUKINN = gudtMeisai(intLoopCount).decUKINN     '単価
        Next

        ' Marks the trailing empty row in the row header.
        mrsMEISAI.RowHeaders.Item(mrsMEISAI.MaxMRows - 1, 0, 0).Caption = "*"

    End Sub


#End Region

#Region "ヘッダおよび総括表示"

    ''' <summary>
    ''' Shows the footer from stored slip totals, not recalculated ones. The grand total is cost
    ''' plus tax plus freight minus discount; for example, 10000 + 800 + 500 - 200 gives 11100.
    ''' </summary>
    Private Sub sub表示_合計項目(ByVal mudtT As clsSITZ.ClsSITZ.Data_T)  'フッダ部表示

        Dim dec合計金額 As Decimal

        dec合計金額 = mudtT.decTDKEIN + mudtT.decTAXKIN + mudtT.decSORYO - mudtT.decNEBIKI

        lblTkosu.Text = Format(mudtT.decTKOSU, "##,###,###,##0")
        lblTDkei.Text = Format(mudtT.decTDKEIN, "##,###,###,##0")
        lblTUkei.Text = Format(mudtT.decTUKEIN, "##,###,###,##0")
        txtGoukei.Text = Format(dec合計金額, "##,###,###,##0")
        txtTAX.Text = Format(mudtT.decTAXKIN, "##,###,###,##0")
        txtNEBIK.Text = Format(mudtT.decNEBIKI, "##,###,###,##0")
        txtUnsou.Text = Format(mudtT.decSORYO, "##,###,###,##0")

    End Sub


    ''' <summary>
    ''' Recalculates all totals from the non-deleted grid lines into gudtGoukei and, when blnDsp is
    ''' True, into the footer labels. It then calls subTotal_ALL, so the grand-total box is
    ''' refreshed either way.
    ''' </summary>
    Private Sub subTotal_Mrs(Optional ByVal blnDsp As Boolean = True)

        Dim intLoopCount As Integer             '処理行数
        Dim intRow As Integer                  '処理行数
        Dim dec税区分_0_個数 As Decimal
        Dim dec税区分_0_原価 As Decimal
        Dim dec税区分_0_原価求入金額 As Decimal
        Dim dec税区分_0_売上 As Decimal
        Dim dec税区分_0_売上求入金額 As Decimal
        Dim dec税区分_0_売上_内税 As Decimal

        Dim dec税区分_0_原価_内税 As Decimal
        Dim dec税区分_0_原価_外税 As Decimal
        Dim dec課税額込み As Decimal 'フッダTAX 外税時に使用


        dec税区分_0_個数 = 0
        dec税区分_0_原価 = 0
        dec税区分_0_原価求入金額 = 0
        dec税区分_0_売上 = 0
        dec税区分_0_売上求入金額 = 0
        dec税区分_0_売上_内税 = 0

        dec税区分_0_原価_内税 = 0
        dec税区分_0_原価_外税 = 0
        dec課税額込み = 0

        subClearT(gudtGoukei)

        ' Runs to MaxMRows - 2 to skip the trailing input row, and rows flagged with intchkDelete
        ' are left out of every sum.
        For intLoopCount = 0 To mrsMEISAI.MaxMRows - 2
            intRow = intLoopCount + 1
            If gudtMeisai(intRow).intchkDelete = 0 Then
                dec税区分_0_個数 = dec税区分_0_個数 + gudtMeisai(intRow).decKOSU
                dec税区分_0_原価 = dec税区分_0_原価 + gudtMeisai(intRow).decDKEI
                dec税区分_0_原価求入金額 = dec税区分_0_原価求入金額 + gudtMeisai(intRow).decDKEIS
                dec税区分_0_原価_内税 = dec税区分_0_原価_内税 + gudtMeisai(intRow).decDKEIN

                dec税区分_0_売上 = dec税区分_0_売上 + gudtMeisai(intRow).decUKEI
                dec税区分_0_売上求入金額 = dec税区分_0_売上求入金額 + gudtMeisai(intRow).decUKEIS
                dec税区分_0_売上_内税 = dec税区分_0_売上_内税 + gudtMeisai(intRow).decUKEIN

                ' The line totals are also split by tax code into the standard, tax-included and
                ' non-taxable bases kept in gudtGoukei.
                Select Case gudtMeisai(intRow).intTAXKUBN
                    Case 0 '消費税課税区分
                        gudtGoukei.decSZEI_TAISYO_D = gudtGoukei.decSZEI_TAISYO_D + gudtMeisai(intRow).decDKEI
                        gudtGoukei.decSZEI_TAISYO_U = gudtGoukei.decSZEI_TAISYO_U + gudtMeisai(intRow).decUKEI
                    Case 1
                        gudtGoukei.decUZEI_TAISYO_D = gudtGoukei.decUZEI_TAISYO_D + gudtMeisai(intRow).decDKEI
                        gudtGoukei.decUZEI_TAISYO_U = gudtGoukei.decUZEI_TAISYO_U + gudtMeisai(intRow).decUKEI
                    Case 2
                        gudtGoukei.decHZEI_TAISYO_D = gudtGoukei.decHZEI_TAISYO_D + gudtMeisai(intRow).decDKEI
                        gudtGoukei.decHZEI_TAISYO_U = gudtGoukei.decHZEI_TAISYO_U + gudtMeisai(intRow).decUKEI
                End Select
            End If
        Next

        '計算区分の場合(Line内集計)
        dec課税額込み = fncGet税込額(gudtGoukei.decSZEI_TAISYO_D, gintTAXCOMP, 0) '仮端数処理
        ' Tax is only computed on the code-0 base: the tax-included amount, rounded with
        ' gintTAXCOMP, minus the pre-tax base. For example, a base of 1000 that grows to 1080
        ' gives 80.
        dec税区分_0_原価_外税 = dec課税額込み - gudtGoukei.decSZEI_TAISYO_D
        ' The computed tax is kept only when the slip-level tax setting is 1; any other setting
        ' forces it to 0.
        If gintTAXKUBN <> 1 Then  '非表示
            dec税区分_0_原価_外税 = 0
        End If

        If blnDsp Then
            With Me
                .lblTkosu.Text = Format(dec税区分_0_個数, "##,###,###,##0")
                .lblTDkei.Text = Format(dec税区分_0_原価_内税, "##,###,###,##0")
                .lblTUkei.Text = Format(dec税区分_0_売上_内税, "##,###,###,##0")

                ' The tax box is rewritten only when the computed tax differs from the last
                ' computed value, so a tax typed by hand survives recalculation until the lines
                ' change the computed amount. mdecOldTax is updated even when nothing is
                ' displayed.
                If mdecOldTax <> dec税区分_0_原価_外税 Then
                    .txtTAX.Text = Format(dec税区分_0_原価_外税, "##,###,###,##0")
                End If

            End With
        End If
        mdecOldTax = dec税区分_0_原価_外税

        gudtGoukei.lngTANTO = fncCheck_CLng(txtTanto.Text)  '担当者
        gudtGoukei.decTKOSU = dec税区分_0_個数
        gudtGoukei.decTDKEI = dec税区分_0_原価
        gudtGoukei.decTDKEIS = dec税区分_0_原価求入金額
        gudtGoukei.decTDKEIN = dec税区分_0_原価_内税

        gudtGoukei.decTUKEI = dec税区分_0_売上
        gudtGoukei.decTUKEIS = dec税区分_0_売上求入金額
        gudtGoukei.decTUKEIN = dec税区分_0_売上_内税

        gudtGoukei.decNEBIKI = 0
        gudtGoukei.decSORYO = 0
        ' The stored tax is read back from the text box, so a hand-entered value is what gets
        ' saved rather than the computed one.
        gudtGoukei.decTAXKIN = fncCheck_CLng(txtTAX.Text)
        gudtGoukei.decTKKEI = dec税区分_0_原価
        gudtGoukei.decTKKEIS = dec税区分_0_原価求入金額
        gudtGoukei.decTKKEIN = dec税区分_0_原価_内税

        gudtGoukei.decSZEI_TAISYO_K = gudtGoukei.decSZEI_TAISYO_D
        gudtGoukei.decTAXKKIN = dec税区分_0_原価_外税

        'フッダ部総合計
        subTotal_ALL()

    End Sub

#End Region

#Region "フッダ金額計算処理"

    ''' <summary>
    ''' Recomputes the grand total from the displayed cost total and tax box, and stores it in
    ''' mint総合計額 and gudtGoukei.
    ''' </summary>
    Private Sub subTotal_ALL()
        '点数・発注数・在庫数・金額の計算

        Dim intSYOKEI_KIN As Integer           'フッダ 原価計 
        Dim intTAX_KIN As Integer              'フッダ TAX部
        Dim int総合計額Work As Integer              'フッダ 総合計額
        Dim intSORYOU As Integer
        Dim intNEBIKI As Integer

        intSYOKEI_KIN = 0
        intTAX_KIN = 0
        intSORYOU = 0
        intNEBIKI = 0

        With Me
            ' Empty fields are set to "0" first so they read back as numbers below.
            If .lblTDkei.Text = "" Then .lblTDkei.Text = "0"

            '掛け合わせ金額計算
            If .txtUnsou.Text = "" Then
                .txtUnsou.Text = "0"
            End If

            If .txtNEBIK.Text = "" Then
                .txtNEBIK.Text = "0"
            End If

            If .txtTAX.Text = "" Then
                .txtTAX.Text = "0"
            End If

            intSYOKEI_KIN = fncCheck_CInt(.lblTDkei.Text)
            ' Freight and discount are always taken as 0 here, whatever their text boxes show, and
            ' gudtGoukei receives those zeros.
            intSORYOU = 0
            intNEBIKI = 0
            intTAX_KIN = fncCheck_CInt(.txtTAX.Text)

            ' Integer arithmetic, for example a cost of 10000 plus tax 800 gives 10800.
            int総合計額Work = intSYOKEI_KIN + intTAX_KIN + intSORYOU - intNEBIKI
            .txtGoukei.Text = Format(int総合計額Work, "##,###,###,##0")
        End With

        gudtGoukei.decSORYO = intSORYOU
        gudtGoukei.decNEBIKI = intNEBIKI
        mint総合計額 = int総合計額Work

    End Sub

#End Region

#Region "転送Data作成処理"

    ''' <summary>
    ''' Copies the header inputs into gudtGoukei and the gobjSITZ key, then hands gudtMeisai over as
    ''' the detail array to save. It returns no explicit value.
    ''' </summary>
    Private Function fncMake仕入Data(ByVal enmMode As 処理Mode) _
                                                    As Integer
        'ＤＢ処理 転送用配列の作成
        Dim intSaveRecord As Integer    ’レコード数
        Dim intLoopCount As Integer     ’ループカウント
        Dim intKUBN As Integer

        intSaveRecord = 0
        intLoopCount = 0

        ' The kubun code is the combo index plus 2, and codes above 4 are shifted by 6. Index 0, 1
        ' and 2 give 2, 3 and 4, while index 3 gives 5 and then 11.
        intKUBN = cboKUBUN.SelectedIndex + 2

        gudtGoukei.intITAK = CInt(IIf(chkItaku.Checked, 1, 0))
        gudtGoukei.intDENPR = CInt(IIf(chkPrint.Checked, 1, 0))

        ' A new slip starts with the payment, note-number, fee and balance fields at 0.
        If genmMode = 処理Mode.新規 Then
            '新規の場合、支払額・手形番号・手形日・手数料・残額はクリア
            gudtGoukei.decSKEI = 0         ' 支払額
            gudtGoukei.lngTEGATA = 0       ' 手形番号
            gudtGoukei.intTEDATE = 0       ' 日付
            gudtGoukei.decTESURYO = 0      ' 手数料
            gudtGoukei.lngZAN = 0          ' 残額
        End If

        ' 2004/05/12 メモ追加
        gudtGoukei.strMEMO = Me.txtBiko.Text.TrimEnd

        If intKUBN > 4 Then
            intKUBN = intKUBN + 6
        End If

        With gobjSITZ
            With .mudtKey
                .intS_DATE = fncCheck_CInt(Me.txtSDate.Text)
                .intTENPO = fncCheck_CInt(Me.txtTenpo.Text)
                .intKUBN = intKUBN
                .intSIIRE = fncCheck_CInt(Me.txtSiire.Text)
                .intDDATE = fncCheck_CInt(Me.txtDDate.Text)                ' 伝票入力日付
                .intDENP = fncCheck_CInt(Me.txtDenp.Text)
            End With

            ' 返品の個数は0にしておく
            For intLoopCount = 0 To mrsMEISAI.MaxMRows - 2
                ' Grid row n maps to entry n + 1; for kubun 3 every line's quantity is set to 0
                ' before saving.
                intSaveRecord = intLoopCount + 1
                If intKUBN = 3 Then
                    gudtMeisai(intSaveRecord).decKOSU = 0
                End If
            Next

            ' The ReDim sizes are replaced at once, since mudtM is then assigned the gudtMeisai
            ' array itself.
            ReDim gobjSITZ.mudtM(gudtMeisai.Length)
            ReDim gobjSITZ.mudtMB(0)

            .mudtM = gudtMeisai

        End With

    End Function

    ''' <summary>
    ''' Returns the 0-based grid row of the first other non-deleted line with the same JAN, or -1
    ''' when there is none. The row being edited (intIn_MRow) and the trailing input row are
    ''' skipped.
    ''' </summary>
    Private Function fncCheckSameJAN(ByVal lngJAN As Long, ByVal intIn_MRow As Integer) As Integer

        Dim intUpdRow As Integer            '行カウンタ
        Dim intLoopCount As Integer         'ループカウント

        For intLoopCount = 0 To mrsMEISAI.MaxMRows - 2
            intUpdRow = intLoopCount + 1
            With gudtMeisai(intUpdRow)
                If .intchkDelete = 0 Then
                    If intIn_MRow <> intLoopCount Then
                        If lngJAN = .lngJAN Then
                            Return intLoopCount
                        End If
                    End If
                End If
            End With
        Next

        Return -1

    End Function

#End Region

#Region "本体画面用処理"

    ''' <summary>
    ''' Returns True only when exactly one slip matches the entered keys, and both the sequence read
    ''' and the data read succeed.
    ''' </summary>
    Private Function fncGet_1伝票(ByVal blnFullKey As Boolean) As Boolean
        '指定総括条件に合致する伝票を取得する
        Dim intCount As Integer
        Dim strMsg As String = ""

        fncGet_1伝票 = False
        intCount = fncGetDenpCount(blnFullKey)

        ' A negative count means the check failed, 0 means not found, and more than 1 asks the
        ' user to pick through the search; each case shows a message and returns False.
        If intCount < 0 Then strMsg = "伝票番号のチェック エラー。"
        If intCount = 0 Then strMsg = "この仕入伝票はありません。"
        If intCount > 1 Then strMsg = "この仕入伝票は複数あります。  F11 検索 で選択して下さい。"

        If strMsg <> "" Then
            strMsg = strMsg & vbCrLf & "     処理を中止します"
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The sequence number is fetched first, and the data read depends on it.
        fncGet_1伝票 = gobjSITZ.FncSITZ_SEQ_Get

        If fncGet_1伝票 = True Then
            '連番と伝票日付のしぼり込みでは１件である
            fncGet_1伝票 = gobjSITZ.FncSITZ_DATA_Get
        End If

    End Function

    ''' <summary>
    ''' Shows the slip held in gobjSITZ: copies its lines into gudtMeisai, fills the grid, header
    ''' and footer, then locks the key fields for the current mode.
    ''' </summary>
    Private Sub sub表示_1伝票()

        gintReadMax = gobjSITZ.mintM_Raed_Max
        ' Both arrays get 5 spare entries past the lines read, leaving room for lines added on the
        ' grid.
        ReDim gudtMeisai(gintReadMax + 5)
        ReDim gudtIniValue(gintReadMax + 5)


        '明細部にワークをコピー
        gobjSITZ.mudtM.CopyTo(gudtMeisai, 0)
        ' 一覧表示
        subDisp_MrsGrid(gobjSITZ.mudtKey, gintReadMax)

        With Me
            .chkItaku.Checked = gobjSITZ.mudtT.intITAK <> 0
            .chkPrint.Checked = gobjSITZ.mudtT.intDENPR <> 0
            .txtBiko.Text = gobjSITZ.mudtT.strMEMO
            .txtSDate.Text = Format(gobjSITZ.mudtKey.intS_DATE, "####/##/##")

            .lblTenpoNM.Text = fncGetNM_MyTable(gdtbTENPO, gobjSITZ.mudtKey.intTENPO)

            ' The person in charge is taken from the first detail line.
            .txtTanto.Text = gudtMeisai(1).lngTANTO.ToString
            .lblTantoNM.Text = fncGetNM_MyTable(gdtbTANTO, gudtMeisai(1).lngTANTO)

            .txtSiire.Text = gobjSITZ.mudtKey.intSIIRE.ToString

            Call fncGetSiireInfo(gobjSITZ.mudtKey.intSIIRE)

        End With

        ' The footer first shows the stored totals. The silent recalculation after it only updates
        ' gudtGoukei and mdecOldTax, so the stored tax stays on screen until line edits change the
        ' computed tax.
        sub表示_合計項目(gobjSITZ.mudtT)

        ''いろいろ項目の計算
        subTotal_Mrs(False)

        With Me
            ' 更新／削除でキーは入力不能
            .cboKUBUN.Enabled = False
            .txtTenpo.Enabled = False
            .cboTenpo.Enabled = False
            .txtSiire.Enabled = False
            .cboSiire.Enabled = False
            .txtSDate.Enabled = False
            .txtDDate.Enabled = False
            .txtDenp.Enabled = False

        End With

        sub処理区分Fkey設定(genmMode)

        If genmMode = 処理Mode.変更 Then
            ' Grid開始行へカーソルを移動
            mrsMEISAI.Focus()
            ' Jumping to the last and then the first cell of the row leaves the cursor on the
            ' first cell of the grid's current row.
            mrsMEISAI.KeyAction(MKeyAction.LastCellInMRow)        '１行下げる
            mrsMEISAI.KeyAction(MKeyAction.FirstCellInMRow)
        ElseIf genmMode = 処理Mode.削除 Then
            'F12の実行で削除する
            CntFP.mcntFPstrMsg = " F12実行で、この伝票を削除します。"
            ' In delete mode, focus goes to F12 so the user confirms the deletion there.
            CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)     '実行、キャンセル
            CntFP.cntsubFP_Focus(12)
        End If

    End Sub


    ''' <summary>
    ''' Opens the slip search dialog with the current kubun, store and supplier. Returns True when a
    ''' slip was picked, after writing its keys to the form and to gobjSITZ.mudtKey.
    ''' </summary>
    Private Function fnc検索_FrmDENP_GET() As Boolean

        fnc検索_FrmDENP_GET = False

        'Parameter Set
        With mobjDENP_Get
            .mcnnMate = gobjCommDB.mcnnMate
            .gintInMode = 1 'MODE 0:Addnew 1:Update,2:Delete
            .gintInDenpNo = 37 '伝票コード
            .gintInIKaisya = gintIni会社
            .gintIn区分 = Me.cboKUBUN.SelectedIndex + 2 '区分
            ' 任意の伝票を指定
            .gintIn処理日付 = 99999999 ' s_date
            .gintIn伝票日付 = 99999999 ' ddate
            .gintIn店舗 = fncCheck_CInt(Me.txtTenpo.Text)  '店舗
            .glngIn担当者 = 0 ' 担当者コード
            .gintIn伝票番号 = 0 '伝票番号
            .gintIn仕入先 = fncCheck_CInt(Me.txtSiire.Text) ' 仕入先
        End With

        ' The dialog is modal, so its output fields are read only after it closes.
        mobjDENP_Get.ShowDialog()
        Refresh()

        If mobjDENP_Get.gblnOutFlag = True Then

            With mobjDENP_Get

                ' The combo index is the returned kubun minus 2, mirroring the plus 2 used for the
                ' request.
                Me.cboKUBUN.SelectedIndex = .gintOut区分 - 2 '区分
                Me.txtSDate.Text = Format(.gintOut処理日付, "0000/00/00")
                Me.txtDDate.Text = Format(.gintOut伝票日付, "0000/00/00")
                Me.txtTenpo.Text = .gintOut店舗.ToString   '店舗
                Me.txtDenp.Text = .gintOut伝票番号.ToString '伝票番号
                Me.txtSiire.Text = .gintOut仕入先.ToString   '仕入先

                gobjSITZ.mintKaisya = gintIni会社
                gobjSITZ.mudtKey.intKAISYA = gintIni会社
                gobjSITZ.mudtKey.intS_DATE = .gintOut処理日付
                gobjSITZ.mudtKey.intTENPO = .gintOut店舗
                gobjSITZ.mudtKey.intKUBN = .gintOut区分
                gobjSITZ.mudtKey.intSIIRE = .gintOut仕入先
                gobjSITZ.mudtKey.intDDATE = .gintOut伝票日付
                gobjSITZ.mudtKey.intDENP = .gintOut伝票番号
                ' The sequence number is also copied into the key, so the read can target the
                ' chosen slip directly.
                gobjSITZ.mudtKey.intSEQ = .gintOut連番

            End With

            fnc検索_FrmDENP_GET = True
        End If


    End Function

#End Region


End Class
