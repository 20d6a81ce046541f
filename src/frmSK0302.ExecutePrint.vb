' Handles saving, printing and screen setup for a slip entered as header fields plus a multi-row
' detail sheet. fnc実行処理 validates the sheet and header, recalculates totals, asks for
' confirmation, loads shared settings into gobjSITZ, and then runs an insert, update or delete on
' it. For printing, fncMakePrintSQL or fncMakeNowSQL builds an Oracle-style query, and fncPrint
' runs it into the shared gdtbPrint table. subSetColorSizeNM then fills in display names, and the
' report is shown in frmView. Each routine shows status by setting a CntFP field and then calling
' cntsubFP_Disp with the matching display kind.
Imports GrapeCity.Win.ElTabelle
Imports System.Drawing.Color

Partial Public Class frmSK0302
    Inherits System.Windows.Forms.Form

#Region "定数定義"

#End Region

#Region "実行ボタン処理"

    ' ==========================================================================================
    ' [機能] 実行処理
    ' [in ]  enmMode
    ' [ret]  True=成功、False=失敗
    ' ==========================================================================================
    Private Function fnc実行処理(ByVal enmMode As 処理Mode) As Boolean

        ' The result starts as False, so every early Exit Function reports failure; only the
        ' database call near the end can set it to True.
        fnc実行処理 = False

        Dim msg As String = ""
        Dim udtANS As DialogResult
        Dim tmpCaption As String = ""
        Dim intVal As Int32

        Dim intMeisai_Max As Int32

        ' The slip total is read as typed, before subTotal_Mrs recalculates, so the later check
        ' compares the user's figure with the computed one.
        intVal = fncCheck_CInt(txtGoukei.Text)                                              '表示されている伝票合計金額を取得

        '★【新】明細部MAX値再計算
        mblnDoubleAction = True
        ' MaxMRows minus one is later passed on as the detail count, so a value of 1 means no
        ' detail rows were entered and the run is refused.
        intMeisai_Max = mrsMEISAI.MaxMRows
        If intMeisai_Max = 1 Then
            msg = "データが完全に入力されていません。 処理を中止します。"
            MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If

        ' When the header key check fails, the function returns False without showing a message of
        ' its own.
        If fncCheck_HeddaKeyValue() = False Then
            Exit Function
        End If

        ' mblnFlgMrsNG is set outside this method to mark invalid sheet input; it blocks every
        ' mode, delete included.
        If mblnFlgMrsNG = True Then
            msg = "正しくない入力値があります。 処理を中止します。"
            MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If

        '①新規登録の場合、 既に同じキーのデータがある場合、エラー
        If enmMode = 処理Mode.新規 Then
            ' The duplicate-slip check runs only for new registrations; update and delete skip it.
            If fncGetDenpCount(True) > 0 Then
                msg = "既にこの伝票はあります。 処理を中止します。"
                MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function

            End If
        End If

        '②明細を計算、合計行の計算を行う
        subTotal_Mrs(True)

        '③各項目の合計と表示されている伝票合計金額と一致してない場合、エラー
        '★伝票合計額検証が0の場合数量特例
        If gintIni合計検証 <> 0 Then
            ' The check runs only when gintIni合計検証 is nonzero. mint総合計額 is the value just produced
            ' by subTotal_Mrs; for example, a typed 10800 against a computed 10500 stops the run.
            If intVal <> mint総合計額 Then
                msg = "伝票合計額が計算額と異なります。" & vbCrLf & _
                      "      処理を中止します。"
                MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function

            End If
        End If

        ' Without the confirmation setting, tmpCaption stays empty, so the running message at the
        ' panel shows only " 実行中・・・".
        If gblnIni実行chk Then
            Select Case enmMode
                Case 処理Mode.新規 : tmpCaption = "　新規登録処理　"
                Case 処理Mode.変更 : tmpCaption = "　変更登録処理　"
                Case 処理Mode.削除 : tmpCaption = "　削除処理　"
            End Select

            msg = tmpCaption & "を実行してもいよろしいですか？　"
            udtANS = MessageBox.Show(msg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            ' Only an explicit No cancels; the run continues on Yes.
            If udtANS = DialogResult.No Then
                Exit Function
            End If
        End If

        ' From here on, every exit path puts the cursor back to Default before returning.
        Me.Cursor = Cursors.WaitCursor
        '登録実行メッセージ用変数セット
        CntFP.mcntFPstrMsg = tmpCaption & " 実行中・・・"
        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
        ' Refresh forces the panel to repaint now, so the message appears before the blocking
        ' database work starts.
        Me.CntFP.Refresh()

        '④各明細行、合計行のデータを退避

        '★Header行、合計行が配列の0行目に来るように退避処理
        If fncMake仕入Data(genmMode) < 0 Then
            ' A negative result from fncMake仕入Data aborts the run; the panel message and cursor
            ' are reset because they were already changed above.
            msg = "実行時のデータチェックで失敗しました。 処理を中止します。"
            MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            CntFP.mcntFPstrMsg = ""
            CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
            Me.Cursor = Cursors.Default
            Exit Function

        End If

        '■SITZの登録共通情報転送
        With gobjSITZ
            ' These gobjSITZ fields are shared state that the insert, update and delete methods
            ' below read. They must therefore be set before the branch runs.
            .mintTNMTNO = gintIni端末
            .mlngTANTO = txtTanto.Text
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            ' These are upper index bounds, not counts. For example, a sheet with 4 rows gives 3,
            ' and an mudtMB array of 5 elements gives 4.
            .mintM_udt_Max = mrsMEISAI.MaxMRows - 1
            .mintMB_udt_Max = .mudtMB.Length - 1
            .mintM_Raed_Max = gintReadMax
            .mudtT = gudtGoukei
        End With

        '⑤branch
        '①新規登録：　該当条件のデータがない事をcheckし、INSERT文発行
        '②変更登録：　UPDATE文発行
        '③削除：　DELETE文発行
        Select Case enmMode
            ' The database method's Boolean becomes this function's result. msg is prepared for
            ' each mode but is shown only on success.
            Case 処理Mode.新規
                fnc実行処理 = gobjSITZ.FncSITZ_Insert_Syori()
                msg = "伝票番号 :   " & txtDenp.Text & " を新規登録しました。"
            Case 処理Mode.変更
                fnc実行処理 = gobjSITZ.FncSITZ_Update_Syori()
                msg = "伝票番号 :   " & txtDenp.Text & " を変更登録しました。"
            Case 処理Mode.削除
                fnc実行処理 = gobjSITZ.FncSITZ_Delete_Syori()
                msg = "伝票番号 :   " & txtDenp.Text & " を削除しました。"
        End Select

        '⑥終了処理
        If fnc実行処理 = True Then

            '終了メッセージ用文字列セット
            CntFP.mcntFPstrMsg = msg

            ' On success the message goes to the function-key panel rather than to a dialog.
            CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)


        Else

            ' A single wording covers the failure of all three modes; the panel message is then
            ' cleared.
            msg = "伝票番号 :   " & txtDenp.Text & " の登録(削除)に失敗しました。"
            MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            '終了メッセージ用文字列セット
            CntFP.mcntFPstrMsg = ""
            CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)

        End If

        ' The cursor is restored after both success and failure.
        Me.Cursor = Cursors.Default


    End Function

#End Region

#Region "Get/Lostフォーカス用"

    ''' <summary>
    ''' Each GotFocus handler in this region puts an input prompt for its field into the
    ''' function-key panel's message area.
    ''' </summary>
    Private Sub txtUnsou_GotFocus(sender As Object, e As EventArgs) Handles txtUnsou.GotFocus
        CntFP.mcntFPstrMsg = "運送費を入力してください"

        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
    End Sub
    Private Sub txtNEBIK_GotFocus(sender As Object, e As EventArgs) Handles txtNEBIK.GotFocus
        CntFP.mcntFPstrMsg = "値引額を入力してください"

        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)

    End Sub

    Private Sub txtTAX_GotFocus(sender As Object, e As EventArgs) Handles txtTAX.GotFocus
        CntFP.mcntFPstrMsg = "消費税額を入力してください"

        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
    End Sub


    Private Sub txtGoukei_GotFocus(sender As Object, e As EventArgs) Handles txtGoukei.GotFocus
        CntFP.mcntFPstrMsg = "伝票合計額を入力してください"

        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)

    End Sub
    Private Sub txtGoukei_KeyDown(sender As Object, e As KeyEventArgs) Handles txtGoukei.KeyDown
        If txtGoukei.ReadOnly = False Then
            If e.KeyCode = Keys.Enter Then
            End If
        End If
    End Sub
    ''' <summary>
    ''' Editing discount, freight or tax reruns subTotal_ALL once the value passes validation.
    ''' txtGoukei is not in this list, so changing the slip total does not trigger a recalculation.
    ''' </summary>
    Private Sub subTotal_Validated(sender As Object, e As EventArgs) _
        Handles txtNEBIK.Validated _
    , txtUnsou.Validated _
    , txtTAX.Validated

        Call subTotal_ALL()

    End Sub

#End Region

#Region "印刷共通処理"

    ''' <summary>
    ''' Builds one comma-separated line: the name, four numbers padded to 4 digits, the focus order
    ''' padded to 5 digits, strNewSet right-aligned to 8 characters, and the two memos appended
    ''' unchanged. For example, an intLevel of 3 becomes "0003" and an intFocus of 12 becomes
    ''' "00012".
    ''' </summary>
    Private Function fncMake1Line(ByVal udt項目Data As 項目) As String

        Dim strBUF As String

        strBUF = udt項目Data.strName
        strBUF = strBUF & "," & Format(udt項目Data.intLevel, "0000")            'レベル
        strBUF = strBUF & "," & Format(udt項目Data.intInit, "0000")             '第２引数
        strBUF = strBUF & "," & Format(udt項目Data.intIndex, "0000")            'Index番号
        strBUF = strBUF & "," & Format(udt項目Data.intTabStop, "0000")          'TabStop道順
        strBUF = strBUF & "," & Format(udt項目Data.intFocus, "00000")           'Focus順

        strBUF = strBUF & "," & udt項目Data.strNewSet.PadLeft(8)                '新機能

        strBUF = strBUF & "," & udt項目Data.strMemo1                            'メモ１
        strBUF = strBUF & "," & udt項目Data.strMemo2                            'メモ２

        fncMake1Line = strBUF
    End Function

    ' ********************************************************************************
    ' [ 機能 ] 入出庫データを印刷する
    ' [ 戻値 ]    True  = 全書込み完了
    '            False = 書込み失敗
    ' ********************************************************************************
    Private Function fncPrint(strSQL As String) As Boolean

        '①SQL実行
        '②印刷レイアウトSet
        '③印刷実行

        fncPrint = False

        ' intGyo starts at -1, so a Nothing SQL string leaves it negative and the function returns
        ' False without a message.
        Dim intGyo As Int32 = -1
        Dim rpt As rptSK0302SITZ
        Dim msg As String = ""

        Me.Cursor = Cursors.WaitCursor

        '登録実行メッセージ用変数セット
        CntFP.mcntFPstrMsg = " 印刷データ収集中・・・"
        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
        Me.CntFP.Refresh()

        ' mcntFPintPbar(0) is the bar's maximum and (1) its current value; cntsubFP_Disp(進捗バー)
        ' redraws the bar, while メッセージ redraws the message.
        CntFP.mcntFPintPbar(0) = 100
        CntFP.mcntFPintPbar(1) = 0

        ' The shared table is created on first use and reused afterwards; FncSQL_DataTable_EXEC
        ' fills it and returns the row count.
        If gdtbPrint Is Nothing Then
            gdtbPrint = New DataTable
        End If

        '抽出したデータをちゃんと印刷するようにガード
        If IsNothing(strSQL) = False Then
            intGyo = gobjSITZ.FncSQL_DataTable_EXEC(strSQL, gdtbPrint)
        End If

        ' Names are filled in before the row-count check; with zero rows the loop simply does
        ' nothing.
        subSetColorSizeNM(gdtbPrint)

        '印刷データなし
        If intGyo = 0 Then
            ' Zero rows shows an information message; a negative count (query failure) exits
            ' silently. Both paths return False.
            msg = "印刷する伝票はありません。"
            MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        ElseIf intGyo < 0 Then
            Exit Function
        Else
        End If

        'プログレースバー
        CntFP.mcntFPintPbar(1) = 30   '進捗度30％へ 
        ' The progress bar's maximum was set to 100 above, so these values read directly as
        ' percentages.
        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.進捗バー)
        Me.CntFP.Refresh()

        '印刷処理----------------------------
        'レポートSctn設定
        rpt = New rptSK0302SITZ()
        ' The report is bound to gdtbPrint and set to landscape, then Run generates the pages
        ' before the document is handed to the viewer.
        rpt.DataSource = gdtbPrint
        rpt.Document.Printer.Landscape = True
        rpt.Run()

        '帳票ビューアにレポートを表示
        frmView.Viewer1.Document = rpt.Document


        '②印刷処理○○
        'プログレースバー
        CntFP.mcntFPintPbar(1) = 100    '進捗度100％へ 
        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.進捗バー)

        ' True is returned only when the viewer closes with Yes; any other dialog result counts as
        ' not printed.
        If (frmView.ShowDialog() = System.Windows.Forms.DialogResult.Yes) Then
            fncPrint = True
        Else
            fncPrint = False
        End If
        Me.Cursor = Cursors.Default

    End Function
    ''' <summary>
    ''' Selects the live detail lines of every slip whose header has DENPR = 1, for the logged-in
    ''' company and the shop typed in txtTenpo. Rows come in report order.
    ''' </summary>
    Private Function fncMakePrintSQL() As String
        Dim strSQL As String = ""

        'Select句
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "   NVL(A.KUBN    ,0 ) AS KUBN    "
        strSQL = strSQL & "  ,NVL(A.TENPO   ,0 ) AS TENPO   "
        strSQL = strSQL & "  ,NVL(C.NM   ,' '  ) AS TENPO_NM "
        strSQL = strSQL & "  ,NVL(D.NM   ,' '  ) AS SIIRE_NM "
        strSQL = strSQL & "  ,NVL(A.DDATE   ,0 ) AS DDATE  "
        strSQL = strSQL & "  ,NVL(A.DENP    ,0 ) AS DENP   "
        strSQL = strSQL & "  ,NVL(G.MEMO  ,' ' ) AS MEMO "
        strSQL = strSQL & "  ,NVL(A.GYO     ,0 ) AS GYO    "
        strSQL = strSQL & "  ,NVL(A.TANTO   ,0 ) AS TANTO  "
        strSQL = strSQL & "  ,NVL(E.NM   ,' '  ) AS TANTO_NM "
        strSQL = strSQL & "  ,NVL(A.JAN     ,0 ) AS JAN    "
        strSQL = strSQL & "  ,NVL(B.NM     ,' ') AS JAN_NM "
        ' DECODE guards the division. For example, DKINN 250 with DKEIN 1000 gives KOSU 4, and a
        ' DKINN of 0 gives 0 instead of a division error.
        strSQL = strSQL & "  ,NVL(DECODE(A.DKINN, 0, 0, A.DKEIN / A.DKINN), 0) AS KOSU "
        strSQL = strSQL & "  ,NVL(A.DKINN   ,0 ) AS DKINN  "
        strSQL = strSQL & "  ,NVL(A.DKEIN   ,0 ) AS DKEIN  "
        strSQL = strSQL & "  ,NVL(A.HINBAN  ,0 ) AS HINBAN "
        strSQL = strSQL & "  ,NVL(A.BUMON   ,0 ) AS BUMON  "
        strSQL = strSQL & "  ,NVL(A.COLONO  ,0 ) AS COLONO "
        strSQL = strSQL & "  ,NVL(A.SIZENO  ,0 ) AS SIZENO "
        strSQL = strSQL & "  ,NVL(A.KISETU  ,0 ) AS KISETU "
        ' BUMON_NM and KISETU_NM initially hold C.NM (the shop name). subSetColorSizeNM always
        ' overwrites both, while COLOR_NM and SIZE_NM are replaced only when their select settings
        ' are 0.
        strSQL = strSQL & "  ,NVL(C.NM   ,' ' ) AS BUMON_NM "
        strSQL = strSQL & "  ,NVL(B.COLOR,' ' ) AS COLOR_NM "
        strSQL = strSQL & "  ,NVL(B.SSIZE,' ' ) AS SIZE_NM "
        strSQL = strSQL & "  ,NVL(C.NM   ,' ' ) AS KISETU_NM "
        strSQL = strSQL & "  ,NVL(G.TKOSU    ,0 ) AS TKOSU   "
        strSQL = strSQL & "  ,NVL(G.TDKEIN   ,0 ) AS TDKEIN  "

        'from 句
        strSQL = strSQL & " FROM SITZM A, SYOHN B, TENPO C, SIIRE D, TANTO E, SITZT G"

        'where句
        strSQL = strSQL & " WHERE "
        ' Detail lines are tied to their header row G on all eight key columns.
        strSQL = strSQL & "      A.KAISYA  = G.KAISYA "
        strSQL = strSQL & "  AND A.S_DATE  = G.S_DATE "
        strSQL = strSQL & "  AND A.TENPO  = G.TENPO "
        strSQL = strSQL & "  AND A.KUBN  = G.KUBN "
        strSQL = strSQL & "  AND A.SIIRE  = G.SIIRE "
        strSQL = strSQL & "  AND A.SEQ  = G.SEQ "
        strSQL = strSQL & "  AND A.DDATE  = G.DDATE "
        strSQL = strSQL & "  AND A.DENP  = G.DENP "
        ' BGYO = 0 and DELDATE = 0 keep only rows with a zero in those columns, which excludes
        ' deleted lines.
        strSQL = strSQL & "  AND A.BGYO = 0 "
        strSQL = strSQL & "  AND A.KAISYA = " & gintIni会社
        strSQL = strSQL & "  AND A.DELDATE = 0 "
        strSQL = strSQL & "  AND G.DENPR = 1 "
        ' The shop number comes from the screen field, not from gintIni店舗.
        strSQL = strSQL & "  AND G.TENPO = " & fncCheck_CInt(txtTenpo.Text)
        ' "(+)" is Oracle's outer-join marker, so a detail line with no matching product, shop,
        ' supplier or staff master still appears, and its name columns fall back through NVL.
        strSQL = strSQL & "  AND A.KAISYA = B.KAISYA(+)"
        strSQL = strSQL & "  AND A.TENPO  = B.TENPO(+)"
        strSQL = strSQL & "  AND A.JAN    = B.CD(+)"
        strSQL = strSQL & "  AND A.KAISYA = C.KAISYA(+)"
        strSQL = strSQL & "  AND A.TENPO = C.CD(+)"
        strSQL = strSQL & "  AND A.KAISYA = D.KAISYA(+)"
        strSQL = strSQL & "  AND A.SIIRE = D.CD(+)"
        strSQL = strSQL & "  AND A.KAISYA = E.KAISYA(+)"
        strSQL = strSQL & "  AND A.TANTO = E.CD(+)"

        ' The ordering groups report pages by category, shop, supplier, date and slip, with lines
        ' in GYO order within each slip.
        strSQL = strSQL & " ORDER BY A.KUBN, A.TENPO, A.SIIRE, A.DDATE, A.DENP, A.GYO "

        Return strSQL

    End Function
    ' ==========================================================================================
    ' [機能] 伝票行を印刷済にする
    ' [ret]  True=成功、False=失敗
    '
    ' [解説]
    '         Update 文を発行
    '         gobjSITZ.FncSITZ_Update_DENPR(0)
    '
    ' ==========================================================================================
    Private Function fncUpdatePrintFlg() As Boolean

        '①Update文発行。条件は処理日付、店番、DENPR=0
        'Update出来なかったらFalse
        '②終了

        '登録実行メッセージ用変数セット
        CntFP.mcntFPstrMsg = " 印刷済フラグ更新中・・・"
        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
        Me.CntFP.Refresh()

        ' Only the company and program ID are refreshed here; any other selection state
        ' FncSITZ_Update_DENPR needs must already be in gobjSITZ. Its Boolean result is passed
        ' straight back.
        With gobjSITZ
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
        End With

        '印刷済フラグ更新
        Return gobjSITZ.FncSITZ_Update_DENPR(0)


    End Function
    ''' <summary>
    ''' 色名称、サイズ名称を部門マスタからセットする
    ''' </summary>
    ''' <param name="dtbPrint"></param>
    ''' <remarks></remarks>
    Private Sub subSetColorSizeNM(ByRef dtbPrint As DataTable)

        ' Runs one department lookup per row. On a hit, BUMON_NM is taken from the master, and
        ' SIZE_NM is rebuilt from the department's size division when gintSize_Select is 0. On a
        ' miss, BUMON_NM is blanked and SIZE_NM keeps its queried value.
        Dim intSIZENO As Int32
        For Each dtrTagetData As DataRow In dtbPrint.Rows

            '部門、サイズ区分を部門マスタから取得する
            gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            ' A fresh one-element array is built for each row, so one row's lookup result cannot
            ' carry over to the next.
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = dtrTagetData("BUMON").ToString
            If gobjBumon.fnc部門_get = True Then

                If gintSize_Select = 0 Then
                    intSIZENO = dtrTagetData("SIZENO").ToString
                    dtrTagetData("SIZE_NM") = fncGetSIZE_NM(gobjBumon.mudtBUMON(0).mintSIZEKUBN, intSIZENO, 0)
                End If

                dtrTagetData("BUMON_NM") = gobjBumon.mudtBUMON(0).mstrNM
            Else
                dtrTagetData("BUMON_NM") = ""
            End If

            ' Colour and season names come from the cached gdtbCOLOR and gdtb季節 tables and are
            ' filled even when the department lookup fails.
            If gintColor_Select = 0 Then
                dtrTagetData("COLOR_NM") = fncGetNM_MyTable(gdtbCOLOR, dtrTagetData("COLONO"))
            End If

            dtrTagetData("KISETU_NM") = fncGetNM_MyTable(gdtb季節, dtrTagetData("KISETU"))
        Next


    End Sub
    ''' <summary>
    ''' Uses the same column list and joins as fncMakePrintSQL, but selects only the slip identified
    ''' by gobjSITZ.mudtKey, with no DENPR filter.
    ''' </summary>
    Private Function fncMakeNowSQL(ByVal intKUBN As Int32) As String
        Dim strSQL As String = ""
        '伝票NOに該当する内容でレポートを作成
        'Select句
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "   NVL(A.KUBN    ,0 ) AS KUBN    "
        strSQL = strSQL & "  ,NVL(A.TENPO   ,0 ) AS TENPO   "
        strSQL = strSQL & "  ,NVL(C.NM   ,' '  ) AS TENPO_NM "
        strSQL = strSQL & "  ,NVL(D.NM   ,' '  ) AS SIIRE_NM "
        strSQL = strSQL & "  ,NVL(A.DDATE   ,0 ) AS DDATE  "
        strSQL = strSQL & "  ,NVL(A.DENP    ,0 ) AS DENP   "
        strSQL = strSQL & "  ,NVL(G.MEMO  ,' ' ) AS MEMO "
        strSQL = strSQL & "  ,NVL(A.GYO     ,0 ) AS GYO    "
        strSQL = strSQL & "  ,NVL(A.TANTO   ,0 ) AS TANTO  "
        strSQL = strSQL & "  ,NVL(E.NM   ,' '  ) AS TANTO_NM "
        strSQL = strSQL & "  ,NVL(A.JAN     ,0 ) AS JAN    "
        strSQL = strSQL & "  ,NVL(B.NM     ,' ') AS JAN_NM "
        strSQL = strSQL & "  ,NVL(DECODE(A.DKINN, 0, 0, A.DKEIN / A.DKINN), 0) AS KOSU "
        strSQL = strSQL & "  ,NVL(A.DKINN   ,0 ) AS DKINN  "
        strSQL = strSQL & "  ,NVL(A.DKEIN   ,0 ) AS DKEIN  "
        strSQL = strSQL & "  ,NVL(A.HINBAN  ,0 ) AS HINBAN "
        strSQL = strSQL & "  ,NVL(A.BUMON   ,0 ) AS BUMON  "
        strSQL = strSQL & "  ,NVL(A.COLONO  ,0 ) AS COLONO "
        strSQL = strSQL & "  ,NVL(A.SIZENO  ,0 ) AS SIZENO "
        strSQL = strSQL & "  ,NVL(A.KISETU  ,0 ) AS KISETU "
        strSQL = strSQL & "  ,NVL(C.NM   ,' ' ) AS BUMON_NM "
        strSQL = strSQL & "  ,NVL(B.COLOR,' ' ) AS COLOR_NM "
        strSQL = strSQL & "  ,NVL(B.SSIZE,' ' ) AS SIZE_NM "
        strSQL = strSQL & "  ,NVL(C.NM   ,' ' ) AS KISETU_NM "
        strSQL = strSQL & "  ,NVL(G.TKOSU    ,0 ) AS TKOSU   "
        strSQL = strSQL & "  ,NVL(G.TDKEIN   ,0 ) AS TDKEIN  "

        'from 句
        strSQL = strSQL & " FROM SITZM A, SYOHN B, TENPO C, SIIRE D, TANTO E, SITZT G"

        'where句
        strSQL = strSQL & " WHERE "

        With gobjSITZ
            ' mudtKey must already hold the target slip's eight key values before this is called;
            ' they are concatenated into the text as numbers.
            strSQL = strSQL & "      A.KAISYA = " & gintIni会社.ToString
            strSQL = strSQL & "  AND A.S_DATE   = " & .mudtKey.intS_DATE.ToString
            strSQL = strSQL & "  AND A.TENPO   = " & .mudtKey.intTENPO.ToString
            strSQL = strSQL & "  AND A.SIIRE = " & .mudtKey.intSIIRE.ToString
            strSQL = strSQL & "  AND A.DDATE   = " & .mudtKey.intDDATE.ToString
            strSQL = strSQL & "  AND A.DENP   = " & .mudtKey.intDENP.ToString
            strSQL = strSQL & "  AND A.SEQ   = " & .mudtKey.intSEQ.ToString
            strSQL = strSQL & "  AND A.KUBN   = " & .mudtKey.intKUBN.ToString
        End With

        strSQL = strSQL & "  AND A.DELDATE = 0 "

        strSQL = strSQL & "  AND A.KAISYA  = G.KAISYA "
        strSQL = strSQL & "  AND A.S_DATE  = G.S_DATE "
        strSQL = strSQL & "  AND A.TENPO  = G.TENPO "
        strSQL = strSQL & "  AND A.KUBN  = G.KUBN "
        strSQL = strSQL & "  AND A.SIIRE  = G.SIIRE "
        strSQL = strSQL & "  AND A.SEQ  = G.SEQ "
        strSQL = strSQL & "  AND A.DDATE  = G.DDATE "
        strSQL = strSQL & "  AND A.DENP  = G.DENP "
        strSQL = strSQL & "  AND A.BGYO = 0 "
        strSQL = strSQL & "  AND A.KAISYA = B.KAISYA(+)"
        strSQL = strSQL & "  AND A.TENPO  = B.TENPO(+)"
        strSQL = strSQL & "  AND A.JAN    = B.CD(+)"
        strSQL = strSQL & "  AND A.KAISYA = C.KAISYA(+)"
        strSQL = strSQL & "  AND A.TENPO = C.CD(+)"
        strSQL = strSQL & "  AND A.KAISYA = D.KAISYA(+)"
        strSQL = strSQL & "  AND A.SIIRE = D.CD(+)"
        strSQL = strSQL & "  AND A.KAISYA = E.KAISYA(+)"
        strSQL = strSQL & "  AND A.TANTO = E.CD(+)"

        strSQL = strSQL & " ORDER BY A.KUBN, A.TENPO, A.SIIRE, A.DDATE, A.DENP, A.GYO "

        Return strSQL

    End Function

#End Region

#Region "画面初期化処理"

    Private Sub subInit_HeadPanel()
        With CntHP
            '呼び出し元に表示するプログラムＩＤとプログラム名称をセット
            CntHP.mcntHP_Init()

            '上書き
            CntHP.mcntHP_NAME(0) = mXml画面定義.XmlTitle        'XMLからプログラム名を取得し表示
            CntHP.mcntHP_NAME(1) = gstrName
            CntHP.mcntHP_NAME(2) = gstrVER

            CntHP.mcntHP_NAME(3) = "店舗番号:"
            CntHP.mcntHP_NAME(4) = gintIni店舗.ToString

            CntHP.mcntHP_NAME(5) = "端末番号:"
            CntHP.mcntHP_NAME(6) = gintIni端末.ToString

            CntHP.mcntHP_NAME(7) = "担当者:"
            CntHP.mcntHP_NAME(8) = glngIni担当者.ToString

        End With

        With Me
            .MaximizeBox = False
            .MinimizeBox = False
            .ControlBox = False

            .StartPosition = FormStartPosition.CenterScreen

            ' KeyPreview lets the form receive key events before the focused control, which the
            ' function-key handling relies on.
            .KeyPreview = True
            ' Spaces are removed from the title before the program ID is prefixed. For example, a
            ' title "仕入 入力" gives "SK0302仕入入力".
            .Text = "SK0302" & Replace(Me.CntHP.mcntHP_NAME(0), " ", "")                     '頭の「SK0302」も表示

            .FormBorderStyle = Windows.Forms.FormBorderStyle.Fixed3D
            .lbl処理区分.BorderStyle = BorderStyle.None
        End With

        '追加No65 Start
        With Me
            ' Each header control is tagged with its KeyCtrl value and stored in mctrlKey at the
            ' same index, so a control and its key position can be mapped either way.
            .cboKUBUN.Tag = KeyCtrl.区分
            .chkItaku.Tag = KeyCtrl.委託仕入
            .chkPrint.Tag = KeyCtrl.伝票印刷
            .txtTenpo.Tag = KeyCtrl.店舗
            .txtSiire.Tag = KeyCtrl.仕入先
            .txtTanto.Tag = KeyCtrl.担当者
            .txtBiko.Tag = KeyCtrl.備考
            .txtSDate.Tag = KeyCtrl.処理日付
            .txtDDate.Tag = KeyCtrl.伝票日付
            .txtDenp.Tag = KeyCtrl.伝票番号

            'フォーカス用マスタへの登録
            mctrlKey(KeyCtrl.区分) = .cboKUBUN
            mctrlKey(KeyCtrl.委託仕入) = .chkItaku
            mctrlKey(KeyCtrl.伝票印刷) = .chkPrint
            mctrlKey(KeyCtrl.店舗) = .txtTenpo
            mctrlKey(KeyCtrl.仕入先) = .txtSiire
            mctrlKey(KeyCtrl.担当者) = .txtTanto
            mctrlKey(KeyCtrl.備考) = .txtBiko
            mctrlKey(KeyCtrl.処理日付) = .txtSDate
            mctrlKey(KeyCtrl.伝票日付) = .txtDDate
            mctrlKey(KeyCtrl.伝票番号) = .txtDenp
        End With
        '追加No65 End

    End Sub

    ' ==========================================================================================
    ' [機能] ﾌｧﾝｸｼｮﾝパネルの状態を初期化する
    '
    ' [解説]  押下可否、ボタン属性、色変更をする場合、DBまたはXMLから設定値を取得し変更する
    '         現状、DBまたはXMLから取得するように実装していないため、
    '         初期化状態を明示的に記述しておいたが、通常の押下可否状態と同じであれば、コーディング不要
    '
    ' ==========================================================================================
    Private Sub subInit_FuncPanel(ByRef blnFkeyUse() As Boolean)

        Dim intLoop As Int32

        With CntFP
            ' mcntFP_Init resets every slot before the settings below are applied. At start only
            ' slots 0, 1, 13 and 17 are enabled; the rest stay disabled until enabled elsewhere.
            .mcntFP_Init()

            .mcntFPintF_FUNC(0) = True

            .mcntFPintF_FUNC(1) = True
            .mcntFPstrL_NAME(1) = "F1"
            .mcntFPstrB_NAME(1) = "終了"
            .mcntFPcolBColor(1) = LightCoral
            .mcntFPcolFColor(1) = Black

            .mcntFPintF_FUNC(3) = False
            .mcntFPstrL_NAME(3) = "F3"
            .mcntFPstrB_NAME(3) = "中止"
            .mcntFPcolBColor(3) = LightPink
            .mcntFPcolFColor(3) = Red


            .mcntFPintF_FUNC(5) = False
            .mcntFPstrL_NAME(5) = "F5"
            .mcntFPstrB_NAME(5) = "EOS仕入"
            .mcntFPcolBColor(5) = gcolBフリー
            .mcntFPcolFColor(5) = gcolFフリー

            .mcntFPintF_FUNC(6) = False
            .mcntFPstrL_NAME(6) = "F6"
            .mcntFPstrB_NAME(6) = "新規"
            .mcntFPcolBColor(6) = gcolB新規
            .mcntFPcolFColor(6) = gcolF新規

            .mcntFPintF_FUNC(7) = False
            .mcntFPstrL_NAME(7) = "F7"
            .mcntFPstrB_NAME(7) = "変更"
            .mcntFPcolBColor(7) = gcolB変更
            .mcntFPcolFColor(7) = gcolF変更

            .mcntFPintF_FUNC(8) = False
            .mcntFPstrL_NAME(8) = "F8"
            .mcntFPstrB_NAME(8) = "削除"
            .mcntFPcolBColor(8) = gcolB削除
            .mcntFPcolFColor(8) = gcolF削除

            .mcntFPintF_FUNC(9) = False
            .mcntFPstrL_NAME(9) = "F9"
            .mcntFPstrB_NAME(9) = "印刷"
            .mcntFPcolBColor(9) = gcolB印字
            .mcntFPcolFColor(9) = gcolF印字

            '20120207 追加 -------------------------------------------
            .mcntFPintF_FUNC(11) = False
            .mcntFPstrL_NAME(11) = "F11"
            .mcntFPstrB_NAME(11) = "検索"
            .mcntFPcolBColor(11) = LightGray
            .mcntFPcolFColor(11) = Black

            .mcntFPintF_FUNC(12) = False
            .mcntFPstrL_NAME(12) = "F12"
            .mcntFPstrB_NAME(12) = "実行"
            .mcntFPcolBColor(12) = WhiteSmoke
            .mcntFPcolFColor(12) = DarkGreen

            .mcntFPintF_FUNC(13) = True
            .mcntFPstrL_NAME(13) = "F1 "
            .mcntFPstrB_NAME(13) = "担当者"
            .mcntFPcolBColor(13) = LightGray
            .mcntFPcolFColor(13) = Black

            .mcntFPintF_FUNC(17) = True
            .mcntFPstrL_NAME(17) = "F5 "
            .mcntFPstrB_NAME(17) = "設定"
            .mcntFPcolBColor(17) = LightGray
            .mcntFPcolFColor(17) = Black
            '-------------------------------------------------------------------
        End With

        ' Slots 1 to 24 are copied into the caller's array, so blnFkeyUse needs an upper bound of
        ' at least 24; slot 0 is not copied.
        For intLoop = 1 To 24
            blnFkeyUse(intLoop) = CntFP.mcntFPintF_FUNC(intLoop)
        Next

    End Sub

    ' ==========================================================================================
    ' [機能] キー制約情報をマルチロウシートに適用する
    '
    ' [解説] キー制約情報より各コントロールを設定する
    '
    ' ==========================================================================================
    Private Sub subSet_MrsPropaty()

        Dim tmpMrsActions() As MKeyAction
        Dim tmpColors() As Color
        Dim tmpInts() As Int32

        With mrsMEISAI
            ' Detail rows alternate between white and light cyan.
            tmpColors = New Color() {Color.White, Color.FromArgb(192, 255, 255)}

            .AlternateMRowColor = True
            .MRowColorPattern = tmpColors

            'Enterキー
            ReDim tmpMrsActions(0)
            ' Enter moves to the next cell instead of staying in edit mode.
            tmpMrsActions(0) = MKeyAction.NextCell
            .Shortcuts.Add(System.Windows.Forms.Keys.Enter, tmpMrsActions)

            ReDim tmpInts(0)
            tmpInts(0) = -1
            .Shortcuts.Add(System.Windows.Forms.Keys.F4, tmpInts)

            '行選択中カーソル非表示
            .KeepHighlighted = False

            .ColumnHeaders.AllowResize = DirectionMode.None             '行幅変更不可

            .EditType = EditType.ReadWrite
            .HighlightEditText = True

            ' The arrow keys can move the focus out of the sheet.
            .ExitOnArrows = True

            ' Users cannot add rows directly, so the row count changes only through code, which is
            ' what MaxMRows reflects in fnc実行処理.
            .AllowUserToAddMRows = False

            '20120426 上左右下線追加 --------------------------------------------
            .VScrollUnit = 2
            '------------------------------------------------------------------------------

            '下代表表示
            If gintIni下代表示 = 0 Then
                ' When the cost display is off, the cells at (4,1) and (5,1) and their headers are
                ' blanked, (4,1) can no longer be activated, and the total labels and boxes are
                ' hidden.
                Dim pTemplate As Template
                pTemplate = mrsMEISAI.Template
                pTemplate.Cells(4, 1).CanActivate = False
                pTemplate.Cells(4, 1).Text = ""
                pTemplate.Cells(5, 1).Text = ""
                ' The edited template is assigned back to the sheet so that the changed cells take
                ' effect.
                mrsMEISAI.Template = pTemplate
                mrsMEISAI.ColumnHeaders(4, 1).Value = ""
                mrsMEISAI.ColumnHeaders(5, 1).Value = ""

                '20120627(R)なぜか消えてない--------------------
                lblDKEI.Visible = False
                lblTAX.Visible = False
                lblTotal.Visible = False
                lblTDkei.Visible = False
                ' txtGoukei is only hidden, not cleared, so fnc実行処理 still reads its text for the
                ' total check.
                txtTAX.Visible = False
                txtGoukei.Visible = False
                '-----------------------------------------------
            End If

        End With

    End Sub

#End Region

End Class
