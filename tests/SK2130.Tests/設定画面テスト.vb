''' <summary>
''' Shift+F5 設定：スーパーバイザーのパスワードで設定画面が開く。
''' </summary>
Public Class 設定画面テスト

    ''' <summary>
    ''' Starts every test from fresh test data and files.
    ''' </summary>
    Public Sub New()
        subテストデータ初期化()
        subファイル初期化()
    End Sub

    ''' <summary>パスワード画面に入力し、設定画面が残っていれば見出しを控えて F1 で閉じる</summary>
    Private Function fnc応答(ByVal strPassWord As String, ByVal lst見出し As List(Of String)) As Func(Of Form, Boolean)
        ' Captured by the returned lambda and shared across its calls. It becomes True once the
        ' password is entered, so the settings screen is handled only after that.
        Dim bln入力済 As Boolean = False
        Return Function(frm)
                   If TypeOf frm Is mFrmPassWord Then
                       If Not frm.Visible Then Return False
                       bln入力済 = True
                       frm.Controls.OfType(Of TextBox).First().Text = strPassWord
                       frm.Controls.OfType(Of Button).First().PerformClick()
                       Return True
                   End If
                   ' Also requires gobjPassWord to be hidden, so the settings screen is read only
                   ' after the password dialog has closed.
                   If TypeOf frm Is FrmSK2130_設定 AndAlso bln入力済 AndAlso Not gobjPassWord.Visible Then
                       lst見出し.Add(CType(fnc部品(frm, "CntHP"), cntHaedPanel86.cntHeadPanel86).mcntHP_NAME(0))
                       ' Key 1 closes the settings screen after its header slot 0 is recorded.
                       CType(fnc部品(frm, "CntFP"), cntFkeyPanel86.cntFkeyPanel86).cntFkey_Down_Chk(1)
                       Return True
                   End If
                   Return False
               End Function
    End Function

    ''' <summary>ウィンドウマネージャーのように範囲画面にキーボードフォーカスを与えてから Shift+F5 を押す</summary>
    Private Shared Sub sub設定(ByVal frm As Frmプリント範囲.mFrmプリント範囲)
        subXフォーカス(frm)
        frm.CntFP.cntFkey_Down_Chk(17)
    End Sub

    <Fact>
    Public Sub 正しいパスワードで設定画面が開きF1で閉じる()
        Dim lst見出し As New List(Of String)

        Dim lstMsg As List(Of String) = fncプログラム実行(Sub(frm) sub設定(frm), fnc応答("1234", lst見出し))

        ' With "1234" the settings screen opens exactly once, and no message is reported.
        Assert.Equal({"担当者別売上一覧表 設定"}, lst見出し)
        Assert.Empty(lstMsg)
    End Sub

    <Fact>
    Public Sub 違うパスワードではメッセージを出して閉じる()
        Dim lst見出し As New List(Of String)

        Dim lstMsg As List(Of String) = fncプログラム実行(Sub(frm) sub設定(frm), fnc応答("9999", lst見出し))

        ' A wrong password yields only this message, and no settings header is ever recorded.
        Assert.Equal({"パスワードが違います。処理を終了します。"}, lstMsg)
        Assert.Empty(lst見出し)
    End Sub

End Class
