Imports System.Collections.Concurrent
Imports System.Data.OracleClient
Imports System.IO
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テスト共通：画面スレッド、画面の起動、キー操作、モーダル画面への応答、DB
''' </summary>
Public Module modTestUI

#Region " 画面スレッド "
    ''' <summary>
    ''' Created on the first subRunUI call and reused afterwards. Its loop never ends, so every
    ''' queued action runs in order on this one STA thread. It is a background thread, so it does
    ''' not keep the test process alive.
    ''' </summary>
    Private mthdUI As Thread
    Private ReadOnly mqueUI As New BlockingCollection(Of Action)

    ''' <summary>フォームはすべて１本の STA スレッドで動かす（例外は呼出元へ）</summary>
    Public Sub subRunUI(ByVal act As Action)
        If mthdUI Is Nothing Then
            mthdUI = New Thread(Sub()
                                    For Each actQ As Action In mqueUI.GetConsumingEnumerable()
                                        actQ()
                                    Next
                                End Sub)
            mthdUI.SetApartmentState(ApartmentState.STA)
            mthdUI.IsBackground = True
            mthdUI.Start()
        End If
        ' The action runs on the UI thread, so any exception it throws is stored in this local and
        ' rethrown on the calling thread once the event is set.
        Dim exUI As Exception = Nothing
        Dim evtDone As New ManualResetEventSlim
        mqueUI.Add(Sub()
                       Try
                           act()
                       Catch ex As Exception
                           exUI = ex
                       Finally
                           ' This cleanup runs even when the action throws. It drops the test's
                           ' answer handler and disposes every open form, so the next test starts
                           ' with no leftover windows. mlstMsg is left alone here and is only
                           ' cleared by subAnswer.
                           mobjAnswer = Nothing
                           ' The list is copied first because disposing a form removes it from
                           ' OpenForms, which would break enumeration of the live collection.
                           For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                               frmOpen.Dispose()
                           Next
                           evtDone.Set()
                       End Try
                   End Sub)
        evtDone.Wait()
        ' The wrapper's message is the full ToString of the UI-thread exception, so that thread's
        ' stack trace shows up in the test failure.
        If exUI IsNot Nothing Then Throw New Exception(exUI.ToString, exUI)
    End Sub

    ''' <summary>条件が成り立つまでメッセージを処理する（最大 10 秒）</summary>
    Public Sub subWait(ByVal fncCond As Func(Of Boolean))
        ' The condition is checked first, then messages are pumped and the loop sleeps 10 ms. A
        ' condition that never holds throws after about 10 seconds. Call this on the UI thread,
        ' because DoEvents only processes the calling thread's messages.
        Dim dtmEnd As Date = Now.AddSeconds(10)
        Do Until fncCond()
            If Now > dtmEnd Then Throw New TimeoutException("画面が応答しません")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Five DoEvents passes let chained posted messages settle without waiting for any condition.
    ''' </summary>
    Public Sub subPump()
        For intI As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub
#End Region

#Region " 画面の起動・キー操作 "
    ''' <summary>プログラムと同じく画面を開き、マスタ読込（Timer1）の終了を待つ</summary>
    Public Function fncStartForm() As SK0302.frmSK0302
        Dim frm As New SK0302.frmSK0302
        frm.Show()
        ' Loading is treated as finished only when the store combo has items and Timer1 has
        ' switched itself off.
        subWait(Function() frm.cboTenpo.Items.Count > 0 AndAlso Not frm.Timer1.Enabled)
        subPump()
        Return frm
    End Function

    ''' <summary>コントロールにキーを送る（KeyDown → Enter なら次へ）</summary>
    Public Sub subKey(ByVal ctl As Control, ByVal keyData As Keys)
        ctl.Focus()
        subPump()
        Dim e As New KeyEventArgs(keyData)
        ' OnKeyDown is protected, so it is called through reflection. This raises the control's
        ' KeyDown handlers directly, without a real keyboard message.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {e})
        subPump()
    End Sub

    ''' <summary>ファンクションキー（F1..F24）</summary>
    Public Sub subFkey(ByVal frm As SK0302.frmSK0302, ByVal intKey As Integer)
        ' The key number goes straight to cntFkey_Down_Chk, so no keyboard event is involved.
        frm.CntFP.cntFkey_Down_Chk(intKey)
        subPump()
    End Sub

    ''' <summary>項目に入力して抜ける（検証イベントを通す）</summary>
    Public Sub subInput(ByVal ctl As Control, ByVal strText As String)
        ctl.Focus()
        subPump()
        ctl.Text = strText
        ' Moving focus forward by tab order raises Leave and the validation events on ctl, so the
        ' form's checks run as they would for a user. ctl must have a parent.
        ctl.Parent.SelectNextControl(ctl, True, True, True, True)
        subPump()
    End Sub
#End Region

#Region " 伝票入力 "
    ''' <summary>新規伝票のヘッダー（返品・店舗・ブランド）を入力し、伝票日付の Enter で明細へ</summary>
    Public Sub subNewHeader(ByVal frm As SK0302.frmSK0302, ByVal strTenpo As String, ByVal strSiire As String)
        frm.cboKUBUN.SelectedIndex = 0
        subInput(frm.txtTenpo, strTenpo)
        subInput(frm.txtSiire, strSiire)
        subKey(frm.txtDDate, Keys.Enter)
    End Sub

    ''' <summary>明細の現在のセルに入力して Enter（次のセルへ）</summary>
    Public Sub subCell(ByVal frm As SK0302.frmSK0302, ByVal strText As String)
        ' Passing Nothing keeps the cell's current value and only presses Enter.
        If strText IsNot Nothing Then frm.mrsMEISAI.ActiveCell.Text = strText
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.mrsMEISAI, New Object() {New KeyEventArgs(Keys.Enter)})
        subPump()
    End Sub

    ''' <summary>明細１行：JAN、数量（売価・原価・削除はそのまま）</summary>
    Public Sub subLine(ByVal frm As SK0302.frmSK0302, ByVal strJAN As String, ByVal strKOSU As String)
        ' This assumes the Enter order JAN, quantity, then three untouched cells. A change in the
        ' detail grid's column order breaks it.
        subCell(frm, strJAN)
        subCell(frm, strKOSU)
        subCell(frm, Nothing)
        subCell(frm, Nothing)
        subCell(frm, Nothing)
    End Sub
#End Region

#Region " モーダル画面（メッセージ等）への応答 "
    ''' <summary>表示されたメッセージの本文</summary>
    Public mlstMsg As New List(Of String)
    ''' <summary>メッセージ以外のモーダル画面への応答（テストが設定）</summary>
    Private mobjAnswer As Func(Of Form, Boolean)
    Private WithEvents mtmrAnswer As System.Windows.Forms.Timer

    ''' <summary>
    ''' モーダル画面を監視する。メッセージは本文を記録して（Yes/OK）閉じる。
    ''' それ以外は fncAnswer に渡す（True で応答済み）。
    ''' </summary>
    Public Sub subAnswer(Optional ByVal fncAnswer As Func(Of Form, Boolean) = Nothing)
        ' Each call replaces the handler and clears the recorded messages. The timer is created
        ' once with a 100 ms interval. It ticks only on the thread that created it, which can
        ' include ShowDialog's own message loop, so call this inside subRunUI before the action
        ' that opens a dialog.
        mobjAnswer = fncAnswer
        mlstMsg.Clear()
        If mtmrAnswer Is Nothing Then
            mtmrAnswer = New System.Windows.Forms.Timer With {.Interval = 100}
        End If
        mtmrAnswer.Enabled = True
    End Sub

    Private Sub mtmrAnswer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mtmrAnswer.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' Hidden and non-modal forms are skipped.
            If Not frm.Visible OrElse Not frm.Modal Then Continue For
            ' A form with a non-public msgbox_text field is handled as a message box. Its text is
            ' appended in the order the boxes appear.
            Dim fldText As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If fldText IsNot Nothing Then
                mlstMsg.Add(CStr(fldText.GetValue(frm)))
                Dim enmButtons As Object = frm.GetType().GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
                ' Setting DialogResult closes the modal form. OK-only boxes get OK and any other
                ' button set gets Yes, so a Yes/No box is answered Yes.
                frm.DialogResult = If(CType(enmButtons, MessageBoxButtons) = MessageBoxButtons.OK, DialogResult.OK, DialogResult.Yes)
            ElseIf mobjAnswer IsNot Nothing Then
                ' The handler's Boolean result is not used here.
                mobjAnswer(frm)
            End If
        Next
    End Sub
#End Region

#Region " 設定ファイル "
    Private ReadOnly mstrINI As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "INI")
    Private ReadOnly mdicSaved As New Dictionary(Of String, String)

    ''' <summary>INI の XML の項目を書き換える（subRestoreINI で元に戻す）</summary>
    Public Sub subSetINI(ByVal strFile As String, ByVal strItem As String, ByVal strValue As String)
        Dim strPath As String = Path.Combine(mstrINI, strFile)
        ' Only the first content seen for each file is saved. Setting values A and then B still
        ' restores the text from before A.
        If Not mdicSaved.ContainsKey(strPath) Then mdicSaved(strPath) = File.ReadAllText(strPath)
        Dim xdoc As XDocument = XDocument.Load(strPath)
        ' The item must be a direct child of the root element.
        xdoc.Root.Element(strItem).Value = strValue
        xdoc.Save(strPath)
    End Sub

    Public Function fncGetINI(ByVal strFile As String, ByVal strItem As String) As String
        Return XDocument.Load(Path.Combine(mstrINI, strFile)).Root.Element(strItem).Value
    End Function

    Public Sub subRestoreINI()
        For Each kv As KeyValuePair(Of String, String) In mdicSaved
            File.WriteAllText(kv.Key, kv.Value)
        Next
        ' Clearing the dictionary lets the next test save fresh originals.
        mdicSaved.Clear()
    End Sub
#End Region

#Region " DB "
    Private mcnnTest As OracleConnection

    ''' <summary>テスト用の接続（共通設定の接続文字列）</summary>
    Public Function fncDB() As OracleConnection
        ' A single connection is opened on first use and shared by all later calls. It is not
        ' closed here.
        If mcnnTest Is Nothing Then
            mcnnTest = New OracleConnection(New clsCommDB().Xml初期設定.XmlConnect)
            mcnnTest.Open()
        End If
        Return mcnnTest
    End Function

    Public Function fncScalar(ByVal strSQL As String) As Object
        ' The result is the first column of the first row.
        Return New OracleCommand(strSQL, fncDB()).ExecuteScalar()
    End Function

    Public Sub subExec(ByVal strSQL As String)
        Call New OracleCommand(strSQL, fncDB()).ExecuteNonQuery()
    End Sub

    ''' <summary>伝票を消す（各テストの開始時）</summary>
    Public Sub subClearSlips()
        ' Neither DELETE has a WHERE clause, so both tables are emptied completely.
        subExec("DELETE FROM SITZM")
        subExec("DELETE FROM SITZT")
    End Sub
#End Region

End Module
