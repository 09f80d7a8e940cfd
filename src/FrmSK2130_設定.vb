' Sets up the settings form for the per-person sales list: it fills the header and the
' function-key panel when the form is shown, then asks for a password. Physical F1–F12 presses are
' passed to the key panel, whose cntFkey_Down event comes back into this form. F1 and a wrong
' password both end the form with a Cancel result.
Option Strict Off
Option Explicit On
Public Class FrmSK2130_設定

    '-------------------------------------------------------------------------
    '　変数宣言
    '-------------------------------------------------------------------------

    Private Fkey(24) As Boolean             'CntFKEY初期値

    '****************************************
    '      ｆｋｅｙｖａｌｕｅ設定
    '****************************************
    Const F終了 As Integer = 1
    ''' <summary>
    ''' Each value equals its key's number because KeyDown sends F1 as 1 and F12 as 12, and the same
    ''' numbers index the panel arrays.
    ''' </summary>
    Const F中止 As Integer = 3
    Const F実行 As Integer = 12

    '-------------------------------------------------------------------------
    ' 画面初期表示
    '-------------------------------------------------------------------------
    Private Sub FrmSK2130_設定_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        'CntFkeyPanelの初期化
        CntHP.mcntHP_Init()
        CntFP.mcntFP_Init()

        'HeadPanel上の部署名称をセット
        CntHP.mcntHP_NAME(0) = "担当者別売上一覧表 設定"
        CntHP.mcntHP_Disp()

        'FkeyPanel上のキーをセット
        CntFP.mcntFPintF_FUNC(0) = True
        CntFP.mcntFPintF_FUNC(F終了) = True
        CntFP.mcntFPstrL_NAME(F終了) = "F1"
        CntFP.mcntFPstrB_NAME(F終了) = "終了"
        CntFP.mcntFPcolBColor(F終了) = Color.LightCoral
        CntFP.mcntFPcolFColor(F終了) = Color.Black
        CntFP.mcntFPintF_FUNC(F中止) = True
        CntFP.mcntFPstrL_NAME(F中止) = "F3"
        CntFP.mcntFPstrB_NAME(F中止) = "中止"
        CntFP.mcntFPcolBColor(F中止) = Color.LightPink
        CntFP.mcntFPcolFColor(F中止) = Color.Red
        CntFP.mcntFPintF_FUNC(F実行) = True
        CntFP.mcntFPstrL_NAME(F実行) = "F12"
        CntFP.mcntFPstrB_NAME(F実行) = "実行"
        CntFP.mcntFPcolBColor(F実行) = Color.WhiteSmoke
        CntFP.mcntFPcolFColor(F実行) = Color.DarkGreen

        '現在使用できるCntFunctionKeyの状態を記憶
        Dim index As Integer
        ' Copies which keys 1–24 are enabled after setup into Fkey; index 0 of Fkey is left unset.
        For index = 1 To 24
            Fkey(index) = CntFP.mcntFPintF_FUNC(index)
        Next

        'CntFunctionKeyの再表示
        CntFP.cntsubFP_Disp(1)

        'フォームロード時処理
        Call sub処理開始()

    End Sub
    '-------------------------------------------------------------------------
    ' KeyDownｲﾍﾞﾝﾄ 
    '-------------------------------------------------------------------------
    Private Sub FrmSK2130_設定_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Keys.F1 through Keys.F12 are consecutive values, so subtracting Keys.F1 and adding one
        ' gives 1 for F1 and 12 for F12; keys outside that range are ignored.
        Select Case e.KeyCode
                '-----------------------------------------------------------------
                ' ファンクション１-１２ キー
                '-----------------------------------------------------------------
            Case System.Windows.Forms.Keys.F1 To System.Windows.Forms.Keys.F12
                ' ファンクションキーの発生
                Call CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)
        End Select
    End Sub

    '-------------------------------------------------------------------------
    ' FunctionKey取得ｲﾍﾞﾝﾄ
    '-------------------------------------------------------------------------
    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down

        ' Control　に FunctionKey が押されたことを通知
        Select Case e
            Case F終了  'F1:終了
                ' A Cancel result closes the form when it was opened with ShowDialog, so the
                ' caller sees that the user quit.
                Me.DialogResult = DialogResult.Cancel
            Case F中止  'F3:中止
            Case F実行  'F12:実行
                '処理はしない。
        End Select

    End Sub

    ''' <summary>
    ''' Runs from Shown, so the password prompt appears only after this form and its panels are
    ''' already on screen.
    ''' </summary>
    Private Sub sub処理開始()

        gobjPassWord.ShowDialog()
        ' The entered value must equal gintIniSuperPassWord exactly; otherwise the form cancels
        ' and nothing after this check runs.
        If gobjPassWord.mintPassWord <> gintIniSuperPassWord Then
            MsgBox("パスワードが違います。処理を終了します。")
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        End If

    End Sub
End Class
