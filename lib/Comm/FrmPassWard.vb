Namespace FrmPassWard

    ''' <summary>
    ''' 伝票変更・削除のパスワード入力画面：共通設定のパスワードと一致した時のみ Yes
    ''' </summary>
    Public Class frmPassW
        Inherits Form

        ''' <summary>
        ''' The only input box. Its text is compared exactly as typed in btnOK_Click, with no
        ''' trimming, and PasswordChar only masks what is shown.
        ''' </summary>
        Private WithEvents txtPass As New TextBox
        Private WithEvents btnOK As New Button
        Private WithEvents btnCancel As New Button

        Public Sub New()
            Me.Text = "パスワード入力"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ClientSize = New Size(260, 90)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            txtPass.PasswordChar = "*"c
            txtPass.SetBounds(20, 15, 220, 22)
            btnOK.Text = "OK"
            btnOK.SetBounds(60, 50, 80, 26)
            btnCancel.Text = "キャンセル"
            btnCancel.SetBounds(150, 50, 90, 26)
            Me.Controls.AddRange(New Control() {txtPass, btnOK, btnCancel})
            ' Enter triggers btnOK and Esc triggers btnCancel, so the dialog can be answered from
            ' the keyboard alone.
            Me.AcceptButton = btnOK
            Me.CancelButton = btnCancel
        End Sub

        ''' <summary>
        ''' Yes is given only when the box is not empty and equals XmlPassWord. A new clsCommDB is
        ''' built on each click, so the settings file is read again every time OK is pressed.
        ''' </summary>
        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            '###############################################################################################
            ''*　機能 : 共通設定に保持しているパスワードと照合
            ''##############################################################################################
            If txtPass.Text <> "" AndAlso txtPass.Text = New clsCommDB().Xml初期設定.XmlPassWord Then
                Me.DialogResult = DialogResult.Yes
            Else
                MessageBox.Show("パスワードが違います。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' On a form shown modally, setting DialogResult closes it. A wrong password
                ' therefore ends the dialog with No instead of allowing another try.
                Me.DialogResult = DialogResult.No
            End If
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
            ' This returns the same No as a wrong password, so the caller cannot tell a cancel
            ' from a mismatch.
            Me.DialogResult = DialogResult.No
        End Sub

    End Class

End Namespace
