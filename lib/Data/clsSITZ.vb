Imports System.Data.OracleClient

Namespace clsSITZ

    '###############################################################################################
    ''*　機能 : 仕入伝票 (SITZT 総括 / SITZM 明細) の読込・登録・変更・削除、印刷済フラグ更新
    '###############################################################################################
    Public Class ClsSITZ

#Region " 構造体・変数定義 "
        ''' <summary>伝票キー</summary>
        Public Structure Data_Key
            ''' <summary>
            ''' Fields are in C_KEY_COL order. intKAISYA is not used in queries; fncKey_Value takes
            ''' mintKaisya instead.
            ''' </summary>
            Public intKAISYA, intS_DATE, intTENPO, intKUBN, intSIIRE, intDDATE, intDENP, intSEQ As Integer
        End Structure

        ''' <summary>総括 (ヘッダ・合計)</summary>
        Public Structure Data_T
            Public lngTANTO, lngTEGATA, lngZAN As Long
            Public intITAK, intDENPR, intTEDATE As Integer
            Public decTKOSU, decTDKEI, decTDKEIS, decTDKEIN, decTUKEI, decTUKEIS, decTUKEIN As Decimal
            Public decTKKEI, decTKKEIS, decTKKEIN, decTAXKIN, decTAXKKIN, decNEBIKI, decSORYO As Decimal
            Public decSZEI_TAISYO_D, decSZEI_TAISYO_U, decSZEI_TAISYO_K, decUZEI_TAISYO_D, decUZEI_TAISYO_U As Decimal
            Public decHZEI_TAISYO_D, decHZEI_TAISYO_U, decSKEI, decTESURYO As Decimal
            Public strMEMO As String
        End Structure

        ''' <summary>明細 (1 行)</summary>
        Public Structure Data_M
            Public intLine, intGYO, intMKUBN, intBGYO, intMAKER, intBUMON, intHAHOU, intITAK, intTAXKUBN As Integer
            Public lngTANTO, lngJAN, lngJan_Old As Long
            Public decKOSU, decDKIN, decDKINS, decDKINN, decDKEI, decDKEIS, decDKEIN As Decimal
            Public decUKIN, decUKINS, decUKINN, decUKEI, decUKEIS, decUKEIN, decKKEI, decKKEIS, decKKEIN, decPKEIN As Decimal
            Public strHINBAN, strCOLONAME, strSIZENAME As String
            Public intCOLONO, intSIZENO, intKISETU, intHDenp, intJAN_Flag, intHINBAN_Flag, intTAG_Flag As Integer
            Public intTOKUBAI, intZKOSIN, intNDATE, intchkDelete As Integer
            Public decZKOSU_Old, decZDKEI_Old, decZUKEI_Old As Decimal
        End Structure

        ''' <summary>
        ''' Every method here needs this connection to be open. fncTran calls BeginTransaction on it
        ''' directly.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mudtKey As Data_Key
        Public mudtT As Data_T
        ''' <summary>
        ''' Indexing starts at 1. Element 0 is an empty placeholder set by FncSITZ_DATA_Get.
        ''' </summary>
        Public mudtM() As Data_M
        Public mudtMB() As Data_M
        Public mintKaisya As Integer
        Public mintTNMTNO As Integer
        Public mlngTANTO As Long
        Public mstrPGMID As String = ""
        ''' <summary>
        ''' Not set anywhere in this class. fncInsert_M reads it as the last row index, capped at
        ''' the array's upper bound.
        ''' </summary>
        Public mintM_udt_Max As Integer
        Public mintMB_udt_Max As Integer
        ''' <summary>
        ''' Set by FncSITZ_DATA_Get to the number of detail rows read.
        ''' </summary>
        Public mintM_Raed_Max As Integer

        ''' <summary>最後に FncSQL_DataTable_EXEC で読んだ表 (FncSITZ_Update_DENPR の対象)</summary>
        Private mdtbLast As DataTable

        ''' <summary>
        ''' The order must match fncKey_Value. fncKeyCmd relies on S_DATE being at index 1 and SEQ
        ''' being last, at index 7.
        ''' </summary>
        Private Const C_KEY_COL As String = "KAISYA,S_DATE,TENPO,KUBN,SIIRE,DDATE,DENP,SEQ"
        ''' <summary>
        ''' Column order must match fncT_Value. TANTO, TNMTNO and PGMID take class fields instead of
        ''' mudtT values.
        ''' </summary>
        Private Const C_T_COL As String = "TANTO,ITAK,DENPR,MEMO,TKOSU,TDKEI,TDKEIS,TDKEIN,TUKEI,TUKEIS,TUKEIN,TKKEI,TKKEIS,TKKEIN," & _
            "TAXKIN,TAXKKIN,NEBIKI,SORYO,SZEI_TAISYO_D,SZEI_TAISYO_U,SZEI_TAISYO_K,UZEI_TAISYO_D,UZEI_TAISYO_U," & _
            "HZEI_TAISYO_D,HZEI_TAISYO_U,SKEI,TEGATA,TEDATE,TESURYO,ZAN,TNMTNO,PGMID"
        ''' <summary>
        ''' Column order must match the values fncInsert_M builds.
        ''' </summary>
        Private Const C_M_COL As String = "GYO,BGYO,TANTO,JAN,HINBAN,MKUBN,MAKER,BUMON,COLONO,COLONAME,SIZENO,SIZENAME,KISETU," & _
            "HAHOU,ITAK,TAXKUBN,KOSU,DKIN,DKINS,DKINN,DKEI,DKEIS,DKEIN,UKIN,UKINS,UKINN,UKEI,UKEIS,UKEIN,KKEI,KKEIS,KKEIN"
#End Region

#Region " 読込 "
        ' ==========================================================================================
        ' [機能] キー (処理日付 0 は任意) に合う伝票の件数  [ret] 件数、DB エラーは -1
        ' ==========================================================================================
        Public Function FncSITZ_Check_SEQ() As Integer
            Try
                ' Counts live headers matching the key without SEQ. When intS_DATE is 0, the
                ' processing date is ignored too. A DB error gives -1, which callers must tell
                ' apart from 0.
                Return CInt(fncKeyCmd("SELECT COUNT(*) FROM SITZT", " AND DELDATE = 0", False).ExecuteScalar())
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ' ==========================================================================================
        ' [機能] キーに合う伝票の連番 (処理日付 0 のときは処理日付も) を mudtKey に入れる
        ' ==========================================================================================
        Public Function FncSITZ_SEQ_Get() As Boolean
            Try
                ' Sorted newest first, so row 0 has the latest processing date and, within it, the
                ' highest SEQ. For example, rows (date A, 3) and (later date B, 1) give date B and
                ' SEQ 1.
                Dim dtb As DataTable = fncFill(fncKeyCmd("SELECT S_DATE, SEQ FROM SITZT", " AND DELDATE = 0 ORDER BY S_DATE DESC, SEQ DESC", False))
                If dtb.Rows.Count = 0 Then Return False
                ' Writing S_DATE back means a key entered with date 0 is fully set for
                ' FncSITZ_DATA_Get.
                mudtKey.intS_DATE = dtb.Rows(0)("S_DATE")
                mudtKey.intSEQ = dtb.Rows(0)("SEQ")
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ' ==========================================================================================
        ' [機能] mudtKey の伝票を mudtT、明細を mudtM(1..n) に読む (mudtM(0) は未使用)
        ' ==========================================================================================
        Public Function FncSITZ_DATA_Get() As Boolean
            ' No Try here, so DB and conversion errors reach the caller. SEQ is part of the
            ' condition, so the full key must already be set.
            Dim dtb As DataTable = fncFill(fncKeyCmd("SELECT * FROM SITZT", " AND DELDATE = 0", True))
            ' Seeding element 0 makes detail rows land at index 1 and up.
            Dim lst As New List(Of Data_M) From {New Data_M}
            ' On a missing header, mudtT and mudtM keep their previous contents.
            If dtb.Rows.Count = 0 Then Return False
            Dim r As DataRow = dtb.Rows(0)
            mudtT = New Data_T
            With mudtT
                ' Values are converted implicitly from the row, so a DBNull in a numeric column
                ' throws.
                .lngTANTO = r("TANTO") : .intITAK = r("ITAK") : .intDENPR = r("DENPR") : .strMEMO = r("MEMO").ToString
                .decTKOSU = r("TKOSU") : .decTDKEI = r("TDKEI") : .decTDKEIS = r("TDKEIS") : .decTDKEIN = r("TDKEIN")
                .decTUKEI = r("TUKEI") : .decTUKEIS = r("TUKEIS") : .decTUKEIN = r("TUKEIN")
                .decTKKEI = r("TKKEI") : .decTKKEIS = r("TKKEIS") : .decTKKEIN = r("TKKEIN")
                .decTAXKIN = r("TAXKIN") : .decTAXKKIN = r("TAXKKIN") : .decNEBIKI = r("NEBIKI") : .decSORYO = r("SORYO")
                .decSZEI_TAISYO_D = r("SZEI_TAISYO_D") : .decSZEI_TAISYO_U = r("SZEI_TAISYO_U") : .decSZEI_TAISYO_K = r("SZEI_TAISYO_K")
                .decUZEI_TAISYO_D = r("UZEI_TAISYO_D") : .decUZEI_TAISYO_U = r("UZEI_TAISYO_U")
                .decHZEI_TAISYO_D = r("HZEI_TAISYO_D") : .decHZEI_TAISYO_U = r("HZEI_TAISYO_U")
                .decSKEI = r("SKEI") : .lngTEGATA = r("TEGATA") : .intTEDATE = r("TEDATE") : .decTESURYO = r("TESURYO") : .lngZAN = r("ZAN")
            End With

            ' Only live rows with BGYO 0 are read, in GYO order.
            For Each r In fncFill(fncKeyCmd("SELECT * FROM SITZM", " AND DELDATE = 0 AND BGYO = 0 ORDER BY GYO", True)).Rows
                Dim udt As New Data_M
                With udt
                    ' intLine is the row's index in mudtM. For example, the third detail row gets
                    ' 3.
                    .intLine = lst.Count : .intGYO = r("GYO") : .intBGYO = r("BGYO") : .lngTANTO = r("TANTO") : .lngJAN = r("JAN")
                    .strHINBAN = r("HINBAN").ToString : .intMKUBN = r("MKUBN") : .intMAKER = r("MAKER") : .intBUMON = r("BUMON")
                    .intCOLONO = r("COLONO") : .strCOLONAME = r("COLONAME").ToString : .intSIZENO = r("SIZENO") : .strSIZENAME = r("SIZENAME").ToString
                    .intKISETU = r("KISETU") : .intHAHOU = r("HAHOU") : .intITAK = r("ITAK") : .intTAXKUBN = r("TAXKUBN") : .decKOSU = r("KOSU")
                    .decDKIN = r("DKIN") : .decDKINS = r("DKINS") : .decDKINN = r("DKINN") : .decDKEI = r("DKEI") : .decDKEIS = r("DKEIS") : .decDKEIN = r("DKEIN")
                    .decUKIN = r("UKIN") : .decUKINS = r("UKINS") : .decUKINN = r("UKINN") : .decUKEI = r("UKEI") : .decUKEIS = r("UKEIS") : .decUKEIN = r("UKEIN")
                    ' The delete mark is cleared, so fncInsert_M writes every row read unless the
                    ' caller marks it.
                    .decKKEI = r("KKEI") : .decKKEIS = r("KKEIS") : .decKKEIN = r("KKEIN") : .intchkDelete = 0
                End With
                lst.Add(udt)
            Next
            mudtM = lst.ToArray
            ' For example, 5 detail rows give mudtM length 6 and mintM_Raed_Max 5. No rows give 0.
            mintM_Raed_Max = lst.Count - 1
            Return True
        End Function
#End Region

#Region " 登録・変更・削除 "
        ' ==========================================================================================
        ' [機能] 新規登録: 次の連番で総括と明細を INSERT
        ' ==========================================================================================
        Public Function FncSITZ_Insert_Syori() As Boolean
            Return fncTran(Function(tran)
                               ' SEQ is MAX + 1 over rows matching the key without SEQ, read
                               ' inside the transaction. Deleted rows count because DELDATE is not
                               ' filtered. For example, existing 1 and 2 give 3, and none gives 1.
                               mudtKey.intSEQ = CInt(fncKeyCmd("SELECT NVL(MAX(SEQ), 0) + 1 FROM SITZT", "", False, tran).ExecuteScalar())
                               ' Key values come from mudtKey, now carrying the new SEQ, followed
                               ' by the header values.
                               Dim cmd As OracleCommand = fncInsCmd("SITZT", C_T_COL, fncT_Value(), tran)
                               cmd.ExecuteNonQuery()
                               ' Detail rows get the same key, including this SEQ.
                               Return fncInsert_M(tran)
                           End Function)
        End Function

        ' ==========================================================================================
        ' [機能] 変更登録: 読み込んだ伝票 (mudtKey) の総括を UPDATE、明細を入れ替え
        ' ==========================================================================================
        Public Function FncSITZ_Update_Syori() As Boolean
            ' Builds "TANTO = :TANTO, ITAK = :ITAK, ..." with one assignment per header column.
            Dim strSet As String = String.Join(", ", Array.ConvertAll(C_T_COL.Split(","c), Function(s) s & " = :" & s))
            Return fncTran(Function(tran)
                               ' fncKeyCmd adds the key parameters and subAddParam adds the SET
                               ' parameters. The two name sets do not overlap.
                               Dim cmd As OracleCommand = fncKeyCmd("UPDATE SITZT SET " & strSet, " AND DELDATE = 0", True, tran)
                               subAddParam(cmd, C_T_COL, fncT_Value())
                               ' Exactly one live header must match. Zero or several matches roll
                               ' the whole change back.
                               If cmd.ExecuteNonQuery() <> 1 Then Return False
                               ' All detail rows for the key, deleted ones included, are removed
                               ' and then rewritten from mudtM with GYO numbered again from 1.
                               fncKeyCmd("DELETE FROM SITZM", "", True, tran).ExecuteNonQuery()
                               Return fncInsert_M(tran)
                           End Function)
        End Function

        ' ==========================================================================================
        ' [機能] 削除: 伝票 (総括・明細) の DELDATE に今日の日付を入れる
        ' ==========================================================================================
        Public Function FncSITZ_Delete_Syori() As Boolean
            Return fncTran(Function(tran)
                               ' The header is marked first. If no live header matched, the
                               ' transaction rolls back. No live detail rows is allowed.
                               For Each strTbl As String In {"SITZT", "SITZM"}
                                   Dim cmd As OracleCommand = fncKeyCmd("UPDATE " & strTbl & " SET DELDATE = :DELDATE", " AND DELDATE = 0", True, tran)
                                   ' The date is stored as a yyyyMMdd integer. The DELDATE = 0
                                   ' condition keeps an earlier deletion date from being
                                   ' overwritten.
                                   cmd.Parameters.AddWithValue(":DELDATE", CInt(Today.ToString("yyyyMMdd")))
                                   If cmd.ExecuteNonQuery() = 0 AndAlso strTbl = "SITZT" Then Return False
                               Next
                               Return True
                           End Function)
        End Function

        ' [機能] 明細 mudtM(1..mintM_udt_Max) のうち削除チェックなし・JAN ありの行を 1 から行番号を振って INSERT
        Private Function fncInsert_M(ByVal tran As OracleTransaction) As Boolean
            Dim intGYO As Integer = 0
            ' Capped at the array's last index. When mintM_udt_Max is 0, no detail row is
            ' inserted.
            For i As Integer = 1 To Math.Min(mintM_udt_Max, mudtM.Length - 1)
                With mudtM(i)
                    ' Rows marked deleted or with JAN 0 are skipped and leave no gap. For example,
                    ' rows 1 to 4 with row 2 marked get GYO 1, 2 and 3.
                    If .intchkDelete = 0 AndAlso .lngJAN <> 0 Then
                        intGYO += 1
                        ' BGYO is always 0 and TANTO is the class field mlngTANTO, not the row's
                        ' lngTANTO. Nothing strings are written as empty text.
                        fncInsCmd("SITZM", C_M_COL, New Object() {intGYO, 0, mlngTANTO, .lngJAN, If(.strHINBAN, ""), .intMKUBN, .intMAKER, .intBUMON, _
                            .intCOLONO, If(.strCOLONAME, ""), .intSIZENO, If(.strSIZENAME, ""), .intKISETU, .intHAHOU, .intITAK, .intTAXKUBN, .decKOSU, _
                            .decDKIN, .decDKINS, .decDKINN, .decDKEI, .decDKEIS, .decDKEIN, .decUKIN, .decUKINS, .decUKINN, .decUKEI, .decUKEIS, .decUKEIN, _
                            .decKKEI, .decKKEIS, .decKKEIN}, tran).ExecuteNonQuery()
                    End If
                End With
            Next
            ' A failed insert throws instead of returning, and fncTran then rolls back.
            Return True
        End Function

        ' [機能] C_T_COL の順の総括の値
        Private Function fncT_Value() As Object()
            With mudtT
                ' subAddParam pairs these values with C_T_COL names by position, so the order must
                ' stay in step.
                Return New Object() {mlngTANTO, .intITAK, .intDENPR, If(.strMEMO, ""), .decTKOSU, .decTDKEI, .decTDKEIS, .decTDKEIN, _
                    .decTUKEI, .decTUKEIS, .decTUKEIN, .decTKKEI, .decTKKEIS, .decTKKEIN, .decTAXKIN, .decTAXKKIN, .decNEBIKI, .decSORYO, _
                    .decSZEI_TAISYO_D, .decSZEI_TAISYO_U, .decSZEI_TAISYO_K, .decUZEI_TAISYO_D, .decUZEI_TAISYO_U, _
                    .decHZEI_TAISYO_D, .decHZEI_TAISYO_U, .decSKEI, .lngTEGATA, .intTEDATE, .decTESURYO, .lngZAN, mintTNMTNO, If(mstrPGMID, "")}
            End With
        End Function
#End Region

#Region " 印刷用 "
        ' ==========================================================================================
        ' [機能] 渡された SQL で表を作り直す  [ret] 行数、エラーは -1
        ' ==========================================================================================
        Public Function FncSQL_DataTable_EXEC(ByVal strSQL As String, ByRef dtb As DataTable) As Integer
            Try
                ' Reset clears rows and columns, so the SQL may return any shape. The table is
                ' kept for FncSITZ_Update_DENPR.
                dtb.Reset()
                mdtbLast = dtb
                ' Fill returns the number of rows loaded. Any error, including bad SQL, gives -1.
                Return New OracleDataAdapter(strSQL, mcnnMate).Fill(dtb)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ' ==========================================================================================
        ' [機能] 最後に読んだ表の伝票 (区分・店舗・伝票日付・伝票番号) の DENPR を intDENPR にする
        ' ==========================================================================================
        Public Function FncSITZ_Update_DENPR(ByVal intDENPR As Integer) As Boolean
            Return fncTran(Function(tran)
                               ' Takes distinct (KUBN, TENPO, DDATE, DENP) combinations, so each
                               ' slip is updated once however many rows it had. The last table
                               ' must contain these columns.
                               For Each r As DataRow In New DataView(mdtbLast).ToTable(True, "KUBN", "TENPO", "DDATE", "DENP").Rows
                                   ' Matches on company, kind, store, slip date and slip number
                                   ' without SEQ or S_DATE, so every live header of that slip
                                   ' receives the value.
                                   Dim cmd As New OracleCommand("UPDATE SITZT SET DENPR = :DENPR WHERE KAISYA = :KAISYA AND KUBN = :KUBN" & _
                                       " AND TENPO = :TENPO AND DDATE = :DDATE AND DENP = :DENP AND DELDATE = 0", mcnnMate, tran)
                                   subAddParam(cmd, "DENPR,KAISYA,KUBN,TENPO,DDATE,DENP", New Object() {intDENPR, mintKaisya, r("KUBN"), r("TENPO"), r("DDATE"), r("DENP")})
                                   cmd.ExecuteNonQuery()
                               Next
                               Return True
                           End Function)
        End Function
#End Region

#Region " 共通 "
        ' [機能] キー条件付きコマンド (blnSEQ: 連番も条件、処理日付 0 は条件外)。strTail は条件の後ろに付ける
        Private Function fncKeyCmd(ByVal strSQL As String, ByVal strTail As String, ByVal blnSEQ As Boolean, _
                                   Optional ByVal tran As OracleTransaction = Nothing) As OracleCommand
            ' The transaction is optional. Reads pass none; writes pass the one from fncTran.
            Dim cmd As New OracleCommand("", mcnnMate, tran)
            Dim strCol() As String = C_KEY_COL.Split(","c)
            Dim objVal() As Object = fncKey_Value()
            Dim strWhere As String = ""
            ' Index 7 is SEQ, so blnSEQ False stops at DENP.
            For i As Integer = 0 To If(blnSEQ, 7, 6)
                ' When intS_DATE is 0, S_DATE is left out of the WHERE clause and matches any
                ' date.
                If strCol(i) <> "S_DATE" OrElse mudtKey.intS_DATE <> 0 Then
                    strWhere &= " AND " & strCol(i) & " = :" & strCol(i)
                    cmd.Parameters.AddWithValue(":" & strCol(i), objVal(i))
                End If
            Next
            ' Substring(4) drops the first " AND", giving "... WHERE KAISYA = :KAISYA AND ..."
            ' followed by strTail. KAISYA is always included, so the clause is never empty.
            cmd.CommandText = strSQL & " WHERE" & strWhere.Substring(4) & strTail
            Return cmd
        End Function

        ' [機能] キー列と strCol 列の INSERT コマンド
        Private Function fncInsCmd(ByVal strTbl As String, ByVal strCol As String, ByVal objVal() As Object, ByVal tran As OracleTransaction) As OracleCommand
            ' For a table T with columns A and B this builds "INSERT INTO T (KAISYA,...,SEQ,A,B)
            ' VALUES (:KAISYA, :S_DATE, ..., :A, :B)".
            Dim cmd As New OracleCommand("INSERT INTO " & strTbl & " (" & C_KEY_COL & "," & strCol & ") VALUES (:" & _
                                         (C_KEY_COL & "," & strCol).Replace(",", ", :") & ")", mcnnMate, tran)
            subAddParam(cmd, C_KEY_COL, fncKey_Value())
            subAddParam(cmd, strCol, objVal)
            Return cmd
        End Function

        Private Function fncKey_Value() As Object()
            With mudtKey
                Return New Object() {mintKaisya, .intS_DATE, .intTENPO, .intKUBN, .intSIIRE, .intDDATE, .intDENP, .intSEQ}
            End With
        End Function

        ''' <summary>
        ''' Names and values are paired by position, so objVal needs at least as many items as
        ''' strCol has names.
        ''' </summary>
        Private Sub subAddParam(ByVal cmd As OracleCommand, ByVal strCol As String, ByVal objVal() As Object)
            Dim s() As String = strCol.Split(","c)
            For i As Integer = 0 To s.Length - 1
                cmd.Parameters.AddWithValue(":" & s(i), objVal(i))
            Next
        End Sub

        ' [機能] 1 トランザクションで実行: True でコミット、False・例外でロールバック
        Private Function fncTran(ByVal fnc As Func(Of OracleTransaction, Boolean)) As Boolean
            ' Exceptions inside fnc are absorbed and reported as False after a rollback. If
            ' BeginTransaction itself fails, tran stays Nothing and no rollback is tried.
            Dim tran As OracleTransaction = Nothing
            Try
                tran = mcnnMate.BeginTransaction()
                If fnc(tran) Then
                    tran.Commit()
                    Return True
                End If
                tran.Rollback()
            Catch ex As Exception
                If tran IsNot Nothing Then tran.Rollback()
            End Try
            Return False
        End Function
#End Region

    End Class

End Namespace

'###################################################################################################
''*　機能 : データアクセス共通 (コマンドを実行して表にする)
'###################################################################################################
Friend Module modData
    ''' <summary>
    ''' DbDataAdapter.Fill opens a closed connection and closes it again afterwards.
    ''' </summary>
    Friend Function fncFill(ByVal cmd As OracleCommand) As DataTable
        Dim dtb As New DataTable
        Call New OracleDataAdapter(cmd).Fill(dtb)
        Return dtb
    End Function

    ''' <summary>パラメータ (名前, 値, 名前, 値 ...) 付きで SQL を実行し 1 行目を返す (なければ Nothing)</summary>
    Friend Function fncGetRow(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal ParamArray objPrm() As Object) As DataRow
        Dim cmd As New OracleCommand(strSQL, cnn)
        ' Takes arguments two at a time, so an odd trailing item is ignored. For example,
        ' (":KAISYA", 1, ":CD", 5) adds two parameters.
        For i As Integer = 0 To objPrm.Length - 2 Step 2
            cmd.Parameters.AddWithValue(objPrm(i), objPrm(i + 1))
        Next
        Dim dtb As DataTable = fncFill(cmd)
        ' Only the first row is returned. No rows gives Nothing, which callers treat as not found.
        Return If(dtb.Rows.Count = 0, Nothing, dtb.Rows(0))
    End Function
End Module
