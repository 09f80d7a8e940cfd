Namespace Global.Frmプリント範囲

    ''' <summary>
    ''' 店舗自由選択画面。mudtTENPO_SET(0～mintTenpo_Max-1) の店舗を一覧に出し、チェックの状態を
    ''' そのまま blnTSEL に戻す（チェックを変えた時点で反映する）。
    ''' </summary>
    Public Class mFrm店舗選択
        Inherits Form

        Public Structure 店舗選択
            Public blnTSEL As Boolean       '選択
            Public intCd As Integer         '店舗コード
            Public strNm As String          '店舗名称
        End Structure

        ''' <summary>
        ''' Number of valid entries in mudtTENPO_SET; every loop uses this count rather than the
        ''' array length.
        ''' </summary>
        Public mintTenpo_Max As Integer
        ''' <summary>
        ''' Starts empty, so loops with mintTenpo_Max 0 touch nothing.
        ''' </summary>
        Public mudtTENPO_SET() As 店舗選択 = New 店舗選択() {}

        ''' <summary>利用者が選択（blnTSEL）を変えた</summary>
        Public Event 選択変更(ByVal sender As Object, ByVal e As EventArgs)

        Private WithEvents clbTenpo As New CheckedListBox
        Private WithEvents btn全選択 As New Button
        Private WithEvents btn全解除 As New Button
        Private WithEvents btnOK As New Button
        ''' <summary>
        ''' True while the list is rebuilt, so the ItemCheck events raised by Items.Add neither
        ''' write back nor raise 選択変更.
        ''' </summary>
        Private mblnSet As Boolean

        Public Sub New()
            ' A single click toggles a check.
            clbTenpo.CheckOnClick = True
            clbTenpo.SetBounds(8, 8, 224, 190)
            btn全選択.Text = "全選択"
            btn全選択.SetBounds(8, 204, 70, 28)
            btn全解除.Text = "全解除"
            btn全解除.SetBounds(84, 204, 70, 28)
            btnOK.Text = "確定"
            btnOK.SetBounds(162, 204, 70, 28)

            Me.Text = "店舗選択"
            Me.ClientSize = New Size(240, 240)
            Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
            ' Manual placement, so the Location set by the owner before Show is used.
            Me.StartPosition = FormStartPosition.Manual
            Me.ShowInTaskbar = False
            Me.KeyPreview = True            'ファンクションキーは所有画面が KeyDown で受ける
            Me.AcceptButton = btnOK
            Me.Controls.AddRange(New Control() {clbTenpo, btn全選択, btn全解除, btnOK})
        End Sub

        ''' <summary>一覧を mudtTENPO_SET から作り直す</summary>
        Public Sub sub一覧表示()
            Dim i As Integer
            mblnSet = True
            ' 一覧は作り終えてから描く（Mono では行を足す度に描き、最後の行のチェックが描き直されない）
            clbTenpo.BeginUpdate()
            clbTenpo.Items.Clear()
            For i = 0 To mintTenpo_Max - 1
                ' The code is padded to 5 digits, so 12 and "Main" show as "00012 Main". List
                ' index equals array index.
                clbTenpo.Items.Add(Format(mudtTENPO_SET(i).intCd, "00000") & " " & mudtTENPO_SET(i).strNm, mudtTENPO_SET(i).blnTSEL)
            Next
            clbTenpo.EndUpdate()
            mblnSet = False
        End Sub

        Private Sub clbTenpo_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles clbTenpo.ItemCheck
            If mblnSet Then Exit Sub
            ' ItemCheck fires before the state changes, so NewValue holds the state being set.
            mudtTENPO_SET(e.Index).blnTSEL = (e.NewValue = CheckState.Checked)
            RaiseEvent 選択変更(Me, EventArgs.Empty)
        End Sub

        Private Sub btn全選択_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn全選択.Click
            Call sub全件設定(True)
        End Sub

        Private Sub btn全解除_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn全解除.Click
            Call sub全件設定(False)
        End Sub

        ''' <summary>
        ''' Sets every entry, rebuilds the list, and raises a single 選択変更 for the whole change.
        ''' </summary>
        Private Sub sub全件設定(ByVal blnSel As Boolean)
            Dim i As Integer
            For i = 0 To mintTenpo_Max - 1
                mudtTENPO_SET(i).blnTSEL = blnSel
            Next
            Call sub一覧表示()
            RaiseEvent 選択変更(Me, EventArgs.Empty)
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            ' Only hides; the owner's VisibleChanged handler refreshes its count.
            Me.Hide()
        End Sub

        ''' <summary>閉じても破棄せず隠すだけにして、選択内容と再表示を保つ</summary>
        Private Sub mFrm店舗選択_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
            ' Other close reasons, such as the owner or the application closing, go ahead
            ' normally.
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                Me.Hide()
            End If
        End Sub

    End Class

End Namespace
