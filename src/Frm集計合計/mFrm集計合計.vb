Namespace Global.Frm集計合計

    ''' <summary>
    ''' 客数集計フォーム。表示されると gPara* の条件で客数を集計して gudtOutTable_1 に入れ、自分で閉じる
    ''' （列 GTENPO、GTANTO、GKAYKU、URI_ALL_KSUU）。条件の意味は Frm集計明細.mFrm集計明細 と同じ。
    ''' </summary>
    Public Class mFrm集計合計
        Inherits Form

        Public gcnnMate As NpgsqlConnection
        Public gintDataTableNo As Integer           '出力先データテーブル番号（1: gudtOutTable_1）
        Public gintBaraType As Integer              'バラタイプ（0: 売上数量）
        Public gblnFrmDisp As Boolean               '集計中フォーム表示

        Public gPara基本() As Frm集計明細.udtPara基本
        Public gPara取得() As Frm集計明細.udtPara取得
        Public gPara明細() As Frm集計明細.udtPara取得

        Public gudtOutTable_1 As New DataTable

        Public mudtTENPO_SET() As Integer           '選択店舗コード
        Public mintTENPO_Free_MAX As Integer        '選択店舗数
        Public mblnTenpoFree As Boolean             'True: 店舗条件は選択店舗

        Public Sub New()
            Me.Text = "集計中"
            Me.ShowInTaskbar = False
            subPara_new()
        End Sub

        ''' <summary>集計パラメータの初期化</summary>
        Public Sub subPara_new()
            gPara基本 = Frm集計明細.fncPara基本_New()
            gPara取得 = New Frm集計明細.udtPara取得(60) {}
            gPara明細 = New Frm集計明細.udtPara取得(20) {}
            mudtTENPO_SET = New Integer() {}
            mintTENPO_Free_MAX = 0
            mblnTenpoFree = False
        End Sub

        Private Sub mFrm集計合計_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            Try
                Frm集計明細.sub集計実行(gcnnMate, gPara基本, mblnTenpoFree, mudtTENPO_SET, mintTENPO_Free_MAX, "",
                                        "COALESCE(SUM(ksuu), 0) AS ""URI_ALL_KSUU""", gudtOutTable_1)
            Finally
                ' Shown の中で直接閉じると、Mono では次の ShowDialog で Shown が起きない。閉じるのは後回しにする。
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            End Try
        End Sub

    End Class

End Namespace
