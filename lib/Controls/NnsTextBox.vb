'###############################################################################################
''*　機能 : 入力チェック付きテキストボックス (数値・日付・バイト数制限、Enterで次項目)
''##############################################################################################
Namespace NnsTextBox
    ''' <summary>
    ''' Input is checked in two stages. OnKeyPress refuses single characters that break the mode or
    ''' the byte limit. OnValidating then checks the whole value, reformats it and keeps focus when
    ''' focus tries to leave.
    ''' </summary>
    Public Class NnsTextBox
        Inherits TextBox

#Region " 列挙・プロパティ "
        Public Enum CHAR_MODE
            NonKanji                '文字種の制限なし
        End Enum

        Public Enum USE_MODE
            None                    '文字
            NonSign                 '数値
            DateTime                '日付
        End Enum

        ''' <summary>False の間は全ボックスの離脱チェックを行わない (F1/F3/F13 のマウス押下中)</summary>
        Public Shared NnsExitCheckSh As Boolean = True

        Public Property NnsCharMode As CHAR_MODE = CHAR_MODE.NonKanji
        Public Property NnsDecimal As Integer = 0
        Public Property NnsDefault As String = ""
        ''' <summary>
        ''' OnValidating sets this to the result of the last check. True means the value was refused
        ''' and focus stayed in the box.
        ''' </summary>
        Public Property NnsErrValue As Boolean = False
        Public Property NnsExitCheck As Boolean = True
        Public Property NnsFormat As String = ""
        ''' <summary>
        ''' Counted in bytes as fncByte measures them, not in characters.
        ''' </summary>
        Public Property NnsMaxByte As Integer = 32767
        Public Property NnsMaxValue As Decimal = 99999999
        ''' <summary>
        ''' When Nnsﾏｲﾅｽ is True this value is ignored and the lower bound becomes -NnsMaxValue. In
        ''' date mode both bounds are compared with the date as a yyyyMMdd number.
        ''' </summary>
        Public Property NnsMinValue As Decimal = 0
        Public Property NnsMode As USE_MODE = USE_MODE.None
        Public Property NnsMsg As String = ""
        Public Property NnsNextFocus As Boolean = True
        Public Property NnsOnlyChar As String = ""
        Public Property NnsSelAll As Boolean = True
        Public Property Nnsﾏｲﾅｽ As Boolean = False
#End Region

#Region " 入力制御 "
        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            MyBase.OnEnter(e)
            If NnsSelAll Then SelectAll()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)     'フォームの KeyDown を先に実行
            '画面側で移動済みなら何もしない
            If e.KeyCode = Keys.Enter AndAlso NnsNextFocus AndAlso Not e.Handled AndAlso Focused Then
                ' SuppressKeyPress keeps the Enter from reaching KeyPress. SelectNextControl then
                ' moves forward in tab order, through nested containers, wrapping at the end.
                e.SuppressKeyPress = True
                FindForm().SelectNextControl(Me, True, True, True, True)
            End If
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' Control characters such as Backspace skip fnc入力可, so deleting is never blocked.
            ' Setting Handled drops the character before the base class inserts it.
            If Not Char.IsControl(e.KeyChar) AndAlso Not fnc入力可(e.KeyChar) Then e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub

        Private Function fnc入力可(ByVal chrKey As Char) As Boolean
            ' Only ASCII digits count. Full-width digits fall through to the other tests.
            Dim blnNum As Boolean = chrKey >= "0"c AndAlso chrKey <= "9"c

            ' NnsOnlyChar is checked before the mode test, so a character must pass both.
            If NnsOnlyChar <> "" AndAlso NnsOnlyChar.IndexOf(chrKey) < 0 Then Return False
            Select Case NnsMode
                Case USE_MODE.NonSign
                    ' Comma, minus (only with Nnsﾏｲﾅｽ) and point (only with NnsDecimal above zero)
                    ' are allowed at any position. Their position and count are left to fncCheck.
                    If Not (blnNum OrElse chrKey = ","c OrElse (chrKey = "-"c And Nnsﾏｲﾅｽ) OrElse (chrKey = "."c And NnsDecimal > 0)) Then Return False
                Case USE_MODE.DateTime
                    If Not (blnNum OrElse chrKey = "/"c) Then Return False
            End Select
            ' The text is measured as it would be after the key, with the selection replaced by
            ' the new character. For example, "1234" with "23" selected and key 9 is measured as
            ' "149".
            Return fncByte(Text.Remove(SelectionStart, SelectionLength) & chrKey) <= NnsMaxByte
        End Function

        '全角を2バイトとして数える
        Private Shared Function fncByte(ByVal str As String) As Integer
            Dim intC, intB As Integer
            For Each chrKey As Char In str
                intC = Convert.ToInt32(chrKey)
                ' Code points below &H80 and the half-width katakana block &HFF61–&HFF9F count as
                ' 1, everything else as 2. For example, "A" followed by one full-width character
                ' gives 3.
                intB += If(intC < &H80 OrElse (intC >= &HFF61 And intC <= &HFF9F), 1, 2)
            Next
            Return intB
        End Function
#End Region

#Region " 離脱チェック "
        Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
            ' The check is skipped when this box opts out, when the shared flag is off, or when
            ' the box is disabled or read-only.
            If NnsExitCheck AndAlso NnsExitCheckSh AndAlso Enabled AndAlso Not [ReadOnly] Then
                NnsErrValue = Not fncCheck()
                If NnsErrValue Then
                    e.Cancel = True
                    SelectAll()
                    'フォーカス移動中に出すと移動先に残るため、取消し後に表示
                    If NnsMsg <> "" Then BeginInvoke(New MethodInvoker(AddressOf subErrMsg))
                End If
            End If
            ' The base call still raises Validating for form handlers after a failed check, with
            ' e.Cancel already True.
            MyBase.OnValidating(e)
        End Sub

        Private Sub subErrMsg()
            MessageBox.Show(NnsMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Runs after the message box closes, so focus comes back to the box that failed.
            Focus()
            SelectAll()
        End Sub

        '[機能] 値を検査し、正しければ書式を整えて True
        Private Function fncCheck() As Boolean
            Dim str As String = Text.Trim
            Dim dec As Decimal
            Dim dt As Date
            Dim ci As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

            ' A blank entry takes NnsDefault. If that is also blank, the value is accepted as
            ' empty.
            If str = "" Then str = NnsDefault
            If NnsMode = USE_MODE.None OrElse str = "" Then
                ' In text mode the trimmed value is not written back. Only a completely empty box
                ' is filled with NnsDefault.
                If Text = "" Then Text = NnsDefault
                Return True
            End If

            If NnsMode = USE_MODE.DateTime Then
                ' Accepts eight digits, or year/month/day with one- or two-digit month and day,
                ' under the invariant culture. The date becomes its yyyyMMdd number so the same
                ' range test applies.
                If Not Date.TryParseExact(str, New String() {"yyyyMMdd", "yyyy/M/d"}, ci, Globalization.DateTimeStyles.None, dt) Then Return False
                dec = CDec(dt.ToString("yyyyMMdd"))
            ElseIf Not Decimal.TryParse(str.Replace(",", ""), Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, ci, dec) Then
                Return False
            End If
            ' For example, NnsMaxValue 999 with Nnsﾏｲﾅｽ accepts -999 to 999. Without Nnsﾏｲﾅｽ it
            ' accepts NnsMinValue to 999.
            If dec < If(Nnsﾏｲﾅｽ, -NnsMaxValue, NnsMinValue) OrElse dec > NnsMaxValue Then Return False

            If NnsMode = USE_MODE.DateTime Then
                ' Dates are always written back zero-padded, so a one-digit month or day gains a
                ' leading zero.
                Text = dt.ToString("yyyy/MM/dd")
            Else
                ' With no NnsFormat the invariant decimal text is written, so commas the user
                ' typed are dropped. Otherwise VB Format applies the pattern.
                Text = If(NnsFormat = "", dec.ToString(ci), Format(dec, NnsFormat))
            End If
            Return True
        End Function
#End Region

    End Class
End Namespace
