''' <summary>
''' F5 表示の集計：日・週・月と前年の売上、会員・非会員の内訳、店舗別・全店の行、
''' 客数、店舗計。週・月度の範囲、店舗の条件、販売なしの担当者の除外、プリント順。
''' </summary>
Public Class 集計テスト

    ''' <summary>
    ''' Store key of the all-stores rows in gdtbMain and gdtbKyaku.
    ''' </summary>
    Private Const mint全店 As Integer = 99999
    ''' <summary>
    ''' Staff key of the store-total rows in gdtbKyaku.
    ''' </summary>
    Private Const mlng店計 As Long = 9999999999999

    Public Sub New()
        subテストデータ初期化()
        subファイル初期化()
    End Sub

    '-------------------------------------------------------------------------
    ' 補助
    '-------------------------------------------------------------------------
    ''' <summary>基準日付を入れ、sub入力 の後 F5 を押す。出たメッセージを返す</summary>
    Private Function fncF5(ByVal str日付 As String, Optional ByVal sub入力 As Action(Of Frmプリント範囲.mFrmプリント範囲) = Nothing,
                           Optional ByVal fnc応答 As Func(Of Form, Boolean) = Nothing) As List(Of String)
        ' The date is typed before sub入力 runs, so a caller can still change it. F5 is always
        ' pressed last.
        Return fncプログラム実行(
            Sub(frm)
                frm.txt日付From.Text = str日付
                If sub入力 IsNot Nothing Then sub入力(frm)
                frm.CntFP.cntFkey_Down_Chk(5)
            End Sub, fnc応答)
    End Function

    ''' <summary>画面定義の要素 strElem のフラグ（2 番目の欄）を書き換える。定義ファイルがなければ一度開始して作らせる</summary>
    Private Sub sub定義フラグ変更(ByVal strElem As String, ByVal strFlag As String)
        ' The definition file is created on demand by one run that does nothing.
        If Not File.Exists(gstr画面定義File) Then
            fncプログラム実行(Sub(frm)
                             End Sub)
        End If
        Dim encSJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        Dim str定義 As String = File.ReadAllText(gstr画面定義File, encSJIS)
        ' Replaces the digit run after the second comma inside the element and keeps everything
        ' before it. For example, "<Xml店舗>a,b,0000" becomes "<Xml店舗>a,b,0001". An element without
        ' that shape is left unchanged.
        str定義 = Text.RegularExpressions.Regex.Replace(str定義, "(<" & strElem & ">[^,]*,[^,]*,)\d+", "${1}" & strFlag)
        File.WriteAllText(gstr画面定義File, str定義, encSJIS)
    End Sub

    ''' <summary>初期設定ファイルの週開始曜日を書き換える</summary>
    Private Sub sub週開始曜日変更(ByVal int曜日 As Integer)
        Dim str設定 As String = File.ReadAllText(gstr初期設定File)
        ' \d* also matches an empty value, so an empty setting is replaced too.
        str設定 = Text.RegularExpressions.Regex.Replace(str設定, "<Xml週開始曜日>\d*</Xml週開始曜日>", "<Xml週開始曜日>" & int曜日 & "</Xml週開始曜日>")
        File.WriteAllText(gstr初期設定File, str設定)
    End Sub

    ''' <summary>行の 0 でない値を「列=値」で並べる（行がなければ「なし」）</summary>
    Private Function fnc行(ByVal dtb As DataTable, ByVal intTenpo As Integer, Optional ByVal lngTanto As Long = -1) As String
        ' A negative lngTanto means a table keyed by store alone (store totals). Otherwise the
        ' composite {store, staff} key is searched. Both need the table's PrimaryKey to be set.
        Dim row As DataRow = If(lngTanto < 0, dtb.Rows.Find(intTenpo), dtb.Rows.Find(New Object() {intTenpo, lngTanto}))
        If row Is Nothing Then Return intTenpo & ":" & lngTanto & " なし"
        ' Lists only non-key columns with a nonzero value, in column order, formatted "0.##": 1600
        ' gives "1600" and 1.5 gives "1.5".
        Return intTenpo & ":" & lngTanto & " " & String.Join(" ",
            From col In dtb.Columns.Cast(Of DataColumn)()
            Where Not dtb.PrimaryKey.Contains(col) AndAlso CDec(row(col)) <> 0
            Select col.ColumnName & "=" & CDec(row(col)).ToString("0.##"))
    End Function

    ''' <summary>
    ''' 期待値を fnc行 と同じ形にする。「D=5/1600」は D_KOSU=5 D_URKEI=1600、「D=2」は客数表なら D_KYAKU、
    ''' 店舗計なら D_URKEI。書かない列は 0。
    ''' </summary>
    Private Function fnc期待(ByVal dtb As DataTable, ByVal intTenpo As Integer, ByVal lngTanto As Long, ByVal str値 As String) As String
        Dim dic As New Dictionary(Of String, String)
        ' Chooses the suffix for a single value: the customer-count table has D_KYAKU, so "D=2"
        ' maps to D_KYAKU there and to D_URKEI in the store totals.
        Dim str単位 As String = If(dtb.Columns.Contains("D_KYAKU"), "_KYAKU", "_URKEI")
        For Each str項目 As String In str値.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim str名() As String = str項目.Split("="c)
            Dim str数() As String = str名(1).Split("/"c)
            ' "D=5/1600" becomes D_KOSU=5 and D_URKEI=1600.
            If str数.Length = 2 Then
                dic(str名(0) & "_KOSU") = str数(0)
                dic(str名(0) & "_URKEI") = str数(1)
            Else
                dic(str名(0) & str単位) = str数(0)
            End If
        Next
        ' Walks the table's columns, so the order matches fnc行. A name that is not a column is
        ' silently dropped.
        Return intTenpo & ":" & lngTanto & " " & String.Join(" ",
            From col In dtb.Columns.Cast(Of DataColumn)() Where dic.ContainsKey(col.ColumnName) Select col.ColumnName & "=" & dic(col.ColumnName))
    End Function

    ''' <summary>gdtbMain の並びのまま「店舗:担当者」（strCol があれば「=値」付き）を並べる</summary>
    Private Function fncキー一覧(Optional ByVal strCol As String = Nothing) As String
        ' Keeps gdtbMain's row order, so the sort-order test can compare it directly.
        Return String.Join(",", From row In gdtbMain.Rows.Cast(Of DataRow)()
                                Select row("TENPO") & ":" & row("TANTO") & If(strCol Is Nothing, "", "=" & CDec(row(strCol)).ToString("0.##")))
    End Function

    '-------------------------------------------------------------------------
    ' 集計
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' 基準日 2024/06/12（水）、週は月曜始まり（設定 1）で 06/10～06/16、締日 0 で月度は 06/01～06/30。
    ''' 前年は 2023/06/12（月）、週 06/12～06/18、月度 06月。会員は 5001・5002、非会員は 0 と 9999（kmf になし）。
    ''' 担当者 102 は店舗 1 と 2 で売る。
    ''' </summary>
    <Fact>
    Public Sub F5で日週月と前年の売上_会員非会員_客数_店舗計を手計算どおりに集める()
        sub店舗追加(1, "本店") : sub店舗追加(2, "支店")
        sub会員追加(5001) : sub会員追加(5002)
        '        日付      店舗 担当 客     点数 金額 客数
        sub売上追加(20240612, 1, 101, 5001, 2, 1000, 1)   '日・週・月 会員
        sub売上追加(20240612, 1, 101, 0, 3, 600, 1)       '日・週・月 非会員（客コード 0）
        sub売上追加(20240611, 1, 101, 9999, 1, 300, 1)    '週・月 非会員（kmf になし）
        sub売上追加(20240603, 1, 101, 5002, 4, 2000, 2)   '月だけ 会員
        sub売上追加(20240701, 1, 101, 5001, 5, 9000, 1)   '月度の外
        sub売上追加(20240612, 1, 102, 0, 1, 500, 1)
        sub売上追加(20240615, 1, 102, 5001, 2, 800, 1)
        sub売上追加(20240612, 2, 201, 5002, 6, 3000, 2)
        sub売上追加(20240620, 2, 201, 0, 2, 400, 1)
        sub売上追加(20240612, 2, 102, 5001, 1, 100, 1)
        sub売上追加(20230612, 1, 101, 5001, 1, 700, 1)    '前年 日・週・月
        sub売上追加(20230614, 1, 101, 0, 2, 200, 1)       '前年 週・月
        sub売上追加(20230620, 2, 201, 9999, 3, 900, 1)    '前年 月だけ
        sub売上追加(20230611, 1, 102, 0, 1, 50, 1)        '前年 月だけ（前年の週の前日）

        fncF5("2024/06/12")

        ' Staff 101 traced: D is 1000+600 with 2+3 items. W adds 06/11's 300, giving 1900. M adds
        ' 06/03's 2000, giving 3900; 07/01 is outside. HW=4/900 counts both customer 0 and 9999 as
        ' non-members. ZW is 700+200, since 2023/06/14 falls in the prior-year week.
        Dim str101 As String = "D=5/1600 W=6/1900 M=10/3900 ZD=1/700 ZW=3/900 ZM=3/900 KD=2/1000 KW=2/1000 KM=6/3000 " &
                               "KZD=1/700 KZW=1/700 KZM=1/700 HD=3/600 HW=4/900 HM=4/900 HZW=2/200 HZM=2/200"
        Dim str201 As String = "D=6/3000 W=6/3000 M=8/3400 ZM=3/900 KD=6/3000 KW=6/3000 KM=6/3000 HM=2/400 HZM=3/900"
        Dim lst売上 = {(1, 101L, str101),
                       (1, 102L, "D=1/500 W=3/1300 M=3/1300 ZM=1/50 KW=2/800 KM=2/800 HD=1/500 HW=1/500 HM=1/500 HZM=1/50"),
                       (2, 201L, str201),
                       (2, 102L, "D=1/100 W=1/100 M=1/100 KD=1/100 KW=1/100 KM=1/100"),
                       (mint全店, 101L, str101),
                       (mint全店, 102L, "D=2/600 W=4/1400 M=4/1400 ZM=1/50 KD=1/100 KW=3/900 KM=3/900 HD=1/500 HW=1/500 HM=1/500 HZM=1/50"),
                       (mint全店, 201L, str201)}
        ' The row count must match exactly, so no extra store/staff pair may appear.
        Assert.Equal(lst売上.Length, gdtbMain.Rows.Count)
        For Each udt In lst売上
            Assert.Equal(fnc期待(gdtbMain, udt.Item1, udt.Item2, udt.Item3), fnc行(gdtbMain, udt.Item1, udt.Item2))
        Next

        ' Customer counts for 101: D is 1+1, W adds 1 to make 3, M adds 2 to make 5. KM=3 is
        ' 5001's 1 plus 5002's 2.
        Dim str客101 As String = "D=2 W=3 M=5 KD=1 KW=1 KM=3 HD=1 HW=2 HM=2"
        Dim str客201 As String = "D=2 W=2 M=3 KD=2 KW=2 KM=2 HM=1"
        Dim lst客数 = {(1, 101L, str客101),
                       (1, 102L, "D=1 W=2 M=2 KW=1 KM=1 HD=1 HW=1 HM=1"),
                       (2, 201L, str客201),
                       (2, 102L, "D=1 W=1 M=1 KD=1 KW=1 KM=1"),
                       (1, mlng店計, "D=3 W=5 M=7 KD=1 KW=2 KM=4 HD=2 HW=3 HM=3"),
                       (2, mlng店計, "D=3 W=3 M=4 KD=3 KW=3 KM=3 HM=1"),
                       (mint全店, 101L, str客101),
                       (mint全店, 102L, "D=2 W=3 M=3 KD=1 KW=2 KM=2 HD=1 HW=1 HM=1"),
                       (mint全店, 201L, str客201),
                       (mint全店, mlng店計, "D=6 W=8 M=11 KD=4 KW=5 KM=7 HD=2 HW=3 HM=4")}
        Assert.Equal(lst客数.Length, gdtbKyaku.Rows.Count)
        For Each udt In lst客数
            Assert.Equal(fnc期待(gdtbKyaku, udt.Item1, udt.Item2, udt.Item3), fnc行(gdtbKyaku, udt.Item1, udt.Item2))
        Next

        ' Store totals are amounts: store 1 D is 1600+500=2100 and M is 3900+1300=5200. All stores
        ' D is 2100+3100=5200.
        Dim lst店舗計 = {(1, "D=2100 W=3200 M=5200"), (2, "D=3100 W=3100 M=3500"), (mint全店, "D=5200 W=6300 M=8700")}
        Assert.Equal(lst店舗計.Length, gdtbTenpoTotal.Rows.Count)
        For Each udt In lst店舗計
            Assert.Equal(fnc期待(gdtbTenpoTotal, udt.Item1, -1, udt.Item2), fnc行(gdtbTenpoTotal, udt.Item1))
        Next
    End Sub

    ''' <summary>
    ''' 週は設定の週開始曜日から７日、月度は締日（systm.sime）で締める。月末・年末をまたぐ締日 20、
    ''' 閏年２月の締日 0 と月末を超える締日 30。範囲の両端の日の売上は入り、その外側の日は入らない
    ''' （担当者 1 に月度の両端と外側、担当者 2 に週の両端と外側：中は 1 と 100、外は 10 と 1000）。
    ''' </summary>
    <Theory>
    <InlineData(0, 20, "2024/12/25", 20241222, 20241228, 20241221, 20250120)>
    <InlineData(3, 20, "2025/01/20", 20250115, 20250121, 20241221, 20250120)>
    <InlineData(1, 0, "2024/02/29", 20240226, 20240303, 20240201, 20240229)>
    <InlineData(6, 30, "2024/03/01", 20240224, 20240301, 20240301, 20240330)>
    Public Sub 週と月度の範囲は週開始曜日と締日に従い月末年末閏年をまたぐ(ByVal int週開始 As Integer, ByVal int締日 As Integer, ByVal str日付 As String,
                                                     ByVal int週開始日 As Integer, ByVal int週終了日 As Integer, ByVal int月開始日 As Integer, ByVal int月終了日 As Integer)
        sub週開始曜日変更(int週開始)
        subSQL実行("UPDATE systm SET sime = @p0 WHERE kaisya = 1", int締日)
        sub店舗追加(1, "本店")
        ' Shifts a yyyyMMdd integer by whole days through Date, so month and year boundaries roll
        ' over: 20250101 shifted by -1 gives 20241231.
        Dim fnc日 As Func(Of Integer, Integer, Integer) =
            Function(intDate, int差) CInt(Date.ParseExact(CStr(intDate), "yyyyMMdd", Nothing).AddDays(int差).ToString("yyyyMMdd"))
        ' Staff 1 gets sales around the month bounds and staff 2 around the week bounds, so each
        ' range is checked independently.
        For Each udt In {(1L, int月開始日, int月終了日), (2L, int週開始日, int週終了日)}
            ' Amounts 10 and 1000 sit just outside the range, and 1 and 100 on its two ends. A
            ' total of exactly 101 shows both ends are included and both neighbours excluded.
            sub売上追加(fnc日(udt.Item2, -1), 1, udt.Item1, 0, 1, 10, 1)
            sub売上追加(udt.Item2, 1, udt.Item1, 0, 1, 1, 1)
            sub売上追加(udt.Item3, 1, udt.Item1, 0, 1, 100, 1)
            sub売上追加(fnc日(udt.Item3, 1), 1, udt.Item1, 0, 1, 1000, 1)
        Next

        fncF5(str日付)

        With gobj日付管理
            ' In the first case, setting 0 with 2024/12/25 must give the week 12/22–12/28, and
            ' sime 20 must give the month 12/21–01/20, crossing the year.
            Assert.Equal({int週開始日, int週終了日, int月開始日, int月終了日}, {.mintStart週日付, .mintEnd週日付, .mintStart月日付, .mintEnd月日付})
        End With
        Assert.Equal(101D, CDec(gdtbMain.Rows.Find(New Object() {1, 1L})("M_URKEI")))
        Assert.Equal(101D, CDec(gdtbMain.Rows.Find(New Object() {1, 2L})("W_URKEI")))
    End Sub

    '-------------------------------------------------------------------------
    ' 店舗の条件
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' 店舗フラグ 1（From/To 入力）・表題フラグ 1（担当者マスタから担当者を並べる）で、範囲は BETWEEN、
    ''' 単独店舗は「= 店舗」で担当者を選び、売上もその店舗だけを集める。
    ''' </summary>
    <Theory>
    <InlineData("2", "3", "2:201=200,2:202=0,3:301=300,99999:201=200,99999:202=0,99999:301=300")>
    <InlineData("2", "2", "2:201=200,2:202=0,99999:201=200,99999:202=0")>
    Public Sub 店舗の範囲と単独店舗はその店舗の担当者と売上だけを集める(ByVal strFrom As String, ByVal strTo As String, ByVal str期待 As String)
        For intTenpo As Integer = 1 To 3
            sub店舗追加(intTenpo, "店舗" & intTenpo)
        Next
        ' Staff 202 has no sales, so its zero row shows the staff list comes from the staff
        ' master.
        sub担当者追加(101, "担当101", 1) : sub担当者追加(201, "担当201", 2)
        sub担当者追加(202, "担当202", 2) : sub担当者追加(301, "担当301", 3)
        sub売上追加(20240612, 1, 101, 0, 1, 100, 1)
        sub売上追加(20240612, 2, 201, 0, 1, 200, 1)
        sub売上追加(20240612, 3, 301, 0, 1, 300, 1)
        sub定義フラグ変更("Xmlタイトル", "0001")
        sub定義フラグ変更("Xml店舗", "0001")

        fncF5("2024/06/12",
              Sub(frm)
                  frm.txt店舗From.Text = strFrom
                  frm.txt店舗To.Text = strTo
                  ' Unchecks chk2_1, so staff with no current sales are still listed.
                  frm.chk2_1.Checked = False
              End Sub)

        ' Store 1 and staff 101 never appear, and the all-stores rows repeat only the stores
        ' within the range.
        Assert.Equal(str期待, fncキー一覧("D_URKEI"))
    End Sub

    ''' <summary>店舗自由選択（既定の定義）で全解除すると、どの店舗の売上も集めず該当なし</summary>
    <Fact>
    Public Sub 店舗自由選択で一店も選ばないと何も集めない()
        sub店舗追加(1, "本店") : sub店舗追加(2, "支店")
        sub売上追加(20240612, 1, 101, 0, 1, 100, 1)
        sub売上追加(20240612, 2, 201, 0, 1, 200, 1)

        Dim lstMsg As List(Of String) = fncF5("2024/06/12",
            Sub(frm) frm.gFrm店舗選択.Controls.OfType(Of Button)().First(Function(btn) btn.Text = "全解除").PerformClick())

        Assert.Equal({"該当データがありません。"}, lstMsg)
        Assert.Equal(0, gdtbMain.Rows.Count)
        Assert.Equal(0, gdtbKyaku.Rows.Count)
        Assert.Equal(0, gdtbTenpoTotal.Rows.Count)
    End Sub

    '-------------------------------------------------------------------------
    ' 販売なしの担当者の除外（chk2_1 本年なし対象外）
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' 表題フラグ 1 で選択店舗の担当者が全員並ぶ。chk2_1 を付けると本年の日・週・月が全部 0 の担当者
    ''' （売上なしの 102、前年だけの 103）が消え、月だけ売った 101 は残る。
    ''' </summary>
    <Fact>
    Public Sub 本年なし対象外は本年の日週月に売上のない担当者を除く()
        sub店舗追加(1, "本店") : sub店舗追加(2, "支店")
        sub担当者追加(101, "担当101", 1) : sub担当者追加(102, "担当102", 1)
        sub担当者追加(103, "担当103", 1) : sub担当者追加(201, "担当201", 2)
        sub売上追加(20240603, 1, 101, 0, 1, 500, 1)
        sub売上追加(20230612, 1, 103, 0, 1, 700, 1)
        sub売上追加(20240612, 2, 201, 0, 1, 200, 1)
        sub定義フラグ変更("Xmlタイトル", "0001")

        fncF5("2024/06/12", Sub(frm) frm.chk2_1.Checked = False)
        ' Captured before the second run, which rebuilds gdtbMain.
        Dim str除外なし As String = fncキー一覧("M_URKEI")
        fncF5("2024/06/12", Sub(frm) frm.chk2_1.Checked = True)

        ' Staff 103 has only a prior-year sale (2023/06/12), so its M_URKEI is 0, just like staff
        ' 102, which has none.
        Assert.Equal("1:101=500,1:102=0,1:103=0,2:201=200,99999:101=500,99999:102=0,99999:103=0,99999:201=200", str除外なし)
        Assert.Equal("1:101=500,2:201=200,99999:101=500,99999:201=200", fncキー一覧("M_URKEI"))
    End Sub

    '-------------------------------------------------------------------------
    ' プリント順
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' 店舗の中の並び：1 コード順、2 日売上、3 週売上、4 月売上の多い順。全店(99999)の行は最後。
    ''' 日 101:100 102:300 103:200、週 1100・300・1700、月 4100・6300・1700、店舗 2 の 201 は 50。
    ''' </summary>
    <Theory>
    <InlineData(1, "1:101,1:102,1:103,2:201,99999:101,99999:102,99999:103,99999:201")>
    <InlineData(2, "1:102,1:103,1:101,2:201,99999:102,99999:103,99999:101,99999:201")>
    <InlineData(3, "1:103,1:101,1:102,2:201,99999:103,99999:101,99999:102,99999:201")>
    <InlineData(4, "1:102,1:101,1:103,2:201,99999:102,99999:101,99999:103,99999:201")>
    Public Sub プリント順で店舗の中の担当者の並びが変わる(ByVal intプリント順 As Integer, ByVal str期待 As String)
        sub店舗追加(1, "本店") : sub店舗追加(2, "支店")
        ' Day: 101 has 100, 102 has 300, 103 has 200. Week: 1100, 300 and 1700. Month: 4100, 6300
        ' and 1700. Each order from 2 to 4 sorts those values from largest down.
        sub売上追加(20240612, 1, 101, 0, 1, 100, 1)
        sub売上追加(20240612, 1, 102, 0, 1, 300, 1)
        sub売上追加(20240612, 1, 103, 0, 1, 200, 1)
        sub売上追加(20240610, 1, 101, 0, 1, 1000, 1)
        sub売上追加(20240616, 1, 103, 0, 1, 1500, 1)
        sub売上追加(20240603, 1, 101, 0, 1, 3000, 1)
        sub売上追加(20240630, 1, 102, 0, 1, 6000, 1)
        sub売上追加(20240612, 2, 201, 0, 1, 50, 1)

        fncF5("2024/06/12",
              Sub(frm)
                  Dim rbn() As RadioButton = {frm.rbn1_1, frm.rbn1_2, frm.rbn1_3, frm.rbn1_4}
                  For i As Integer = 0 To 3
                      ' Exactly one of the four radio buttons is checked, the one matching
                      ' intプリント順.
                      rbn(i).Checked = (i + 1 = intプリント順)
                  Next
              End Sub)

        Assert.Equal(str期待, fncキー一覧())
    End Sub

    '-------------------------------------------------------------------------
    ' 該当なし
    '-------------------------------------------------------------------------
    ''' <summary>売上が本年・前年のどの範囲にもなければメッセージ 15 を出し、プレビューは開かない</summary>
    <Fact>
    Public Sub 範囲に売上がなければメッセージ15でプレビューを出さない()
        sub店舗追加(1, "本店")
        ' 05/31 and 07/01 fall outside both the week and the month of 2024/06/12, and 2023/07/01
        ' is outside the prior-year month.
        sub売上追加(20240531, 1, 101, 0, 1, 100, 1)
        sub売上追加(20240701, 1, 101, 0, 1, 100, 1)
        sub売上追加(20230701, 1, 101, 0, 1, 100, 1)
        Dim blnプレビュー As Boolean = False

        Dim lstMsg As List(Of String) = fncF5("2024/06/12", fnc応答:=
            Function(frm)
                ' OrElse keeps the flag True once any mFrmRptPrint form has been seen.
                blnプレビュー = blnプレビュー OrElse TypeOf frm Is mFrmRptPrint
                Return False
            End Function)

        Assert.Equal({"該当データがありません。"}, lstMsg)
        Assert.False(blnプレビュー)
        Assert.Equal(0, gdtbMain.Rows.Count)
    End Sub

End Class
