Namespace Global.Frm集計合計

    ''' <summary>
    ''' 客数集計フォーム。表示されると gPara* の条件で客数を集計して gudtOutTable_1 に入れ、自分で閉じる
    ''' （列 GTENPO、GTANTO、GKAYKU、URI_ALL_KSUU）。条件の意味は Frm集計明細.mFrm集計明細 と同じ。
    ''' </summary>
    Public Class mFrm集計合計
        Inherits Frm集計明細.mFrm集計共通

        Public Sub New()
            MyBase.New("COALESCE(SUM(ksuu), 0) AS ""URI_ALL_KSUU""")
        End Sub

    End Class

End Namespace
