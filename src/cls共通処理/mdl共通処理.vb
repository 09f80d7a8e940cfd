Namespace Global.cls共通処理

    ''' <summary>
    ''' 共通処理モジュール。各プログラム共通のファンクションキーの色を持つ。
    ''' </summary>
    Public Module mdl共通処理

        ' F5 表示
        Public gcolB表示 As Color = Color.LightSkyBlue
        ''' <summary>
        ''' gcolB* are key background colours and gcolF* text colours. These are shared module
        ''' fields, so a change affects every later read.
        ''' </summary>
        Public gcolF表示 As Color = Color.Black
        ' F6 即印字
        Public gcolB即印字 As Color = Color.LightGreen
        Public gcolF即印字 As Color = Color.Black
        ' F7 ＰＤＦ
        Public gcolBＰＤＦ As Color = Color.Khaki
        Public gcolFＰＤＦ As Color = Color.Black
        ' F8 ＣＳＶ
        Public gcolBＣＳＶ As Color = Color.Plum
        Public gcolFＣＳＶ As Color = Color.Black

    End Module

End Namespace
