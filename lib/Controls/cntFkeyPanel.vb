'###############################################################################################
''*　機能 : ファンクションキーパネル (F1～F12 / Shift で F13～F24、メッセージ行、進捗バー)
''##############################################################################################
Namespace cntFkeyPanel
    ''' <summary>
    ''' Twelve buttons show either F1–F12 or F13–F24, depending on mintOfs. The public arrays,
    ''' indexed 1 to 24, hold the settings for all keys, and cntsubFP_Disp copies the visible half
    ''' onto the buttons. Index 0 is not used as a key.
    ''' </summary>
    Public Class cntFkeyPanel
        Inherits UserControl

#Region " 公開変数・イベント "
        ''' <summary>
        ''' Raised only for keys whose mcntFPintF_FUNC entry is True, with the key number from 1 to
        ''' 24.
        ''' </summary>
        Public Event cntFkey_Down(ByVal intKey As Integer)
        Public Event cntFkey_Mouse(ByVal blnDown As Boolean, ByVal intKey As Integer)

        ''' <summary>
        ''' Callers fill these arrays and then call cntsubFP_Disp. Nothing changes on screen until
        ''' that call.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean       '押下可否
        Public mcntFPstrL_NAME(24) As String        'キー名 (F1 ...)
        Public mcntFPstrB_NAME(24) As String        'ボタン名
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String = ""
        ''' <summary>
        ''' When shown, the value in (1) is clamped into the range 0 to the maximum in (0).
        ''' </summary>
        Public mcntFPintPbar(1) As Integer          '(0) 最大値 (0で非表示) (1) 値
#End Region

#Region " 内部 "
        Private mbtnKey(12) As FkeyButton           '1～12
        Private mlblMsg As New Label
        Private mpbrBar As New ProgressBar
        Private mintOfs As Integer                  '0:F1～F12 12:F13～F24

        'フォーカスを取らないボタン (cntsubFP_Focus の時だけ取る)
        Private Class FkeyButton
            Inherits Button
            Public Sub New()
                ' Not selectable, so clicking a key does not take focus away from the control
                ' being edited.
                SetStyle(ControlStyles.Selectable, False)
                TabStop = False
            End Sub
            Public Sub subFocus()
                ' Selectable is switched on just long enough to take focus. OnLostFocus switches
                ' it off again.
                SetStyle(ControlStyles.Selectable, True)
                Focus()
            End Sub
            Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
                SetStyle(ControlStyles.Selectable, False)
                MyBase.OnLostFocus(e)
            End Sub
        End Class
#End Region

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            Font = New Font("ＭＳ ゴシック", 11.25!)
            mlblMsg.BorderStyle = BorderStyle.Fixed3D
            mlblMsg.BackColor = Color.White
            mlblMsg.TextAlign = ContentAlignment.MiddleLeft
            mpbrBar.Visible = False
            Controls.Add(mlblMsg)
            Controls.Add(mpbrBar)
            For intI As Integer = 1 To 12
                ' Tag holds the button position from 1 to 12. subKey_Click adds mintOfs to it to
                ' get the key number.
                mbtnKey(intI) = New FkeyButton With {.Tag = intI}
                AddHandler mbtnKey(intI).Click, AddressOf subKey_Click
                Controls.Add(mbtnKey(intI))
            Next
            Size = New Size(1012, 100)
            ' Resets the settings before the first display, so the buttons start with F1–F12
            ' labels, all disabled.
            mcntFP_Init()
            cntsubFP_Disp(ファンクションキーパネル.表示_引数.Ｆ通常)
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            ' For example, width 1012 gives (1012 - 32) \ 12 = 81 pixels per button slot.
            Dim intW As Integer = (Width - 32) \ 12

            MyBase.OnLayout(e)
            ' Layout can run while the constructor is still adding controls. mbtnKey(12) is
            ' created last, so it shows that all buttons exist.
            If mbtnKey(12) Is Nothing Then Exit Sub   '生成中
            mlblMsg.SetBounds(4, 3, Width - 300, 24)
            mpbrBar.SetBounds(Width - 290, 5, 286, 20)
            For intI As Integer = 0 To 11                '4個ずつ区切る
                ' Each group of four gets an extra 12-pixel gap. With intW 81, button 5 (intI 4)
                ' starts at 4 + 4 * 81 + 12 = 340.
                mbtnKey(intI + 1).SetBounds(4 + intI * intW + (intI \ 4) * 12, 31, intW - 2, 52)
            Next
        End Sub

        Public Sub mcntFP_Init()
            For intI As Integer = 0 To 24
                mcntFPintF_FUNC(intI) = False
                ' Labels repeat F1–F12 for both halves. For example, index 13 gives "F1", so a
                ' shifted key shows the same key name.
                mcntFPstrL_NAME(intI) = If(intI = 0, "", "F" & ((intI - 1) Mod 12 + 1))
                mcntFPstrB_NAME(intI) = ""
                mcntFPcolBColor(intI) = SystemColors.Control
                mcntFPcolFColor(intI) = Color.Black
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
        End Sub

        '[機能] 表示更新 (ファンクションキーパネル.表示_引数)
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Dim intK As Integer

            Select Case intMode
                Case ファンクションキーパネル.表示_引数.Ｆ通常, ファンクションキーパネル.表示_引数.Ｆシフト
                    ' Ｆ通常 (1) gives offset 0 and Ｆシフト (2) gives 12. The other modes leave the
                    ' offset unchanged.
                    mintOfs = (intMode - 1) * 12
                    For intI As Integer = 1 To 12
                        intK = intI + mintOfs
                        With mbtnKey(intI)
                            .Text = mcntFPstrL_NAME(intK) & vbCrLf & mcntFPstrB_NAME(intK)
                            .Enabled = mcntFPintF_FUNC(intK)
                            ' A disabled button always shows the system control colour, whatever
                            ' colour was set for it.
                            .BackColor = If(.Enabled, mcntFPcolBColor(intK), SystemColors.Control)
                            .ForeColor = mcntFPcolFColor(intK)
                        End With
                    Next
                ' Both modes only update the message line and leave the buttons untouched.
                Case ファンクションキーパネル.表示_引数.メッセージ, ファンクションキーパネル.表示_引数.Ｆ予備_編集無
                    mlblMsg.Text = mcntFPstrMsg
                Case ファンクションキーパネル.表示_引数.進捗バー
                    mpbrBar.Visible = mcntFPintPbar(0) > 0
                    If mpbrBar.Visible Then
                        mpbrBar.Maximum = mcntFPintPbar(0)
                        ' The value is clamped because ProgressBar throws on a value outside its
                        ' range. For example, maximum 10 and value 15 shows 10.
                        mpbrBar.Value = Math.Max(0, Math.Min(mcntFPintPbar(1), mcntFPintPbar(0)))
                    End If
            End Select
        End Sub

        Public Sub cntsubFP_Focus(ByVal intKey As Integer)
            ' Maps keys 1 to 24 onto buttons 1 to 12 whichever half is shown. For example, 14
            ' focuses button 2.
            mbtnKey((intKey - 1) Mod 12 + 1).subFocus()
        End Sub

        '[機能] キー押下 (使用可のキーだけ cntFkey_Mouse(True) → cntFkey_Down → cntFkey_Mouse(False))、Shift+F1～F12 は F13～F24
        Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
            ' Only numbers 1 to 12 are shifted, so a key already in 13 to 24 is not shifted twice.
            ' With Shift held, 3 becomes 15.
            If intKey <= 12 AndAlso (ModifierKeys And Keys.Shift) = Keys.Shift Then intKey += 12
            If Not mcntFPintF_FUNC(intKey) Then Exit Sub
            ' cntFkey_Mouse(True) comes before cntFkey_Down and cntFkey_Mouse(False) after it. A
            ' listener can therefore set state, such as NnsTextBox.NnsExitCheckSh, only for the
            ' duration of the handler.
            RaiseEvent cntFkey_Mouse(True, intKey)
            RaiseEvent cntFkey_Down(intKey)
            RaiseEvent cntFkey_Mouse(False, intKey)
        End Sub

        Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' The sender's Tag plus the current offset gives the key number for the half being
            ' shown.
            cntFkey_Down_Chk(CInt(CType(sender, Control).Tag) + mintOfs)
        End Sub
    End Class
End Namespace

'cntsubFP_Disp の引数
Public Class ファンクションキーパネル
    ''' <summary>
    ''' Values 3 and 4 are not defined. A value not listed here makes cntsubFP_Disp do nothing.
    ''' </summary>
    Public Enum 表示_引数
        Ｆ通常 = 1              'F1～F12
        Ｆシフト = 2            'F13～F24
        メッセージ = 5
        進捗バー = 6
        Ｆ予備_編集無 = 7       'メッセージ表示 (明細編集中)
    End Enum
End Class
