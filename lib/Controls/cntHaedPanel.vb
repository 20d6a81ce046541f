'###############################################################################################
''*　機能 : ヘッダーパネル (タイトル、プログラム名・版、店舗・端末・担当者)
''##############################################################################################
Namespace cntHaedPanel
    Public Class cntHeadPanel
        Inherits UserControl

        ''' <summary>0 タイトル 1 プログラム名 2 版 3/4 店舗 5/6 端末 7/8/9 担当者 (8 は数値文字列)</summary>
        Public mcntHP_NAME(9) As String
        ''' <summary>
        ''' OnPaint draws from this snapshot, so edits to mcntHP_NAME appear only after mcntHP_Disp
        ''' copies them.
        ''' </summary>
        Private mstrDisp(9) As String
        Private mfntTitle As New Font("ＭＳ ゴシック", 24, FontStyle.Bold)

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            ' ResizeRedraw repaints the whole control on resize, because text positions depend on
            ' Width.
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
            Font = New Font("ＭＳ ゴシック", 11.25!)
            BackColor = Color.FromArgb(224, 232, 255)
            Size = New Size(1012, 96)
            mcntHP_Init()
        End Sub

        Public Sub mcntHP_Init()
            ' Replaces the array with a new one, so a reference a caller kept to the old array no
            ' longer affects the display.
            mcntHP_NAME = New String() {"", "", "", "店舗番号:", "0", "端末番号:", "0", "担当者:", "0", ""}
            mcntHP_Disp()
        End Sub

        Public Sub mcntHP_Disp()
            ' Clone copies the array, and Refresh repaints at once.
            mstrDisp = CType(mcntHP_NAME.Clone, String())
            Refresh()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim sfC As New StringFormat With {.Alignment = StringAlignment.Center}
            ' The right-hand block starts 250 pixels from the right edge, and its values sit 90
            ' pixels further right.
            Dim intX As Integer = Width - 250

            MyBase.OnPaint(e)
            With e.Graphics
                .DrawString(mstrDisp(1) & "  " & mstrDisp(2), Font, Brushes.DimGray, 8, 10)
                .DrawString(mstrDisp(0), mfntTitle, Brushes.Navy, New RectangleF(0, 14, Width, 44), sfC)
                For intI As Integer = 0 To 2
                    ' Rows 0 to 2 pair labels 3, 5 and 7 with values 4, 6 and 8, 24 pixels apart.
                    ' The last row also appends element 9 after a space.
                    .DrawString(mstrDisp(3 + intI * 2), Font, Brushes.Black, intX, 10 + intI * 24)
                    .DrawString(mstrDisp(4 + intI * 2) & If(intI = 2, " " & mstrDisp(9), ""), Font, Brushes.Black, intX + 90, 10 + intI * 24)
                Next
            End With
        End Sub
    End Class
End Namespace
