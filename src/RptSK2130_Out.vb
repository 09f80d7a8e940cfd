Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

''' <summary>
''' Unbound report. DataInitialize registers the fields and header text, FetchData supplies one
''' gdtbMain row per call, and the store footer derives its ratios from the totals already shown in
''' its own textboxes.
''' </summary>
Public Class RptSK2130_Out

    ''' <summary>
    ''' Index of the next gdtbMain row that FetchData reads. DataInitialize does not reset it, so
    ''' one instance walks the table only once.
    ''' </summary>
    Dim mintI As Integer = 0                         '印字フラグ
    ''' <summary>
    ''' Zebra counter. DataInitialize and each store footer set it back to 0, so every store starts
    ''' with a WhiteSmoke row.
    ''' </summary>
    Dim mintゼブラ As Integer = 1                                        '印字フラグ
    Dim mintGyo As Integer                                             'メイン行数
    Dim mintDataMax As Integer                                         'データ行数
    ''' <summary>
    ''' This is captured once, when the report instance is built. gdtbMain must already be filled by
    ''' then, and rows added later are never fetched. The same value becomes the progress bar
    ''' maximum.
    ''' </summary>
    Dim mintDetailMax As Integer = gdtbMain.Rows.Count                   'ページ行数
    Dim mintMaxPage As Integer                                         'ワークテーブルページ数
    Dim mintPage As Integer                                            'テーブルページ数
    Dim mbln1LinePrint As Boolean                                      '1行印字判断フラグ
    ''' <summary>
    ''' Store code used as the key for every footer lookup in GrpFTENPO_Format and the two SubTenpo
    ''' helpers. FetchData refreshes it at the start of each call, including the final call that
    ''' returns EOF. It is read from the controls' text as it stands then, before that call writes
    ''' any new field values.
    ''' </summary>
    Dim mintTenpo As Integer                                           '店舗コード
    ''' <summary>
    ''' Runs once before the first fetch. It lays out the header condition area and the column
    ''' captions, shows the store footer, registers the unbound fields, resets the zebra counter and
    ''' writes the fixed header fields. Last, it gives the row count to the progress bar, so
    ''' gdtbMain is touched here only through mintDetailMax.
    ''' </summary>
    Private Sub RptSK2130_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize


        '検索条件ソート用処理
        Call sub検索条件設定処理()
        ' Caption setup writes only the lblH labels, while the condition setup above writes lbl1
        ' to lbl12 and their From, To and Kara partners, so swapping these two calls changes
        ' nothing.
        Call subヘッダー項目設定処理()

        ' The store footer is shown for this report. Its Format handler, GrpFTENPO_Format, fills
        ' the subtotal ratios from the summed textboxes.
        Me.GrpFTENPO.Visible = True

        ' The report runs unbound, so every field that FetchData or its helpers assign must be
        ' registered here before the first fetch.
        Me.Fields.Add("PGMID")
        Me.Fields.Add("VER")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("DATE")
        Me.Fields.Add("TITLE")
        Me.Fields.Add("H_TENPO_CD")
        Me.Fields.Add("H_TENPO_NM")

        ' TENPO_KEY always holds the formatted store code, even for the 99999 row where TENPO_CD
        ' is blank, so it still carries the code when the printed code is empty.
        Me.Fields.Add("TENPO_KEY")
        Me.Fields.Add("TANTO_CD")
        Me.Fields.Add("TANTO_NM")
        ' From here the fields come in blocks of six per period: item count, items per customer,
        ' amount, previous-year amount, share of the store total, and ratio to last year. The D, W
        ' and M prefixes match the D_, W_ and M_ columns of gdtbMain that FetchData reads.
        Me.Fields.Add("D_KOSU")
        Me.Fields.Add("D_SETRITU")
        Me.Fields.Add("D_KINGAKU")
        Me.Fields.Add("ZD_KINGAKU")
        Me.Fields.Add("D_KOUSEI")
        Me.Fields.Add("D_ZENNEN")
        Me.Fields.Add("W_KOSU")
        Me.Fields.Add("W_SETRITU")
        Me.Fields.Add("W_KINGAKU")
        Me.Fields.Add("ZW_KINGAKU")
        Me.Fields.Add("W_KOUSEI")
        Me.Fields.Add("W_ZENNEN")
        Me.Fields.Add("M_KOSU")
        Me.Fields.Add("M_SETRITU")
        Me.Fields.Add("M_KINGAKU")
        Me.Fields.Add("ZM_KINGAKU")
        Me.Fields.Add("M_KOUSEI")
        Me.Fields.Add("M_ZENNEN")
        ' The H-prefixed blocks are written by SubDetail_非会員処理 and the K-prefixed blocks by
        ' SubDetail_会員処理. Both use the same six-field layout as the all-customer block above.
        Me.Fields.Add("HD_KOSU")
        Me.Fields.Add("HD_SETRITU")
        Me.Fields.Add("HD_KINGAKU")
        Me.Fields.Add("HZD_KINGAKU")
        Me.Fields.Add("HD_KOUSEI")
        Me.Fields.Add("HD_ZENNEN")
        Me.Fields.Add("HW_KOSU")
        Me.Fields.Add("HW_SETRITU")
        Me.Fields.Add("HW_KINGAKU")
        Me.Fields.Add("HZW_KINGAKU")
        Me.Fields.Add("HW_KOUSEI")
        Me.Fields.Add("HW_ZENNEN")
        Me.Fields.Add("HM_KOSU")
        Me.Fields.Add("HM_SETRITU")
        Me.Fields.Add("HM_KINGAKU")
        Me.Fields.Add("HZM_KINGAKU")
        Me.Fields.Add("HM_KOUSEI")
        Me.Fields.Add("HM_ZENNEN")
        Me.Fields.Add("KD_KOSU")
        Me.Fields.Add("KD_SETRITU")
        Me.Fields.Add("KD_KINGAKU")
        Me.Fields.Add("KZD_KINGAKU")
        Me.Fields.Add("KD_KOUSEI")
        Me.Fields.Add("KD_ZENNEN")
        Me.Fields.Add("KW_KOSU")
        Me.Fields.Add("KW_SETRITU")
        Me.Fields.Add("KW_KINGAKU")
        Me.Fields.Add("KZW_KINGAKU")
        Me.Fields.Add("KW_KOUSEI")
        Me.Fields.Add("KW_ZENNEN")
        Me.Fields.Add("KM_KOSU")
        Me.Fields.Add("KM_SETRITU")
        Me.Fields.Add("KM_KINGAKU")
        Me.Fields.Add("KZM_KINGAKU")
        Me.Fields.Add("KM_KOUSEI")
        Me.Fields.Add("KM_ZENNEN")
        ' TENPO_CD and TENPO_NM are set by FetchData exactly like H_TENPO_CD and H_TENPO_NM,
        ' including the blank code and 店舗合計 for the 99999 row.
        Me.Fields.Add("TENPO_CD")
        Me.Fields.Add("TENPO_NM")

        ' Customer counts per period for members (K) and non-members (H), copied from gdtbKyaku.
        ' The T* fields hold their sums.
        Me.Fields.Add("KD_KYAKU")
        Me.Fields.Add("HD_KYAKU")

        Me.Fields.Add("KW_KYAKU")
        Me.Fields.Add("HW_KYAKU")

        Me.Fields.Add("KM_KYAKU")
        Me.Fields.Add("HM_KYAKU")

        Me.Fields.Add("TD_KYAKU")
        Me.Fields.Add("TW_KYAKU")
        Me.Fields.Add("TM_KYAKU")

        '印字条件
        mintゼブラ = 0
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True

        'ヘッダー項目設定
        Me.Fields("PGMID").Value = gstrPGMID
        Me.Fields("VER").Value = gstrVER
        ' "#######0" prints the sequence number without separators and with at least one digit.
        Me.Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The Japanese characters in the pattern are not date specifiers, so they print as written
        ' ahead of the formatted timestamp. The field gets a single string that includes its own
        ' label.
        Me.Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")
        Me.Fields("TITLE").Value = gHeaderTitle

        ' The progress bar maximum is the row count. FetchData sets the current position after
        ' each row.
        gcntFP.mcntFPintPbar(0) = mintDetailMax

    End Sub
    '''*****************************************************************************************
    '''　機能：フェッチイベント
    '''*****************************************************************************************
    Private Sub RptSK2130_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData

        ' Object array because DataRowCollection.Find takes key values as objects. One element
        ' matches gdtbTenpoTotal's single-column key.
        Dim lngIndex As Object()
        Dim Row_Main As DataRow

        ReDim lngIndex(0)

        ' VB compares an empty string as equal to Nothing, so a blank store code in the footer
        ' selects 99999. Otherwise the header label must hold an integer string or CInt throws.
        ' Both controls are read here, before this row's store fields are assigned below.
        ' mintTenpo is used only by the group footer lookups.
        If Me.txtTENPO_CD.Text = Nothing Then
            mintTenpo = 99999
        Else
            mintTenpo = CInt(lblH_TENPO_CD.Text)
        End If

        ' EOF ends the detail stream once rows 0 to mintDetailMax - 1 have been served. An empty
        ' gdtbMain ends on the first call.
        If mintI > mintDetailMax - 1 Then
            eArgs.EOF = True
            Exit Sub
        End If

        ' Rows are read in gdtbMain's stored order, so any store or salesperson ordering on the
        ' printout comes from how the table was filled.
        Row_Main = gdtbMain.Rows(mintI)

        ' Example: TENPO 42 prints 42, because "####0" adds no padding and no separators.
        Me.Fields("TENPO_KEY").Value = Format(Row_Main.Item("TENPO"), "####0")

        ' TENPO 99999 is the all-store total row. It prints 店舗合計 with a blank code instead of
        ' looking up a store name.
        If CInt(Row_Main.Item("TENPO")) = 99999 Then
            ' Both the header pair and the footer pair get the blank code and the total caption,
            ' so whichever section shows them prints 店舗合計.
            Fields("H_TENPO_CD").Value = ""
            Fields("H_TENPO_NM").Value = "店舗合計"
            Me.Fields("TENPO_CD").Value = ""
            Me.Fields("TENPO_NM").Value = "店舗合計"
        Else
            ' Rows other than the total fill both pairs with the same code and name. The name
            ' comes from gFnc店舗名称取得, which is called once for each pair.
            Me.Fields("H_TENPO_CD").Value = Format(Row_Main.Item("TENPO"), "####0")
            Me.Fields("H_TENPO_NM").Value = gFnc店舗名称取得(Row_Main.Item("TENPO"))
            Me.Fields("TENPO_CD").Value = Format(Row_Main.Item("TENPO"), "####0")
            Me.Fields("TENPO_NM").Value = gFnc店舗名称取得(Row_Main.Item("TENPO"))
        End If

        ' The salesperson code uses the same mask. Detail_Format later reads the printed code and
        ' name back from txtTANTO_CD and txtTANTO_NM for the bookmark.
        Me.Fields("TANTO_CD").Value = Format(Row_Main.Item("TANTO"), "####0")
        Me.Fields("TANTO_NM").Value = gFnc担当者名称取得(Row_Main.Item("TANTO"))

        ' The member and non-member helpers write only K* and H* fields, and the block below
        ' writes only the all-customer fields. The order of the three blocks therefore does not
        ' change any value.
        Call SubDetail_会員処理(Row_Main)

        Call SubDetail_非会員処理(Row_Main)

        Dim mdecRow As DataRow
        Dim decKyaku As Decimal
        Dim lngKey1 As Object()

        ' Example: 1234567 prints 1,234,567 and zero prints 0, because the final 0 in the mask
        ' forces one digit.
        Me.Fields("D_KOSU").Value = Format(Row_Main.Item("D_KOSU"), "###,###,##0")
        ' Two slots, TENPO then TANTO, in the same order as the gdtbKyaku key. The same array is
        ' refilled before each later lookup in this method.
        ReDim lngKey1(1)
        decKyaku = 0
        lngKey1(0) = Row_Main.Item("TENPO")
        lngKey1(1) = Row_Main.Item("TANTO")
        ' gdtbKyaku needs a two-column primary key in the order TENPO, TANTO, or Rows.Find throws.
        ' A missing customer row is not an error: the ratio falls through to 0.
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            ' The column value is converted implicitly to Decimal, so the D_KYAKU column must hold
            ' a number. A DBNull value would throw here.
            decKyaku = mdecRow.Item("D_KYAKU")
        End If

        ' Items per customer. Example: 150 pieces over 60 customers prints 2.5; "##0.0" rounds to
        ' one decimal, so 2.46 also prints 2.5. A zero count or zero customers stores the number 0
        ' instead of a formatted string. Or evaluates both sides, which does no harm here because
        ' neither side divides.
        If CDec(Row_Main.Item("D_KOSU")) = 0 Or decKyaku = 0 Then
            Me.Fields("D_SETRITU").Value = 0
        Else
            Me.Fields("D_SETRITU").Value = Format(CDec(Row_Main.Item("D_KOSU")) / decKyaku, "##0.0")
        End If
        ' Both amounts use the grouping mask. The ratio code below divides the raw column values,
        ' not this formatted text.
        Me.Fields("D_KINGAKU").Value = Format(Row_Main.Item("D_URKEI"), "###,###,##0")
        Me.Fields("ZD_KINGAKU").Value = Format(Row_Main.Item("ZD_URKEI"), "###,###,##0")

        ' The key is set again before each gdtbTenpoTotal lookup, although its value does not
        ' change within one row.
        lngIndex(0) = Row_Main.Item("TENPO")
        ' gdtbTenpoTotal is keyed on TENPO alone. Share of store sales: 250,000 against a store
        ' total of 1,000,000 prints 25.00%. A missing total row, or zero on either side, prints
        ' 0.00%.
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            ' Format(0, "###0.00") yields 0.00, so every fallback in this method prints 0.00%.
            Me.Fields("D_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            If CDec(Row_Main.Item("D_URKEI")) = 0 Or CDec(mdecRow.Item("D_URKEI")) = 0 Then
                Me.Fields("D_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                Me.Fields("D_KOUSEI").Value = Format(CDec(Row_Main.Item("D_URKEI")) / CDec(mdecRow.Item("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        ' Year-over-year ratio. Example: 1,100,000 this year against 1,000,000 last year prints
        ' 110.00%. Zero in either year prints 0.00% instead of dividing.
        If CDec(Row_Main.Item("D_URKEI")) = 0 Or CDec(Row_Main.Item("ZD_URKEI")) = 0 Then
            Me.Fields("D_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            Me.Fields("D_ZENNEN").Value = Format(CDec(Row_Main.Item("D_URKEI")) / CDec(Row_Main.Item("ZD_URKEI")) * 100, "###0.00") & "%"
        End If

        ' The weekly block repeats the daily steps with the W_ columns and the W_KYAKU customer
        ' count.
        Me.Fields("W_KOSU").Value = Format(Row_Main.Item("W_KOSU"), "###,###,##0")
        decKyaku = 0
        lngKey1(0) = Row_Main.Item("TENPO")
        lngKey1(1) = Row_Main.Item("TANTO")
        ' This lookup uses the same (TENPO, TANTO) key as the daily one and so finds the same
        ' gdtbKyaku row; only the column read from it differs.
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("W_KYAKU")
        End If

        ' The tests here use = 0, so a negative weekly count or customer number still divides and
        ' prints a ratio with a minus sign.
        If CDec(Row_Main.Item("W_KOSU")) = 0 Or decKyaku = 0 Then
            Me.Fields("W_SETRITU").Value = 0
        Else
            Me.Fields("W_SETRITU").Value = Format(CDec(Row_Main.Item("W_KOSU")) / decKyaku, "##0.0")
        End If
        Me.Fields("W_KINGAKU").Value = Format(Row_Main.Item("W_URKEI"), "###,###,##0")
        Me.Fields("ZW_KINGAKU").Value = Format(Row_Main.Item("ZW_URKEI"), "###,###,##0")

        lngIndex(0) = Row_Main.Item("TENPO")
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            Me.Fields("W_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            If CDec(Row_Main.Item("W_URKEI")) = 0 Or CDec(mdecRow.Item("W_URKEI")) = 0 Then
                Me.Fields("W_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                ' Example: a weekly amount of 100,000 against a store weekly total of 300,000
                ' prints 33.33%, rounded to two decimals by the mask.
                Me.Fields("W_KOUSEI").Value = Format(CDec(Row_Main.Item("W_URKEI")) / CDec(mdecRow.Item("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        ' Example: 90,000 this week against 100,000 a year earlier prints 90.00%.
        If CDec(Row_Main.Item("W_URKEI")) = 0 Or CDec(Row_Main.Item("ZW_URKEI")) = 0 Then
            Me.Fields("W_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            Me.Fields("W_ZENNEN").Value = Format(CDec(Row_Main.Item("W_URKEI")) / CDec(Row_Main.Item("ZW_URKEI")) * 100, "###0.00") & "%"
        End If

        ' The monthly block repeats the same steps with the M_ columns and M_KYAKU.
        Me.Fields("M_KOSU").Value = Format(Row_Main.Item("M_KOSU"), "###,###,##0")
        decKyaku = 0
        lngKey1(0) = Row_Main.Item("TENPO")
        lngKey1(1) = Row_Main.Item("TANTO")
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("M_KYAKU")
        End If
        If CDec(Row_Main.Item("M_KOSU")) = 0 Or decKyaku = 0 Then
            Me.Fields("M_SETRITU").Value = 0
        Else
            ' Example: 1,000 items over 400 customers prints 2.5.
            Me.Fields("M_SETRITU").Value = Format(CDec(Row_Main.Item("M_KOSU")) / decKyaku, "##0.0")
        End If
        Me.Fields("M_KINGAKU").Value = Format(Row_Main.Item("M_URKEI"), "###,###,##0")
        Me.Fields("ZM_KINGAKU").Value = Format(Row_Main.Item("ZM_URKEI"), "###,###,##0")

        ' The monthly share divides by the store's M_URKEI total from gdtbTenpoTotal.
        lngIndex(0) = Row_Main.Item("TENPO")
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            Me.Fields("M_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            If CDec(Row_Main.Item("M_URKEI")) = 0 Or CDec(mdecRow.Item("M_URKEI")) = 0 Then
                Me.Fields("M_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                Me.Fields("M_KOUSEI").Value = Format(CDec(Row_Main.Item("M_URKEI")) / CDec(mdecRow.Item("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        ' Example: 800,000 this month against 1,000,000 a year earlier prints 80.00%.
        If CDec(Row_Main.Item("M_URKEI")) = 0 Or CDec(Row_Main.Item("ZM_URKEI")) = 0 Then
            Me.Fields("M_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            Me.Fields("M_ZENNEN").Value = Format(CDec(Row_Main.Item("M_URKEI")) / CDec(Row_Main.Item("ZM_URKEI")) * 100, "###0.00") & "%"
        End If

        ' With no customer row, every count prints "0". The T* values are members plus
        ' non-members; for example, 40 members and 25 non-members print 65.
        lngKey1(0) = Row_Main.Item("TENPO")
        lngKey1(1) = Row_Main.Item("TANTO")
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            ' The missing-row path stores the string "0", the same kind of value as the formatted
            ' strings in the else branch.
            Me.Fields("KD_KYAKU").Value = "0"
            Me.Fields("HD_KYAKU").Value = "0"

            Me.Fields("KW_KYAKU").Value = "0"
            Me.Fields("HW_KYAKU").Value = "0"

            Me.Fields("KM_KYAKU").Value = "0"
            Me.Fields("HM_KYAKU").Value = "0"

            Me.Fields("TD_KYAKU").Value = "0"
            Me.Fields("TW_KYAKU").Value = "0"
            Me.Fields("TM_KYAKU").Value = "0"

        Else
            ' "#,##0" groups thousands, so 1234 prints 1,234. CDec throws if the column holds
            ' DBNull.
            Me.Fields("KD_KYAKU").Value = Format(CDec(mdecRow.Item("KD_KYAKU")), "#,##0")
            Me.Fields("HD_KYAKU").Value = Format(CDec(mdecRow.Item("HD_KYAKU")), "#,##0")

            Me.Fields("KW_KYAKU").Value = Format(CDec(mdecRow.Item("KW_KYAKU")), "#,##0")
            Me.Fields("HW_KYAKU").Value = Format(CDec(mdecRow.Item("HW_KYAKU")), "#,##0")

            Me.Fields("KM_KYAKU").Value = Format(CDec(mdecRow.Item("KM_KYAKU")), "#,##0")
            Me.Fields("HM_KYAKU").Value = Format(CDec(mdecRow.Item("HM_KYAKU")), "#,##0")

            ' Example: KD_KYAKU 40 and HD_KYAKU 25 print 65. The sum is taken on the raw values
            ' before formatting.
            Me.Fields("TD_KYAKU").Value = Format(CDec(mdecRow.Item("KD_KYAKU")) + CDec(mdecRow.Item("HD_KYAKU")), "#,##0")
            Me.Fields("TW_KYAKU").Value = Format(CDec(mdecRow.Item("KW_KYAKU")) + CDec(mdecRow.Item("HW_KYAKU")), "#,##0")
            Me.Fields("TM_KYAKU").Value = Format(CDec(mdecRow.Item("KM_KYAKU")) + CDec(mdecRow.Item("HM_KYAKU")), "#,##0")

        End If

        ' The index advances only after every field for this row is set, so an exception above
        ' leaves it on the same row.
        mintI = mintI + 1
        ' After the increment, mintI equals the number of rows fetched, so the bar reaches
        ' mintDetailMax, its maximum, on the last row.
        gcntFP.mcntFPintPbar(1) = mintI
        gcntFP.cntsubFP_Disp(6)
        ' EOF False tells the engine that this call produced a row, so it calls FetchData again
        ' for the next index.
        eArgs.EOF = False
    End Sub
    ''' <summary>
    ''' Member columns. Each period gets the same figures as the all-customer block. The share
    ''' divides by the store's all-customer total (D_URKEI, W_URKEI, M_URKEI), so member and
    ''' non-member shares are measured against the same store total.
    ''' </summary>
    Private Sub SubDetail_会員処理(ByVal Row_Main As DataRow)

        Dim mdecRow As DataRow
        Dim decKyaku As Decimal
        Dim lngKey As Object()
        ' lngIndex gets its single slot at declaration for the gdtbTenpoTotal key. lngKey gets its
        ' two slots through the ReDim below.
        Dim lngIndex(0) As Object

        ' Member item count, formatted with the same grouping mask as the all-customer count.
        Me.Fields("KD_KOSU").Value = Format(Row_Main.Item("KD_KOSU"), "###,###,##0")
        ReDim lngKey(1)
        decKyaku = 0
        lngKey(0) = Row_Main.Item("TENPO")
        lngKey(1) = Row_Main.Item("TANTO")
        ' The same (TENPO, TANTO) key as in FetchData, so this finds the salesperson's own
        ' gdtbKyaku row. The member daily customer count is read from KD_KYAKU.
        mdecRow = gdtbKyaku.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("KD_KYAKU")
        End If

        ' The daily checks and the monthly ratio to last year use <= 0, so negative values print 0.
        ' The other weekly and monthly checks below test only = 0 and still divide when a value is
        ' negative.
        If CDec(Row_Main.Item("KD_KOSU")) <= 0 Or decKyaku <= 0 Then
            Me.Fields("KD_SETRITU").Value = 0
        Else
            ' Example: 84 member items over 40 member customers prints 2.1.
            Me.Fields("KD_SETRITU").Value = Format(CDec(Row_Main.Item("KD_KOSU")) / decKyaku, "##0.0")
        End If
        ' Member amount and member previous-year amount. The ratios below divide the raw column
        ' values, not this text.
        Me.Fields("KD_KINGAKU").Value = Format(Row_Main.Item("KD_URKEI"), "###,###,##0")
        Me.Fields("KZD_KINGAKU").Value = Format(Row_Main.Item("KZD_URKEI"), "###,###,##0")

        lngIndex(0) = Row_Main.Item("TENPO")
        ' The store lookup finds the same gdtbTenpoTotal row that FetchData uses for the
        ' all-customer share.
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            Me.Fields("KD_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            ' The divisor is the store's all-customer daily total, not a member-only total.
            If CDec(Row_Main.Item("KD_URKEI")) <= 0 Or CDec(mdecRow.Item("D_URKEI")) <= 0 Then
                Me.Fields("KD_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                ' Example: member daily sales of 300,000 against a store daily total of 1,200,000
                ' print 25.00%.
                Me.Fields("KD_KOUSEI").Value = Format(CDec(Row_Main.Item("KD_URKEI")) / CDec(mdecRow.Item("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(Row_Main.Item("KD_URKEI")) <= 0 Or CDec(Row_Main.Item("KZD_URKEI")) <= 0 Then
            Me.Fields("KD_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            ' Example: 90,000 today against 100,000 a year earlier prints 90.00%. A zero or
            ' negative value on either side prints 0.00%.
            Me.Fields("KD_ZENNEN").Value = Format(CDec(Row_Main.Item("KD_URKEI")) / CDec(Row_Main.Item("KZD_URKEI")) * 100, "###0.00") & "%"
        End If

        ' The weekly member block reuses lngKey and lngIndex with the same values.
        Me.Fields("KW_KOSU").Value = Format(Row_Main.Item("KW_KOSU"), "###,###,##0")
        decKyaku = 0
        lngKey(0) = Row_Main.Item("TENPO")
        lngKey(1) = Row_Main.Item("TANTO")
        mdecRow = gdtbKyaku.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("KW_KYAKU")
        End If
        ' A negative weekly count or customer number passes these = 0 tests and divides, so the
        ' ratio prints with a minus sign.
        If CDec(Row_Main.Item("KW_KOSU")) = 0 Or decKyaku = 0 Then
            Me.Fields("KW_SETRITU").Value = 0
        Else
            Me.Fields("KW_SETRITU").Value = Format(CDec(Row_Main.Item("KW_KOSU")) / decKyaku, "##0.0")
        End If
        Me.Fields("KW_KINGAKU").Value = Format(Row_Main.Item("KW_URKEI"), "###,###,##0")
        Me.Fields("KZW_KINGAKU").Value = Format(Row_Main.Item("KZW_URKEI"), "###,###,##0")

        lngIndex(0) = Row_Main.Item("TENPO")
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            Me.Fields("KW_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            ' The weekly share divides by the store's all-customer weekly total, W_URKEI.
            If CDec(Row_Main.Item("KW_URKEI")) = 0 Or CDec(mdecRow.Item("W_URKEI")) = 0 Then
                Me.Fields("KW_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                ' Example: 50,000 in member sales over a weekly store total of 200,000 prints
                ' 25.00%. A member amount of -50,000 passes the = 0 test and prints -25.00%.
                Me.Fields("KW_KOUSEI").Value = Format(CDec(Row_Main.Item("KW_URKEI")) / CDec(mdecRow.Item("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(Row_Main.Item("KW_URKEI")) = 0 Or CDec(Row_Main.Item("KZW_URKEI")) = 0 Then
            Me.Fields("KW_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            ' Example: 120,000 this week over 100,000 a year earlier prints 120.00%.
            Me.Fields("KW_ZENNEN").Value = Format(CDec(Row_Main.Item("KW_URKEI")) / CDec(Row_Main.Item("KZW_URKEI")) * 100, "###0.00") & "%"
        End If

        ' The monthly member block reads KM_KOSU, KM_KYAKU and KM_URKEI.
        Me.Fields("KM_KOSU").Value = Format(Row_Main.Item("KM_KOSU"), "###,###,##0")
        decKyaku = 0
        lngKey(0) = Row_Main.Item("TENPO")
        lngKey(1) = Row_Main.Item("TANTO")
        mdecRow = gdtbKyaku.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("KM_KYAKU")
        End If
        ' The monthly items-per-customer test uses = 0, unlike the monthly ratio to last year
        ' further down.
        If CDec(Row_Main.Item("KM_KOSU")) = 0 Or decKyaku = 0 Then
            Me.Fields("KM_SETRITU").Value = 0
        Else
            Me.Fields("KM_SETRITU").Value = Format(CDec(Row_Main.Item("KM_KOSU")) / decKyaku, "##0.0")
        End If
        Me.Fields("KM_KINGAKU").Value = Format(Row_Main.Item("KM_URKEI"), "###,###,##0")
        Me.Fields("KZM_KINGAKU").Value = Format(Row_Main.Item("KZM_URKEI"), "###,###,##0")

        lngIndex(0) = Row_Main.Item("TENPO")
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            Me.Fields("KM_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            If CDec(Row_Main.Item("KM_URKEI")) = 0 Or CDec(mdecRow.Item("M_URKEI")) = 0 Then
                Me.Fields("KM_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                ' The divisor is the store's all-customer monthly total, M_URKEI.
                Me.Fields("KM_KOUSEI").Value = Format(CDec(Row_Main.Item("KM_URKEI")) / CDec(mdecRow.Item("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(Row_Main.Item("KM_URKEI")) <= 0 Or CDec(Row_Main.Item("KZM_URKEI")) <= 0 Then
            Me.Fields("KM_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            ' Example: 150,000 this month over 120,000 a year earlier prints 125.00%.
            Me.Fields("KM_ZENNEN").Value = Format(CDec(Row_Main.Item("KM_URKEI")) / CDec(Row_Main.Item("KZM_URKEI")) * 100, "###0.00") & "%"
        End If

    End Sub

    ''' <summary>
    ''' Non-member columns. This mirrors SubDetail_会員処理 over the H* columns, including its &lt;= 0
    ''' tests for the daily figures and the monthly ratio to last year.
    ''' </summary>
    Private Sub SubDetail_非会員処理(ByVal Row_Main As DataRow)

        Dim mdecRow As DataRow
        Dim decKyaku As Decimal
        Dim lngKey As Object()
        Dim lngIndex(0) As Object

        Me.Fields("HD_KOSU").Value = Format(Row_Main.Item("HD_KOSU"), "###,###,##0")
        ReDim lngKey(1)
        decKyaku = 0
        lngKey(0) = Row_Main.Item("TENPO")
        lngKey(1) = Row_Main.Item("TANTO")
        ' The same two-part key as the member lookup. The non-member daily customer count comes
        ' from HD_KYAKU.
        mdecRow = gdtbKyaku.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("HD_KYAKU")
        End If

        ' Zero or negative values on either side print 0 rather than dividing.
        If CDec(Row_Main.Item("HD_KOSU")) <= 0 Or decKyaku <= 0 Then
            Me.Fields("HD_SETRITU").Value = 0
        Else
            ' Example: 60 non-member items over 25 non-member customers prints 2.4.
            Me.Fields("HD_SETRITU").Value = Format(CDec(Row_Main.Item("HD_KOSU")) / decKyaku, "##0.0")
        End If
        Me.Fields("HD_KINGAKU").Value = Format(Row_Main.Item("HD_URKEI"), "###,###,##0")
        Me.Fields("HZD_KINGAKU").Value = Format(Row_Main.Item("HZD_URKEI"), "###,###,##0")

        lngIndex(0) = Row_Main.Item("TENPO")
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            Me.Fields("HD_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            ' The divisor is the store's all-customer daily total, the same one the member share
            ' uses.
            If CDec(Row_Main.Item("HD_URKEI")) <= 0 Or CDec(mdecRow.Item("D_URKEI")) <= 0 Then
                Me.Fields("HD_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                Me.Fields("HD_KOUSEI").Value = Format(CDec(Row_Main.Item("HD_URKEI")) / CDec(mdecRow.Item("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If
        ' Example: 40,000 today over 50,000 a year earlier prints 80.00%.
        If CDec(Row_Main.Item("HD_URKEI")) <= 0 Or CDec(Row_Main.Item("HZD_URKEI")) <= 0 Then
            Me.Fields("HD_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            Me.Fields("HD_ZENNEN").Value = Format(CDec(Row_Main.Item("HD_URKEI")) / CDec(Row_Main.Item("HZD_URKEI")) * 100, "###0.00") & "%"
        End If

        Me.Fields("HW_KOSU").Value = Format(Row_Main.Item("HW_KOSU"), "###,###,##0")

        decKyaku = 0
        lngKey(0) = Row_Main.Item("TENPO")
        lngKey(1) = Row_Main.Item("TANTO")
        mdecRow = gdtbKyaku.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("HW_KYAKU")
        End If
        ' The weekly test is = 0 only, so negative values still divide.
        If CDec(Row_Main.Item("HW_KOSU")) = 0 Or decKyaku = 0 Then
            Me.Fields("HW_SETRITU").Value = 0
        Else
            Me.Fields("HW_SETRITU").Value = Format(CDec(Row_Main.Item("HW_KOSU")) / decKyaku, "##0.0")
        End If
        Me.Fields("HW_KINGAKU").Value = Format(Row_Main.Item("HW_URKEI"), "###,###,##0")
        Me.Fields("HZW_KINGAKU").Value = Format(Row_Main.Item("HZW_URKEI"), "###,###,##0")

        lngIndex(0) = Row_Main.Item("TENPO")
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            Me.Fields("HW_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            ' The weekly non-member share is measured against W_URKEI, the store's all-customer
            ' weekly total.
            If CDec(Row_Main.Item("HW_URKEI")) = 0 Or CDec(mdecRow.Item("W_URKEI")) = 0 Then
                Me.Fields("HW_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                Me.Fields("HW_KOUSEI").Value = Format(CDec(Row_Main.Item("HW_URKEI")) / CDec(mdecRow.Item("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(Row_Main.Item("HW_URKEI")) = 0 Or CDec(Row_Main.Item("HZW_URKEI")) = 0 Then
            Me.Fields("HW_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            Me.Fields("HW_ZENNEN").Value = Format(CDec(Row_Main.Item("HW_URKEI")) / CDec(Row_Main.Item("HZW_URKEI")) * 100, "###0.00") & "%"
        End If

        Me.Fields("HM_KOSU").Value = Format(Row_Main.Item("HM_KOSU"), "###,###,##0")
        decKyaku = 0

        lngKey(0) = Row_Main.Item("TENPO")
        lngKey(1) = Row_Main.Item("TANTO")
        mdecRow = gdtbKyaku.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("HM_KYAKU")
        End If
        ' The monthly count test uses = 0, while the monthly ratio to last year below uses <= 0.
        If CDec(Row_Main.Item("HM_KOSU")) = 0 Or decKyaku = 0 Then
            Me.Fields("HM_SETRITU").Value = 0
        Else
            Me.Fields("HM_SETRITU").Value = Format(CDec(Row_Main.Item("HM_KOSU")) / decKyaku, "##0.0")
        End If
        Me.Fields("HM_KINGAKU").Value = Format(Row_Main.Item("HM_URKEI"), "###,###,##0")
        Me.Fields("HZM_KINGAKU").Value = Format(Row_Main.Item("HZM_URKEI"), "###,###,##0")

        lngIndex(0) = Row_Main.Item("TENPO")
        mdecRow = gdtbTenpoTotal.Rows.Find(lngIndex)
        If mdecRow Is Nothing Then
            Me.Fields("HM_KOUSEI").Value = Format(0, "###0.00") & "%"
        Else
            ' The divisor is M_URKEI from the store row, not a non-member total.
            If CDec(Row_Main.Item("HM_URKEI")) = 0 Or CDec(mdecRow.Item("M_URKEI")) = 0 Then
                Me.Fields("HM_KOUSEI").Value = Format(0, "###0.00") & "%"
            Else
                Me.Fields("HM_KOUSEI").Value = Format(CDec(Row_Main.Item("HM_URKEI")) / CDec(mdecRow.Item("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If
        ' Both monthly amounts must be positive to divide. For example, a previous-year value of
        ' -10,000 prints 0.00%.
        If CDec(Row_Main.Item("HM_URKEI")) <= 0 Or CDec(Row_Main.Item("HZM_URKEI")) <= 0 Then
            Me.Fields("HM_ZENNEN").Value = Format(0, "###0.00") & "%"
        Else
            Me.Fields("HM_ZENNEN").Value = Format(CDec(Row_Main.Item("HM_URKEI")) / CDec(Row_Main.Item("HZM_URKEI")) * 100, "###0.00") & "%"
        End If

    End Sub
    ''' <summary>
    ''' Runs for each detail row after FetchData has set its fields. The backslash in the bookmark
    ''' text makes a two-level outline entry: store first, then salesperson.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        'アウトラインへのデータ追加
        Me.Detail.AddBookmark("(店舗：" & lblH_TENPO_CD.Text & ")" & lblH_TENPO_NM.Text & _
                              "\(担当者：" & txtTANTO_CD.Text & ")" & txtTANTO_NM.Text)


        ' ゼブラモード
        If Me.mintゼブラ Mod 2 = 0 Then
            ' Example: after DataInitialize or a store footer sets the counter to 0, rows get
            ' WhiteSmoke, White, WhiteSmoke and so on, because even values are shaded.
            Me.Detail.BackColor = Color.WhiteSmoke
        Else
            Me.Detail.BackColor = Color.White
        End If
        ' The increment comes after the colour choice, so the value tested is the row's position
        ' counted from 0 since the last reset.
        Me.mintゼブラ = Me.mintゼブラ + 1
    End Sub
    ''' <summary>
    ''' Header captions come from entry 1 of gudt帳票ヘッダー項目Data. The fixed captions at the end
    ''' override three of them, so they must stay after the copy.
    ''' </summary>
    Private Sub subヘッダー項目設定処理()

        ' Entry 1 is the only caption set read in this method.
        Dim intI As Integer = 1                                            'データ取得用

        ' Captions 1 to 3 are copied as stored.
        Me.lblH1.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm1
        Me.lblH2.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm2
        Me.lblH3.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3
        ' lblH4 shows the date From textbox text as typed, without reformatting. lblH5 and lblH6
        ' below format integer dates instead.
        Me.lblH4.Text = gFrmプリント範囲.txt日付From.Text
        ' The week and month ranges are integers printed through the "0000/00/00" mask. For
        ' example, 12345678 prints as 1234/56/78.
        Me.lblH5.Text = Format(gobj日付管理.mintStart週日付, "0000/00/00") & "-" & Format(gobj日付管理.mintEnd週日付, "0000/00/00")
        ' The month range uses the same mask and the same START-END layout as the week range.
        Me.lblH6.Text = Format(gobj日付管理.mintStart月日付, "0000/00/00") & "-" & Format(gobj日付管理.mintEnd月日付, "0000/00/00")
        ' Captions 7 to 23 are copied one to one. Captions 9, 14 and 19 are replaced further down.
        Me.lblH7.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm7
        Me.lblH8.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm8
        Me.lblH9.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm9
        Me.lblH10.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm10
        Me.lblH11.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm11
        Me.lblH12.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm12
        Me.lblH13.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm13
        Me.lblH14.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm14
        Me.lblH15.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm15

        ' Captions 16 to 23 continue the same one-to-one copy from entry 1.
        Me.lblH16.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm16
        Me.lblH17.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm17
        Me.lblH18.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm18
        Me.lblH19.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm19
        Me.lblH20.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm20
        Me.lblH21.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm21
        Me.lblH22.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm22
        Me.lblH23.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm23

        ' These fixed captions replace the three copied above, so they must keep this position.
        Me.lblH9.Text = "点数"
        Me.lblH14.Text = "点数"
        Me.lblH19.Text = "点数"

        ' lblH31 to lblH33 receive no copied value and are set only by these fixed captions.
        Me.lblH31.Text = "客数"
        Me.lblH32.Text = "客数"
        Me.lblH33.Text = "客数"

    End Sub
    ''' <summary>
    ''' Store footer. The KOSU, KINGAKU and previous-year amount textboxes must already show numbers
    ''' when this runs, because their text is parsed back with CDec. CDec accepts thousands
    ''' separators but throws on empty or non-numeric text.
    ''' </summary>
    Private Sub GrpFTENPO_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFTENPO.Format

        Dim mdecRow As DataRow
        Dim decKyaku As Decimal
        ' lngKey has one slot for the gdtbTenpoTotal key and lngKey1 has two for the gdtbKyaku
        ' key. Both are reused in each of the three periods below.
        Dim lngKey(0) As Object

        Dim lngKey1(1) As Object

        decKyaku = 0

        ' The member and non-member subtotals are computed first. They read and write their own K
        ' and H textboxes, so the all-customer ratios below do not depend on them.
        Call SubTenpo_会員処理()

        Call SubTenpo_非会員処理()

        ' Footer customer lookups use the fixed salesperson key 9999999999999 rather than a real
        ' salesperson. Without a gdtbKyaku row for (mintTenpo, that key), every items-per-customer
        ' figure in this footer prints 0.0.
        lngKey1(0) = mintTenpo
        ' The literal exceeds the Integer range, so VB types it as Long before it is boxed into
        ' the key array.
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        ' A missing row leaves decKyaku at 0, which the next test turns into 0.0.
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("D_KYAKU")
        End If

        ' CDec reads the footer's item-count text back. For example, "1,200" becomes 1200, and
        ' with 480 customers the line below prints 2.5.
        If CDec(Me.txtTENPO_D_KOSU.Text) = 0 Or decKyaku = 0 Then
            ' The detail rows store the number 0 in this case, but the footer writes the text 0.0.
            Me.txtTENPO_D_SETRITU.Text = Format(0, "##0.0")
        Else
            Me.txtTENPO_D_SETRITU.Text = Format(CDec(Me.txtTENPO_D_KOSU.Text) / decKyaku, "##0.0")
        End If

        lngKey(0) = mintTenpo
        ' The store total row is found by mintTenpo alone, the same key the detail rows use for
        ' their share.
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_D_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            ' Both CDec conversions run even when the first value is zero, so both sources must
            ' hold numeric values.
            If CDec(Me.txtTENPO_D_KINGAKU.Text) = 0 Or CDec(mdecRow.Item("D_URKEI")) = 0 Then
                Me.txtTENPO_D_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                ' Example: "600,000" in txtTENPO_D_KINGAKU against a D_URKEI of 1,200,000 prints
                ' 50.00%.
                Me.txtTENPO_D_KOUSEI.Text = Format(CDec(Me.txtTENPO_D_KINGAKU.Text) / CDec(mdecRow.Item("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        ' This ratio uses only footer textboxes, with no table lookup. Both texts are parsed even
        ' when the first is zero, so both must be numeric.
        If CDec(Me.txtTENPO_D_KINGAKU.Text) = 0 Or CDec(Me.txtTENPO_ZD_KINGAKU.Text) = 0 Then
            Me.txtTENPO_D_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            ' Example: "550,000" over "500,000" prints 110.00%.
            Me.txtTENPO_D_ZENNEN.Text = Format(CDec(Me.txtTENPO_D_KINGAKU.Text) / CDec(Me.txtTENPO_ZD_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        ' The weekly block repeats the three daily steps with the W textboxes and the W_KYAKU and
        ' W_URKEI columns.
        decKyaku = 0
        lngKey1(0) = mintTenpo
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("W_KYAKU")
        End If
        ' As in the daily block, the tests use = 0, so negative footer text still divides.
        If CDec(Me.txtTENPO_W_KOSU.Text) = 0 Or decKyaku = 0 Then
            Me.txtTENPO_W_SETRITU.Text = Format(0, "##0.0")
        Else
            Me.txtTENPO_W_SETRITU.Text = Format(CDec(Me.txtTENPO_W_KOSU.Text) / decKyaku, "##0.0")
        End If

        lngKey(0) = mintTenpo
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_W_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            If CDec(Me.txtTENPO_W_KINGAKU.Text) = 0 Or CDec(mdecRow.Item("W_URKEI")) = 0 Then
                Me.txtTENPO_W_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                ' Example: "90,000" over a weekly store total of 360,000 prints 25.00%.
                Me.txtTENPO_W_KOUSEI.Text = Format(CDec(Me.txtTENPO_W_KINGAKU.Text) / CDec(mdecRow.Item("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(Me.txtTENPO_W_KINGAKU.Text) = 0 Or CDec(Me.txtTENPO_ZW_KINGAKU.Text) = 0 Then
            Me.txtTENPO_W_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            ' Example: "80,000" this week over "100,000" last year prints 80.00%.
            Me.txtTENPO_W_ZENNEN.Text = Format(CDec(Me.txtTENPO_W_KINGAKU.Text) / CDec(Me.txtTENPO_ZW_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        ' The monthly block repeats the same steps with the M textboxes and the M_KYAKU and
        ' M_URKEI columns.
        decKyaku = 0
        lngKey1(0) = mintTenpo
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("M_KYAKU")
        End If

        ' A zero monthly count or a missing customer row prints 0.0.
        If CDec(Me.txtTENPO_M_KOSU.Text) = 0 Or decKyaku = 0 Then
            Me.txtTENPO_M_SETRITU.Text = Format(0, "##0.0")
        Else
            Me.txtTENPO_M_SETRITU.Text = Format(CDec(Me.txtTENPO_M_KOSU.Text) / decKyaku, "##0.0")
        End If

        lngKey(0) = mintTenpo
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_M_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            If CDec(Me.txtTENPO_M_KINGAKU.Text) = 0 Or CDec(mdecRow.Item("M_URKEI")) = 0 Then
                Me.txtTENPO_M_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                ' Example: "2,000,000" over a monthly store total of 8,000,000 prints 25.00%.
                Me.txtTENPO_M_KOUSEI.Text = Format(CDec(Me.txtTENPO_M_KINGAKU.Text) / CDec(mdecRow.Item("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        If CDec(Me.txtTENPO_M_KINGAKU.Text) = 0 Or CDec(Me.txtTENPO_ZM_KINGAKU.Text) = 0 Then
            Me.txtTENPO_M_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            ' Example: "1,050,000" over "1,000,000" prints 105.00%.
            Me.txtTENPO_M_ZENNEN.Text = Format(CDec(Me.txtTENPO_M_KINGAKU.Text) / CDec(Me.txtTENPO_ZM_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        ' Restarts the zebra counter so that the next store's first detail row is shaded.
        mintゼブラ = 0
    End Sub
    ''' <summary>
    ''' Member subtotals in the store footer. Every test on the current amount uses &lt;= 0. The
    ''' previous-year divisor is tested with = 0 for daily and weekly and with &lt;= 0 for monthly,
    ''' so a negative daily or weekly previous-year amount still divides.
    ''' </summary>
    Private Sub SubTenpo_会員処理()
        Dim mdecRow As DataRow
        Dim decKyaku As Decimal
        Dim lngKey(0) As Object
        Dim lngKey1(1) As Object

        decKyaku = 0
        ' The same footer key as in GrpFTENPO_Format: mintTenpo with 9999999999999. The member
        ' counts come from its KD, KW and KM columns.
        lngKey1(0) = mintTenpo
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("KD_KYAKU")
        End If

        ' A negative count or customer number prints 0.0 here, because both tests use <= 0.
        If CDec(Me.txtTENPO_KD_KOSU.Text) <= 0 Or decKyaku <= 0 Then
            Me.txtTENPO_KD_SETRITU.Text = Format(0, "##0.0")
        Else
            ' Example: "300" member items over 120 member customers prints 2.5.
            Me.txtTENPO_KD_SETRITU.Text = Format(CDec(Me.txtTENPO_KD_KOSU.Text) / decKyaku, "##0.0")
        End If
        lngKey(0) = mintTenpo
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_KD_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            ' The share divides by the store's all-customer daily total, so the member and
            ' non-member footers measure against the same figure.
            If CDec(Me.txtTENPO_KD_KINGAKU.Text) <= 0 Or CDec(mdecRow.Item("D_URKEI")) <= 0 Then
                Me.txtTENPO_KD_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                ' Example: "250,000" over a store daily total of 1,000,000 prints 25.00%.
                Me.txtTENPO_KD_KOUSEI.Text = Format(CDec(Me.txtTENPO_KD_KINGAKU.Text) / CDec(mdecRow.Item("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If
        ' Example: a member amount of "100,000" with previous-year text "-50,000" passes both
        ' tests and prints -200.00%.
        If CDec(Me.txtTENPO_KD_KINGAKU.Text) <= 0 Or CDec(Me.txtTENPO_KZD_KINGAKU.Text) = 0 Then
            Me.txtTENPO_KD_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            Me.txtTENPO_KD_ZENNEN.Text = Format(CDec(Me.txtTENPO_KD_KINGAKU.Text) / CDec(Me.txtTENPO_KZD_KINGAKU.Text) * 100, "###0.00") & "%"
        End If
        decKyaku = 0
        lngKey1(0) = mintTenpo
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("KW_KYAKU")
        End If
        ' The weekly member tests use <= 0 throughout.
        If CDec(Me.txtTENPO_KW_KOSU.Text) <= 0 Or decKyaku <= 0 Then
            Me.txtTENPO_KW_SETRITU.Text = Format(0, "##0.0")
        Else
            Me.txtTENPO_KW_SETRITU.Text = Format(CDec(Me.txtTENPO_KW_KOSU.Text) / decKyaku, "##0.0")
        End If
        lngKey(0) = mintTenpo
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_KW_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            ' The weekly share uses the store's W_URKEI total.
            If CDec(Me.txtTENPO_KW_KINGAKU.Text) <= 0 Or CDec(mdecRow.Item("W_URKEI")) <= 0 Then
                Me.txtTENPO_KW_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                Me.txtTENPO_KW_KOUSEI.Text = Format(CDec(Me.txtTENPO_KW_KINGAKU.Text) / CDec(mdecRow.Item("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If
        ' Example: "60,000" over "50,000" prints 120.00%. A previous-year text of "0" prints
        ' 0.00%.
        If CDec(Me.txtTENPO_KW_KINGAKU.Text) <= 0 Or CDec(Me.txtTENPO_KZW_KINGAKU.Text) = 0 Then
            Me.txtTENPO_KW_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            Me.txtTENPO_KW_ZENNEN.Text = Format(CDec(Me.txtTENPO_KW_KINGAKU.Text) / CDec(Me.txtTENPO_KZW_KINGAKU.Text) * 100, "###0.00") & "%"
        End If
        decKyaku = 0
        lngKey1(0) = mintTenpo
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("KM_KYAKU")
        End If
        ' The monthly member block follows the same pattern with the KM textboxes and KM_KYAKU.
        If CDec(Me.txtTENPO_KM_KOSU.Text) <= 0 Or decKyaku <= 0 Then
            Me.txtTENPO_KM_SETRITU.Text = Format(0, "##0.0")
        Else
            Me.txtTENPO_KM_SETRITU.Text = Format(CDec(Me.txtTENPO_KM_KOSU.Text) / decKyaku, "##0.0")
        End If
        lngKey(0) = mintTenpo
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_KM_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            ' The monthly share uses the store's M_URKEI total.
            If CDec(Me.txtTENPO_KM_KINGAKU.Text) <= 0 Or CDec(mdecRow.Item("M_URKEI")) <= 0 Then
                Me.txtTENPO_KM_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                Me.txtTENPO_KM_KOUSEI.Text = Format(CDec(Me.txtTENPO_KM_KINGAKU.Text) / CDec(mdecRow.Item("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If
        ' Both monthly amounts must be positive to divide, so "-50,000" last year prints 0.00%.
        If CDec(Me.txtTENPO_KM_KINGAKU.Text) <= 0 Or CDec(Me.txtTENPO_KZM_KINGAKU.Text) <= 0 Then
            Me.txtTENPO_KM_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            Me.txtTENPO_KM_ZENNEN.Text = Format(CDec(Me.txtTENPO_KM_KINGAKU.Text) / CDec(Me.txtTENPO_KZM_KINGAKU.Text) * 100, "###0.00") & "%"
        End If
    End Sub
    ''' <summary>
    ''' Non-member subtotals. The same tests as SubTenpo_会員処理 apply to the H* textboxes.
    ''' </summary>
    Private Sub SubTenpo_非会員処理()
        Dim mdecRow As DataRow
        Dim decKyaku As Decimal
        Dim lngKey(0) As Object
        Dim lngKey1(1) As Object
        decKyaku = 0
        ' The same footer key as the member subtotals. The non-member counts come from the HD, HW
        ' and HM columns.
        lngKey1(0) = mintTenpo
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("HD_KYAKU")
        End If

        ' A zero or negative count, or a missing customer row, prints 0.0.
        If CDec(Me.txtTENPO_HD_KOSU.Text) <= 0 Or decKyaku <= 0 Then
            Me.txtTENPO_HD_SETRITU.Text = Format(0, "##0.0")
        Else
            ' Example: "150" non-member items over 60 non-member customers prints 2.5.
            Me.txtTENPO_HD_SETRITU.Text = Format(CDec(Me.txtTENPO_HD_KOSU.Text) / decKyaku, "##0.0")
        End If
        lngKey(0) = mintTenpo
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_HD_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            ' The divisor is the store's all-customer daily total, the same one SubTenpo_会員処理
            ' uses.
            If CDec(Me.txtTENPO_HD_KINGAKU.Text) <= 0 Or CDec(mdecRow.Item("D_URKEI")) <= 0 Then
                Me.txtTENPO_HD_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                Me.txtTENPO_HD_KOUSEI.Text = Format(CDec(Me.txtTENPO_HD_KINGAKU.Text) / CDec(mdecRow.Item("D_URKEI")) * 100, "###0.00") & "%"
            End If
        End If
        ' Only the current amount must be positive here. A negative previous-year text still
        ' divides and prints a negative percentage.
        If CDec(Me.txtTENPO_HD_KINGAKU.Text) <= 0 Or CDec(Me.txtTENPO_HZD_KINGAKU.Text) = 0 Then
            Me.txtTENPO_HD_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            Me.txtTENPO_HD_ZENNEN.Text = Format(CDec(Me.txtTENPO_HD_KINGAKU.Text) / CDec(Me.txtTENPO_HZD_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        decKyaku = 0
        lngKey1(0) = mintTenpo
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("HW_KYAKU")
        End If
        ' The weekly non-member tests use <= 0, as in the daily block.
        If CDec(Me.txtTENPO_HW_KOSU.Text) <= 0 Or decKyaku <= 0 Then
            Me.txtTENPO_HW_SETRITU.Text = Format(0, "##0.0")
        Else
            Me.txtTENPO_HW_SETRITU.Text = Format(CDec(Me.txtTENPO_HW_KOSU.Text) / decKyaku, "##0.0")
        End If
        lngKey(0) = mintTenpo
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_HW_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            ' The weekly share is measured against the store's W_URKEI.
            If CDec(Me.txtTENPO_HW_KINGAKU.Text) <= 0 Or CDec(mdecRow.Item("W_URKEI")) <= 0 Then
                Me.txtTENPO_HW_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                Me.txtTENPO_HW_KOUSEI.Text = Format(CDec(Me.txtTENPO_HW_KINGAKU.Text) / CDec(mdecRow.Item("W_URKEI")) * 100, "###0.00") & "%"
            End If
        End If

        ' Example: "45,000" over "50,000" prints 90.00%.
        If CDec(Me.txtTENPO_HW_KINGAKU.Text) <= 0 Or CDec(Me.txtTENPO_HZW_KINGAKU.Text) = 0 Then
            Me.txtTENPO_HW_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            Me.txtTENPO_HW_ZENNEN.Text = Format(CDec(Me.txtTENPO_HW_KINGAKU.Text) / CDec(Me.txtTENPO_HZW_KINGAKU.Text) * 100, "###0.00") & "%"
        End If

        decKyaku = 0
        lngKey1(0) = mintTenpo
        lngKey1(1) = 9999999999999
        mdecRow = gdtbKyaku.Rows.Find(lngKey1)
        If mdecRow Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = mdecRow.Item("HM_KYAKU")
        End If
        ' The monthly non-member items per customer print 0.0 unless both values are positive.
        If CDec(Me.txtTENPO_HM_KOSU.Text) <= 0 Or decKyaku <= 0 Then
            Me.txtTENPO_HM_SETRITU.Text = Format(0, "##0.0")
        Else
            Me.txtTENPO_HM_SETRITU.Text = Format(CDec(Me.txtTENPO_HM_KOSU.Text) / decKyaku, "##0.0")
        End If
        lngKey(0) = mintTenpo
        mdecRow = gdtbTenpoTotal.Rows.Find(lngKey)
        If mdecRow Is Nothing Then
            Me.txtTENPO_HM_KOUSEI.Text = Format(0, "###0.00") & "%"
        Else
            ' The monthly share is measured against the store's M_URKEI.
            If CDec(Me.txtTENPO_HM_KINGAKU.Text) <= 0 Or CDec(mdecRow.Item("M_URKEI")) <= 0 Then
                Me.txtTENPO_HM_KOUSEI.Text = Format(0, "###0.00") & "%"
            Else
                Me.txtTENPO_HM_KOUSEI.Text = Format(CDec(Me.txtTENPO_HM_KINGAKU.Text) / CDec(mdecRow.Item("M_URKEI")) * 100, "###0.00") & "%"
            End If
        End If
        ' Both monthly amounts must be positive. Otherwise the ratio prints 0.00%.
        If CDec(Me.txtTENPO_HM_KINGAKU.Text) <= 0 Or CDec(Me.txtTENPO_HZM_KINGAKU.Text) <= 0 Then
            Me.txtTENPO_HM_ZENNEN.Text = Format(0, "###0.00") & "%"
        Else
            Me.txtTENPO_HM_ZENNEN.Text = Format(CDec(Me.txtTENPO_HM_KINGAKU.Text) / CDec(Me.txtTENPO_HZM_KINGAKU.Text) * 100, "###0.00") & "%"
        End If
    End Sub
    '''*****************************************************************************************
    '''　機能：検索条件設定処理
    '''*****************************************************************************************
    Private Sub sub検索条件設定処理()

        ' Fills the condition area of the header. It collects the printable conditions, orders
        ' them by POSY, assigns them to label slots in that order, then shows the ticked options.
        Dim dtbSort As DataTable
        ' A fresh table, so the column adds in subdtbTitle_New_Set cannot collide with existing
        ' columns.
        Dim dtbTitle As New DataTable
        Dim intJ As Integer
        ' DataView sort strings default to ascending, so the lowest POSY lands in slot 0 and
        ' prints first.
        Dim strSort As String = " POSY "

        Call subdtbTitle_New_Set(dtbTitle)
        ' Starting at -1 lets Sub検索条件格納 raise intJ before each add, so intJ always ends as the
        ' last row's index.
        intJ = -1
        Call Sub検索条件格納(dtbTitle, intJ)

        '表示位置順に並べ替え
        Dim dtvTitle As DataView = dtbTitle.DefaultView
        ' Sorting a DataView leaves the table's Rows collection in insertion order. The sorted
        ' rows are therefore copied into a clone, because Sub検索条件設定 reads Rows(index) and needs
        ' them physically in POSY order.
        dtbSort = dtbTitle.Clone()
        dtvTitle.Sort = strSort
        Dim drvRow As DataRowView
        ' Each view row is imported in sorted order, so dtbSort's row index equals the print slot.
        For Each drvRow In dtvTitle
            dtbSort.ImportRow(drvRow.Row)
        Next
        ' The unsorted table is emptied. From here dtbTitle refers to the sorted clone, which has
        ' the same number of rows, so intJ stays a valid upper bound.
        dtbTitle.Clear()
        dtbTitle = dtbSort
        ' intJ is the index of the last condition row added, or -1 when none was stored. At -1 the
        ' loop in Sub検索条件設定 runs zero times and every condition label stays as laid out.
        Call Sub検索条件設定(dtbTitle, intJ)
        ' Only the local reference is dropped. The labels have already received their text.
        dtbTitle = Nothing

        ' Each ticked option prints its group box name and option name two spaces apart. Both
        ' options read entry 1 of gudtチェックボックス項目Data.
        With gFrmプリント範囲
            ' Each box is checked on its own, so zero, one or both option lines can appear.
            If .chk1_1.Checked Then
                Dim intI As Integer = 1
                Me.lbl11.Visible = True
                ' Space(2) puts two spaces between the group box name and the first option name.
                ' lbl11 stays hidden unless chk1_1 is ticked.
                Me.lbl11.Text = gudtチェックボックス項目Data(intI).mstrGbxNm & Space(2) & gudtチェックボックス項目Data(intI).mstrchkNm1
            End If
            ' chk1_2 prints the second option name, mstrchkNm2, in lbl12, after the same group box
            ' name.
            If .chk1_2.Checked Then
                Dim intI As Integer = 1
                Me.lbl12.Visible = True
                Me.lbl12.Text = gudtチェックボックス項目Data(intI).mstrGbxNm & Space(2) & gudtチェックボックス項目Data(intI).mstrchkNm2
            End If
        End With

    End Sub
    ''' <summary>
    ''' Builds the condition table's columns. The defaults of "" and 0 let rows that never set TO or
    ''' TOFLAG still convert through CStr and CInt in Sub検索条件設定, and TOFLAG 0 hides the To label.
    ''' Clear removes rows only, so the table passed in must not already have these columns, or
    ''' Columns.Add throws on the duplicate name.
    ''' </summary>
    Private Sub subdtbTitle_New_Set(ByRef dtbtitle As DataTable)

        ' Clear removes rows only. On the new table passed by sub検索条件設定処理 there are none yet.
        dtbtitle.Clear()
        dtbtitle.Columns.Add("NAME", GetType(String))
        ' POSY is an Integer column, so the DataView sort is numeric and 10 sorts after 9.
        dtbtitle.Columns.Add("POSY", GetType(Integer))
        dtbtitle.Columns.Add("FROM", GetType(String))
        dtbtitle.Columns.Add("TO", GetType(String))
        ' TOFLAG receives mintToTxtFlag unchanged, and Sub検索条件設定 shows the To side only when it
        ' equals 1.
        dtbtitle.Columns.Add("TOFLAG", GetType(Integer))

        dtbtitle.Columns("NAME").DefaultValue = ""
        dtbtitle.Columns("POSY").DefaultValue = 0
        dtbtitle.Columns("FROM").DefaultValue = ""
        dtbtitle.Columns("TO").DefaultValue = ""
        dtbtitle.Columns("TOFLAG").DefaultValue = 0

    End Sub
    ''' <summary>
    ''' intJ goes up by one for every row added and ends as the last row's index. It is ByRef so the
    ''' caller gets the upper bound for Sub検索条件設定.
    ''' </summary>
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)

        ' dtrRow is rebuilt with NewRow for each condition, so no values carry over from one row
        ' to the next.
        Dim dtrRow As DataRow

        ' Visits item slots 1 to 20 of gFrmプリント範囲.gudt項目Data. Each visited case turns its slot
        ' into zero, one or two condition rows from the slot's name, POSY and flags and the
        ' matching From and To textboxes.
        For intI As Integer = 1 To 20
            With gFrmプリント範囲.gudt項目Data(intI)
                Select Case intI
                    Case 1
                        ' Not applies to the whole comparison, because = binds tighter than Not.
                        ' The store row is added when the item is flagged or gintIni処理店舗 is
                        ' anything but 99999. TO and TOFLAG are filled only in the 99999 case, so
                        ' otherwise only the From value prints.
                        If .mintFlag = 1 Or Not gintIni処理店舗 = 99999 Then
                            ' intJ is raised before the row is built, so after the first stored
                            ' row it is 0, that row's index.
                            intJ = intJ + 1
                            ' NewRow starts from the column defaults, so any column not assigned
                            ' below keeps "" or 0.
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            ' Asterisks are removed from the item name before it is printed.
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            ' The From value is the store textbox text as typed, not reformatted.
                            dtrRow("FROM") = gFrmプリント範囲.txt店舗From.Text
                            If gintIni処理店舗 = 99999 Then
                                dtrRow("TO") = gFrmプリント範囲.txt店舗To.Text
                                dtrRow("TOFLAG") = .mintToTxtFlag
                            End If
                            ' Rows.Add appends in loop order. The later POSY sort, not this loop,
                            ' decides where the row prints.
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                        ' Flags 10 and 11 print 自由選択 with no range. TOFLAG 0 keeps the To side
                        ' hidden.
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            ' A flag of 10 or 11 together with a gintIni処理店舗 other than 99999 adds
                            ' this row as well as the store row above. The two rows share one POSY
                            ' and take two label slots.
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = "自由選択"
                            dtrRow("TO") = ""
                            dtrRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 2
                        ' This item depends on the form's label visibility, not on mintFlag.
                        If gFrmプリント範囲.lbl年月.Visible Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            ' The year-month item copies both textboxes and its To flag whenever
                            ' it is added.
                            dtrRow("FROM") = gFrmプリント範囲.txt年月From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt年月To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 3
                        ' From here on, an item prints a range only when mintFlag is exactly 1.
                        ' Any other value adds no row, except where a 10/11 branch follows.
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt日付From.Text
                            ' When the To box is hidden, TO and TOFLAG keep their defaults, so
                            ' only the start date prints.
                            If gFrmプリント範囲.txt日付To.Visible Then
                                dtrRow("TO") = gFrmプリント範囲.txt日付To.Text
                                dtrRow("TOFLAG") = .mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 4
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            ' Both ends of the range are copied as typed, and mintToTxtFlag
                            ' decides whether the To end prints.
                            dtrRow("FROM") = gFrmプリント範囲.txt大分類From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt大分類To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 5
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt分類From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt分類To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 6
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt部門From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt部門To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                        ' Flag 1 and flags 10/11 are distinct values, so this item adds at most
                        ' one of its two rows.
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = "自由選択"
                            dtrRow("TO") = ""
                            dtrRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 7
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt仕入先From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt仕入先To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = "自由選択"
                            dtrRow("TO") = ""
                            dtrRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 8
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txtメーカーFrom.Text
                            dtrRow("TO") = gFrmプリント範囲.txtメーカーTo.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = "自由選択"
                            dtrRow("TO") = ""
                            dtrRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 9
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt商品From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt商品To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 10
                        ' Items 10 to 20 follow the same flag-1 pattern, each with its own pair of
                        ' range textboxes.
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt得意先From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt得意先To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 11
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt担当者From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt担当者To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 12
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txtクラスFrom.Text
                            dtrRow("TO") = gFrmプリント範囲.txtクラスTo.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 13
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt委託From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt委託To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 14
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txtレポートFrom.Text
                            dtrRow("TO") = gFrmプリント範囲.txtレポートTo.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 15
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txtレジFrom.Text
                            dtrRow("TO") = gFrmプリント範囲.txtレジTo.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 16
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt品番From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt品番to.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 17
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txtカラーFrom.Text
                            dtrRow("TO") = gFrmプリント範囲.txtカラーTo.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 18
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txtサイズFrom.Text
                            dtrRow("TO") = gFrmプリント範囲.txtサイズTo.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 19
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt季節From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt季節To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = "自由選択"
                            dtrRow("TO") = ""
                            dtrRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 20
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt年月日From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt年月日To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 21
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt年月日２From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt年月日２To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 22
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt年月日３From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt年月日３To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                    Case 23
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            dtrRow = dtbTitle.NewRow
                            dtrRow("POSY") = .mintPosY
                            dtrRow("NAME") = Replace(.mstrName, "*", "")
                            dtrRow("FROM") = gFrmプリント範囲.txt年月日４From.Text
                            dtrRow("TO") = gFrmプリント範囲.txt年月日４To.Text
                            dtrRow("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(dtrRow)
                        End If
                End Select
            End With
        Next

    End Sub
    ''' <summary>
    ''' Copies condition rows 0 to intmax into label slots in row order: index 0 goes to lbl1 and
    ''' its partners, index 9 to lbl10. Labels are only made visible here, never hidden, so a slot
    ''' without a row keeps its designed visibility.
    ''' </summary>
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)

        ' The loop always starts at the first sorted row.
        Dim intStart As Integer = 0

        ' Only indexes 0 to 9 have a label set (lbl1 to lbl10). Rows beyond the tenth are read but
        ' not printed.
        For intI As Integer = intStart To intmax
            ' intmax must be below the row count or Rows(intI) throws. The caller passes intJ, the
            ' last stored row's index.
            Dim dtrRow As DataRow = dtbTitle.Rows(intI)
            Select Case intI
                ' TOFLAG 1 shows the から label and the upper bound. Otherwise only the name and the
                ' From value print.
                Case 0
                    ' CInt succeeds on every row because TOFLAG defaults to 0. Only exactly 1
                    ' shows the から label and the upper bound.
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl1Kara.Visible = True
                        Me.lbl1To.Visible = True
                        Me.lbl1To.Text = CStr(dtrRow("TO"))
                    End If
                    ' The name and From labels are shown for every stored row, even when FROM
                    ' holds the empty default.
                    Me.lbl1.Visible = True
                    Me.lbl1From.Visible = True
                    ' CStr on the string columns copies their text, with "" where a row never set
                    ' a value.
                    Me.lbl1.Text = CStr(dtrRow("NAME"))
                    Me.lbl1From.Text = CStr(dtrRow("FROM"))
                Case 1
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl2Kara.Visible = True
                        Me.lbl2To.Visible = True
                        Me.lbl2To.Text = CStr(dtrRow("TO"))
                    End If
                    Me.lbl2.Visible = True
                    Me.lbl2From.Visible = True
                    Me.lbl2.Text = CStr(dtrRow("NAME"))
                    Me.lbl2From.Text = CStr(dtrRow("FROM"))
                Case 2
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl3Kara.Visible = True
                        Me.lbl3To.Visible = True
                        Me.lbl3To.Text = CStr(dtrRow("TO"))
                    End If
                    Me.lbl3.Visible = True
                    Me.lbl3From.Visible = True
                    Me.lbl3.Text = CStr(dtrRow("NAME"))
                    Me.lbl3From.Text = CStr(dtrRow("FROM"))
                Case 3
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl4Kara.Visible = True
                        Me.lbl4To.Visible = True
                        Me.lbl4To.Text = CStr(dtrRow("TO"))
                    End If
                    Me.lbl4.Visible = True
                    Me.lbl4From.Visible = True
                    Me.lbl4.Text = CStr(dtrRow("NAME"))
                    Me.lbl4From.Text = CStr(dtrRow("FROM"))
                Case 4
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl5Kara.Visible = True
                        Me.lbl5To.Visible = True
                        Me.lbl5To.Text = CStr(dtrRow("TO"))
                    End If
                    Me.lbl5.Visible = True
                    Me.lbl5From.Visible = True
                    Me.lbl5.Text = CStr(dtrRow("NAME"))
                    Me.lbl5From.Text = CStr(dtrRow("FROM"))
                Case 5
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl6Kara.Visible = True
                        Me.lbl6To.Visible = True
                        Me.lbl6To.Text = CStr(dtrRow("TO"))
                    End If
                    Me.lbl6.Visible = True
                    Me.lbl6From.Visible = True
                    Me.lbl6.Text = CStr(dtrRow("NAME"))
                    Me.lbl6From.Text = CStr(dtrRow("FROM"))
                Case 6
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl7Kara.Visible = True
                        Me.lbl7To.Visible = True
                        Me.lbl7To.Text = CStr(dtrRow("TO"))
                    End If
                    Me.lbl7.Visible = True
                    Me.lbl7From.Visible = True
                    Me.lbl7.Text = CStr(dtrRow("NAME"))
                    Me.lbl7From.Text = CStr(dtrRow("FROM"))
                Case 7
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl8Kara.Visible = True
                        Me.lbl8To.Visible = True
                        Me.lbl8To.Text = CStr(dtrRow("TO"))
                    End If
                    Me.lbl8.Visible = True
                    Me.lbl8From.Visible = True
                    Me.lbl8.Text = CStr(dtrRow("NAME"))
                    Me.lbl8From.Text = CStr(dtrRow("FROM"))
                Case 8
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl9Kara.Visible = True
                        Me.lbl9To.Visible = True
                        Me.lbl9To.Text = CStr(dtrRow("TO"))
                    End If
                    Me.lbl9.Visible = True
                    Me.lbl9From.Visible = True
                    Me.lbl9.Text = CStr(dtrRow("NAME"))
                    Me.lbl9From.Text = CStr(dtrRow("FROM"))
                Case 9
                    If CInt(dtrRow("TOFLAG")) = 1 Then
                        Me.lbl10Kara.Visible = True
                        Me.lbl10To.Visible = True
                        Me.lbl10To.Text = CStr(dtrRow("TO"))
                    End If
                    ' The tenth slot is the last one with labels. Any further row index matches no
                    ' case.
                    Me.lbl10.Visible = True
                    Me.lbl10From.Visible = True
                    Me.lbl10.Text = CStr(dtrRow("NAME"))
                    Me.lbl10From.Text = CStr(dtrRow("FROM"))
            End Select
        Next

    End Sub

End Class
