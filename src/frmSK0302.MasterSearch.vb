' Sets up a shared master-lookup dialog, shows it modally and hands its selection back to this
' form, and builds a slip key from the form's text boxes to query gobjSITZ. fnc検索ByMasterGet
' writes input conditions into the global gFrmMs_Get before ShowDialog and reads its output fields
' afterwards. fncGetDenpCount fills gobjSITZ.mudtKey and returns whatever FncSITZ_Check_SEQ
' reports for that key. The XmlData structure holds only string fields for XML settings.
Imports System.Data.OracleClient
Imports clsSYOHN.clsSYOHN
Imports clsSITZ.ClsSITZ


Partial Public Class frmSK0302
    Inherits System.Windows.Forms.Form

    Public Structure XmlData
        '**************************************************************************
        '   関数名  : 
        '   機能    : XMLファイル用構造体
        '   備考    : 
        '   引数    : 
        '   戻り値  : 
        '**************************************************************************
        Public Xml名称 As String
        Public XmlTitle As String
        Public XmlMyPrinter As String
        Public Xml区分 As String
        Public Xml委託仕入 As String
        Public Xml伝票印刷 As String
        Public Xml店舗 As String
        Public Xml仕入先 As String
        Public Xml担当者 As String
        Public Xml備考 As String
        Public Xml処理日付 As String
        Public Xml伝票日付 As String
        Public Xml伝票番号 As String
    End Structure

#Region "マスター検索"

    ''' <summary>
    ''' Returns the selected code, or -1 if the dialog closes without a selection. A negative
    ''' intMaster picks the same master as its absolute value but changes how the result is used
    ''' afterwards.
    ''' </summary>
    Private Function fnc検索ByMasterGet(ByVal intMaster As Integer, Optional ByVal lblNM As Label = Nothing) As Long
        'Master検索
        Dim rtn As Long = -1

        '各項目の設定
        With gFrmMs_Get
            ' gFrmMs_Get is shared between calls, so both condition slots are cleared first;
            ' otherwise a range from an earlier lookup would carry over.
            .mblnInCond1_Flag = False
            .mstrInCond1_Name = ""
            .mlngInCond1_From = 0
            .mlngInCond1_To = 0

            .mblnInCond2_Flag = False
            .mstrInCond2_Name = ""
            .mlngInCond2_From = 0
            .mlngInCond2_To = 0


            ' For example, -14 opens master 14, while intMaster keeps -14 for the result handling
            ' below.
            If intMaster < 0 Then
                '負号（-）をとる
                .mintInMaster = intMaster * -1
            Else
                .mintInMaster = intMaster
            End If
            .mintInKaisya = gintIni会社

            ' Only masters 3, 5, 8 and 31 get a range filter on condition 1; any other master
            ' opens with no condition.
            Select Case .mintInMaster
                Case 3   '店舗マスター（商品）
                    .mblnInCond1_Flag = True
                    .mstrInCond1_Name = "店舗:"
                    .mlngInCond1_From = 0
                    .mlngInCond1_To = 999
                Case 5   '部門マスター
                    .mblnInCond1_Flag = True
                    .mstrInCond1_Name = "部門:"
                    .mlngInCond1_From = 0
                    .mlngInCond1_To = 9999
                Case 8   'ブランドマスター
                    .mblnInCond1_Flag = True
                    .mstrInCond1_Name = "ブランド:"
                    .mlngInCond1_From = 1
                    .mlngInCond1_To = 999999
                Case 31   '仕入事業部マスター
                    .mblnInCond1_Flag = True
                    .mstrInCond1_Name = "仕入事業部:"
                    .mlngInCond1_From = 1
                    .mlngInCond1_To = 999999
            End Select

            ' The dialog is made taller only when a condition row is shown; otherwise it keeps its
            ' current height.
            If .mblnInCond1_Flag = True Then
                .Height = 500
                If .mblnInCond2_Flag = True Then
                    .Height = 525
                End If
            End If

        End With

        'フラグの初期化
        mblnChk_Cancel = True

        'マスターの表示
        gFrmMs_Get.ShowDialog()

        ' mblnChk_Cancel is True only while the modal dialog is open.
        mblnChk_Cancel = False

        With gFrmMs_Get
            'Master検索の結果を設定
            If .mblnOutFlag = True Then
                ' This switch uses the signed value: -14 writes the code into CntHP.mcntHP_NAME(8)
                ' and calls subTANTO_Get(True), 5 leaves focus where it is, and every other value
                ' moves focus to the next control.
                Select Case intMaster
                    Case -14
                        CntHP.mcntHP_NAME(8) = .mlngOutCD.ToString
                        'フォーカス設定
                        Call subTANTO_Get(True)
                    Case 5
                    Case Else
                        Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
                End Select
                rtn = .mlngOutCD
                ' The label is optional; the returned name has its trailing spaces removed.
                If lblNM Is Nothing = False Then lblNM.Text = .mstrOutNM.TrimEnd
            End If
        End With

        Return rtn
        '終了処理
    End Function

#End Region

    Private Function fncGetDenpCount(ByVal blnFullKey As Boolean) As Integer
        ' The combo index is offset by 2, so index 0 means 区分 2.
        Dim intKUBN As Integer = cboKUBUN.SelectedIndex + 2
        Dim intSDate As Integer = fncCheck_CInt(txtSDate.Text)
        Dim intSEQ As Integer

        gobjSITZ.mintKaisya = gintIni会社

        With gobjSITZ
            'キー項目を設定
            .mudtKey.intKAISYA = gintIni会社
            ' With blnFullKey False the date key part is 0, so the check runs without a processing
            ' date.
            .mudtKey.intS_DATE = IIf(blnFullKey, intSDate, 0) 'blnFullKeyがFalseはBlank
            .mudtKey.intTENPO = fncCheck_CInt(txtTenpo.Text)
            .mudtKey.intKUBN = intKUBN
            .mudtKey.intSIIRE = fncCheck_CInt(txtSiire.Text)
            .mudtKey.intDDATE = fncCheck_CInt(txtDDate.Text)
            .mudtKey.intDENP = fncCheck_CInt(txtDenp.Text)

            intSEQ = gobjSITZ.FncSITZ_Check_SEQ()
        End With

        Return intSEQ

    End Function


End Class
