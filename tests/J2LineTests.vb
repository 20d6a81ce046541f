''' <summary>
''' J2 新規伝票：明細入力と合計、F12 登録
''' </summary>
Public Class J2LineTests

    Public Sub New()
        subClearSlips()
    End Sub

    <Fact>
    Public Sub 明細を入力すると合計が出てF12で登録される()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subAnswer()
                     Dim strDenp As String = frm.txtDenp.Text
                     subNewHeader(frm, "1", "101")
                     Assert.Equal("JAN", frm.mrsMEISAI.ActiveCellKey)
                     subLine(frm, "4901234000018", "2")
                     subLine(frm, "4901234000032", "1")
                     Assert.Equal("ＴシャツＷ", frm.mrsMEISAI(0, "NM_JAN").Value)
                     Assert.Equal("3", frm.lblTkosu.Text)
                     Assert.Equal("4,000", frm.lblTDkei.Text)
                     Assert.Equal("7,000", frm.lblTUkei.Text)
                     subFkey(frm, 12)
                     Assert.Equal(New String() {}, mlstMsg.ToArray)
                     Assert.Contains(strDenp & " を新規登録しました。", frm.CntFP.mcntFPstrMsg)
                 End Sub)
        Assert.Equal(1, CInt(fncScalar("SELECT COUNT(*) FROM SITZT")))
        Assert.Equal(2, CInt(fncScalar("SELECT COUNT(*) FROM SITZM")))
    End Sub

End Class
