Imports System.Reflection

''' <summary>
''' 範囲画面：コマンドラインの期間、画面の選択肢と初期値、入力チェック、
''' F3 中止、Shift+F1 担当者。
''' </summary>
Public Class 範囲画面テスト

    ''' <summary>
    ''' Message text expected in CntFP.mcntFPstrMsg after F5 is pressed with an input error. The two
    ''' tests compare against it exactly, so it must match the program's wording character for
    ''' character.
    ''' </summary>
    Private Const mstrメッセージ17 As String = "入力内容に誤りがあります。確認してください。"

    ''' <summary>
    ''' Each test starts from fresh test data and files, then registers stores 1, 2 and 5. The
    ''' store-list test expects exactly these three codes, in this order.
    ''' </summary>
    Public Sub New()
        subテストデータ初期化()
        subファイル初期化()
        sub店舗追加(1, "本店")
        sub店舗追加(2, "駅前店")
        sub店舗追加(5, "郊外店")
    End Sub

    ''' <summary>データベースの日付（yyyy/MM/dd）</summary>
    Private Function fncデータベース日付() As String
        ' Takes the date from the database server, formatted yyyy/MM/dd. It can then be compared
        ' as text with txt日付From, and it gives a sale date that falls on the day being aggregated.
        Using cnn As New NpgsqlConnection(gstrテスト接続)
            cnn.Open()
            Using cmd As New NpgsqlCommand("SELECT to_char(now(), 'YYYY/MM/DD')", cnn)
                Return CStr(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>一度開始して既定の画面定義を書かせ、ラジオ2（期間）のフラグを 1 にして書き直す</summary>
    Private Sub sub定義ラジオ2有効()
        fncプログラム実行(Sub(frm) Return)          ' 何もせず F1 で終わる（既定の定義が書かれる）
        ' The definition is read and written back with the same serializer type and the same
        ' Shift_JIS encoding. The only change in the round trip is the edited field.
        Dim objSerializer As New Xml.Serialization.XmlSerializer(GetType(mFrmSK2130.XmlData))
        Dim enc As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        Dim udt定義 As mFrmSK2130.XmlData
        Using sr As New StreamReader(gstr画面定義File, enc)
            udt定義 = CType(objSerializer.Deserialize(sr), mFrmSK2130.XmlData)
        End Using
        ' Xmlラジオ2 is a comma-separated record. Index 1, the second field, is set to "1", and every
        ' other field is rejoined unchanged. The record must have at least two fields.
        Dim str項目() As String = Split(udt定義.Xmlラジオ2, ",")
        str項目(1) = "1"
        udt定義.Xmlラジオ2 = Join(str項目, ",")
        Using sw As New StreamWriter(gstr画面定義File, False, enc)
            objSerializer.Serialize(sw, udt定義)
        End Using
    End Sub

    ''' <summary>集計が動けば明細が出る売上（データベースの日付、店舗1、担当者1）を入れる</summary>
    Private Sub sub当日売上追加()
        ' Staff 1 belongs to store 1, so the staff row exists when the sale is aggregated.
        sub担当者追加(1, "担当一", 1)
        ' Removing the slashes turns the yyyy/MM/dd text into the yyyyMMdd integer the sale row
        ' takes. It then adds a sale in store 1 for staff 1: customer 0, 2 items, amount 1000, 1
        ' customer. A row count of 0 later therefore means aggregation did not run, not that
        ' nothing matched.
        sub売上追加(CInt(Replace(fncデータベース日付(), "/", "")), 1, 1, 0, 2D, 1000D, 1D)
    End Sub

    '-------------------------------------------------------------------------
    ' コマンドライン
    '-------------------------------------------------------------------------
    <Theory>
    <InlineData("3", "rbn2_3")>
    <InlineData("", "rbn2_6")>
    Public Sub ラジオ2が有効な時は第1引数で期間を選び引数なしは期間指定(ByVal str引数 As String, ByVal str選択 As String)
        ' Runs before the measured run, so the program starts with radio 2's flag already
        ' rewritten in the definition file.
        sub定義ラジオ2有効()
        ' Collects the name of every checked rbn2_ button. Expecting a one-element list proves
        ' that exactly one of the six is checked.
        Dim lst選択 As New List(Of String)

        ' 開始時の Load が Command() を変換するのと同じく、プログラムの変換処理に引数を渡す
        fncプログラム実行(
            Sub(frm)
                For n As Integer = 1 To 6
                    If CType(fnc部品(frm, "rbn2_" & n), RadioButton).Checked Then lst選択.Add("rbn2_" & n)
                Next
            End Sub,
            subLoad後:=Sub(frmMain)
                           ' Calls the private conversion method by reflection with the argument
                           ' split on commas. Split("", ",") returns a one-element array holding
                           ' an empty string, so the no-argument case passes {""}, not an empty
                           ' array.
                           GetType(mFrmSK2130).GetMethod("subＣｏｍｍａｎｄ項目定義変換処理", BindingFlags.NonPublic Or BindingFlags.Instance).
                               Invoke(frmMain, New Object() {Split(str引数, ",")})
                       End Sub)

        ' "3" must select rbn2_3, and an empty argument must select rbn2_6.
        Assert.Equal({str選択}, lst選択)
    End Sub

    '-------------------------------------------------------------------------
    ' 画面の選択肢と初期値
    '-------------------------------------------------------------------------
    <Fact>
    Public Sub 開始時の範囲と日付と選択肢と店舗一覧は初期値()
        Dim str範囲 As String = Nothing, str日付 As String = Nothing
        Dim bln選択() As Boolean = Nothing
        Dim lst店舗 As New List(Of String)

        fncプログラム実行(
            Sub(frm)
                ' Both ends of the staff range are joined with "-", so one assertion ("0-99999")
                ' checks both defaults.
                str範囲 = frm.txt担当者From.Text & "-" & frm.txt担当者To.Text
                str日付 = frm.txt日付From.Text
                bln選択 = {frm.chk1_1.Checked, frm.chk1_2.Checked, frm.chk2_1.Checked, frm.rbn1_1.Checked}
                With frm.gFrm店舗選択
                    ' Reads the first mintTenpo_Max entries of mudtTENPO_SET as "code:selected".
                    ' The expected {"1:True", "2:True", "5:True"} shows that every registered
                    ' store starts selected, in code order.
                    For i As Integer = 0 To .mintTenpo_Max - 1
                        lst店舗.Add(.mudtTENPO_SET(i).intCd & ":" & .mudtTENPO_SET(i).blnTSEL)
                    Next
                End With
            End Sub)

        Assert.Equal("0-99999", str範囲)
        Assert.Equal(fncデータベース日付(), str日付)
        Assert.Equal({True, True, True, True}, bln選択)
        Assert.Equal({"1:True", "2:True", "5:True"}, lst店舗)
    End Sub

    '-------------------------------------------------------------------------
    ' 入力チェック
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' 利用者のように項目を入れて次へ移り（画面のチェックが動く）、誤りのまま F5 を押す。
    ''' 直した後のチェックでは誤りが消える。
    ''' </summary>
    <Theory>
    <InlineData("担当者", "500", "100", "0")>
    <InlineData("日付", "2025/02/30", "", "2025/02/28")>
    Public Sub 入力誤りのままF5はメッセージ17で何もしない(ByVal str項目 As String, ByVal strFrom As String, ByVal strTo As String, ByVal str訂正 As String)
        ' This sale would produce detail rows if aggregation ran, so int明細 = 0 shows that F5 was
        ' refused.
        sub当日売上追加()
        Dim str入力時 As String = Nothing, strF5後 As String = Nothing, str訂正後 As String = Nothing
        Dim bln誤り() As Boolean = Nothing
        ' Starts at -1, so asserting 0 proves the row count was actually read inside the run.
        Dim int明細 As Integer = -1
        Dim lst画面 As New List(Of String)

        Dim lstMsg As List(Of String) = fncプログラム実行(
            Sub(frm)
                ' CallByName builds "txt担当者From" or "txt日付From" from the parameter, so one body
                ' covers both the staff and date items.
                Dim txtFrom As TextBox = CallByName(frm, "txt" & str項目 & "From", CallType.Get)
                Dim txtTo As TextBox = CallByName(frm, "txt" & str項目 & "To", CallType.Get)
                ' Setting ActiveControl before typing imitates the user entering the field. Moving
                ' it elsewhere afterwards is what lets the field's own check run.
                frm.ActiveControl = txtFrom
                txtFrom.Text = strFrom
                ' The date case passes an empty To, so only From is typed there.
                If strTo <> "" Then
                    frm.ActiveControl = txtTo
                    txtTo.Text = strTo
                End If
                ' Focus moves to a field of the other item, so the item under test loses focus and
                ' is checked on leaving.
                frm.ActiveControl = If(str項目 = "日付", frm.txt担当者From, frm.txt日付From)
                str入力時 = frm.CntFP.mcntFPstrMsg
                Dim bln入力時 As Boolean = frm.mblnERR_On

                ' Key code 5 is pressed through the key panel, the same path as the F5 key.
                frm.CntFP.cntFkey_Down_Chk(5)
                strF5後 = frm.CntFP.mcntFPstrMsg
                int明細 = gdtbMain.Rows.Count

                ' The correction makes the input valid. Staff From "0" is not above To "100", and
                ' "2025/02/28" replaces the nonexistent 02/30. The check is then called directly
                ' instead of moving focus.
                txtFrom.Text = str訂正
                frm.fnc画面チェック()
                ' Holds the error flag on leaving the field and after the correction; the test
                ' expects {True, False}.
                bln誤り = {bln入力時, frm.mblnERR_On}
                str訂正後 = frm.CntFP.mcntFPstrMsg
            End Sub,
            Function(frm)
                lst画面.Add(frm.GetType.Name)
                Return False
            End Function)

        Assert.StartsWith(str項目 & "を設定してください。", str入力時)
        Assert.Equal(mstrメッセージ17, strF5後)
        Assert.Equal(0, int明細)
        Assert.Empty(lst画面)
        ' No message is reported by the run, so the errors appear only in the panel message.
        Assert.Empty(lstMsg)
        Assert.Equal({True, False}, bln誤り)
        Assert.Equal("", str訂正後)
    End Sub

    <Fact>
    Public Sub プリント店舗を両方外すとF5はメッセージ17で何もしない()
        sub当日売上追加()
        ' Starts at True, so Assert.False shows that unchecking both boxes does not by itself
        ' raise the error flag. The rejection comes from the check done on F5.
        Dim blnERR As Boolean = True
        Dim strF5後 As String = Nothing
        Dim int明細 As Integer = -1
        Dim lst画面 As New List(Of String)

        fncプログラム実行(
            Sub(frm)
                frm.chk1_1.Checked = False
                frm.chk1_2.Checked = False
                blnERR = frm.mblnERR_On
                frm.CntFP.cntFkey_Down_Chk(5)
                strF5後 = frm.CntFP.mcntFPstrMsg
                int明細 = gdtbMain.Rows.Count
            End Sub,
            Function(frm)
                lst画面.Add(frm.GetType.Name)
                Return False
            End Function)

        Assert.False(blnERR)
        Assert.Equal(mstrメッセージ17, strF5後)
        Assert.Equal(0, int明細)
        Assert.Empty(lst画面)
    End Sub

    '-------------------------------------------------------------------------
    ' F3 中止
    '-------------------------------------------------------------------------
    <Fact>
    Public Sub F3中止で変えた入力が初期値に戻る()
        Dim str初期 As String = Nothing, str変更 As String = Nothing, str戻り As String = Nothing

        fncプログラム実行(
            Sub(frm)
                ' Snapshot taken before any change. F3 must bring every part of it back.
                str初期 = fnc画面の値(frm)
                frm.txt担当者From.Text = "10"
                frm.txt担当者To.Text = "20"
                frm.txt日付From.Text = "2024/01/05"
                frm.chk1_2.Checked = False
                frm.chk2_1.Checked = False
                frm.rbn1_3.Checked = True
                ' Unchecks list item 1, the second store (code 2), directly in the first
                ' CheckedListBox of the store-selection form.
                frm.gFrm店舗選択.Controls.OfType(Of CheckedListBox).First().SetItemChecked(1, False)
                str変更 = fnc画面の値(frm)

                frm.CntFP.cntFkey_Down_Chk(3)
                str戻り = fnc画面の値(frm)
            End Sub)

        ' Fields in order: staff From/To, date, chk1_1, chk1_2, chk2_1, rbn1_1, rbn1_3, then
        ' selections True/False/True, the label "2 / 3 店舗選択", and the drawn checks
        ' True/False/True. This confirms the changes took hold before F3.
        Assert.Equal("10,20,2024/01/05,True,False,False,False,True,True,False,True,2 / 3 店舗選択,True,False,True", str変更)
        ' The drawn list checks are part of the string, so F3 must also repaint the list, not only
        ' reset the stored selections.
        Assert.Equal(str初期, str戻り)
    End Sub

    ''' <summary>範囲・日付・チェック・ラジオ・店舗選択（選択、選択数の表示、一覧に描かれたチェック）を一行にまとめる</summary>
    Private Function fnc画面の値(ByVal frm As Frmプリント範囲.mFrmプリント範囲) As String
        ' Values are joined in a fixed order, so one string comparison covers the whole screen.
        Return String.Join(",", {frm.txt担当者From.Text, frm.txt担当者To.Text, frm.txt日付From.Text,
                                 frm.chk1_1.Checked, frm.chk1_2.Checked, frm.chk2_1.Checked,
                                 frm.rbn1_1.Checked, frm.rbn1_3.Checked}) & "," &
               String.Join(",", frm.gFrm店舗選択.mudtTENPO_SET.Select(Function(udt) udt.blnTSEL)) & "," &
               frm.Controls.OfType(Of Label).First(Function(lbl) lbl.Text.EndsWith("店舗選択")).Text & "," &
               String.Join(",", fnc一覧の描画(frm.gFrm店舗選択.Controls.OfType(Of CheckedListBox).First()))
    End Function

    ''' <summary>画面に描かれた一覧の各行のチェック（行頭の升に暗い点があれば True）</summary>
    Private Function fnc一覧の描画(ByVal clb As CheckedListBox) As IEnumerable(Of Boolean)
        ' Pumps the message queue ten times with 20 ms pauses, about 200 ms in all, so pending
        ' paints reach the screen before it is captured.
        For i As Integer = 1 To 10        '溜まった描画を済ませる
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
        Return Enumerable.Range(0, clb.Items.Count).Select(
            Function(i)
                ' Copies a square as wide as the item is tall from the item's top-left corner,
                ' which covers the check box at the start of the row.
                Dim rct As Rectangle = clb.GetItemRectangle(i)
                Using bmp As New Bitmap(rct.Height, rct.Height), g As Graphics = Graphics.FromImage(bmp)
                    g.CopyFromScreen(clb.PointToScreen(rct.Location), Point.Empty, bmp.Size)
                    ' Any pixel with brightness below 0.3 counts as a check mark. Pixel n is read
                    ' at column n Mod width and row n \ width. Because this reads the screen, the
                    ' list must be visible and not covered.
                    Return Enumerable.Range(0, bmp.Width * bmp.Height).Any(Function(n) bmp.GetPixel(n Mod bmp.Width, n \ bmp.Width).GetBrightness() < 0.3)
                End Using
            End Function).ToList()
    End Function

    '-------------------------------------------------------------------------
    ' Shift+F1 担当者
    '-------------------------------------------------------------------------
    <Fact>
    Public Sub ShiftF1で入れた担当者番号がヘッダーに出る()
        Dim str初期入力 As String = Nothing
        Dim str見出し As String = Nothing

        fncプログラム実行(
            Sub(frm)
                ' Key 13 is the one labelled F1担当者 in the key list checked by the startup test.
                frm.CntFP.cntFkey_Down_Chk(13)
                ' Header name slot 8 and glngIni担当者 are joined, so one assertion shows that the
                ' entered number reached both.
                str見出し = frm.CntHP.mcntHP_NAME(8) & "/" & frm.glngIni担当者
            End Sub,
            Function(frm)
                ' Only the visible staff-input dialog is handled; any other form returns False.
                If frm.Text <> "担当者入力" OrElse Not frm.Visible Then Return False
                Dim txt As TextBox = frm.Controls.OfType(Of TextBox).First()
                str初期入力 = txt.Text
                txt.Text = "321"
                frm.Controls.OfType(Of Button).First(Function(btn) btn.Text = "ＯＫ").PerformClick()
                Return True
            End Function)

        ' The dialog opens prefilled with "1", the staff number before the change.
        Assert.Equal("1", str初期入力)
        Assert.Equal("321/321", str見出し)
    End Sub

End Class
