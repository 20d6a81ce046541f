''' <summary>
''' J1 開始 / J6 取消・終了
''' </summary>
Public Class J1StartTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterward, so subClearSlips runs
    ''' before every test method and subRestoreINI runs after it.
    ''' </summary>
    Public Sub New()
        subClearSlips()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        subRestoreINI()
    End Sub

    <Fact>
    Public Sub 開始でヘッダー_マスタ_自動採番が表示される()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     Assert.Equal("SK0302単品仕入入力", frm.Text)
                     Assert.Equal("単品仕入入力", frm.CntHP.mcntHP_NAME(0))
                     Assert.Equal("1", frm.CntHP.mcntHP_NAME(4))
                     Assert.Equal("1", frm.CntHP.mcntHP_NAME(8))
                     Assert.Equal("管理者", frm.CntHP.mcntHP_NAME(9))
                     Assert.Equal(3, frm.cboTenpo.Items.Count)
                     Assert.Equal(3, frm.cboSiire.Items.Count)
                     Assert.True(frm.CntFP.mcntFPintF_FUNC(6))
                     ' CInt throws on an empty or non-numeric slip number, which fails the test
                     ' just as a value of zero or less does.
                     Assert.True(CInt(frm.txtDenp.Text) > 0)
                     Assert.Equal(Format(Today, "yyyy/MM/dd"), frm.txtDDate.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub 固定店舗で店舗がロックされ返品伝票になる()
        ' The setting is written before subRunUI, so the form already sees store 2 when it starts.
        subSetINI("SKCOMMON.xml", "Xml処理店舗", "2")
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     Assert.Equal("2", frm.txtTenpo.Text)
                     Assert.False(frm.txtTenpo.Enabled)
                     Assert.False(frm.cboTenpo.Enabled)
                     Assert.Equal("駅前店", frm.lblTenpoNM.Text)
                     Assert.Equal(1, frm.cboKUBUN.Items.Count)
                     Assert.Equal("返 品 伝 票 入力", frm.CntHP.mcntHP_NAME(0))
                 End Sub)
    End Sub

    <Fact>
    Public Sub F3で画面を消し_自動採番は残る()
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     Dim strDenp As String = frm.txtDenp.Text
                     frm.txtBiko.Text = "メモ"
                     frm.txtSiire.Text = "101"
                     subFkey(frm, 3)
                     Assert.Equal("", frm.txtBiko.Text)
                     Assert.Equal("", frm.txtSiire.Text)
                     ' Only the slip number survives F3; the two fields typed above must be empty.
                     Assert.Equal(strDenp, frm.txtDenp.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub F1で閉じて担当者を設定へ書き戻す()
        subSetINI("SKCOMMON.xml", "Xml担当Level", "0")
        subRunUI(Sub()
                     Dim frm = fncStartForm()
                     subFkey(frm, 1)
                     ' Either outcome is accepted, so the test holds whether F1 disposes the form
                     ' or only hides it.
                     Assert.True(frm.IsDisposed OrElse Not frm.Visible)
                 End Sub)
        ' These asserts run after subRunUI returns, outside the form; Xml担当Level was set to 0
        ' above, so reading 9 proves the form wrote the setting back.
        Assert.Equal("1", fncGetINI("SKCOMMON.xml", "Xml担当者"))
        Assert.Equal("9", fncGetINI("SKCOMMON.xml", "Xml担当Level"))
    End Sub

End Class
