Namespace Global.NnsTextBox

    ''' <summary>
    ''' 入力項目用テキストボックス。フォーカスを受けると全選択し、Enter で次の項目へ移る。
    ''' </summary>
    Public Class NnsTextBox
        Inherits TextBox

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            MyBase.OnEnter(e)
            ' SelectAll runs after the base so Enter handlers run first, and typing then replaces
            ' the whole value.
            Me.SelectAll()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                ' Suppressing the key keeps Enter from reaching the box. The arguments move
                ' forward over tab stops, into nested controls, and wrap from the last control to
                ' the first.
                e.SuppressKeyPress = True
                If Me.FindForm() IsNot Nothing Then
                    Me.FindForm().SelectNextControl(Me, True, True, True, True)
                End If
                Exit Sub
            End If
            MyBase.OnKeyDown(e)
        End Sub

    End Class

End Namespace
