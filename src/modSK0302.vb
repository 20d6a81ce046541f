Imports System.Data.OracleClient

''' <summary>
''' SK0302 単品仕入入力：共通定義（列挙・構造体・グローバル変数）と共通関数
''' </summary>
Module modSK0302

#Region " 列挙・構造体定義 "
    ''' <summary>処理Mode:新規／変更／削除</summary>
    Public Enum 処理Mode
        新規
        変更
        削除
    End Enum

    ''' <summary>KeyCtrl:ヘッダー項目（Tag に項目番号を持つ）</summary>
    Public Enum KeyCtrl
        区分 = 2
        委託仕入 = 3
        伝票印刷 = 4
        店舗 = 5
        仕入先 = 6
        担当者 = 7
        備考 = 8
        処理日付 = 9
        伝票日付 = 10
        伝票番号 = 11
    End Enum

    ''' <summary>項目:画面定義（XML）の１項目</summary>
    Public Structure 項目
        ''' <summary>
        ''' The fields are in the same order as the settings grid columns, with strName as the
        ''' read-only label column.
        ''' </summary>
        Public strName As String
        Public intLevel As Integer
        Public intInit As Integer
        Public intIndex As Integer
        Public intTabStop As Integer
        Public intFocus As Integer
        Public strNewSet As String
        Public strMemo1 As String
        Public strMemo2 As String
    End Structure
#End Region

#Region " グローバル変数定義 "
    Public genmMode As 処理Mode
    ''' <summary>
    ''' The array holds indices 0 to 11, but the shown code reads and writes only 2 to 11, matching
    ''' the KeyCtrl values.
    ''' </summary>
    Public gudt項目Data(11) As 項目
    Public gudtMeisai() As clsSITZ.ClsSITZ.Data_M
    Public gudtIniValue() As clsSITZ.ClsSITZ.Data_M
    Public gudtGoukei As clsSITZ.ClsSITZ.Data_T
    Public gintReadMax As Integer
    Public gblnDenpAuto As Boolean
    Public gblnFlgGuidMsg残す As Boolean

    Public gstrAPL_PATH As String
    Public gstrPGMID As String = "SK0302"
    Public gstrName As String = "単品仕入入力"
    Public gstrVER As String
    Public gstr会社名 As String

    '導入初期値（共通設定）
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gintIni端末 As Integer
    Public gintIni処理店舗 As Integer
    Public glngIni担当者 As Long
    Public gintIni担当Level As Integer
    Public gintIni合計検証 As Integer
    Public gintIni下代表示 As Integer
    Public gintIni伝票変更Pass As Integer
    Public gintIni伝票削除Pass As Integer
    Public gblnIni実行chk As Boolean
    Public gstrIniCSV_WRITE_PATHLast As String

    'システム設定
    Public gintLockDate As Integer
    Public gint端数処理 As Integer
    Public gintColor_Select As Integer
    Public gintSize_Select As Integer
    Public gdec消費税率 As Decimal

    'ブランド（仕入先）情報
    Public gintTAXKUBN As Integer
    Public gintTAXCOMP As Integer
    Public gint発注区分 As Integer
    Public gint発注方法 As Integer

    'マスタ（CD, NM）
    Public gdtbTENPO As DataTable
    Public gdtbSIIRE As DataTable
    Public gdtbTANTO As DataTable
    Public gdtbBUMON As DataTable
    Public gdtbCOLOR As DataTable
    Public gdtb季節 As DataTable
    Public gdtbPrint As DataTable

    '処理区分の色・表示
    Public gcolB新規 As Color = Color.FromArgb(224, 255, 224)
    Public gcolF新規 As Color = Color.DarkGreen
    Public gcolB変更 As Color = Color.FromArgb(255, 255, 208)
    Public gcolF変更 As Color = Color.DarkBlue
    Public gcolB削除 As Color = Color.FromArgb(255, 224, 224)
    Public gcolF削除 As Color = Color.DarkRed
    Public gcolB印字 As Color = Color.LightSteelBlue
    Public gcolF印字 As Color = Color.Black
    Public gcolBフリー As Color = Color.LightGray
    Public gcolFフリー As Color = Color.Black
    Public gstr新規処理 As String = "新規入力"
    Public gstr変更処理 As String = "変更入力"
    Public gstr削除処理 As String = "削除入力"

    Public gstrMsg商品未登録 As String = "商品未登録"
    Public gstrMsg税区分不正 As String = "税区分データが不正です。"

    '共通オブジェクト
    Public gobjCommDB As clsCommDB
    ''' <summary>
    ''' These objects are created when the module initialises, but they have no connection until
    ''' fncStartMain assigns one.
    ''' </summary>
    Public gobjSITZ As New clsSITZ.ClsSITZ
    Public gobjSYOHN As New clsSYOHN.mclsSYOHN
    Public gobjBumon As New clsBUMON.mclsBUMON
    Public gobjSiire As New clsSIIRE.mclsSIIRE
    Public gobjTanto As New clsTANTO.mclsTANTO
    Public gobjPassWord As New cls共通処理.frmPassWord
    Public gobj共通JAN As New cls共通処理.cls共通JAN
    Public gFrmMs_Get As New frmMASTER_GET.frmMASTER_GET
    Public gFrmSyohn_Get As New frmMASTER_GET.frmSYOHN_GET
    Public mobjDENP_Get As New frmDENP_GET
    Public mFrmMCalender As New frmMCalender
#End Region

#Region " 開始処理 "
    ''' <summary>
    ''' 共通設定の読込、DB接続（False:プログラム終了）
    ''' </summary>
    Public Function fncStartMain() As Boolean
        ' Trailing slashes and backslashes are trimmed, so the stored path never ends with a
        ' separator on either platform.
        gstrAPL_PATH = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        Try
            ' If the settings object cannot be created, the exception is caught, a message is
            ' shown, and False is returned before any connection is attempted.
            gobjCommDB = New clsCommDB
        Catch ex As Exception
            MessageBox.Show("共通設定の取得エラー" & vbCrLf & "プログラムを終了します", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        If gobjCommDB.pfcConnect() = False Then
            MessageBox.Show("データベースに接続できません" & vbCrLf & "プログラムを終了します", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Every setting goes through fncCheck_CInt or fncCheck_CLng, so empty or non-numeric XML
        ' text becomes 0 instead of throwing.
        With gobjCommDB.Xml初期設定
            gintIni会社 = fncCheck_CInt(.Xml会社)
            gintIni店舗 = fncCheck_CInt(.Xml店舗)
            gintIni端末 = fncCheck_CInt(.Xml端末)
            glngIni担当者 = fncCheck_CLng(.Xml担当者)
            gintIni担当Level = fncCheck_CInt(.Xml担当Level)
            gintIni処理店舗 = fncCheck_CInt(.Xml処理店舗)
            gintIni合計検証 = fncCheck_CInt(.Xml合計検証)
            gintIni下代表示 = fncCheck_CInt(.Xml下代表示)
            gintIni伝票変更Pass = fncCheck_CInt(.Xml伝票変更Pass)
            gintIni伝票削除Pass = fncCheck_CInt(.Xml伝票削除Pass)
            ' Any nonzero value turns the check on. For example, "1" and "2" both give True, and
            ' "" gives False.
            gblnIni実行chk = fncCheck_CInt(.Xml実行chk) <> 0
            gstrIniCSV_WRITE_PATHLast = .XmlCSV_WRITE_PATHLast
        End With

        '各オブジェクトへ接続を渡す
        Dim cnn As OracleConnection = gobjCommDB.mcnnMate
        gobjSITZ.mcnnMate = cnn
        gobjSYOHN.mcnnMate = cnn
        gobjBumon.mcnnMate = cnn
        gobjSiire.mcnnMate = cnn
        gobjTanto.mcnnMate = cnn
        gFrmMs_Get.mcnnMate = cnn
        gFrmSyohn_Get.mcnnMate = cnn

        Return True
    End Function

    ''' <summary>
    ''' システム設定の取得（戻値が空以外はエラーメッセージ）
    ''' </summary>
    Public Function fncInitDB() As String
        ' fncStartMain must already have set gintIni会社, because fncGetTable binds it as :KAISYA.
        ' Only the first returned row is used.
        Dim dtb As DataTable = fncGetTable("SELECT NM, LOCKDATE, HASU, COLOR_SEL, SIZE_SEL, TAXRITU FROM SYSTM WHERE KAISYA = :KAISYA")
        If dtb Is Nothing OrElse dtb.Rows.Count = 0 Then
            Return "システム設定の取得エラー（会社 : " & gintIni会社 & "）" & vbCrLf & "プログラムを終了します"
        End If
        With dtb.Rows(0)
            gstr会社名 = .Item("NM").ToString
            gintLockDate = CInt(.Item("LOCKDATE"))
            gint端数処理 = CInt(.Item("HASU"))
            gintColor_Select = CInt(.Item("COLOR_SEL"))
            gintSize_Select = CInt(.Item("SIZE_SEL"))
            gdec消費税率 = CDec(.Item("TAXRITU"))
        End With
        ' An empty string means success. Any other value is the message to show before the program
        ' ends.
        Return ""
    End Function
#End Region

#Region " 共通関数 "
    ''' <summary>数値変換："2026/12/16" → 20261216、"1,234" → 1234、空 → 0</summary>
    Public Function fncCheck_CInt(ByVal strText As String) As Integer
        ' CInt throws OverflowException when the Long is outside the Integer range. For example,
        ' "3,000,000,000" becomes 3000000000 and fails here.
        Return CInt(fncCheck_CLng(strText))
    End Function

    Public Function fncCheck_CLng(ByVal strText As String) As Long
        If strText Is Nothing Then Return 0
        ' Commas and slashes are removed first. Val then reads the leading number, and Fix
        ' truncates toward zero. "12abc" gives 12, "abc" gives 0, and "-1.7" gives -1.
        Return CLng(Fix(Val(strText.Replace(",", "").Replace("/", ""))))
    End Function

    ''' <summary>マスタ（CD, NM）から名称を取得：ない場合は "未登録"</summary>
    Public Function fncGetNM_MyTable(ByVal dtb As DataTable, ByVal lngCD As Long) As String
        If dtb IsNot Nothing Then
            For Each dtr As DataRow In dtb.Rows
                ' The rows are scanned in order and the first row whose CD matches wins. An empty
                ' table or a Nothing table gives "未登録".
                If CLng(dtr("CD")) = lngCD Then Return dtr("NM").ToString
            Next
        End If
        Return "未登録"
    End Function

    ''' <summary>サイズ名称（規格マスタ）</summary>
    Public Function fncGetSIZE_NM(ByVal intSIZEKUBN As Integer, ByVal intSIZENO As Integer, ByVal intMode As Integer) As String
        Dim cmd As New OracleCommand("SELECT NM FROM KIKAK WHERE KAISYA = :KAISYA AND SIZEKUBN = :SIZEKUBN AND SIZENO = :SIZENO", gobjCommDB.mcnnMate)
        cmd.Parameters.AddWithValue(":KAISYA", gintIni会社)
        cmd.Parameters.AddWithValue(":SIZEKUBN", intSIZEKUBN)
        cmd.Parameters.AddWithValue(":SIZENO", intSIZENO)
        Dim objNM As Object = cmd.ExecuteScalar()
        ' No matching row returns Nothing, and a null NM returns DBNull. Both give "".
        If objNM Is Nothing OrElse IsDBNull(objNM) Then Return ""
        Return objNM.ToString
    End Function

    ''' <summary>税込額（システム設定の税率、端数処理 0:切捨 1:四捨五入 2:切上）</summary>
    Public Function fncGet税込額(ByVal decKIN As Decimal, ByVal int端数 As Integer, ByVal intBUMON As Integer) As Decimal
        ' At a 10% rate, 999 becomes 1098.9. That gives 1098 with truncation, 1099 with rounding,
        ' and 1099 with rounding up.
        Return fnc端数処理(decKIN * (100 + gdec消費税率) / 100, int端数)
    End Function

    ''' <summary>税抜額（システム設定の税率、端数処理 0:切捨 1:四捨五入 2:切上）</summary>
    Public Function fncGet税抜額(ByVal decKIN As Decimal, ByVal int端数 As Integer, ByVal intBUMON As Integer) As Decimal
        ' At a 10% rate, 1000 becomes 909.0909… That gives 909 with truncation, 909 with rounding,
        ' and 910 with rounding up. Likewise, 1100 gives exactly 1000.
        Return fnc端数処理(decKIN * 100 / (100 + gdec消費税率), int端数)
    End Function

    Private Function fnc端数処理(ByVal decKIN As Decimal, ByVal int端数 As Integer) As Decimal
        Select Case int端数
            ' AwayFromZero turns 2.5 into 3 and -2.5 into -3, where the default banker's rounding
            ' would give 2 and -2.
            Case 1 : Return Math.Round(decKIN, MidpointRounding.AwayFromZero)
            ' Rounding up works on the absolute value and restores the sign, so it moves away from
            ' zero: -2.1 becomes -3 and 2.1 becomes 3.
            Case 2 : Return Math.Sign(decKIN) * Math.Ceiling(Math.Abs(decKIN))
            ' Any other value, including 0, truncates toward zero.
            Case Else : Return Math.Truncate(decKIN)
        End Select
    End Function

    ''' <summary>JANコードの入力チェック（数字 13桁以内）</summary>
    Public Function fncCheckJAN_Tool(ByVal strJAN As String, ByVal blnCancel As Boolean) As Boolean
        ' The Like pattern matches any non-digit, so this accepts only 1 to 13 digits.
        ' "4901234567894" passes, while "" and "12-3" fail.
        If strJAN.Length <= 13 AndAlso strJAN <> "" AndAlso Not strJAN Like "*[!0-9]*" Then Return True
        ' A True blnCancel returns False without showing a message.
        If blnCancel = False Then
            MessageBox.Show("JANコードが正しくありません。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return False
    End Function

    ''' <summary>合計（総括）のクリア</summary>
    Public Sub subClearT(ByRef udtT As clsSITZ.ClsSITZ.Data_T)
        ' Because udtT is passed ByRef, the caller's variable is replaced with a
        ' default-initialised structure.
        udtT = New clsSITZ.ClsSITZ.Data_T
    End Sub

    ''' <summary>カレンダーで日付を選択</summary>
    Public Sub subShowCalendar(ByVal objText As Object)
        ' objText must be a TextBox, otherwise CType throws InvalidCastException.
        mFrmMCalender.mstrInDate = CType(objText, TextBox).Text
        mFrmMCalender.ShowDialog()
        ' The text changes only when the calendar reports a selection, so cancelling leaves the
        ' entered date as it was.
        If mFrmMCalender.mblnOutFlag Then CType(objText, TextBox).Text = mFrmMCalender.mstrOutDate
    End Sub
#End Region

#Region " マスタ取得 "
    Public Sub subMF_Index_Get_Tenpo(ByVal cbo As ComboBox)
        ' The table stays in gdtbTENPO with CD and NM columns, the shape that fncGetNM_MyTable
        ' reads.
        gdtbTENPO = fncGetTable("SELECT CD, NM FROM TENPO WHERE KAISYA = :KAISYA ORDER BY CD")
        subSetCombo(cbo, gdtbTENPO)
    End Sub

    Public Sub subMF_Index_Get_Siire(ByVal cbo As ComboBox)
        gdtbSIIRE = fncGetTable("SELECT CD, NM FROM SIIRE WHERE KAISYA = :KAISYA ORDER BY CD")
        subSetCombo(cbo, gdtbSIIRE)
    End Sub

    Public Sub subMF_Index_Get_Tanto(ByVal cbo As ComboBox)
        gdtbTANTO = fncGetTable("SELECT CD, NM FROM TANTO WHERE KAISYA = :KAISYA ORDER BY CD")
        subSetCombo(cbo, gdtbTANTO)
    End Sub

    Public Sub subMF_Index_Get_Bumon()
        gdtbBUMON = fncGetTable("SELECT CD, NM FROM BUMON WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    ''' <summary>名称マスタ（3:季節 8:カラー）</summary>
    Public Sub subMF_Index_Get_その他名(ByRef dtb As DataTable, ByVal intKUBN As Integer)
        ' fncGetTable binds :KUBN only when intKUBN is nonzero, so a nonzero category must be
        ' passed.
        dtb = fncGetTable("SELECT CD, NM FROM SNAME WHERE KAISYA = :KAISYA AND KUBN = :KUBN ORDER BY CD", intKUBN)
    End Sub

    ''' <summary>コンボの行はテーブルの行と同じ順</summary>
    Private Sub subSetCombo(ByVal cbo As ComboBox, ByVal dtb As DataTable)
        cbo.Items.Clear()
        For Each dtr As DataRow In dtb.Rows
            ' The code is right-aligned to six characters, so 12 becomes "    12" followed by a
            ' space and the name. Item order equals the row order.
            cbo.Items.Add(dtr("CD").ToString.PadLeft(6) & " " & dtr("NM").ToString)
        Next
        'Mono は選択でフォーカスが移ると DropDownClosed を２度起こし、画面の幅戻しが２度引くため、閉じたら元の幅にする
        Dim intWidth As Integer = cbo.Width
        AddHandler cbo.DropDownClosed, Sub() cbo.Width = intWidth
    End Sub

    Private Function fncGetTable(ByVal strSQL As String, Optional ByVal intKUBN As Integer = 0) As DataTable
        Dim dtb As New DataTable
        Dim cmd As New OracleCommand(strSQL, gobjCommDB.mcnnMate)
        ' Every query here is limited to the company in gintIni会社.
        cmd.Parameters.AddWithValue(":KAISYA", gintIni会社)
        If intKUBN <> 0 Then cmd.Parameters.AddWithValue(":KUBN", intKUBN)
        ' Fill creates the result columns, so the returned table has exactly the selected column
        ' names.
        Call New OracleDataAdapter(cmd).Fill(dtb)
        Return dtb
    End Function
#End Region

End Module
