'###################################################################################################
''*　機能 : カレンダー (日付項目の文字の日付で開き、選んだ日付を "yyyy/MM/dd" で返す)
'###################################################################################################
Public Class frmMCalender
    Inherits Form

    ''' <summary>
    ''' Parsed as yyyy/MM/dd or yyyyMMdd with the invariant culture. Anything else, including a
    ''' blank, opens on today.
    ''' </summary>
    Public mstrInDate As String = ""
    Public mblnOutFlag As Boolean
    ''' <summary>
    ''' Set only together with mblnOutFlag = True, and always in yyyy/MM/dd.
    ''' </summary>
    Public mstrOutDate As String = ""

    'Mono は既定フォント (DejaVu) では日付を描かないため Arial を指定
    Private WithEvents mcal As New MonthCalendar With {.MaxSelectionCount = 1, .Location = New Point(8, 8), .Font = New Font("Arial", 9.75!)}
    ''' <summary>
    ''' Time of the previous DateSelected event. A second selection within the system double-click
    ''' time confirms the date.
    ''' </summary>
    Private mdtLast As Date

    Public Sub New()
        Dim btnOK As New Button With {.Text = "OK", .Size = New Size(80, 28)}
        Dim btnCancel As New Button With {.Text = "キャンセル", .Size = New Size(80, 28), .DialogResult = DialogResult.Cancel}
        Text = "カレンダー"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False : MaximizeBox = False : ShowInTaskbar = False
        CancelButton = btnCancel
        ' The width is at least 176 plus a 16-pixel margin. The buttons sit right-aligned under
        ' the calendar, with OK 88 pixels left of Cancel.
        ClientSize = New Size(Math.Max(mcal.Width, 176) + 16, mcal.Height + 56)
        btnCancel.Location = New Point(ClientSize.Width - 88, mcal.Bottom + 10)
        btnOK.Location = New Point(btnCancel.Left - 88, btnCancel.Top)
        Controls.AddRange({mcal, btnOK, btnCancel})
        AddHandler btnOK.Click, Sub() sub決定()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        '表示のたびに項目の日付 (不正・空は今日) で開く
        Dim dt As Date
        If Visible Then
            mblnOutFlag = False
            If Not Date.TryParseExact(mstrInDate.Trim, {"yyyy/MM/dd", "yyyyMMdd"}, Globalization.CultureInfo.InvariantCulture, _
                                      Globalization.DateTimeStyles.None, dt) Then dt = Today
            mcal.SetDate(dt)
            ' MinValue puts the first click after opening far outside the double-click window, so
            ' that click only records its time.
            mdtLast = Date.MinValue
            ActiveControl = mcal
        End If
        MyBase.OnVisibleChanged(e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter Then
            sub決定()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Only the time between selections is compared, not which date was picked, so two quick
    ''' selections of different dates also confirm the second one.
    ''' </summary>
    Private Sub mcal_DateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs) Handles mcal.DateSelected
        '同じ日付を続けてクリック (ダブルクリック) で決定
        If (Now - mdtLast).TotalMilliseconds <= SystemInformation.DoubleClickTime Then sub決定() Else mdtLast = Now
    End Sub

    Private Sub sub決定()
        ' The invariant culture keeps / as a literal slash. Under the current culture the format's
        ' / would become that culture's date separator.
        mstrOutDate = mcal.SelectionStart.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
        mblnOutFlag = True
        ' Close leaves a modal DialogResult of Cancel, so the caller must read mblnOutFlag to
        ' learn that a date was chosen.
        Close()
    End Sub

End Class
