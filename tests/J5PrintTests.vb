Imports System.Text.RegularExpressions

''' <summary>
''' J5 印刷：F9 で伝票をビューアに表示し、印刷で印刷済にする
''' </summary>
Public Class J5PrintTests

    ''' <summary>
    ''' The SQL stores dates as yyyyMMdd, and both S_DATE and DDATE get today.
    ''' </summary>
    Private ReadOnly mstrToday As String = Format(Today, "yyyyMMdd")

    ''' <summary>
    ''' The class has no Dispose because none of its tests change INI settings.
    ''' </summary>
    Public Sub New()
        subClearSlips()
    End Sub

    ''' <summary>ビューアの頁を lstPages に取り、印刷(True)かキャンセルで閉じる</summary>
    Private Function fncViewer(ByVal lstPages As List(Of String), ByVal blnPrint As Boolean) As Func(Of Form, Boolean)
        ' Any form that is not the viewer gets False. The viewer has every page's text copied, in
        ' order, before it is closed.
        Return Function(f)
                   Dim frmV = TryCast(f, SK0302.frmView)
                   If frmV Is Nothing Then Return False
                   lstPages.AddRange(frmV.Viewer1.Document.Pages)
                   If blnPrint Then frmV.btnPrint.PerformClick() Else frmV.btnCancel.PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>店舗 1・ブランド 101 の伝票を SQL で入れる（明細は全行 lngJAN、原価 600）</summary>
    Private Sub subSlip(ByVal intKUBN As Integer, ByVal intDENP As Integer, ByVal intGyo As Integer, ByVal lngJAN As Long, Optional ByVal intDENPR As Integer = 1)
        ' The same key columns go into the header and every detail row, tying the details to their
        ' header.
        Dim strKey As String = "1," & mstrToday & ",1," & intKUBN & ",101,1," & mstrToday & "," & intDENP
        ' TKOSU = intGyo and TDKEIN = intGyo × 600 match the details, each 1 piece at 600. For
        ' example, 15 lines give 15 and 9,000.
        subExec("INSERT INTO SITZT (KAISYA,S_DATE,TENPO,KUBN,SIIRE,SEQ,DDATE,DENP,TANTO,DENPR,MEMO,TKOSU,TDKEIN) VALUES (" & _
                strKey & ",1," & intDENPR & ",'めも'," & intGyo & "," & intGyo * 600 & ")")
        For intI As Integer = 1 To intGyo
            ' GYO numbers the lines from 1, and HINBAN is 'X-' followed by that line number.
            subExec("INSERT INTO SITZM (KAISYA,S_DATE,TENPO,KUBN,SIIRE,SEQ,DDATE,DENP,GYO,TANTO,JAN,HINBAN,BUMON,COLONO,SIZENO,KISETU,KOSU,DKINN,DKEIN) VALUES (" & _
                    strKey & "," & intI & ",1," & lngJAN & ",'X-" & intI & "',10,1,2,2,1,600,600)")
        Next
    End Sub

    ''' <summary>頁の明細行（No と JAN で始まる行）</summary>
    Private Function fncDetail(ByVal strPage As String) As String()
        ' A detail line is leading spaces, a line number, one space and 13 digits.
        Return strPage.Split({vbCrLf}, StringSplitOptions.None).Where(Function(s) Regex.IsMatch(s, "^\s*\d+ \d{13}")).ToArray
    End Function

    <Fact>
    Public Sub 新規のF9で印刷待ちの伝票を1伝票1頁で表示し_印刷で印刷済になる()
        Dim lstPages As New List(Of String)
        Dim strDenp(1) As String
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer(fncViewer(lstPages, True))
                     ' Indexes 0 and 1 give the two divisions whose pages carry the 返品 and 値引
                     ' titles.
                     For intK As Integer = 0 To 1
                         strDenp(intK) = frm.txtDenp.Text
                         frm.cboKUBUN.SelectedIndex = intK
                         subInput(frm.txtTenpo, "1")
                         subInput(frm.txtSiire, "101")
                         ' Enter on the date moves input into the grid, where subLine adds the
                         ' line.
                         subKey(frm.txtDDate, Keys.Enter)
                         subLine(frm, If(intK = 0, "4901234000018", "4901234000032"), "2")
                         frm.chkPrint.Checked = True
                         frm.txtBiko.Text = "メモ" & intK
                         subFkey(frm, 12)
                     Next
                     subInput(frm.txtTenpo, "1")
                     ' In new mode, F9 for store 1 takes every slip still waiting to print, one
                     ' page per slip. Printing clears them, so the second F9 finds none.
                     subFkey(frm, 9)
                     Assert.Equal(2, lstPages.Count)
                     subFkey(frm, 9)
                     Assert.Equal({"印刷する伝票はありません。"}, mlstMsg.ToArray)
                 End Sub)
        For intK As Integer = 0 To 1
            For Each strText As String In {If(intK = 0, "返 品 伝 票", "値 引 伝 票"), "サンプル商事", "店舗     1 本店", "ブランド  ブランドＡ", _
                                           "伝票日付 " & Format(Today, "yyyy/MM/dd"), "伝票番号 " & strDenp(intK), "担当者 1      管理者"}
                Assert.Contains(strText, lstPages(intK))
            Next
        Next
        ' 2 × 600 = 1,200, and the memo prints on the first line.
        Assert.Equal({"  1 4901234000018 ＴシャツＷ                     A-1001     トップス     ホワイト M      夏          2       600      1,200 メモ0"}, fncDetail(lstPages(0)))
        ' The second slip is 2 pieces at 2,800 each (that JAN's cost in the J2 totals), giving
        ' 5,600.
        Assert.Matches("合計 +2 +5,600", lstPages(1))
        Assert.Equal(0, CInt(fncScalar("SELECT SUM(DENPR) FROM SITZT")))
    End Sub

    <Fact>
    Public Sub 帳票は区分で題名_1頁13行_備考は1行目だけ_商品マスタにない行も印字し_キャンセルで印刷待ちのまま()
        Dim lstPages As New List(Of String)
        ' 15 lines at 13 per page fill two pages (13 + 2), and the one-line slip takes a third,
        ' hence 3 pages.
        subSlip(2, 50, 15, 4901234000018)
        subSlip(3, 51, 1, 4901234999999)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer(fncViewer(lstPages, False))
                     subInput(frm.txtTenpo, "1")
                     subFkey(frm, 9)
                 End Sub)
        Assert.Equal(3, lstPages.Count)
        Dim strP1() As String = fncDetail(lstPages(0)), strP2() As String = fncDetail(lstPages(1))
        Assert.Equal(13, strP1.Length)
        Assert.EndsWith("600 めも", strP1(0))
        Assert.DoesNotContain(strP1.Skip(1).Concat(strP2), Function(s) s.Contains("めも"))
        ' Page 2 continues the line numbering at 14 and 15.
        Assert.Equal({" 14", " 15"}, strP2.Select(Function(s) s.Substring(0, 3)))
        Assert.Contains("1 - 2", lstPages(0))
        Assert.Contains("2 - 2", lstPages(1))
        ' The total, 15 × 600 = 9,000, appears on the slip's last page.
        Assert.Matches("合計 +15 +9,000", lstPages(1))
        Assert.Contains("返 品 伝 票", lstPages(1))
        Assert.Contains("値 引 伝 票", lstPages(2))
        ' A single-page slip shows no page count.
        Assert.DoesNotContain("1 - 1", lstPages(2))
        ' A JAN missing from the product master still prints, with blank fields after the code.
        Assert.StartsWith("  1 4901234999999     ", fncDetail(lstPages(2)).Single)
        ' Cancelling leaves both slips at DENPR 1, so the sum is 2.
        Assert.Equal(2, CInt(fncScalar("SELECT SUM(DENPR) FROM SITZT")))
    End Sub

    <Fact>
    Public Sub 変更のF9は表示中の伝票だけを印刷済でも印刷し_未表示なら表示を求める()
        Dim lstPages As New List(Of String)
        ' Slip 50 is already printed (DENPR 0), while slip 51 is still pending.
        subSlip(2, 50, 1, 4901234000018, 0)
        subSlip(2, 51, 1, 4901234000018, 1)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer(fncViewer(lstPages, True))
                     subFkey(frm, 7)
                     ' In change mode, F9 before any slip is shown only raises a message.
                     subFkey(frm, 9)
                     Assert.Equal({"印刷する伝票データを検索、選択し、 表示してから行います。"}, mlstMsg.ToArray)
                     frm.cboKUBUN.SelectedIndex = 0
                     subInput(frm.txtTenpo, "1")
                     subInput(frm.txtSiire, "101")
                     subInput(frm.txtDenp, "50")
                     subKey(frm.txtDenp, Keys.Enter)
                     subFkey(frm, 9)
                 End Sub)
        ' Only the displayed slip 50 prints, even though it was already printed, and the pending
        ' slip 51 keeps DENPR 1.
        Assert.Contains("伝票番号 50 ", lstPages.Single)
        Assert.Equal(1, CInt(fncScalar("SELECT DENPR FROM SITZT WHERE DENP = 51")))
    End Sub

    <Fact>
    Public Sub 一度の起動で二度目のF9の印刷もその伝票を印刷済にする()
        Dim lstPages As New List(Of String)
        subSlip(2, 50, 1, 4901234000018)
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer(fncViewer(lstPages, True))
                     subInput(frm.txtTenpo, "1")
                     subFkey(frm, 9)
                     ' Slip 51 is inserted mid-run, after the first print, so the second F9 sees
                     ' only it.
                     subSlip(2, 51, 1, 4901234000032)
                     subInput(frm.txtTenpo, "1")
                     subFkey(frm, 9)
                 End Sub)
        Assert.Equal(2, lstPages.Count)
        Assert.Contains("伝票番号 51 ", lstPages(1))
        ' The second print in the same run also sets DENPR to 0.
        Assert.Equal(0, CInt(fncScalar("SELECT DENPR FROM SITZT WHERE DENP = 51")))
    End Sub

End Class
