' Builds three in-memory DataTables, fills them from the detail rows of gFrm集計明細.gudtOutTable_1,
' and turns the non-member figures into CSV fields. gdtbMain holds quantity and sales per store
' and staff, gdtbKyaku holds customer counts per store and staff, and gdtbTenpoTotal holds sales
' per store for day, week and month. The three _Set methods must run before any rows are fed in,
' because Rows.Find needs the primary keys they set. subdtbData_To_dtbMain_Syori passes each
' detail row to subRowData_Syori, which loads the shared gItemData and then inserts or updates
' rows under the row's own store, under store 99999, or both. SubCSV_非会員処理 reads gdtbMain rows
' together with the filled gdtbKyaku and gdtbTenpoTotal, so those tables must be complete before
' the CSV is written.
Option Strict Off
Option Explicit On

Partial Public Class mFrmSK2130
    Inherits System.Windows.Forms.Form

    '******************************************************************************
    '機能      :   非会員の集計値をCSV行に追加する
    '
    '引数      :   IN/OUT strData     出力する行データ
    '              IN     Row         集計テーブルの１Row
    '
    '******************************************************************************
    Private Sub SubCSV_非会員処理(ByRef strData As String, ByVal Row As DataRow)
        ' Appends 18 comma-terminated fields to strData: day (HD), week (HW) and month (HM), each
        ' with customer count, quantity, quantity per customer, sales, share of store sales (%)
        ' and ratio to last year (%). strData is ByRef, so the caller's line grows in place, and
        ' every field, including the last, ends with a comma.
        Dim lngKYAKU As Decimal
        Dim ObjKey(0) As Object
        Dim objKey2(1) As Object
        Dim DWrow As DataRow
        lngKYAKU = 0
        objKey2(0) = Row("TENPO")
        objKey2(1) = Row("TANTO")

                ' Customer counts come from gdtbKyaku on the composite (TENPO, TANTO) key, so the
                ' key array holds both values in that column order. A missing row means zero
                ' customers.
                DWrow = gdtbKyaku.Rows.Find(objKey2)
                If (DWrow Is Nothing) Then
                    strData = strData & "0" & ","            '客数
                Else
                    ' The "0" format rounds the decimal customer count to a whole number, for
                    ' example 12.4 becomes "12".
                    strData = strData & Format(CDec(DWrow.Item("HD_KYAKU")), "0") & ","
                End If
                strData = strData & Row.Item("HD_KOSU").ToString & ","           '販売個数
                objKey2(0) = Row("TENPO")
                objKey2(1) = Row("TANTO")
                DWrow = gdtbKyaku.Rows.Find(objKey2)
                If (DWrow Is Nothing) Then
                    lngKYAKU = 0
                Else
                    lngKYAKU = CDec(DWrow.Item("HD_KYAKU"))
                End If
                ' The day ratio is zero when the quantity is zero or negative, or when the
                ' customer count is exactly zero, which also covers a missing customer row. The
                ' zero path writes a bare "0", not "0.0".
                If (CDec(Row("HD_KOSU")) <= 0 Or lngKYAKU = 0) Then
                    strData = strData & 0 & ","               '個数／客数
                Else
                    ' Example: HD_KOSU 30 and HD_KYAKU 12 give 30 / 12 = 2.5, written as "2.5".
                    strData = strData & Format((CDec(Row("HD_KOSU")) / lngKYAKU), "##0.0") & ","
                End If
                strData = strData & Row.Item("HD_URKEI").ToString & ","          '売上金額
                ObjKey(0) = Row("TENPO")
                ' gdtbTenpoTotal is keyed on TENPO alone, so a one-element key is used. For the
                ' all-store row (TENPO 99999) this finds the 99999 total that subRowData_Syori
                ' builds for types 7 to 9.
                DWrow = gdtbTenpoTotal.Rows.Find(ObjKey)
                If (DWrow Is Nothing) Then                '店計対象日の売上計が０の時、
                    strData = strData & Format(0, "###0.00") & ","      '売上構成比(%)
                ElseIf (CDec(Row("HD_URKEI")) <= 0 Or CDec(DWrow.Item("D_URKEI")) <= 0) Then
                    strData = strData & Format(0, "###0.00") & ","      '売上構成比(%)
                Else
                    ' Example: HD_URKEI 2500 against a store day total D_URKEI of 10000 gives 2500
                    ' / 10000 * 100 = "25.00".
                    strData = strData & Format(((CDec(Row("HD_URKEI")) / CDec(DWrow.Item("D_URKEI"))) * 100), "###0.00") & ","      '売上構成比(%)
                End If
                If (CDec(Row("HD_URKEI")) <= 0 Or CDec(Row("HZD_URKEI")) <= 0) Then
                    strData = strData & Format(0, "###0.00") & ","             '対前年比(%)
                Else
                    ' Example: HD_URKEI 2500 against last year's HZD_URKEI 2000 gives 2500 / 2000
                    ' * 100 = "125.00". Either value at zero or below writes "0.00" instead.
                    strData = strData & Format(((CDec(Row("HD_URKEI")) / CDec(Row("HZD_URKEI"))) * 100), "###0.00") & ","      '対前年比(%)
                End If
                ' The week block repeats the day layout using the HW_ columns, gdtbKyaku.HW_KYAKU
                ' and gdtbTenpoTotal.W_URKEI.
                objKey2(0) = Row("TENPO")
                objKey2(1) = Row("TANTO")
                DWrow = gdtbKyaku.Rows.Find(objKey2)
                If (DWrow Is Nothing) Then
                    strData = strData & "0" & ","            '客数
                Else
                    strData = strData & Format(CDec(DWrow.Item("HW_KYAKU")), "0") & ","
                End If
                strData = strData & Row.Item("HW_KOSU").ToString & ","           '販売個数
                lngKYAKU = 0
                objKey2(0) = Row("TENPO")
                objKey2(1) = Row("TANTO")
                DWrow = gdtbKyaku.Rows.Find(objKey2)
                If (DWrow Is Nothing) Then
                    lngKYAKU = 0
                Else
                    lngKYAKU = CDec(DWrow.Item("HW_KYAKU"))
                End If
                ' For week, a customer count of zero or below gives a zero ratio.
                If (CDec(Row("HW_KOSU")) <= 0 Or lngKYAKU <= 0) Then
                    strData = strData & 0 & ","            '個数／客数
                Else
                    strData = strData & Format((CDec(Row("HW_KOSU")) / lngKYAKU), "##0.0") & ","
                End If
                strData = strData & Row.Item("HW_URKEI").ToString & ","          '売上金額
                ObjKey(0) = Row("TENPO")
                DWrow = gdtbTenpoTotal.Rows.Find(ObjKey)
                If (DWrow Is Nothing) Then
                    strData = strData & Format(0, "###0.00") & ","      '売上構成比(%)
                ElseIf (CDec(Row("HW_URKEI")) <= 0 Or CDec(DWrow.Item("W_URKEI")) = 0) Then                '売上計対象日計が0の時、
                    strData = strData & Format(0, "###0.00") & ","      '売上構成比(%)
                Else
                    strData = strData & Format(((CDec(Row("HW_URKEI")) / CDec(DWrow.Item("W_URKEI"))) * 100), "###0.00") & ","      '売上構成比(%)
                End If
                If (CDec(Row("HW_URKEI")) <= 0 Or CDec(Row("HZW_URKEI")) <= 0) Then
                    strData = strData & Format(0, "###0.00") & ","             '対前年比(%)
                Else
                    strData = strData & Format(((CDec(Row("HW_URKEI")) / CDec(Row("HZW_URKEI"))) * 100), "###0.00") & ","      '対前年比(%)
                End If
                ' The month block repeats the same layout using the HM_ columns,
                ' gdtbKyaku.HM_KYAKU and gdtbTenpoTotal.M_URKEI.
                objKey2(0) = Row("TENPO")
                objKey2(1) = Row("TANTO")
                DWrow = gdtbKyaku.Rows.Find(objKey2)
                If (DWrow Is Nothing) Then
                    strData = strData & "0" & ","            '客数
                Else
                    strData = strData & Format(CDec(DWrow.Item("HM_KYAKU")), "0") & ","
                End If
                strData = strData & Row.Item("HM_KOSU").ToString & ","           '販売個数
                lngKYAKU = 0
                objKey2(0) = Row("TENPO")
                objKey2(1) = Row("TANTO")
                DWrow = gdtbKyaku.Rows.Find(objKey2)
                If (DWrow Is Nothing) Then
                    lngKYAKU = 0
                Else
                    lngKYAKU = CDec(DWrow.Item("HM_KYAKU"))
                End If
                If (CDec(Row("HM_KOSU")) <= 0 Or lngKYAKU <= 0) Then
                    strData = strData & 0 & ","            '個数／客数
                Else
                    strData = strData & Format((CDec(Row("HM_KOSU")) / lngKYAKU), "##0.0") & ","
                End If
                strData = strData & Row.Item("HM_URKEI").ToString & ","          '売上金額
                ObjKey(0) = Row("TENPO")
                DWrow = gdtbTenpoTotal.Rows.Find(ObjKey)
                If (DWrow Is Nothing) Then
                    strData = strData & Format(0, "###0.00") & ","      '売上構成比(%)
                ElseIf (CDec(Row("HM_URKEI")) <= 0 Or CDec(DWrow.Item("M_URKEI")) = 0) Then
                    strData = strData & Format(0, "###0.00") & ","      '売上構成比(%)
                Else
                    strData = strData & Format(((CDec(Row("HM_URKEI")) / CDec(DWrow.Item("M_URKEI"))) * 100), "###0.00") & ","      '売上構成比(%)
                End If
                ' Month ratio to last year uses HZM_URKEI as the denominator. For example, 3000
                ' against 2400 gives "125.00".
                If (CDec(Row("HM_URKEI")) <= 0 Or CDec(Row("HZM_URKEI")) <= 0) Then
                    strData = strData & Format(0, "###0.00") & ","             '対前年比(%)
                Else
                    strData = strData & Format(((CDec(Row("HM_URKEI")) / CDec(Row("HZM_URKEI"))) * 100), "###0.00") & ","      '対前年比(%)
                End If
    End Sub

    '===============================================================================
    '
    '   機能：計算用データテーブル初期設定
    '
    '   戻値：なし
    '
    '   引数：なし
    '
    '===============================================================================
    Private Sub subMainDataTable_Set()

        ' Holds the two key columns, so the primary key is the pair (TENPO, TANTO) in that order.
        ' Every Find on gdtbMain must pass its values in this order.
        Dim ObjKey(1) As DataColumn

        ' Clear removes rows but not columns. The Columns.Add calls below would raise a
        ' duplicate-name error if this method ran a second time on a table that already has them.
        gdtbMain.Clear()                                    ' データテーブルのクリア

        ' プライマリキー項目の設定
        ObjKey(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        ObjKey(1) = gdtbMain.Columns.Add("TANTO", GetType(Long))

        ' デフォルト０をセット
        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.Columns("TANTO").DefaultValue = 0
        ' Setting the primary key is what lets subRowData_Syori call gdtbMain.Rows.Find. It also
        ' makes Rows.Add reject a second row with the same store and staff.
        gdtbMain.PrimaryKey = ObjKey                        ' プライマリキーの設定

        ' Every measure column defaults to 0, so a row made by NewRow starts at zero in every
        ' column. The CDec reads in the CSV method then never meet DBNull on such rows.
        gdtbMain.Columns.Add("D_KOSU", GetType(Decimal))
        gdtbMain.Columns("D_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("D_URKEI", GetType(Decimal))
        gdtbMain.Columns("D_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("W_KOSU", GetType(Decimal))
        gdtbMain.Columns("W_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("W_URKEI", GetType(Decimal))
        gdtbMain.Columns("W_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("M_KOSU", GetType(Decimal))
        gdtbMain.Columns("M_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("M_URKEI", GetType(Decimal))
        gdtbMain.Columns("M_URKEI").DefaultValue = 0

        ' The Z columns hold last-year figures. HZD_URKEI, HZW_URKEI and HZM_URKEI are the
        ' denominators of the ratio-to-last-year fields in SubCSV_非会員処理.
        gdtbMain.Columns.Add("ZD_KOSU", GetType(Decimal))
        gdtbMain.Columns("ZD_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("ZD_URKEI", GetType(Decimal))
        gdtbMain.Columns("ZD_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("ZW_KOSU", GetType(Decimal))
        gdtbMain.Columns("ZW_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("ZW_URKEI", GetType(Decimal))
        gdtbMain.Columns("ZW_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("ZM_KOSU", GetType(Decimal))
        gdtbMain.Columns("ZM_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("ZM_URKEI", GetType(Decimal))
        gdtbMain.Columns("ZM_URKEI").DefaultValue = 0

        '  売上計（客）
        gdtbMain.Columns.Add("KD_KOSU", GetType(Decimal))
        ' The columns follow one naming pattern: an optional K or H group prefix, then D, W, M,
        ' ZD, ZW or ZM for the period, then KOSU or URKEI. With the two keys this gives 38
        ' columns.
        gdtbMain.Columns("KD_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("KD_URKEI", GetType(Decimal))
        gdtbMain.Columns("KD_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("KW_KOSU", GetType(Decimal))
        gdtbMain.Columns("KW_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("KW_URKEI", GetType(Decimal))
        gdtbMain.Columns("KW_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("KM_KOSU", GetType(Decimal))
        gdtbMain.Columns("KM_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("KM_URKEI", GetType(Decimal))
        gdtbMain.Columns("KM_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("KZD_KOSU", GetType(Decimal))
        gdtbMain.Columns("KZD_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("KZD_URKEI", GetType(Decimal))
        gdtbMain.Columns("KZD_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("KZW_KOSU", GetType(Decimal))
        gdtbMain.Columns("KZW_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("KZW_URKEI", GetType(Decimal))
        gdtbMain.Columns("KZW_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("KZM_KOSU", GetType(Decimal))
        gdtbMain.Columns("KZM_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("KZM_URKEI", GetType(Decimal))
        gdtbMain.Columns("KZM_URKEI").DefaultValue = 0

        '  売上計（非会員）
        gdtbMain.Columns.Add("HD_KOSU", GetType(Decimal))
        ' The H group is the one read by SubCSV_非会員処理: HD_, HW_ and HM_ supply the current figures
        ' and HZD_, HZW_ and HZM_ supply last year's.
        gdtbMain.Columns("HD_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("HD_URKEI", GetType(Decimal))
        gdtbMain.Columns("HD_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("HW_KOSU", GetType(Decimal))
        gdtbMain.Columns("HW_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("HW_URKEI", GetType(Decimal))
        gdtbMain.Columns("HW_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("HM_KOSU", GetType(Decimal))
        gdtbMain.Columns("HM_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("HM_URKEI", GetType(Decimal))
        gdtbMain.Columns("HM_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("HZD_KOSU", GetType(Decimal))
        gdtbMain.Columns("HZD_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("HZD_URKEI", GetType(Decimal))
        gdtbMain.Columns("HZD_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("HZW_KOSU", GetType(Decimal))
        gdtbMain.Columns("HZW_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("HZW_URKEI", GetType(Decimal))
        gdtbMain.Columns("HZW_URKEI").DefaultValue = 0

        gdtbMain.Columns.Add("HZM_KOSU", GetType(Decimal))
        gdtbMain.Columns("HZM_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("HZM_URKEI", GetType(Decimal))
        gdtbMain.Columns("HZM_URKEI").DefaultValue = 0

    End Sub

    '===============================================================================
    '
    '   機能：計算用客数テーブル初期設定
    '
    '   戻値：なし
    '
    '   引数：なし
    '
    '===============================================================================
    Private Sub subKyakuDataTable_Set()

        Dim ObjKey(1) As DataColumn

        ' Same rule as gdtbMain: Clear keeps the columns, so the adds below must only happen once
        ' per table.
        gdtbKyaku.Clear()                                   ' データテーブルのクリア

        ' プライマリキー項目の設定
        ObjKey(0) = gdtbKyaku.Columns.Add("TENPO", GetType(Integer))
        ObjKey(1) = gdtbKyaku.Columns.Add("TANTO", GetType(Long))

        ' デフォルト０をセット
        gdtbKyaku.Columns("TENPO").DefaultValue = 0
        gdtbKyaku.Columns("TANTO").DefaultValue = 0
        ' The key matches gdtbMain's (TENPO, TANTO), so the CSV method can look up customer counts
        ' with the same store and staff values as the row it is formatting.
        gdtbKyaku.PrimaryKey = ObjKey                       ' プライマリキーの設定

        '  全体数字
        gdtbKyaku.Columns.Add("D_KYAKU", GetType(Decimal))
        ' Each group has five count columns (D, W, M, K, Y). SubCSV_非会員処理 reads only HD_KYAKU,
        ' HW_KYAKU and HM_KYAKU.
        gdtbKyaku.Columns("D_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("W_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("W_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("M_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("M_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("K_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("K_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("Y_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("Y_KYAKU").DefaultValue = 0

        '  会員
        gdtbKyaku.Columns.Add("KD_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("KD_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("KW_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("KW_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("KM_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("KM_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("KK_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("KK_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("KY_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("KY_KYAKU").DefaultValue = 0

        '  非会員
        gdtbKyaku.Columns.Add("HD_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("HD_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("HW_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("HW_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("HM_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("HM_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("HK_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("HK_KYAKU").DefaultValue = 0
        gdtbKyaku.Columns.Add("HY_KYAKU", GetType(Decimal))
        gdtbKyaku.Columns("HY_KYAKU").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Creates the per-store sales totals, keyed on TENPO only. These totals are the denominators
    ''' of the share-of-sales percentages in SubCSV_非会員処理.
    ''' </summary>
    Private Sub subTenpoTotalDataTable_Set()

        gdtbTenpoTotal.Clear()                                   ' データテーブルのクリア

        ' プライマリキー項目の設定
        Dim ObjKey(0) As DataColumn

        ObjKey(0) = gdtbTenpoTotal.Columns.Add("TENPO", GetType(Integer))
        ' デフォルト０をセット
        gdtbTenpoTotal.Columns("TENPO").DefaultValue = 0
        ' With a one-column key, Find takes a one-element array, as in the ObjKey(0) lookups in
        ' the CSV method.
        gdtbTenpoTotal.PrimaryKey = ObjKey
        '  全体数字
        gdtbTenpoTotal.Columns.Add("D_URKEI", GetType(Decimal))
        gdtbTenpoTotal.Columns("D_URKEI").DefaultValue = 0
        gdtbTenpoTotal.Columns.Add("W_URKEI", GetType(Decimal))
        gdtbTenpoTotal.Columns("W_URKEI").DefaultValue = 0
        gdtbTenpoTotal.Columns.Add("M_URKEI", GetType(Decimal))
        gdtbTenpoTotal.Columns("M_URKEI").DefaultValue = 0

    End Sub
    '-----------------------------------------------------------------------------------
    '   各明細データをテーブルへセットする
    '
    '   引数     intType()       1  : 当日
    '                            2  : 当週
    '                            3  : 当月
    '                            4  : 前年当日 
    '                            5  : 前年累積
    '                            6  : 前年当月 
    '
    '-----------------------------------------------------------------------------------
    Private Sub subdtbData_To_dtbMain_Syori(ByVal Type As Integer)
        ' Types 1 to 9 are handled, although the header lists only 1 to 6. Any other value falls
        ' through the Select and adds nothing.
        Dim intROWSU As Integer
        Dim intLOOP As Integer

        ' Every case walks the same source table, gFrm集計明細.gudtOutTable_1. Which period a row
        ' counts toward is decided only by the type number passed on to subRowData_Syori.
        Select Case Type
            Case 1
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(1, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
            Case 2
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(2, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
            Case 3
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(3, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
            Case 4
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(4, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
            Case 5
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(5, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
            Case 6
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(6, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
            Case 7
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(7, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
            Case 8
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(8, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
            Case 9
                intROWSU = gFrm集計明細.gudtOutTable_1.Rows.Count
                For intLOOP = 0 To intROWSU - 1 Step 1
                    subRowData_Syori(9, gFrm集計明細.gudtOutTable_1.Rows(intLOOP))
                Next
        End Select
    End Sub

    '-----------------------------------------------------------------------------------
    '   各明細テーブルの１ROWをもらって集計テーブルへ加算する
    '
    '   引数     :  intTYpe    1: 当日
    '                          2: 当週
    '                          3: 当月
    '                          4: 前年当日
    '                          5: 前年当週
    '                          6: 前年当月

    '             dROW        明細テーブルの１Row
    '-----------------------------------------------------------------------------------
    '・5/14 開設店、解約日により、属性が変わる可能性があるため
    '  分岐キー直前での属性（分岐キー変更可能属性も含む）を値ファイル
    '  に退避してしまう仕組みを解除
    Private Sub subRowData_Syori(ByVal intTYpe As Integer, ByVal dROW As DataRow)

        ' obj1 is the (TENPO, TANTO) key for gdtbMain, and obj2 is the TENPO-only key for
        ' gdtbTenpoTotal.
        Dim obj1(1) As Object       ' キー
        Dim obj2(0) As Object
        Dim ROW As DataRow          ' 一致レコード格納用

        '-- データセット
        gItemData.intTENPO = dROW.Item("GTENPO")        ' 店舗
        ' gItemData is shared state. subMain_Insert and subMain_Update read the store, staff and
        ' amounts from it rather than from parameters, so it must be loaded before they are
        ' called.
        gItemData.lngTanto = CInt(dROW.Item("GTANTO"))      ' 担当
        gItemData.lngKYAKU = gFncKMF_Check(dROW.Item("GKAYKU"))     '客コード（4桁：3桁変換用）1:全店、客コード（1～4)

        '  1: 当日
        '  2: 当週
        '  3: 当月
        '  4: 前年当日 
        '  5: 前年累積
        '  6: 前年当月 
        '  累積（7: 売上計（客）当日, 8: 売上計（非会員)  当日,  9：売上計（非会員 + 会員)  当日他
        '　⇒　すでに集計テーブルにセット済み
        If intTYpe >= 1 And intTYpe <= 6 Then
            ' Quantity is taken only for types 1 to 6. For types 7 to 9 only the sales amount is
            ' read from the row.
            gItemData.decKosu = dROW.Item("URIALL_KOSU")     '当日、当週、当月、前年当日、前年当月
        End If
        gItemData.decUrkei = dROW.Item("URIALL_URKEI")

        '   当日、当週、当月
        If gblnItemTenpo Then   '-- 対象店舗が個別指定
            '-----  データが一致するレコードの検索
            obj1(0) = gItemData.intTENPO
            obj1(1) = gItemData.lngTanto
            ' A miss creates a new row through subMain_Insert, and a hit accumulates into the
            ' existing row, so each (store, staff) pair has exactly one row.
            ROW = gdtbMain.Rows.Find(obj1)
            If ROW Is Nothing Then      '※デフォルトは書き込みnothing
                '-- 新規レコード作成＆集計テーブルに追加書き込み
                subMain_Insert(intTYpe)
            Else
                '-- 既存レコード検索ヒット（更新）
                subMain_Update(intTYpe, ROW)
            End If
            '-- 店計処理 (累積処理は一本化 7が4と6が3と同じ）
            If intTYpe >= 7 And intTYpe <= 9 Then
                ' Only types 7 to 9 feed the store totals, which are keyed on the store alone, so
                ' rows for all staff of a store add into one total.
                obj2(0) = gItemData.intTENPO
                ROW = gdtbTenpoTotal.Rows.Find(obj2)
                If ROW Is Nothing Then
                    '-- 新規レコード作成＆集計テーブルに追加書き込み
                    subTenpoTotal_Insert(intTYpe)
                Else
                    '-- 既存レコード検索ヒット（更新）
                    subTenpoTotal_Update(intTYpe, ROW)
                End If
            End If
        End If

        If gblnAllTenpo Then   '-- 対象店舗が全体
            ' When both flags are set, the same detail row is counted twice: once under its own
            ' store above, and once under the all-store key 99999 here. Overwriting the shared
            ' intTENPO is why the individual-store block must run first.
            gItemData.intTENPO = 99999

            '-----  データが一致するレコードの検索
            obj1(0) = gItemData.intTENPO
            obj1(1) = gItemData.lngTanto
            ROW = gdtbMain.Rows.Find(obj1)
            If ROW Is Nothing Then      '※デフォルトは書き込みnothing
                '-- 新規レコード作成＆集計テーブルに追加書き込み
                subMain_Insert(intTYpe)
            Else
                '-- 既存レコード検索ヒット（更新）
                subMain_Update(intTYpe, ROW)
            End If
            '-- 店計処理 (累積処理は一本化 7が4と6が3と同じ）
            If intTYpe >= 7 And intTYpe <= 9 Then
                obj2(0) = gItemData.intTENPO
                ROW = gdtbTenpoTotal.Rows.Find(obj2)
                If ROW Is Nothing Then
                    '-- 新規レコード作成＆集計テーブルに追加書き込み
                    subTenpoTotal_Insert(intTYpe)
                Else
                    '-- 既存レコード検索ヒット（更新）
                    subTenpoTotal_Update(intTYpe, ROW)
                End If
            End If
        End If
    End Sub

    '-----------------------------------------------------------------------------------
    '   新規データをテーブルへ書き込む
    '
    '   引数     intType()   1  : 当日
    '                        2  : 当週
    '                        3  : 当月
    '                        4  : 前年当日 
    '                        5  : 前年累積
    '                        6  : 前年当月 
    '
    '-----------------------------------------------------------------------------------
    Private Sub subMain_Insert(ByVal intType As Integer)

        Dim ROW As DataRow          ' 一致レコード格納用

        ' NewRow fills every column with its default of 0, so subMain_Update can add amounts to
        ' zeros rather than nulls.
        ROW = gdtbMain.NewRow       ' 新規レコード作成

        '-- 新規レコード作成時に加工データを集計ワークテーブルにセット
        ROW.Item("TENPO") = gItemData.intTENPO
        ' The key values and the amounts are set before the row is added to the table at the end.
        ' This method is called only after Find has missed, since adding a second row with the
        ' same (TENPO, TANTO) key would violate the primary key.
        ROW.Item("TANTO") = gItemData.lngTanto

        '-- キー以外のデータセット
        subMain_Update(intType, ROW)

        '-- データセットしたレコードを集計テーブルに追加
        gdtbMain.Rows.Add(ROW)
    End Sub

End Class
