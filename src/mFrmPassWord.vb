''' <summary>
''' パスワード入力画面。入力された数値を mintPassWord に返す（数値でない時は 0）。
''' </summary>
Public Class mFrmPassWord
    Inherits Form

    ''' <summary>
    ''' Set to 0 each time the form is shown. It stays 0 after a non-numeric entry or when the form
    ''' closes without OK.
    ''' </summary>
    Public mintPassWord As Integer

    Private WithEvents txtPassWord As New TextBox
    Private WithEvents btnOK As New Button

    Public Sub New()
        Dim lblPassWord As New Label

        lblPassWord.Text = "パスワード"
        lblPassWord.SetBounds(12, 18, 80, 20)
        txtPassWord.SetBounds(96, 15, 140, 20)
        txtPassWord.UseSystemPasswordChar = True
        btnOK.Text = "ＯＫ"
        btnOK.SetBounds(96, 48, 80, 26)

        Me.Text = "パスワード入力"
        Me.ClientSize = New Size(250, 86)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Pressing Enter in the text box runs btnOK_Click.
        Me.AcceptButton = btnOK
        Me.Controls.AddRange(New Control() {lblPassWord, txtPassWord, btnOK})
    End Sub

    ''' <summary>
    ''' Shown fires on every display, so a reused instance never keeps the previous entry.
    ''' </summary>
    Private Sub mFrmPassWord_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        txtPassWord.Text = ""
        mintPassWord = 0
        txtPassWord.Focus()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If IsNumeric(txtPassWord.Text) Then
            ' CInt rounds decimal input, so "12.6" becomes 13.
            mintPassWord = CInt(txtPassWord.Text)
        Else
            mintPassWord = 0
        End If
        ' Close は範囲画面がアクティブなままだと Mono で捨てられるので、DialogResult で閉じる
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
