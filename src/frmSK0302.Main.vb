' A single Windows Forms screen for entering slips: it shares the connection, loads screen
' settings, and after it is shown a one-shot timer loads master data, resolves the operator and,
' when enabled, pre-assigns an automatic slip number. Function keys, whether pressed or clicked on
' the CntFP panel, reach CntFP_cntFkey_Down, which switches between new, change and delete mode,
' prints, searches, runs the slip and edits settings. The mode lives in genmMode, and the enabled
' keys live in mblnFkeyUse, which subFkey_Function pushes to the panel. sub画面初期化 resets the screen
' after every completed action, and FormClosed stores operator and path settings before the shared
' shutdown.
Imports System.Text
Imports System.Xml.Serialization
Imports System.IO


Partial Public Class frmSK0302
    Inherits System.Windows.Forms.Form

#Region " コントロール定義 "
#End Region

#Region " 画面定義ファイル定義 "
    ''' <summary>
    ''' Public connection; Load hands it to gobjCommDB only if it is already open when the form
    ''' loads.
    ''' </summary>
    Public mcnnMate As New System.Data.OracleClient.OracleConnection
    ''' <summary>
    ''' Enable flags for function keys 1 to 24, read by subFkey_Function; index 0 is never copied to
    ''' the panel.
    ''' </summary>
    Dim mblnFkeyUse(24) As Boolean
#End Region

#Region " 画面変数定義 "
    Dim mctrlKey(11) As Control
    Dim mint総合計額 As Integer = 0                        '←伝票の、総金額を保持
    Dim mblnDoubleAction As Boolean = False                '実行処理の2重起動防止
    ''' <summary>
    ''' Last automatically assigned slip number, taken from gobjCommDB.mintSirtzSEQ_999; F3, F6 and
    ''' F17 put it back into txtDenp in new mode, and change or delete mode blanks txtDenp when it
    ''' still shows this number.
    ''' </summary>
    Dim mintNewDenp As Integer = 0
#End Region

#Region " Mainルーチン (Form_Load) "
    ''' <summary>Mainルーチン</summary>
    Public Sub New()
        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'OS名にVista/2008の名前を含む場合
        If (0 < My.Computer.Info.OSFullName.IndexOf("Vista") Or _
            0 < My.Computer.Info.OSFullName.IndexOf("2008")) Then

            ' IndexOf must return more than 0, so a match at position 0 does not count; "Microsoft
            ' Windows Vista" gives 18 and switches the combo to Popup style.
            cboKUBUN.FlatStyle = FlatStyle.Popup

        End If

        gstrVER = "Ver " & Me.ProductVersion

    End Sub

    ''' <summary>
    ''' Load runs before Shown: the mode defaults to new, the shared connection and start-up checks
    ''' come first, then the screen definition is read before the head and function panels are
    ''' initialised.
    ''' </summary>
    Private Sub frmSK0302_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '###############################################################################################
        ''*　機能 : 画面のLOAD
        ''##############################################################################################
        genmMode = 処理Mode.新規

        If Me.mcnnMate.State = ConnectionState.Open Then
            gobjCommDB.mcnnMate = Me.mcnnMate
        End If
        ' End stops the whole application at once, so FormClosed and its settings save do not run
        ' on this path.
        If fncStartMain() = False Then
            End
        End If

        subXml_画面定義_Read()
        '導入・固定初期値取得＆画面初期化－－－－－－－－－－－－－－－－－－－－－－－－－－－－

        ' 導入初期値を各コントロールにセット
        subInit_HeadPanel()
        ' The flag array is handed to the function panel setup here, before Shown first displays
        ' the keys.
        subInit_FuncPanel(mblnFkeyUse)
        subSet_MrsPropaty()     '明細MRの初期Prop設定

        ' Any nonzero gintIni合計検証 lets the user type into the total box.
        If gintIni合計検証 <> 0 Then
            txtGoukei.ReadOnly = False
        End If

    End Sub

    ''' <summary>
    ''' blnKeyInit True keeps sub画面初期化 to the key controls, totals and mode colours; the timer is
    ''' started last so master loading happens only after the form is visible.
    ''' </summary>
    Private Sub frmSK0302_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Call sub画面初期化(True)
        subFkey_Function()                '画面にFuncKeyをセット
        CntHP.mcntHP_Disp()               'HeadPanel表示
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The operator, level and CSV path are written into gobjCommDB.Xml初期設定 before psb共通終了 runs.
    ''' </summary>
    Private Sub frmSK0302_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '###############################################################################################
        ''*　機能 : 画面のFormClosed
        ''##############################################################################################
        '－－－－－－－－－－－－－－－－
        '　終了処理 共通部
        '－－－－－－－－－－－－－－－－
        gobjCommDB.Xml初期設定.Xml担当者 = glngIni担当者.ToString()
        ' Format "0" writes the level as a plain integer without padding, e.g. 3 becomes "3".
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        gobjCommDB.psb共通終了()
        ' gobjCommDB's connection is closed only when this form's own connection is not open, that
        ' is when it was not handed over in Load.
        If mcnnMate.State <> ConnectionState.Open Then
            gobjCommDB.mcnnMate.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs once: the timer is switched off first so the slow loading and any message boxes cannot
    ''' trigger it again.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '#############################################################################
        '　機能：画面展開時にマスタ情報を取得してから、画面への入力を受付ける
        '#############################################################################

        Dim strMsg As String

        Timer1.Enabled = False

        ' Refresh forces the waiting message to paint before fncInitDB blocks the UI thread.
        CntFP.mcntFPstrMsg = " 初期情報を取得中・・・  しばらくお待ち下さい"
        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
        CntFP.Refresh()
        strMsg = fncInitDB()

        ' fncInitDB returns an empty string on success; any text is shown and the application then
        ' ends.
        If strMsg <> "" Then
            MessageBox.Show(strMsg, "確認", _
                                 MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If

        ' Whether slip numbers are assigned automatically comes from the strNewSet setting of the
        ' slip-number item.
        gblnDenpAuto = fncCheck_CInt(gudt項目Data(KeyCtrl.伝票番号).strNewSet)

        ' Fills the lookup lists and tables used by the combos and by name lookups such as
        ' fncGetNM_MyTable.
        subMF_Index_Get_Tenpo(Me.cboTenpo)
        subMF_Index_Get_Siire(cboSiire)
        subMF_Index_Get_Tanto(Me.cboTanto)
        subMF_Index_Get_Bumon()
        subMF_Index_Get_その他名(gdtb季節, 3)
        subMF_Index_Get_その他名(gdtbCOLOR, 8)

        Call subTANTO_Get(False)
        CntHP.mcntHP_NAME(8) = glngIni担当者.ToString        '①前処理でチェックされた担当者
        ' Repeats subTANTO_Get until header slot 8 holds a positive operator code; the loop has no
        ' other exit.
        Do While CLng(CntHP.mcntHP_NAME(8)) <= 0           '初期担当者処理  1
            subTANTO_Get(False)                          '②使用できない場合は内部で対応
        Loop

        CntHP.mcntHP_Disp()
        Call sub画面初期化(False)
        txtTanto.Text = glngIni担当者.ToString
        lblTantoNM.Text = fncGetNM_MyTable(gdtbTANTO, glngIni担当者)

        ' With automatic numbering, the next sequence number is fetched now and kept in
        ' mintNewDenp so later resets can show it again.
        If gblnDenpAuto = True Then
            '自動採番
            txtDDate.NnsNextFocus = False
            gobjCommDB.pfcGetSirtzSEQ_999()
            mintNewDenp = gobjCommDB.mintSirtzSEQ_999
            txtDenp.Text = mintNewDenp.ToString
        End If

        ' 99999 means no fixed store; any other value locks the store fields to that store,
        ' retitles the header and starts input at the supplier.
        If gintIni処理店舗 <> 99999 Then
            txtTenpo.Text = gintIni処理店舗.ToString
            txtTenpo.Enabled = False
            lblTenpoNM.Text = fncGetNM_MyTable(gdtbTENPO, gintIni処理店舗)
            cboTenpo.Enabled = False
            ' Removes the second entry of the 区分 combo; because the timer runs once, this happens
            ' only once per form.
            cboKUBUN.Items.RemoveAt(1)
            CntHP.mcntHP_NAME(0) = "返 品 伝 票 入力"
            CntHP.mcntHP_Disp()
            txtSiire.Focus()
        Else
            cboKUBUN.Focus()
        End If

        mblnChk_Cancel = False
    End Sub

    ''' <summary>
    ''' Copies flags 1 to 24 into the panel and redraws the keys in their normal, unshifted state.
    ''' </summary>
    Private Sub subFkey_Function()
        '###############################################################################################
        ''*　機能 : FKey使用定義 ＆ 表示
        ''##############################################################################################
        Dim intCnt As Integer

        For intCnt = 1 To 24
            CntFP.mcntFPintF_FUNC(intCnt) = mblnFkeyUse(intCnt)
        Next
        CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.Ｆ通常)
    End Sub

    ''' <summary>
    ''' blnKeyInit True resets only key controls, totals and mode display; False also re-enables
    ''' inputs, restores default key flags and empties the detail rows. mblnChk_Cancel stays True
    ''' during the reset, so subTANTO_Get skips its operator check until the flag is cleared at the
    ''' end.
    ''' </summary>
    Private Sub sub画面初期化(ByVal blnKeyInit As Boolean)
        '###############################################################################################
        ''*　機能 : 画面初期化
        ''##############################################################################################
        mblnChk_Cancel = True

        subInit_KeyControl(blnKeyInit)
        With Me
            .txtUnsou.Text = "0"
            .lblTkosu.Text = "0"
            .txtGoukei.Text = "0"
            .lblTDkei.Text = "0"
            .lblTUkei.Text = "0"
            .txtTAX.Text = "0"
            .txtNEBIK.Text = "0"
            ' Freight, tax and discount are zeroed and disabled on every reset.
            .txtUnsou.Enabled = False
            .txtTAX.Enabled = False
            .txtNEBIK.Enabled = False
        End With

        Call sub処理区分画面設定(genmMode)
        If blnKeyInit = False Then
            With Me
                If .pnlKey.Enabled = False Then .pnlKey.Enabled = True
                ' The store fields are re-enabled only when no fixed store is configured, so a
                ' locked store stays locked after F3 or F12.
                If gintIni処理店舗 = 99999 Then
                    If .txtTenpo.Enabled = False Then .txtTenpo.Enabled = True
                    If .cboTenpo.Enabled = False Then .cboTenpo.Enabled = True
                End If

                If .cboKUBUN.Enabled = False Then .cboKUBUN.Enabled = True
                If .txtSiire.Enabled = False Then
                    .txtSiire.Enabled = True
                    .cboSiire.Enabled = True

                End If
                If .chkItaku.Enabled = False Then .chkItaku.Enabled = True
                If .txtSDate.Enabled = False Then .txtSDate.Enabled = True
                If .txtDDate.Enabled = False Then .txtDDate.Enabled = True
                ' This runs after sub処理区分画面設定, so with manual numbering txtDenp ends up enabled
                ' even in new mode, where the mode routine had disabled it.
                If gblnDenpAuto = False Then
                    If .txtDenp.Enabled = False Then .txtDenp.Enabled = True
                End If
            End With

            ' Default keys after a full reset: 1, 3, 6, 7, 8, 9, 13 and 17 on; 5 and 12 off; 11 on
            ' only outside new mode.
            mblnFkeyUse(1) = True
            mblnFkeyUse(3) = True
            mblnFkeyUse(6) = True
            mblnFkeyUse(7) = True
            mblnFkeyUse(8) = True
            mblnFkeyUse(9) = True
            If genmMode = 処理Mode.新規 Then
                mblnFkeyUse(11) = False
            Else
                mblnFkeyUse(11) = True
            End If
            mblnFkeyUse(12) = False
            mblnFkeyUse(13) = True
            mblnFkeyUse(17) = True

            mblnFkeyUse(5) = False
            subFkey_Function()

            '明細リセット処理
            If mrsMEISAI.MaxMRows > 0 Then
                mrsMEISAI.Clear()
                mrsMEISAI.MaxMRows = 0
            End If

            ' ReDim without Preserve discards the previous rows and leaves indices 0 to 5.
            ReDim gudtMeisai(5)

            ReDim gudtIniValue(5)

            ' Assigning Nothing resets mdecOldTax to its type's default value.
            mdecOldTax = Nothing

        End If

        mblnChk_Cancel = False

    End Sub
#End Region

#Region " キーコントロールイベント "
    ''' <summary>
    ''' Shift shows the shifted key labels, F1 to F24 are mapped to 1 to 24 (F12 gives 123 - 112 + 1
    ''' = 12), and the arrow keys move focus between controls.
    ''' </summary>
    Private Sub frmSK0302_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '###############################################################################################
        ''*　機能 : キーコントロールイベント
        ''##############################################################################################
        Select Case e.KeyCode
            Case Keys.ShiftKey          'シフトキー
                CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.Ｆシフト)
            Case Keys.F1 To Keys.F24    'ファンクション キー
                CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)
            Case Keys.Up
                ' Up moves focus backwards except in the grid and the 区分 combo; mblnFlgUpKey is
                ' True only while SelectNextControl runs, so focus handlers can tell the move came
                ' from Up.
                If Not (Me.ActiveControl Is mrsMEISAI OrElse Me.ActiveControl Is cboKUBUN) Then
                    mblnFlgUpKey = True
                    Me.SelectNextControl(Me.ActiveControl, False, True, True, True)
                End If
                mblnFlgUpKey = False

            Case Keys.Down
                ' Down moves forwards except in the grid, the 区分 combo and txtDenp.
                If Not (Me.ActiveControl Is mrsMEISAI OrElse Me.ActiveControl Is cboKUBUN OrElse Me.ActiveControl Is txtDenp) Then
                    Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
                End If
            ' PageUp and PageDown are caught here but do nothing.
            Case Keys.PageUp
            Case Keys.PageDown
        End Select
    End Sub

    ''' <summary>
    ''' Releasing Shift puts the normal key labels back.
    ''' </summary>
    Private Sub frmSK0302_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        '###############################################################################################
        ''*　機能 : キーアップイベント
        ''##############################################################################################
        Select Case e.KeyCode
            Case Keys.ShiftKey          'シフトキー
                CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.Ｆ通常)
        End Select
    End Sub
#End Region

#Region " Fkeyイベント "
    ''' <summary>
    ''' For keys 1, 3 and 13 with e True, NnsExitCheckSh is turned off and mblnChk_Cancel is set, so
    ''' subTANTO_Get skips its check; e False restores both.
    ''' </summary>
    Private Sub CntFP_cntFkey_Mouse(ByVal e As Boolean, ByVal intI As Integer) Handles CntFP.cntFkey_Mouse
        '###############################################################################################
        ''*　機能 : eventCntFkey_Mouse
        ''##############################################################################################
        If e = False Then
            mblnChk_Cancel = False
            NnsTextBox.NnsTextBox.NnsExitCheckSh = True
        Else
            If intI = 1 _
                Or intI = 3 _
                Or intI = 13 Then
                NnsTextBox.NnsTextBox.NnsExitCheckSh = False
                mblnChk_Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts on the function-key number raised by CntFP; keys not listed are ignored.
    ''' </summary>
    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
        '###############################################################################################
        ''*　機能 : FKey選択
        ''##############################################################################################
        Dim objPassWord As FrmPassWard.frmPassW
        Select Case e
            Case 1                      'F1 :終了
                Me.Close()
            Case 3                      'F3 :取消
                ' F3 resets the screen but keeps the mode; in new mode with automatic numbering
                ' the reserved number is shown again.
                Call sub画面初期化(False)         '画面初期化
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)

                If gblnDenpAuto = True AndAlso genmMode = 処理Mode.新規 Then
                    txtDenp.Text = mintNewDenp.ToString
                End If

                Call subSetFocus_KeyControl()
            Case 6                      'F6 :新規
                If gblnDenpAuto = True Then
                    txtDenp.Text = mintNewDenp.ToString
                End If
                genmMode = 処理Mode.新規
                Call sub処理区分画面設定(genmMode)
                mblnFkeyUse(11) = False
                subFkey_Function()
                Call subSetFocus_KeyControl()
            Case 7                      'F7 :変更
                objPassWord = Nothing
                ' The password dialog appears only when the setting is above 0; with 0, OrElse
                ' skips reading objPassWord, which is still Nothing.
                If gintIni伝票変更Pass > 0 Then
                    objPassWord = New FrmPassWard.frmPassW()
                    objPassWord.ShowDialog()
                End If
                If gintIni伝票変更Pass = 0 OrElse _
                objPassWord.DialogResult = Windows.Forms.DialogResult.Yes Then
                    genmMode = 処理Mode.変更
                    Call sub処理区分画面設定(genmMode)
                    mblnFkeyUse(11) = True
                    subFkey_Function()
                    Call subSetFocus_KeyControl()
                End If
            Case 8                      'F8 :削除
                objPassWord = Nothing
                If gintIni伝票削除Pass > 0 Then
                    objPassWord = New FrmPassWard.frmPassW()
                    objPassWord.ShowDialog()
                End If
                If gintIni伝票削除Pass = 0 OrElse _
                objPassWord.DialogResult = Windows.Forms.DialogResult.Yes Then
                    genmMode = 処理Mode.削除
                    Call sub処理区分画面設定(genmMode)
                    mblnFkeyUse(11) = True
                    subFkey_Function()
                    Call subSetFocus_KeyControl()
                End If
            Case 9                      'F9 :印刷
                Dim reportSQL As String

                Dim intSortKey As Integer

                ' Sort key is the 区分 index plus 2, e.g. index 0 gives 2 and no selection (-1)
                ' gives 1.
                intSortKey = cboKUBUN.SelectedIndex + 2

                ' New mode prints through fncMakePrintSQL; other modes need a slip already shown
                ' in the grid.
                If genmMode = 処理Mode.新規 Then
                    reportSQL = fncMakePrintSQL()
                Else
                    If mrsMEISAI.MaxMRows < 1 Then
                        Dim strMsg As String
                        strMsg = "印刷する伝票データを検索、選択し、 表示してから行います。"
                        MessageBox.Show(strMsg, "確認", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    reportSQL = fncMakeNowSQL(intSortKey)
                End If
                ' The print flag is updated only when fncPrint reports success; the cursor,
                ' progress bar and message are reset either way.
                If fncPrint(reportSQL) = True Then
                    Call fncUpdatePrintFlg()
                End If

                Me.Cursor = Cursors.Default
                CntFP.mcntFPintPbar(0) = 0
                CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.進捗バー)
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
                Call subSetFocus_KeyControl()
            Case 11                     'F11
                If genmMode = 処理Mode.変更 Or genmMode = 処理Mode.削除 Then
                    ' AndAlso means the slip is read and shown only after the search returns True
                    ' and the data fetch succeeds; in new mode F11 does nothing.
                    If fnc検索_FrmDENP_GET() AndAlso gobjSITZ.FncSITZ_DATA_Get() Then
                        Call sub表示_1伝票()
                    End If
                End If

            Case 12                     'F12:実行
                ' F12 returns at once while mblnDoubleAction is set; the flag is cleared after
                ' fnc実行処理 returns, whatever its result.
                If mblnDoubleAction Then
                    Exit Sub
                End If
                ' After a successful run in new mode with automatic numbering, a fresh number is
                ' reserved before the screen resets.
                If fnc実行処理(genmMode) Then
                    If gblnDenpAuto = True AndAlso genmMode = 処理Mode.新規 Then
                        gobjCommDB.pfcGetSirtzSEQ_999()
                        mintNewDenp = gobjCommDB.mintSirtzSEQ_999
                        txtDenp.Text = mintNewDenp.ToString
                    End If
                    Call sub画面初期化(False)
                    gblnFlgGuidMsg残す = True
                    Call subSetFocus_KeyControl()
                End If
                mblnDoubleAction = False
            Case 13                     'F13:検索
                mblnChk_Cancel = False
                ' -14 asks for the all-search, as in subTANTO_Get.
                Call fnc検索ByMasterGet(-14, Nothing)      '-14(All検索)

                CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.Ｆ通常)

                Call subSetFocus_KeyControl()

            Case 17                     'F17:設定
                ' When the settings dialog returns Yes, the settings are saved to XML, read back
                ' into item data and applied to the screen, the numbering flag is recalculated and
                ' the key controls are reset.
                Dim obj設定 = New frmSK0302_設定
                obj設定.ShowDialog()
                If obj設定.DialogResult = Windows.Forms.DialogResult.Yes Then
                    Call subSaveMyXML()
                    subXml_画面定義_Read()
                    subXml_to_項目Data()
                    Call sub画面項目セット処理()
                    gblnDenpAuto = fncCheck_CInt(gudt項目Data(KeyCtrl.伝票番号).strNewSet)
                    sub画面初期化(True)
                    If gblnDenpAuto = True AndAlso genmMode = 処理Mode.新規 Then txtDenp.Text = mintNewDenp.ToString
                End If
                obj設定 = Nothing
                CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.Ｆ通常)
                Call subSetFocus_KeyControl()
        End Select
    End Sub
    ''' <summary>
    ''' Turns each item's settings into one line with fncMake1Line and serialises mXml画面定義 to
    ''' gstrAPL_PATH plus C_FILE_MyXML. The file is overwritten each time, not appended, and uses
    ''' the system default encoding.
    ''' </summary>
    Private Sub subSaveMyXML()
        Dim strFILE_NAME As String = gstrAPL_PATH & C_FILE_MyXML

        Dim writer As New StreamWriter(strFILE_NAME, False, Encoding.Default)

        Dim serializer = New XmlSerializer(GetType(XmlData))

        mXml画面定義.Xml区分 = fncMake1Line(gudt項目Data(KeyCtrl.区分))
        mXml画面定義.Xml委託仕入 = fncMake1Line(gudt項目Data(KeyCtrl.委託仕入))
        mXml画面定義.Xml伝票印刷 = fncMake1Line(gudt項目Data(KeyCtrl.伝票印刷))
        mXml画面定義.Xml店舗 = fncMake1Line(gudt項目Data(KeyCtrl.店舗))
        mXml画面定義.Xml仕入先 = fncMake1Line(gudt項目Data(KeyCtrl.仕入先))
        mXml画面定義.Xml担当者 = fncMake1Line(gudt項目Data(KeyCtrl.担当者))
        mXml画面定義.Xml備考 = fncMake1Line(gudt項目Data(KeyCtrl.備考))
        mXml画面定義.Xml処理日付 = fncMake1Line(gudt項目Data(KeyCtrl.処理日付))
        mXml画面定義.Xml伝票日付 = fncMake1Line(gudt項目Data(KeyCtrl.伝票日付))
        mXml画面定義.Xml伝票番号 = fncMake1Line(gudt項目Data(KeyCtrl.伝票番号))


        serializer.Serialize(writer, mXml画面定義)

        'ファイルを閉じる
        writer.Close()
    End Sub
#End Region

#Region " 機能ルーチン "

    ''' <summary>
    ''' Sets colours and the mode label for the given mode; the label text is set twice, and the
    ''' second assignment is the one that stays. Delete mode uses EditType Normal, while new and
    ''' change use Replace.
    ''' </summary>
    Private Sub sub処理区分画面設定(ByVal enmMode As 処理Mode)
        '################################################################################
        ' 機能：処理区分による画面の項目位置の設定変更
        '################################################################################

        Select Case enmMode
            Case Is = 処理Mode.新規
                Me.BackColor = gcolB新規
                Me.pnlKey.BackColor = gcolB新規
                Me.pnlTAIL.BackColor = gcolB新規
                Me.lbl処理区分.Text = gstr新規処理
                Me.lbl処理区分.ForeColor = gcolF新規
                Me.lbl処理区分.Text = gstr新規処理
                Me.mrsMEISAI.EditType = GrapeCity.Win.ElTabelle.EditType.Replace
                If txtDenp.Enabled = True Then
                    txtDenp.Enabled = False
                End If
            Case Is = 処理Mode.変更
                Me.BackColor = gcolB変更
                Me.pnlKey.BackColor = gcolB変更
                Me.pnlTAIL.BackColor = gcolB変更
                Me.lbl処理区分.Text = gstr新規処理
                Me.lbl処理区分.ForeColor = gcolF変更
                Me.lbl処理区分.Text = gstr変更処理
                Me.mrsMEISAI.EditType = GrapeCity.Win.ElTabelle.EditType.Replace
                ' In change or delete mode with automatic numbering, txtDenp is enabled and
                ' cleared if it still shows the reserved number, so an existing slip number can be
                ' entered.
                If gblnDenpAuto = True Then
                    If txtDenp.Enabled = False Then
                        txtDenp.Enabled = True
                    End If
                    If txtDenp.Text = mintNewDenp.ToString Then
                        txtDenp.Text = ""
                    End If
                End If
            Case Is = 処理Mode.削除
                Me.BackColor = gcolB削除
                Me.pnlKey.BackColor = gcolB削除
                Me.pnlTAIL.BackColor = gcolB削除
                Me.lbl処理区分.Text = gstr新規処理
                Me.lbl処理区分.ForeColor = gcolF削除
                Me.lbl処理区分.Text = gstr削除処理
                Me.mrsMEISAI.EditType = GrapeCity.Win.ElTabelle.EditType.Normal
                If gblnDenpAuto = True Then
                    If txtDenp.Enabled = False Then
                        txtDenp.Enabled = True
                    End If
                    If txtDenp.Text = mintNewDenp.ToString Then
                        txtDenp.Text = ""
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Turns off every listed key except 3 and 12, also leaves 9 on in change and delete mode, then
    ''' pushes the flags to the panel.
    ''' </summary>
    Private Sub sub処理区分Fkey設定(ByVal enmMode As 処理Mode)
        '################################################################################
        ' 機能：処理区分によるFkeyの設定幅を変更する
        '################################################################################

        Select Case enmMode
            Case Is = 処理Mode.新規
                Me.mblnFkeyUse(1) = False
                Me.mblnFkeyUse(3) = True
                Me.mblnFkeyUse(5) = False
                Me.mblnFkeyUse(6) = False
                Me.mblnFkeyUse(7) = False
                Me.mblnFkeyUse(8) = False
                Me.mblnFkeyUse(9) = False
                Me.mblnFkeyUse(11) = False
                Me.mblnFkeyUse(12) = True
                Me.mblnFkeyUse(13) = False
                Me.mblnFkeyUse(17) = False
            Case Is = 処理Mode.変更, 処理Mode.削除
                Me.mblnFkeyUse(1) = False
                Me.mblnFkeyUse(3) = True
                Me.mblnFkeyUse(5) = False
                Me.mblnFkeyUse(6) = False
                Me.mblnFkeyUse(7) = False
                Me.mblnFkeyUse(8) = False
                Me.mblnFkeyUse(9) = True
                Me.mblnFkeyUse(11) = False
                Me.mblnFkeyUse(12) = True
                Me.mblnFkeyUse(13) = False
                Me.mblnFkeyUse(17) = False
        End Select
        Call subFkey_Function()

    End Sub
    ''' <summary>
    ''' Reads the operator code from header slot 8 and validates it through gobjTanto. When blnCheck
    ''' is True and the operator has a nonzero password, the entry must match before it is accepted.
    ''' An unknown code or a wrong password opens the -14 search. While mblnChk_Cancel is True
    ''' nothing is checked; the header is always redrawn and the flag cleared at the end.
    ''' </summary>
    Private Sub subTANTO_Get(ByVal blnCheck As Boolean)
        '###############################################################################################
        ''*　機能 : 担当者流用による、呼出し
        ''##############################################################################################
        Dim blnOK As Boolean
        Dim lngTANTO As Long
        Dim strMsg As String

        ' The error flag stays True unless subTANTO_OK accepts an operator.
        mblnERR_On = True

        If mblnChk_Cancel = False Then
            ' The header text is implicitly converted to Long here.
            lngTANTO = CntHP.mcntHP_NAME(8)
            gobjTanto.mintKAISYA = gintIni会社
            gobjTanto.mlngCD = lngTANTO
            blnOK = gobjTanto.fncTANTO_Check
            If blnOK Then
                If blnCheck = False Then
                    Call subTANTO_OK(lngTANTO)
                Else
                    If gobjTanto.mintPassWord = 0 Then
                        Call subTANTO_OK(lngTANTO)
                    Else
                        '業務ロック
                        gobjPassWord.ShowDialog()
                        If gobjTanto.mintPassWord = gobjPassWord.mintPassWord Then
                            Call subTANTO_OK(lngTANTO)
                        Else
                            strMsg = "パスワードが違います。担当者入力できません"
                            MessageBox.Show(strMsg, "確認", _
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            mblnERR_On = True
                            fnc検索ByMasterGet(-14, Nothing)
                        End If

                    End If
                End If

            Else
                ' An unregistered code puts this message in the header name slot.
                CntHP.mcntHP_NAME(9) = "担当者未登録"
                mblnERR_On = True
                fnc検索ByMasterGet(-14, Nothing)
            End If
        End If

        CntHP.mcntHP_Disp()
        mblnChk_Cancel = False

    End Sub
    ''' <summary>
    ''' Accepts an operator: the code is padded to five digits (42 becomes "00042"), and the name,
    ''' global operator and level are stored.
    ''' </summary>
    Private Sub subTANTO_OK(ByVal lngTANTO As Long)
        CntHP.mcntHP_NAME(8) = Format(lngTANTO, "00000")
        CntHP.mcntHP_NAME(9) = gobjTanto.mstrTANTO_Name
        glngIni担当者 = lngTANTO
        gintIni担当Level = gobjTanto.mintLevel
        mblnERR_On = False
    End Sub

#End Region


End Class
