''' <summary>
''' F8 ＣＳＶ。売上例（sub売上例追加）から手で計算した行と、保存ダイアログの各状態。
''' </summary>
Public Class CSVテスト

    ''' <summary>
    ''' Folder under the system temp path that receives the CSV files; the save dialog answers and
    ''' the expected last-used folder both point at it.
    ''' </summary>
    Private ReadOnly mstrフォルダ As String = Path.Combine(Path.GetTempPath(), "sk2130テスト", "csv")

    ''' <summary>
    ''' Each test starts from emptied tables, the shipped initial settings and the sample sales, so
    ''' the expected rows below never change between tests.
    ''' </summary>
    Public Sub New()
        subテストデータ初期化()
        subファイル初期化()
        sub売上例追加()
        Directory.CreateDirectory(mstrフォルダ)
    End Sub

    ''' <summary>基準日を入れて F8 を押し、パネルのメッセージを返す</summary>
    Private Shared Function fncF8(ByVal frm As Frmプリント範囲.mFrmプリント範囲) As String
        frm.txt日付From.Text = "2025/06/11"
        ' F8 is pressed through the function-key panel, and the panel's message afterwards is the
        ' completion or cancel text that the test compares.
        frm.CntFP.cntFkey_Down_Chk(8)
        Return frm.CntFP.mcntFPstrMsg
    End Function

    <Fact>
    Public Sub F8で見出しとタイトルと店舗担当者ごとの行を書き直近フォルダを覚える()
        ' The old file is deleted first, so the rows read later can only come from this run.
        Dim strCSV As String = Path.Combine(mstrフォルダ, "一覧.csv")
        File.Delete(strCSV)
        Dim lst表示 As New List(Of String)
        Dim str二度目フォルダ As String = Nothing
        Dim int回数 As Integer = 0

        fncプログラム実行(
            Sub(frm)
                ' F8 runs twice within one program run. The first save dialog is answered with the
                ' file and the second is cancelled, so the second dialog shows whether the folder
                ' was remembered.
                lst表示.Add(fncF8(frm))
                lst表示.Add(fncF8(frm))
            End Sub,
            Function(frm)
                ' Only the file dialog's form is handled here. Any other modal form returns False
                ' and is left to the shared responder.
                If frm.GetType.Name <> "DialogForm" Then Return False
                int回数 += 1
                If int回数 = 1 Then Return fnc保存ダイアログ応答(frm, strCSV)
                ' ２回目は前回のフォルダから始まる。キャンセルする
                str二度目フォルダ = CType(frm.GetType.GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), FileDialog).InitialDirectory
                Return fnc保存ダイアログ応答(frm, Nothing)
            End Function)

        Assert.Equal({"ＣＳＶ書出しが完了しました。", "ＣＳＶ書出しを中止しました。"}, lst表示)
        Assert.Equal(mstrフォルダ, str二度目フォルダ)
        ' The last folder must also be written to the initial settings XML, not only kept in
        ' memory.
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & mstrフォルダ & "</XmlCSV_WRITE_PATHLast>", File.ReadAllText(gstr初期設定File))

        ' The file is read as Shift_JIS: row 0 is the title, row 1 the column headers, and rows 2
        ' onward the data.
        Dim str行() As String = File.ReadAllLines(strCSV, Text.Encoding.GetEncoding("Shift_JIS"))
        Assert.Equal("担当者会員非会員売上一覧(SK2130)", str行(0))
        ' タイトルは値と同じ 58 列。客数の見出しは各ブロックの期間（日・週・月）
        Dim strタイトル() As String = str行(1).TrimEnd(","c).Split(","c)
        Assert.Equal(str行(2).TrimEnd(","c).Split(","c).Length, strタイトル.Length)
        Assert.Equal({"会員日売上＿20250611＿売上客数", "会員週売上＿20250609-20250615＿売上客数", "会員月売上＿20250601-20250630＿売上客数",
                      "非会員日売上＿20250611＿売上客数", "非会員月売上＿20250601-20250630＿売上客数", "月売上＿20250601-20250630＿売上客数"},
                     {strタイトル(4), strタイトル(10), strタイトル(16), strタイトル(22), strタイトル(34), strタイトル(52)})
        Assert.Equal({"日売上＿20250611＿売上客数", "日売上＿20250611＿売上点数", "日売上＿20250611＿ｾｯﾄ率", "日売上＿20250611＿売上金額", "日売上＿20250611＿構成比", "日売上＿20250611＿前年比"},
                     strタイトル.Skip(40).Take(6))
        ' The lambda cuts each row after its third comma, keeping store code, store name and staff
        ' code. The rows of each store come first, then the all-store rows with an empty store
        ' code.
        Assert.Equal({"1,本店,101,", "1,本店,102,", "2,駅前店,201,", ",店舗合計,101,", ",店舗合計,102,", ",店舗合計,201,"},
                     str行.Skip(2).Select(Function(l) l.Substring(0, l.IndexOf(","c, l.IndexOf(","c, l.IndexOf(","c) + 1) + 1) + 1)))
        ' 山田（店舗1）：会員 日・週・月、非会員 日・週・月、合計 日・週・月（客数,点数,ｾｯﾄ率,金額,構成比,前年比）
        Assert.Equal("1,本店,101,山田," &
                     "1,3,3.0,4500,71.43,0.00,1,3,3.0,4500,36.59,0.00,2,8,4.0,9500,54.91,0.00," &
                     "2,2,1.0,1800,28.57,60.00,2,2,1.0,1800,14.63,60.00,2,2,1.0,1800,10.40,60.00," &
                     "3,5,1.7,6300,100.00,210.00,3,5,1.7,6300,51.22,210.00,4,10,2.5,11300,65.32,376.67,", str行(2))
        ' 全店の佐藤：金額 7000 は全店の当日 13300 の 52.63%
        Assert.StartsWith(",店舗合計,201,佐藤,0,0,0,0,0.00,0.00,0,0,0,0,0.00,0.00,0,0,0,0,0.00,0.00,3,6,2.0,7000,52.63,0.00,", str行(7))
    End Sub

    <Theory>
    <InlineData(".CSV", "ファイル名が入力されていません。")>
    <InlineData("一覧.txt", "ファイルの書込みでエラーが発生しました。")>
    Public Sub 名前がないか拡張子が違う時は書かない(ByVal strName As String, ByVal strMsg As String)
        Dim str表示 As String = Nothing

        ' The save dialog is answered with a name in the test folder. A bare extension gives the
        ' no-name message and a .txt name gives the write error, and F8 must return that message.
        fncプログラム実行(Sub(frm) str表示 = fncF8(frm), Function(frm) fnc保存ダイアログ応答(frm, Path.Combine(mstrフォルダ, strName)))

        Assert.Equal(strMsg, str表示)
    End Sub

End Class
