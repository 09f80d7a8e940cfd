Namespace Global.cntFkeyPanel86

    ''' <summary>
    ''' ファンクションキーパネル。上段にメッセージ行と進捗バー、その下に F1～F12（1～12）と
    ''' Shift+F1～F12（13～24）のキーを 2 段で並べる。mcntFPintF_FUNC(0) はパネル全体の可否。
    ''' 可のキーを押す（または cntFkey_Down_Chk）と cntFkey_Down(キー番号) を発生させる。
    ''' </summary>
    Public Class cntFkeyPanel86
        Inherits UserControl

        ''' <summary>
        ''' The argument is the key number, from 1 to 24.
        ''' </summary>
        Public Event cntFkey_Down(ByVal e As Integer)

        ''' <summary>
        ''' Index 0 enables the whole panel. Indexes 1 to 24 enable each key.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean           '可(True)・不可(False)
        Public mcntFPstrL_NAME(24) As String            'キー名称（F1 など）
        Public mcntFPstrB_NAME(24) As String            'ボタン名称
        Public mcntFPcolBColor(24) As Color             '背景色
        Public mcntFPcolFColor(24) As Color             '文字色
        Public mcntFPstrMsg As String                   'メッセージ
        Public mcntFPintPbar(1) As Integer              '0:最大値、1:現在値

        ''' <summary>
        ''' Index 0 is never created. Buttons 1 to 24 are built in the constructor.
        ''' </summary>
        Private mbtnKey(24) As FkeyButton
        Private mlblMsg As New Label
        Private mpbrBar As New ProgressBar

        ''' <summary>押してもフォーカスを取らないキー（入力中の項目からフォーカスを移さない）</summary>
        Private Class FkeyButton
            Inherits Button
            Public Sub New()
                ' The key cannot be selected, so clicking it leaves focus on the input control.
                Me.SetStyle(ControlStyles.Selectable, False)
                Me.TabStop = False
            End Sub
        End Class

        Public Sub New()
            Dim i As Integer
            mlblMsg.BorderStyle = BorderStyle.Fixed3D
            mlblMsg.BackColor = Color.White
            mlblMsg.ForeColor = Color.Blue
            mlblMsg.TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(mlblMsg)
            Me.Controls.Add(mpbrBar)
            For i = 1 To 24
                mbtnKey(i) = New FkeyButton
                ' The key number is kept in Tag and read back in subKey_Click.
                mbtnKey(i).Tag = i
                mbtnKey(i).Font = New Font(Me.Font.FontFamily, 9.0!)
                AddHandler mbtnKey(i).Click, AddressOf subKey_Click
                Me.Controls.Add(mbtnKey(i))
            Next
            Me.BackColor = Color.FromArgb(220, 230, 245)
            ' Setting Size triggers OnResize, which places all the buttons. The check in subLayout
            ' ignores resizes before button 24 exists.
            Me.Size = New Size(796, 99)
            Call mcntFP_Init()
        End Sub

        ''' <summary>キー・メッセージ・進捗バーをすべて初期化して再表示する</summary>
        Public Sub mcntFP_Init()
            Dim i As Integer
            For i = 0 To 24
                mcntFPintF_FUNC(i) = False
                mcntFPstrL_NAME(i) = ""
                mcntFPstrB_NAME(i) = ""
                mcntFPcolBColor(i) = SystemColors.Control
                mcntFPcolFColor(i) = SystemColors.ControlText
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
            ' Changing the arrays alone shows nothing. cntsubFP_Disp must be called with the
            ' matching mode.
            Call cntsubFP_Disp(1)
            Call cntsubFP_Disp(5)
            Call cntsubFP_Disp(6)
        End Sub

        ''' <summary>1:キー再表示、5:メッセージ表示、6:進捗バー表示</summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Dim i As Integer
            Select Case intMode
                Case 1
                    For i = 1 To 24
                        With mbtnKey(i)
                            .Text = mcntFPstrL_NAME(i) & vbLf & mcntFPstrB_NAME(i)
                            ' A key is enabled only when both the panel switch and its own flag
                            ' are True.
                            .Enabled = mcntFPintF_FUNC(0) And mcntFPintF_FUNC(i)
                            If .Enabled Then
                                .BackColor = mcntFPcolBColor(i)
                                .ForeColor = mcntFPcolFColor(i)
                            Else
                                .BackColor = SystemColors.Control
                                .ForeColor = SystemColors.GrayText
                            End If
                        End With
                    Next
                    ' Refresh repaints at once, so changes show even while long processing holds
                    ' the message loop.
                    Me.Refresh()
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                    mlblMsg.Refresh()
                Case 6
                    ' Maximum is set first so Value is clamped to the new one. For example, a
                    ' maximum of 100 and a value of 150 gives 100, and a negative maximum gives 0.
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                    mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
                    mpbrBar.Refresh()
            End Select
        End Sub

        ''' <summary>キー intKey が可なら cntFkey_Down を発生させる</summary>
        Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
            ' Numbers outside 1 to 24, including 0, are ignored.
            If intKey < 1 Or intKey > 24 Then Exit Sub
            ' This is the same rule as Enabled, so callers cannot raise the event for a disabled
            ' key.
            If mcntFPintF_FUNC(0) And mcntFPintF_FUNC(intKey) Then
                RaiseEvent cntFkey_Down(intKey)
            End If
        End Sub

        Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
            Call cntFkey_Down_Chk(CInt(CType(sender, Control).Tag))
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Call subLayout()
        End Sub

        ''' <summary>上段にメッセージ行と進捗バー、残りを 2 段のキーに割り当てる（高さ 99 なら下端 93）</summary>
        Private Sub subLayout()
            If mbtnKey(24) Is Nothing Then Exit Sub
            Dim intW As Integer = Me.ClientSize.Width
            ' The top 29 pixels hold the message row, and the keys share the rest, with a minimum
            ' height of 10. For height 99, (99-29)\2 = 35, so the rows start at 23 and 58.
            Dim intKeyH As Integer = Math.Max((Me.ClientSize.Height - 29) \ 2, 10)
            ' For width 796, each key slot is 66 wide. Key 12 starts at x 728 and is 64 wide.
            Dim dblKeyW As Double = (intW - 4) / 12
            Dim i As Integer, intRow As Integer, intCol As Integer

            ' For width 796, the message takes 530 pixels, and the bar starts at 536 and is 258
            ' wide.
            mlblMsg.SetBounds(2, 1, intW * 2 \ 3, 20)
            mpbrBar.SetBounds(intW * 2 \ 3 + 6, 3, intW - intW * 2 \ 3 - 8, 16)
            For i = 1 To 24
                intRow = (i - 1) \ 12
                intCol = (i - 1) Mod 12
                mbtnKey(i).SetBounds(2 + CInt(intCol * dblKeyW), 23 + intRow * intKeyH, CInt(dblKeyW) - 2, intKeyH - 1)
            Next
        End Sub

    End Class

End Namespace
