''' <summary>
''' 開始と F1 終了、および開始時の異常系。
''' </summary>
Public Class 起動終了テスト

    Public Sub New()
        subテストデータ初期化()
        subファイル初期化()
    End Sub

    <Fact>
    Public Sub 開始すると設定と定義とシステムマスタを読み範囲画面を出す()
        ' Sets hajime 3 and sime 20 for company 1, so gint期首 and gint締日 at the end must have been
        ' read from systm.
        subSQL実行("UPDATE systm SET hajime = 3, sime = 20 WHERE kaisya = 1")
        Dim str題 As String = Nothing
        Dim str見出し() As String = Nothing
        Dim strキー As String = ""

        fncプログラム実行(
            Sub(frm)
                str題 = frm.Text
                ' Clone copies the header array, so the assertions see the values as they were
                ' during the run.
                str見出し = CType(frm.CntHP.mcntHP_NAME.Clone(), String())
                ' Only keys whose mcntFPintF_FUNC flag is set are appended, as the trimmed upper
                ' label plus the lower label. The expected string therefore fixes both which keys
                ' are enabled and their order: 1, 3, 5, 6, 7, 8, 13, 17.
                For Each intKey As Integer In {1, 3, 5, 6, 7, 8, 13, 17}
                    If frm.CntFP.mcntFPintF_FUNC(intKey) Then
                        strキー &= frm.CntFP.mcntFPstrL_NAME(intKey).Trim() & frm.CntFP.mcntFPstrB_NAME(intKey) & ","
                    End If
                Next
            End Sub)

        Assert.Equal("SK2130担当者会員非会員売上一覧", str題)
        Assert.Equal("担当者会員非会員売上一覧", str見出し(0))
        Assert.Equal("本部", str見出し(1))
        Assert.StartsWith("Ver ", str見出し(2))
        Assert.Equal({"1", "1", "1"}, {str見出し(4), str見出し(6), str見出し(8)})
        Assert.Equal("F1終了,F3中止,F5表示,F6即印字,F7ＰＤＦ,F8ＣＳＶ,F1担当者,F5設定,", strキー)
        Assert.True(File.Exists(gstr画面定義File))
        Assert.Equal(3, gint期首)
        Assert.Equal(20, gint締日)
    End Sub

    <Fact>
    Public Sub F1で終了すると担当者とレベルと直近のCSVフォルダを設定に書き戻す()
        fncプログラム実行(
            Sub(frm)
                ' Changed during the run; after F1 the settings file must contain these values.
                frm.glngIni担当者 = 123
                gintIni担当Level = 3
                gstrIniCSV_WRITE_PATHLast = "/tmp/sk2130直近"
            End Sub)

        Dim str設定 As String = File.ReadAllText(gstr初期設定File)
        ' The staff number is written zero-padded to five digits, so 123 becomes 00123.
        Assert.Contains("<Xml担当者>00123</Xml担当者>", str設定)
        Assert.Contains("<Xml担当Level>3</Xml担当Level>", str設定)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>/tmp/sk2130直近</XmlCSV_WRITE_PATHLast>", str設定)
    End Sub

    <Fact>
    Public Sub 設定ファイルがないか読めない時は開始できない()
        Dim objCommDB As New clsCommDB.mclsCommDB
        objCommDB.mstrPATH = Application.StartupPath
        ' The valid settings file must be read first. The next two cases then show that a
        ' truncated file and a missing file each make start-up return False.
        Assert.True(objCommDB.pfc共通開始(Nothing))

        File.WriteAllText(gstr初期設定File, "<cls初期設定><Xml会社>")
        Assert.False(objCommDB.pfc共通開始(Nothing))

        File.Delete(gstr初期設定File)
        Assert.False(objCommDB.pfc共通開始(Nothing))
    End Sub

    <Fact>
    Public Sub データベースに繋がらない時は開始できない()
        Dim objCommDB As New clsCommDB.mclsCommDB
        objCommDB.mstrPATH = Application.StartupPath
        objCommDB.pfc共通開始(Nothing)
        Assert.True(objCommDB.pfcDBOpen())
        ' Closes the connection opened by the successful check before the failing attempt.
        objCommDB.mcnnMate.Close()

        ' Port 1 with Timeout=3 makes the connection fail within a few seconds instead of waiting
        ' for the default timeout.
        objCommDB.Xml初期設定.Xmlオラクル = "Host=localhost;Port=1;Username=sk2130;Password=sk2130;Database=sk2130;Timeout=3"
        Assert.False(objCommDB.pfcDBOpen())
    End Sub

    <Fact>
    Public Sub 画面定義ファイルが壊れている時はメッセージ90()
        ' Truncated XML that cannot be deserialized as the screen definition.
        File.WriteAllText(gstr画面定義File, "<XmlData><Xml名称>")
        Dim blnScreen As Boolean = False

        Dim lstMsg As List(Of String) = fncプログラム実行(Sub(frm) blnScreen = True)

        ' Contains is used instead of Equal, so the run may report other messages besides this
        ' one.
        Assert.Contains("画面定義ファイルが読み込めません。", lstMsg)
    End Sub

End Class
