''' <summary>
''' 印刷先選択画面。表示されると担当者会員非会員売上一覧表 (RptSK2130_Out) を実行し、gintPrintType により
''' 1: この画面のビューアーで表示 (利用者が閉じる)、2: 印刷して閉じる、3: PDF を
''' gobjCommDB.mstrCSV_Write_File_Name へ書いて閉じる。
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Private ReadOnly mvwrReport As New DataDynamics.ActiveReports.ReportViewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Text = "印刷プレビュー"
        Me.StartPosition = FormStartPosition.Manual
        Me.Bounds = Screen.PrimaryScreen.WorkingArea
        Me.KeyPreview = True
        Me.Controls.Add(mvwrReport)
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        '帳票の進捗は画面のファンクションキーパネルへ
        gcntFP = gFrmプリント範囲.CntFP

        Me.Cursor = Cursors.WaitCursor
        Dim rptOut As New RptSK2130_Out
        rptOut.Run()
        Me.Cursor = Cursors.Default

        Select Case gintPrintType
            Case 1  '画面プレビュー
                mvwrReport.Document = rptOut.Document
            Case 2  '印刷
                rptOut.Document.Print()
                ' Shown の中で直接閉じると Mono では次の ShowDialog で Shown が起きないので、閉じるのは後回し
                ' （Close は範囲画面がアクティブなままだと Mono で捨てられるので、DialogResult で閉じる）
                Me.BeginInvoke(New MethodInvoker(Sub() Me.DialogResult = DialogResult.OK))
            Case 3  'PDF作成
                rptOut.Document.ExportPdf(gobjCommDB.mstrCSV_Write_File_Name)
                Me.BeginInvoke(New MethodInvoker(Sub() Me.DialogResult = DialogResult.OK))
        End Select

    End Sub

    ''' <summary>
    ''' Esc でプレビューを閉じる。
    ''' </summary>
    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
