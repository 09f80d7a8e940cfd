''' <summary>
''' 帳票（F5 表示、F6 即印字、F7 ＰＤＦ）。売上例（sub売上例追加）から手で計算した数字を見る。
''' </summary>
Public Class 帳票テスト

    ''' <summary>
    ''' Each test gets fresh tables, the shipped settings and the sample sales, so the expected
    ''' figures are the same for every test.
    ''' </summary>
    Public Sub New()
        subテストデータ初期化()
        subファイル初期化()
        sub売上例追加()
    End Sub

    Private Shared Sub sub基準日(ByVal frm As Frmプリント範囲.mFrmプリント範囲)
        ' The expected day, week and month figures were worked out for this base date.
        frm.txt日付From.Text = "2025/06/11"
    End Sub

    ''' <summary>山田（店舗1）の合計行：客数3 点数5 ｾｯﾄ率1.7 金額6,300 構成比100.00% 前年3,000 前年比210.00%</summary>
    Private Shared Sub sub山田の行を確かめる(ByVal str帳票 As String)
        Assert.Contains("担当者会員非会員売上一覧", str帳票)
        Assert.Contains("本店", str帳票)
        ' The text is split on LF and the first line containing 山田 is taken. First throws if there
        ' is no such line.
        Dim str山田 As String = str帳票.Split(ControlChars.Lf).First(Function(l) l.Contains("山田"))
        ' From the sample sales: 3 customers (ksuu 1 + 2), 5 points, 5 / 3 = 1.7, 4500 + 1800 =
        ' 6,300, last year's 3,000, and 6300 / 3000 = 210.00%.
        Assert.Matches("3 +5 +1\.7 +6,300 +100\.00% +3,000 +210\.00%", str山田)
        ' 店舗1 の店舗計にだけ出る週の金額（6,300+6,000）と、全店の店舗合計
        Assert.Contains("12,300", str帳票)
        Assert.Contains("店舗合計", str帳票)
    End Sub

    <Fact>
    Public Sub F5表示でプレビューに担当者の行と店舗計が出る()
        Dim str帳票 As String = Nothing
        Dim lstMsg As List(Of String) = fncプログラム実行(
            Sub(frm)
                sub基準日(frm)
                ' The range form gets X focus and is confirmed active before F5 is pressed.
                subXフォーカス(frm)
                frm.CntFP.cntFkey_Down_Chk(5)
            End Sub,
            Function(frm)
                If Not TypeOf frm Is mFrmRptPrint Then Return False
                Dim vwr As DataDynamics.ActiveReports.ReportViewer = frm.Controls.OfType(Of DataDynamics.ActiveReports.ReportViewer).First()
                ' Returning False hands the preview back to sub画面応答, which closes a preview nobody
                ' took, so str帳票 would stay Nothing.
                If vwr.Document Is Nothing Then Return False
                ' The text of all pages is joined with LF, so the line checks see every page.
                str帳票 = String.Join(ControlChars.Lf, vwr.Document.Pages.Select(Function(p) p.GetText()))
                ' 利用者のように Esc で閉じる
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(frm, New Object() {New KeyEventArgs(Keys.Escape)})
                Return True
            End Function)

        ' No message box may appear during the run.
        Assert.Empty(lstMsg)
        sub山田の行を確かめる(str帳票)
    End Sub

    ''' <summary>基準日を入れ（bln店舗合計 False は店舗合計を外して）F6 を押す。パネルのメッセージと印刷されたページを返す</summary>
    Private Shared Function fncF6(ByVal bln店舗合計 As Boolean, ByRef str表示 As String) As String
        ' Only output files written from one second before the run are considered, and the newest
        ' of them is read. Last throws if F6 wrote none.
        Dim dtm開始 As Date = Now.AddSeconds(-1)
        Dim strMsg As String = Nothing
        fncプログラム実行(
            Sub(frm)
                sub基準日(frm)
                frm.chk1_2.Checked = bln店舗合計
                frm.CntFP.cntFkey_Down_Chk(6)
                strMsg = frm.CntFP.mcntFPstrMsg
            End Sub)
        str表示 = strMsg
        Dim fil印刷 As FileInfo = New DirectoryInfo(Path.GetTempPath()).GetFiles("RptSK2130_Out_*.txt").
            Where(Function(f) f.LastWriteTime >= dtm開始).OrderBy(Function(f) f.LastWriteTime).Last()
        Return File.ReadAllText(fil印刷.FullName)
    End Function

    <Fact>
    Public Sub F6即印字でプリンターへ送りメッセージ25()
        Dim str表示 As String = Nothing
        Dim str帳票 As String = fncF6(True, str表示)

        Assert.Equal("印刷が完了しました。", str表示)
        sub山田の行を確かめる(str帳票)
    End Sub

    ''' <summary>最後のグループ（駅前店）が担当者一人でも、店舗計のｾｯﾄ率・構成比はその店舗のもの</summary>
    <Fact>
    Public Sub 最後の店舗が担当者一人でも店舗計は自店の比率()
        Dim str帳票() As String = fncF6(False, Nothing).Split(ControlChars.Lf)
        ' FindIndex finds the Ekimae store-total line, and its non-member line is two lines below.
        Dim int行 As Integer = Array.FindIndex(str帳票, Function(l) l.Contains("駅前店") AndAlso l.Contains("合計"))

        ' Sato is the store's only staff, with 3 customers, 6 points, 6 / 3 = 2.0 and 7,000 in
        ' each of day, week and month. So composition is 7000 / 7000 = 100.00% all three times,
        ' and with no prior year the figures are 0 and 0.00%.
        Assert.Matches("合計(\s+3\s+6\s+2\.0\s+7,000\s+100\.00%\s+0\s+0\.00%){3}", str帳票(int行))
        Assert.Matches("非会員(\s+3\s+6\s+2\.0\s+7,000\s+100\.00%\s+0\s+0\.00%){3}", str帳票(int行 + 2))
    End Sub

    <Fact>
    Public Sub F7ＰＤＦで名前を聞いてＰＤＦを書きメッセージ29()
        Dim strPDF As String = Path.Combine(Path.GetTempPath(), "sk2130テスト", "帳票.PDF")
        Directory.CreateDirectory(Path.GetDirectoryName(strPDF))
        ' Any earlier PDF is deleted, so the text checked afterwards comes from this run.
        File.Delete(strPDF)
        Dim str表示 As String = Nothing
        fncプログラム実行(
            Sub(frm)
                sub基準日(frm)
                frm.CntFP.cntFkey_Down_Chk(7)
                str表示 = frm.CntFP.mcntFPstrMsg
            End Sub,
            Function(frm) fnc保存ダイアログ応答(frm, strPDF))

        Assert.Equal("ＰＤＦ作成が完了しました。", str表示)
        ' pdftotext with -layout keeps the columns aligned and writes UTF-8 text to standard
        ' output (the trailing -). That text is then checked like the preview text.
        Dim prc As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & strPDF & """ -") With
                                           {.UseShellExecute = False, .RedirectStandardOutput = True,
                                            .StandardOutputEncoding = Text.Encoding.UTF8})
        Dim strText As String = prc.StandardOutput.ReadToEnd()
        prc.WaitForExit()
        sub山田の行を確かめる(strText)
    End Sub

End Class
