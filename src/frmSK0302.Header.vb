' Loads per-field screen definitions for a slip header from an XML file into the shared gudt項目Data
' array and applies them to the header labels and inputs: visibility, tab order, default values,
' initial focus and guidance text. The data path is subXml_画面定義_Read, then subXml_to_項目Data with
' sub各項目定義変換処理, then sub画面項目セット処理. subInit_KeyControl, subSetFocus_KeyControl and
' HeddaControl_GotFocus read the same array later. The flag mblnChk_Cancel is raised around
' programmatic changes so that checks testing it stay silent. Supplier lookups fill tax and order
' globals, which decide whether txtTAX is enabled, and Enter on the slip number runs
' mode-dependent checks before the detail grid mrsMEISAI is opened.
Option Strict Off
Option Explicit On

Imports GrapeCity.Win.ElTabelle
Imports System.Xml.Serialization
Imports System.IO

Partial Public Class frmSK0302
    Inherits System.Windows.Forms.Form

#Region "●<プロシージャ名>項目定義情報取得処理"
    ''' <summary>
    ''' XML項目定義情報取得処理
    ''' </summary>
    ''' <remarks>画面クラス間でデータを受け渡しする</remarks>
    Private Sub subXml_画面定義_Read()
        '運用定義情報取得(XML)
        Dim strXMLFile As String = gstrAPL_PATH & C_FILE_MyXML

        ' The serializer is built for XmlData, so the file's root element and members must match
        ' that class or Deserialize throws and the catch below ends the program.
        Dim XML As System.Xml.Serialization.XmlSerializer
        XML = New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

        ' The file is read with the system default code page rather than UTF-8. A missing file
        ' throws here, outside the Try, so that case does not reach the message below.
        Dim sr As StreamReader = New StreamReader(strXMLFile, System.Text.Encoding.Default)
        Try
            ' Both the field conversion and the screen setup run inside the Try. A short comma
            ' list or a non-numeric level therefore also lands in the catch and ends the
            ' application.
            mXml画面定義 = CType(XML.Deserialize(sr), XmlData)
            sr.Close()
            Call subXml_to_項目Data()

            '画面項目セット処理
            Call sub画面項目セット処理()

        Catch ex As Exception
            ' The reader is closed again here because the failure may come before or after the
            ' Close in the Try block.
            sr.Close()
            Dim msg As String
            msg = "運用設定情報の取得エラー" & vbCrLf
            msg = msg & "プログラムを終了します"
            MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End Try
    End Sub
    ''' <summary>
    ''' XML取得データ転送
    ''' </summary>
    ''' <remarks>編集後、格納グローバル配列に移す</remarks>
    Private Sub subXml_to_項目Data()
        ' Entries 0 and 1 hold only a name (title and printer). Each later entry is filled from
        ' one comma-separated XML string, in the order of the KeyCtrl constants.
        Dim strData As String()

        'プログラム名
        gudt項目Data(0).strName = mXml画面定義.XmlTitle
        'プリンタ名
        gudt項目Data(1).strName = mXml画面定義.XmlMyPrinter

        '区分（2）
        strData = Split(mXml画面定義.Xml区分, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.区分)
        '委託仕入（3）
        strData = Split(mXml画面定義.Xml委託仕入, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.委託仕入)
        '伝票印刷（4）
        strData = Split(mXml画面定義.Xml伝票印刷, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.伝票印刷)
        '店舗（5）
        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.店舗)
        'ブランド（6）　
        strData = Split(mXml画面定義.Xml仕入先, ",")
        ' The ブランド comment and the 仕入先 key refer to the same entry: the supplier code field.
        Call sub各項目定義変換処理(strData, KeyCtrl.仕入先)
        '担当者（7）
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.担当者)
        '備考（8）
        strData = Split(mXml画面定義.Xml備考, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.備考)
        '処理日付（9）
        strData = Split(mXml画面定義.Xml処理日付, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.処理日付)
        '伝票日付（10）
        strData = Split(mXml画面定義.Xml伝票日付, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.伝票日付)
        '伝票番号（11）
        strData = Split(mXml画面定義.Xml伝票番号, ",")
        Call sub各項目定義変換処理(strData, KeyCtrl.伝票番号)

    End Sub
    ''' <summary>
    ''' Needs at least nine comma-separated fields, or strData(8) throws. Under Option Strict Off
    ''' the numeric fields are converted implicitly, so for example "備考,1,0,7,1,0, ,guide, " gives
    ''' level 1, tab index 7 and TabStop 1. Text that is not numeric throws.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudt項目Data(intI)
            .strName = strData(0)
            .intLevel = strData(1)
            .intInit = strData(2)
            .intIndex = strData(3)
            .intTabStop = strData(4)
            .intFocus = strData(5)
            .strNewSet = strData(6).Trim
            ' Memo1 loses spaces at both ends, while Memo2 keeps leading spaces and loses only
            ' trailing ones.
            .strMemo1 = strData(7).Trim.TrimEnd
            .strMemo2 = strData(8).TrimEnd
        End With
    End Sub
#End Region


    ''' <summary>
    ''' 項目定義に基づく項目をセットする
    ''' </summary>
    Private Sub sub画面項目セット処理()
        ' The label arguments may be Nothing for the check boxes, which have no separate caption
        ' label. The third label is the name display beside a code box.
        With Me
            '区分（2）
            subSet画面項目属性(KeyCtrl.区分, .lbl区分, .cboKUBUN)
            '委託仕入（3）
            subSet画面項目属性(KeyCtrl.委託仕入, Nothing, .chkItaku)
            '伝票印刷（4）
            subSet画面項目属性(KeyCtrl.伝票印刷, Nothing, .chkPrint)
            '店舗（5）
            subSet画面項目属性(KeyCtrl.店舗, .lblTenpoCD, .txtTenpo, .lblTenpoNM)
            'ブランド（6）　
            subSet画面項目属性(KeyCtrl.仕入先, .lblSiireCD, .txtSiire, .lblSiireNM)
            '担当者（7）
            subSet画面項目属性(KeyCtrl.担当者, .lblTantoCD, .txtTanto, .lblTantoNM)
            '備考（8）
            subSet画面項目属性(KeyCtrl.備考, .lblBiko, .txtBiko)
            '処理日付（9）
            subSet画面項目属性(KeyCtrl.処理日付, .lblSDate, .txtSDate)
            '伝票日付（10）
            subSet画面項目属性(KeyCtrl.伝票日付, .lblDDate, .txtDDate)
            '伝票番号（11）
            subSet画面項目属性(KeyCtrl.伝票番号, .lblDenp, .txtDenp)
        End With
    End Sub
    ''' <summary>
    ''' Every control is hidden first, so a level of 0 or below leaves it hidden. In that case its
    ''' TabIndex and TabStop are left unchanged.
    ''' </summary>
    Private Sub subSet画面項目属性(ByVal intI As Integer, ByVal lbl項目名 As Label, ByVal NnsTxt As Control, _
                                                            Optional ByVal lblコメント As Label = Nothing)
        If lbl項目名 IsNot Nothing Then lbl項目名.Visible = False
        NnsTxt.Visible = False
        If lblコメント IsNot Nothing Then lblコメント.Visible = False
        With gudt項目Data(intI)
            '表示なしレベル以外
            If .intLevel > 0 Then
                If lbl項目名 IsNot Nothing Then lbl項目名.Visible = True
                NnsTxt.Visible = True
                If lbl項目名 IsNot Nothing Then lbl項目名.Text = Trim(.strName)
                NnsTxt.TabIndex = .intIndex
                ' CBool turns any nonzero intTabStop into True; only 0 removes the control from
                ' the tab order.
                NnsTxt.TabStop = CBool(.intTabStop)
                If lblコメント IsNot Nothing Then lblコメント.Visible = True
                ' The 内税 label has no slot of its own in the definitions and follows the supplier
                ' field's visibility.
                If intI = KeyCtrl.仕入先 Then lblSOUGAKU.Visible = True
            End If
        End With
    End Sub
#Region "イベント"
#Region "区分コンボボックス"
    Private Sub cboKUBUN_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboKUBUN.SelectedIndexChanged
        With Me
            ' Indexes 0 and 1 enable the print check box and show the combo in white on red. Any
            ' other index, including -1 for no selection, clears and disables printing.
            If .cboKUBUN.SelectedIndex = 0 OrElse .cboKUBUN.SelectedIndex = 1 Then
                '移動、外返は必ず印刷する
                .chkPrint.Enabled = True
                '区分を赤反転に
                cboKUBUN.ForeColor = Color.White
                cboKUBUN.BackColor = Color.Red
            Else
                .chkPrint.Checked = False
                .chkPrint.Enabled = False
                'ノーマル色に
                cboKUBUN.ForeColor = Color.Black
                cboKUBUN.BackColor = Color.White
            End If
        End With
    End Sub
#End Region
#Region "ENTERキー→端写制御"
    '''-----------------------------------------------------------------------
    ''' <summary>
    '''     コントロールを通えるエンターＫＥＹ → TAB（SHIFTなしTABのみ）
    ''' </summary>
    ''' <param name="sender">制御元</param>
    ''' <param name="e">イベント引数e()</param>
    '''-----------------------------------------------------------------------
    Private Sub subNextCtrl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboKUBUN.KeyDown, chkPrint.KeyDown, chkItaku.KeyDown
        ' SelectNextControl moves forward among tab stops, includes nested controls and wraps at
        ' the end. This gives Enter the same effect as Tab on these three controls.
        If e.KeyCode = Keys.Enter Then
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
        End If
    End Sub
#End Region
#Region "伝票番号キー押下処理"
    Private Sub txtDenp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDenp.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                '－伝票番号
                Dim strMSG As String = ""

                ' With automatic numbering in new mode this returns before any check, tax setting
                ' or grid preparation.
                If gblnDenpAuto AndAlso genmMode = 処理Mode.新規 Then
                    '自動採番で新規なら、入力チェック不要
                    Exit Sub
                ElseIf genmMode = 処理Mode.新規 Then
                    '入力チェック
                    If fncCheck_HeddaKeyValue() = False Then Exit Sub
                    '項目の重複チェック
                    If 0 < fncGetDenpCount(True) Then
                        ' fncGetDenpCount(True) returning any positive count means the key already
                        ' exists, so new entry is refused.
                        strMSG = "既にこの伝票はあります。 処理を中止します。"
                        MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                Else
                    '修正処理、移動は入力チェックする
                    If fncCheck_HeddaKey検索() = False Then Exit Sub
                End If

                ' gintTAXKUBN comes from the last successful supplier lookup in fncGetSiireInfo;
                ' only the value 1 allows editing the tax field.
                If gintTAXKUBN = 1 Then
                    txtTAX.Enabled = True
                Else
                    txtTAX.Enabled = False
                End If

                Call sub処理区分Fkey設定(genmMode)
                Select Case genmMode
                    Case 処理Mode.新規
                        '使用不能
                        With Me
                            ' Once detail entry starts, the key fields that identify the slip are
                            ' locked. The double-click and label-click pickers check Enabled and
                            ' then do nothing.
                            .cboKUBUN.Enabled = False
                            .txtTenpo.Enabled = False
                            .cboTenpo.Enabled = False
                            .txtSiire.Enabled = False
                            .cboSiire.Enabled = False
                            .chkItaku.Enabled = False
                        End With
                        '新規行挿入
                        '行数の再設定
                        If mrsMEISAI.MaxMRows = 0 Then
                            ' An empty grid gets one row whose header shows "*" so that there is a
                            ' row to type into.
                            mrsMEISAI.MaxMRows = 1
                            mrsMEISAI.RowHeaders(0, 0, 0).Caption = "*"
                        End If
                        'あらかじめ項目指定
                        mrsMEISAI.Focus()
                        '行末へ
                        mrsMEISAI.KeyAction(MKeyAction.LastCellInMRow)
                        '行最初へ
                        mrsMEISAI.KeyAction(MKeyAction.FirstCellInMRow)
                    ' Edit and delete modes load the slip with fncGet_1伝票 and display it only on
                    ' success. Other modes stop after the tax and function-key setup.
                    Case 処理Mode.変更, 処理Mode.削除
                        '表示ロジック
                        If fncGet_1伝票(False) Then
                            sub表示_1伝票()
                        Else
                            Exit Sub
                        End If
                End Select
        End Select

    End Sub
    '新規ー＞明細欄
    Private Sub sub新規表入力()
        ' Runs the same header checks and grid preparation as the new-mode Enter path in
        ' txtDenp_KeyDown, but without the automatic-numbering shortcut. Here the function keys
        ' are set after the grid row exists.
        Dim strMSG As String
        '入力チェック
        If fncCheck_HeddaKeyValue() = False Then Exit Sub
        '項目の重複チェック
        If 0 < fncGetDenpCount(True) Then
            strMSG = "既にこの伝票はあります。 処理を中止します。"
            MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If gintTAXKUBN = 1 Then
            txtTAX.Enabled = True
        Else
            txtTAX.Enabled = False
        End If

        '使用不能
        With Me
            .cboKUBUN.Enabled = False
            .txtTenpo.Enabled = False
            .cboTenpo.Enabled = False
            .txtSiire.Enabled = False
            .cboSiire.Enabled = False
            .chkItaku.Enabled = False
        End With

        '新規行挿入
        '行数の再設定
        If mrsMEISAI.MaxMRows = 0 Then
            mrsMEISAI.MaxMRows = 1
            mrsMEISAI.RowHeaders(0, 0, 0).Caption = "*"
        End If
        Call sub処理区分Fkey設定(genmMode)
        'あらかじめ項目指定
        mrsMEISAI.Focus()
        '行末へ
        mrsMEISAI.KeyAction(MKeyAction.LastCellInMRow)
        '行最初へ
        mrsMEISAI.KeyAction(MKeyAction.FirstCellInMRow)
    End Sub


#End Region
#Region "コントロール検証後処理"
#Region "ー＞店舗"
    Private Sub txtTenpo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTenpo.Validated
        ' fncCheck_CInt converts the typed code before the name lookup. An unknown code comes back
        ' as "未登録", which is shown as the name.
        lblTenpoNM.Text = fncGetNM_MyTable(gdtbTENPO, fncCheck_CInt(txtTenpo.Text))
        lblTenpoNM.Refresh()
    End Sub
#End Region
#Region "ー＞仕入先"
    Private Sub txtSiire_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSiire.Validated

        ' On success fncGetSiireInfo sets the name itself; only the failure case is written here.
        If fncGetSiireInfo(fncCheck_CInt(txtSiire.Text)) = False Then
            lblSiireNM.Text = "未登録"
            lblSOUGAKU.Text = ""
        End If

    End Sub
#End Region
#Region "ー＞担当者"
    Private Sub txtTanto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTanto.Validated
        lblTantoNM.Text = fncGetNM_MyTable(gdtbTANTO, fncCheck_CInt(txtTanto.Text))
        lblTantoNM.Refresh()
    End Sub
#End Region
#Region "ー＞伝票日付"
    Private Sub txtDDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDate.Validated
        ' A lock date of 0 or less disables this check. gintLockDate is compared as an integer and
        ' formatted with "0000/00/00", so an eight-digit value is shown as four, two and two
        ' digits separated by slashes.
        If 0 < gintLockDate Then
            If fncCheck_CInt(txtDDate.Text) <= gintLockDate Then
                ' mblnChk_Cancel is True while subInit_KeyControl or subSetFocus_KeyControl move
                ' values or focus, so those moves raise no message.
                If mblnChk_Cancel = False Then
                    Dim strMSG As String
                    strMSG = "仕入ロック日 " & Format(gintLockDate, "0000/00/00") & " 以前は入力出来ません"
                    MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Validated fires after focus has already left, so focus is sent back to force
                    ' a new date.
                    txtDDate.Focus()
                End If
            End If
        End If
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Asks the supplier object for one record keyed by company and code. The ReDim to a single
    ''' element discards any earlier result first.
    ''' </summary>
    Private Function fncGetSiireInfo(ByVal intSiire As Integer) As Boolean
        fncGetSiireInfo = False
        ReDim gobjSiire.mudtSIIRE(0)

        gobjSiire.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSiire.mudtSIIRE(0).mintCD = intSiire
        fncGetSiireInfo = gobjSiire.fnc仕入先_get()

        ' Only a successful lookup copies the tax division, tax computation, order division and
        ' order method into the globals. After a failure they keep the previous supplier's values,
        ' and the txtTAX decision below uses those values.
        If fncGetSiireInfo = True Then
            lblSiireNM.Text = gobjSiire.mudtSIIRE(0).mstrNM.TrimEnd
            lblSOUGAKU.Text = ""
            If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 Then lblSOUGAKU.Text = "内税"
            gintTAXKUBN = gobjSiire.mudtSIIRE(0).mintTAXKUBN
            gintTAXCOMP = gobjSiire.mudtSIIRE(0).mintTAXCOMP
            gint発注区分 = gobjSiire.mudtSIIRE(0).mintHAKUBN
            gint発注方法 = gobjSiire.mudtSIIRE(0).mintHAHOU
        End If

        ' The freight and discount fields are enabled whether or not the lookup succeeded.
        txtUnsou.Enabled = True
        txtNEBIK.Enabled = True
        If gintTAXKUBN = 1 Then
            txtTAX.Enabled = True
        Else
            txtTAX.Enabled = False
        End If

        lblSiireNM.Refresh()
        lblSOUGAKU.Refresh()

    End Function
    ''' <summary>
    ''' Result: 0 when a cancel or error flag is set or the box is empty, -1 when the code is not in
    ''' dtb, 1 when found. strNM is assigned only on 1, and sender must be an NnsTextBox or the cast
    ''' throws.
    ''' </summary>
    Function fncGetNM(ByVal bln未登録_許可 As Boolean, ByVal sender As Object, ByRef strNM As String, ByVal dtb As DataTable) As Integer
        'Function:商品情報の取得(部品単位)
        'Return Value:0  => F3使用につき キャンセル
        '            -1　=> 未登録
        '               1　=> マスター　あり
        Dim ctrltxt As NnsTextBox.NnsTextBox = CType(sender, NnsTextBox.NnsTextBox)
        Dim strText As Object
        Dim strGetNM As String = ""

        Dim rtn As Integer = 0

        ' mblnERR_On starts True and is cleared only on a found code or an allowed unregistered
        ' one. An empty box returns 0 with the error still set.
        mblnERR_On = True

        If mblnChk_Cancel Or ctrltxt.NnsErrValue Then
            '□商品マスターの判定
        ElseIf ctrltxt.Text = "" Then
            ctrltxt.Focus()
            '未入力チェック
            mblnERR_On = True
        Else
            strText = ctrltxt.Text
            strGetNM = fncGetNM_MyTable(dtb, strText)
            If strGetNM <> "未登録" Then
                ctrltxt.Text = strText.ToString
                mblnERR_On = False
                strNM = strGetNM
                rtn = 1

            Else
                rtn = -1

                If bln未登録_許可 Then
                    '未登録を許可
                    mblnERR_On = False
                Else
                    ctrltxt.SelectAll()
                    ctrltxt.Focus()
                    mblnERR_On = True
                End If

            End If
        End If

        ' The cancel flag is consumed on every call, so one raised flag suppresses a single check.
        mblnChk_Cancel = False

        Return rtn

    End Function
#Region "ー＞控え　制御"
    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <param name="bln初期化">True:運用設定によらず初期化/False:運用設定に基づく初期化</param>
    Private Sub subInit_KeyControl(ByVal bln初期化 As Boolean)
        ' The loop walks every integer from 区分 to 伝票番号. An entry is reset when its intInit is
        ' positive or when bln初期化 forces a full reset.
        Dim intL As Integer

        For intL = KeyCtrl.区分 To KeyCtrl.伝票番号
            If 0 < gudt項目Data(intL).intInit Or bln初期化 Then
                ' Raised for the whole loop so that handlers testing it, such as
                ' txtDDate_Validated and fncGetNM, stay silent while values are written.
                mblnChk_Cancel = True

                Select Case intL
                    Case KeyCtrl.区分
                        '区分（2）
                        cboKUBUN.SelectedIndex = gudt項目Data(intL).strNewSet
                    Case KeyCtrl.委託仕入
                        '委託仕入（3）
                        chkItaku.Checked = gudt項目Data(intL).strNewSet
                    Case KeyCtrl.伝票印刷
                        '伝票印刷（4）
                        chkPrint.Checked = gudt項目Data(intL).strNewSet
                    Case KeyCtrl.店舗
                        '－店舗
                        If gintIni処理店舗 <> 99999 Then
                            ' The value 99999 is treated as no default store and leaves the code
                            ' and name blank.
                            mctrlKey(intL).Text = gintIni処理店舗.ToString
                            lblTenpoNM.Text = fncGetNM_MyTable(gdtbTENPO, gintIni処理店舗)
                        Else
                            mctrlKey(intL).Text = ""
                            lblTenpoNM.Text = ""
                        End If
                    Case KeyCtrl.仕入先
                        '－仕入先
                        mctrlKey(intL).Text = gudt項目Data(intL).strNewSet
                        lblSiireNM.Text = ""
                        lblSOUGAKU.Text = ""
                    Case KeyCtrl.担当者
                        '－担当者
                        mctrlKey(intL).Text = glngIni担当者.ToString
                        lblTantoNM.Text = fncGetNM_MyTable(gdtbTANTO, glngIni担当者)
                    Case KeyCtrl.処理日付, KeyCtrl.伝票日付
                        '－処理日付
                        '－伝票日付
                        If Trim(gudt項目Data(intL).strNewSet) = "" OrElse 0 = CInt(gudt項目Data(intL).strNewSet) Then
                            mctrlKey(intL).Text = ""
                        Else
                            mctrlKey(intL).Text = Format(Today, "yyyy/MM/dd")
                        End If
                    Case KeyCtrl.伝票番号
                        '－伝票番号
                        '伝票番号自動採番 AND 新規処理の画面初期化は触らない
                        If gblnDenpAuto = True And bln初期化 = False And genmMode = 処理Mode.新規 Then
                        Else
                            mctrlKey(KeyCtrl.伝票番号).Text = ""
                        End If
                    ' Keys not matched above, such as 備考, take strNewSet directly as their text.
                    Case Else
                        '上記以外は、入力可能項目
                        mctrlKey(intL).Text = gudt項目Data(intL).strNewSet
                End Select
            End If
        Next

        mblnChk_Cancel = False
    End Sub
    ''' <summary>
    ''' レベル０以外のListEntryに対してフォーカスをセット
    ''' </summary>
    Private Sub subSetFocus_KeyControl()
        Dim intL As Integer
        ' Moving focus can fire Validated on the control being left, so the cancel flag keeps
        ' txtDDate_Validated from warning during this move.
        mblnChk_Cancel = True
        For intL = KeyCtrl.区分 To KeyCtrl.伝票番号
            ' The first key in KeyCtrl order with a positive intFocus wins. With automatic
            ' numbering, a focus setting on the slip number goes to the slip date.
            If 0 < gudt項目Data(intL).intFocus Then
                If intL = KeyCtrl.伝票番号 AndAlso gblnDenpAuto = True Then
                    mctrlKey(KeyCtrl.伝票日付).Focus()
                Else
                    mctrlKey(intL).Focus()
                End If
                mblnChk_Cancel = False
                Exit Sub
            End If
        Next
        ' When no entry asks for focus, the supplier code box receives it.
        mctrlKey(KeyCtrl.仕入先).Focus()
        mblnChk_Cancel = False

    End Sub
    ''' <summary>
    ''' ヘッダー欄の必須入力項目チェック
    ''' </summary>
    ''' <returns>True:入力可/False:入力不可</returns>
    Private Function fncCheck_HeddaKeyValue() As Boolean
        Dim strMSG As String = ""
        Dim intL As Integer = 0

        '必須入力チェック
        For intL = KeyCtrl.店舗 To KeyCtrl.伝票番号

            '必須項目に伴う4項目が全て入力された場合
            If intL = KeyCtrl.備考 Then Continue For '備考は任意入力

            ' Keys run in order from 店舗 to 伝票番号, and the first empty one stops the loop. intL then
            ' still points at it, so the focus call below lands on the missing field.
            If mctrlKey(intL).Text = "" Then
                '入力項目に不足あり
                Select Case intL

                    Case KeyCtrl.店舗 : strMSG = "仕入事業部の入力がありません"
                    Case KeyCtrl.仕入先 : strMSG = "ブランドの入力がありません"
                    Case KeyCtrl.担当者 : strMSG = "担当者の入力がありません"
                    Case KeyCtrl.処理日付 : strMSG = "処理日の入力がありません"
                    Case KeyCtrl.伝票日付 : strMSG = "伝票日付の入力がありません"
                    Case KeyCtrl.伝票番号 : strMSG = "伝票番号の入力がありません"
                End Select

                Exit For
            End If

        Next
        ' The master checks run only after all required fields are filled, so CInt sees non-empty
        ' text. It still throws on non-numeric text.
        If strMSG = "" Then
            '存在しない項目がないか
            If "未登録" = fncGetNM_MyTable(gdtbTENPO, CInt(txtTenpo.Text)) Then
                strMSG = "仕入事業部の登録がありません"
                intL = KeyCtrl.店舗
            End If
        End If

        If strMSG = "" Then
            '存在しない項目がないか
            If "未登録" = fncGetNM_MyTable(gdtbSIIRE, CInt(txtSiire.Text)) Then
                strMSG = "ブランドの登録がありません"
                intL = KeyCtrl.仕入先
            End If
        End If

        If strMSG = "" Then
            '存在しない項目がないか
            If "未登録" = fncGetNM_MyTable(gdtbTANTO, CInt(txtTanto.Text)) Then
                strMSG = "担当者番号の登録がありません"
                intL = KeyCtrl.担当者
            End If
        End If

        If strMSG <> "" Then
            MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            mctrlKey(intL).Focus()
            Return False
        Else
            ' A slip number of zero fails without any message.
            If CInt(mctrlKey(KeyCtrl.伝票番号).Text.Trim) = 0 Then
                Return False
            Else
                Return True
            End If
        End If

    End Function
    ''' <summary>
    ''' Variant of the header check used outside new mode: a field counts as missing when
    ''' fncCheck_CLng gives 0, and no master existence checks run.
    ''' </summary>
    Private Function fncCheck_HeddaKey検索() As Boolean
        Dim strMSG As String = ""
        Dim intL As Integer = 0
        '必須入力チェック
        For intL = KeyCtrl.店舗 To KeyCtrl.伝票番号

            '必須項目に伴う4項目が全て入力された場合
            If intL = KeyCtrl.備考 Then Continue For '備考は任意入力

            If fncCheck_CLng(mctrlKey(intL).Text) = 0 Then
                '入力項目に不足あり
                Select Case intL

                    Case KeyCtrl.店舗 : strMSG = "仕入事業部の入力がありません"
                    Case KeyCtrl.仕入先 : strMSG = "ブランドの入力がありません"
                    ' Continue For skips the Exit For below, so a zero staff code or processing
                    ' date is accepted here.
                    Case KeyCtrl.担当者 : Continue For
                    Case KeyCtrl.処理日付 : Continue For
                    Case KeyCtrl.伝票日付 : strMSG = "伝票日付の入力がありません"
                    Case KeyCtrl.伝票番号 : strMSG = "伝票番号の入力がありません"
                End Select
                Exit For
            End If

        Next

        If strMSG <> "" Then
            MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            mctrlKey(intL).Focus()
            Return False
        Else
            Return True
        End If

    End Function
#End Region
#Region "ー＞フォーカスあ時"
    ''' <summary>
    ''' ヘッダー欄のフォーカスがある場合、ガイド欄に表示
    ''' </summary>
    Private Sub HeddaControl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtSDate.GotFocus, txtDDate.GotFocus, txtDenp.GotFocus, txtTenpo.GotFocus, _
    txtSiire.GotFocus, txtTanto.GotFocus, txtBiko.GotFocus, chkItaku.GotFocus, chkPrint.GotFocus, cboKUBUN.GotFocus
        ' One-shot flag: when set, it is cleared and the current guidance text is left on the
        ' panel for this focus change only.
        If gblnFlgGuidMsg残す = True Then
            gblnFlgGuidMsg残す = False
            Exit Sub
        End If

        ' Each header control's Tag must hold its numeric KeyCtrl index, because the index selects
        ' which strMemo1 guidance line is shown.
        Dim intL As Integer = CInt(CType(sender, Control).Tag)
        CntFP.mcntFPstrMsg = gudt項目Data(intL).strMemo1
        Call CntFP.cntsubFP_Disp(ファンクションキーパネル.表示_引数.メッセージ)
    End Sub
#End Region

#Region "ー＞店舗"
    Private Sub txtTenpo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTenpo.KeyDown
        If e.KeyCode = Keys.Home Then
            ' Home opens the master search with 3 as its first argument. A result of -1 or less
            ' means nothing was picked, and the name is then recomputed from the code already in
            ' the box.
            Dim lngNo As Long = fnc検索ByMasterGet(3, lblTenpoNM)
            If -1 < lngNo Then
                txtTenpo.Text = lngNo.ToString
            Else
                lblTenpoNM.Text = fncGetNM_MyTable(gdtbTENPO, fncCheck_CInt(txtTenpo.Text))

            End If
        End If
        ' The repaint runs for every key, not only Home.
        lblTenpoNM.Refresh()
    End Sub
    Private Sub txtTenpo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTenpo.DoubleClick, lblTenpoCD.Click
        ' A disabled box, as after new-mode detail entry starts, ignores both the double-click and
        ' the caption-label click.
        If txtTenpo.Enabled = False Then Exit Sub

        Dim lngCD As Long = fnc検索ByMasterGet(3, lblTenpoNM)
        If -1 < lngCD Then
            'CD戻値有り

            txtTenpo.Text = lngCD.ToString
            ' After a pick, focus moves on to the supplier field; otherwise it returns to the
            ' store box.
            txtSiire.Focus()

        Else
            '戻地なし
            lblTenpoNM.Text = fncGetNM_MyTable(gdtbTENPO, fncCheck_CInt(txtTenpo.Text))
            txtTenpo.Focus()
        End If
        lblTenpoNM.Refresh()

    End Sub

#End Region
#Region "ー＞仕入先"
    Private Sub txtSiire_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSiire.KeyDown
        If e.KeyCode = Keys.Home Then
            Dim lngNo As Long = fnc検索ByMasterGet(8, lblSiireNM)
            If -1 < lngNo Then
                txtSiire.Text = lngNo.ToString
            End If
            ' The supplier lookup runs whether or not a code was picked, so the name, 内税 label and
            ' tax globals always match the code in the box.
            If fncGetSiireInfo(fncCheck_CInt(txtSiire.Text)) = False Then
                lblSiireNM.Text = "未登録"
                lblSOUGAKU.Text = ""
            End If
        End If

    End Sub
    Private Sub txtSiire_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSiire.DoubleClick, lblSiireCD.Click
        If txtSiire.Enabled = False Then Exit Sub

        Dim lngCD As Long = fnc検索ByMasterGet(8, lblSiireNM)
        If -1 < lngCD Then
            'CD戻値有り
            txtSiire.Text = lngCD.ToString
        End If
        If fncGetSiireInfo(fncCheck_CInt(txtSiire.Text)) = False Then
            lblSiireNM.Text = "未登録"
            lblSOUGAKU.Text = ""
            ' Focus stays on the supplier box for an unknown code and moves to the staff box after
            ' a good one.
            txtSiire.Focus()
        Else
            txtTanto.Focus()
        End If

    End Sub
#End Region
#Region "ー＞担当者"
    Private Sub txtTanto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTanto.KeyDown
        If e.KeyCode = Keys.Home Then
            ' Same pattern as the store search, with 14 as the search argument. Nothing is
            ' re-looked up when a code is picked, because the box text is simply replaced.
            Dim lngNo As Long = fnc検索ByMasterGet(14, lblTantoNM)
            If -1 < lngNo Then
                txtTanto.Text = lngNo.ToString
            Else
                lblTantoNM.Text = fncGetNM_MyTable(gdtbTANTO, fncCheck_CInt(txtTanto.Text))
            End If
            lblTantoNM.Refresh()
        End If
    End Sub
    Private Sub txtTanto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTanto.DoubleClick, lblTantoCD.Click
        If txtTanto.Enabled = False Then Exit Sub

        Dim lngCD As Long = fnc検索ByMasterGet(14, lblTantoNM)
        If -1 < lngCD Then
            'CD戻値有り
            txtTanto.Text = lngCD.ToString
            txtBiko.Focus()
        Else
            '戻地なし
            lblTantoNM.Text = fncGetNM_MyTable(gdtbTANTO, fncCheck_CInt(txtTanto.Text))
            txtTanto.Focus()
        End If
        lblTantoNM.Refresh()

    End Sub
#End Region
#Region "広域コンボ"
#Region "店舗"
    Private Sub cboTenpo_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTenpo.DropDown
        ' The combo widens over the name label while open. DropDownClosed subtracts the same
        ' width, so the two events must stay paired or the width drifts.
        cboTenpo.Width = cboTenpo.Width + lblTenpoNM.Width
    End Sub
    Private Sub cboTenpo_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTenpo.DropDownClosed
        cboTenpo.Width = cboTenpo.Width - lblTenpoNM.Width
        txtSiire.Focus()
    End Sub
    Private Sub cboTenpo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTenpo.SelectionChangeCommitted
        ' The selected index is used directly as a row index, so the combo items must be in the
        ' same order as the rows of gdtbTENPO.
        txtTenpo.Text = gdtbTENPO.Rows(cboTenpo.SelectedIndex)("CD").ToString
        lblTenpoNM.Text = gdtbTENPO.Rows(cboTenpo.SelectedIndex)("NM").ToString

        ' Focus moves on to the supplier field, as it does after a pick from the store search.
        txtSiire.Focus()
    End Sub
#End Region
#Region "仕入先"
    Private Sub cboSiire_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSiire.DropDown
        cboSiire.Width = cboSiire.Width + lblSiireNM.Width
    End Sub
    Private Sub cboSiire_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSiire.DropDownClosed
        cboSiire.Width = cboSiire.Width - lblSiireNM.Width
        txtTanto.Focus()
    End Sub
    Private Sub cboSiire_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSiire.SelectionChangeCommitted
        txtSiire.Text = gdtbSIIRE.Rows(cboSiire.SelectedIndex)("CD").ToString
        ' This table name is shown first and is then replaced by the master lookup below, which
        ' also refreshes the tax globals for the new supplier.
        lblSiireNM.Text = gdtbSIIRE.Rows(cboSiire.SelectedIndex)("NM").ToString


        If fncGetSiireInfo(fncCheck_CInt(txtSiire.Text)) = False Then

            lblSiireNM.Text = "未登録"
            lblSOUGAKU.Text = ""
        End If

    End Sub
#End Region
#End Region
#End Region

End Class
