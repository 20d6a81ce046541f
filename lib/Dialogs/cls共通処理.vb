'###################################################################################################
''*　機能 : 共通処理 (JAN チェックディジット付加 ・ 担当者パスワード入力)
'###################################################################################################
Namespace cls共通処理

    ''' <summary>JAN (EAN) のチェックディジット</summary>
    Public Class cls共通JAN

        Public mlngInJAN As Long
        Public mlngOutJAN As Long

        ' ==========================================================================================
        ' [機能] mlngInJAN (7 桁 または 12 桁) にモジュラス10 ウェイト3・1 のチェックディジットを付加
        ' [ret]  True=成功 (mlngOutJAN に設定)、False=桁数エラー
        ' ==========================================================================================
        Public Function fncＪＡＮ_Chk_Add() As Boolean
            ' ToString drops leading zeros, so a code such as 012345678901 becomes 11 characters
            ' and is rejected by the length check.
            Dim strJAN As String = mlngInJAN.ToString
            Dim intSum As Integer = 0
            If strJAN.Length <> 7 AndAlso strJAN.Length <> 12 Then Return False
            ' Weights count from the rightmost digit: 3 at odd positions, 1 at even. For
            ' 490123456789 the weighted sum is 126; 126 Mod 10 = 6 and 10 - 6 = 4, so mlngOutJAN
            ' becomes 4901234567894.
            For i As Integer = 1 To strJAN.Length
                intSum += CInt(strJAN.Substring(strJAN.Length - i, 1)) * If(i Mod 2 = 1, 3, 1)
            Next
            ' The outer Mod 10 turns 10 into 0 when the sum is a multiple of 10. A 12-digit input
            ' times 10 still fits in Long. On False this line is skipped and mlngOutJAN keeps its
            ' earlier value.
            mlngOutJAN = mlngInJAN * 10 + (10 - intSum Mod 10) Mod 10
            Return True
        End Function

    End Class

    ''' <summary>担当者パスワード入力 (mintPassWord: 入力した数字、キャンセル・未入力は 0)</summary>
    Public Class frmPassWord
        Inherits Form

        Public mintPassWord As Integer
        Private mtxtPass As New TextBox With {.Location = New Point(100, 16), .Width = 120, .PasswordChar = "*"c, .MaxLength = 8}

        Public Sub New()
            Dim btnOK As New Button With {.Text = "OK", .Location = New Point(44, 56), .Size = New Size(88, 28)}
            Dim btnCancel As New Button With {.Text = "キャンセル", .Location = New Point(140, 56), .Size = New Size(88, 28), _
                                              .DialogResult = DialogResult.Cancel}
            Text = "パスワード"
            ClientSize = New Size(244, 96)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False : MaximizeBox = False : ShowInTaskbar = False
            AcceptButton = btnOK : CancelButton = btnCancel
            Controls.AddRange({New Label With {.Text = "パスワード", .Location = New Point(12, 19), .AutoSize = True}, mtxtPass, btnOK, btnCancel})
            AddHandler btnOK.Click, Sub()
                                        ' TryParse leaves 0 for empty or non-numeric text, which
                                        ' the caller cannot tell apart from Cancel. MaxLength 8
                                        ' keeps any digit string within Integer range.
                                        Integer.TryParse(mtxtPass.Text, mintPassWord)
                                        DialogResult = DialogResult.OK
                                    End Sub
        End Sub

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            '表示のたびに入力を消す
            If Visible Then
                ' Clearing on every show lets one instance be shown again without the previous
                ' entry. Cancel then closes with the value still 0.
                mintPassWord = 0
                mtxtPass.Text = ""
                ActiveControl = mtxtPass
            End If
            MyBase.OnVisibleChanged(e)
        End Sub

    End Class

End Namespace
