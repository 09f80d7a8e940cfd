' Builds the item-level CSV export. fncCSV_Write_Item walks the rows of gdtbMain, builds one
' comma-separated line for each store/staff row and passes it to gobjCommDB.pfcCSV_Write_Item,
' stopping at the first failed write. Fields are positional: store and staff columns, then the
' member block from SubCSV_会員処理, the non-member block from SubCSV_非会員処理, then the overall D, W and
' M blocks; the helpers append to the same string by reference. Customer counts come from
' gdtbKyaku, keyed by store and staff, and store totals from gdtbTenpoTotal, keyed by store, so
' both tables need those primary keys before this runs. Option Strict Off is what allows Object
' column values to be assigned directly to Decimal variables below.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports clsCommDB

Imports DataDynamics.ActiveReports


Imports SK2130.ModSK2130_Main
Imports cls共通処理.mdl共通処理

Partial Public Class mFrmSK2130
    Inherits Form

#Region "CSVファイル作成処理（項目版）"
    ''' <summary>
    ''' Returns True once every row has been written, including when gdtbMain is empty and the loop
    ''' never runs. Returns False after the first failed write, once the message lookup below has
    ''' run.
    ''' </summary>
    Function fncCSV_Write_Item() As Boolean

        Dim Row As DataRow
        Dim RowKyaku As DataRow
        Dim decKyaku As Decimal
        Dim intLoopCnt As Integer = 0
        ' keys must list TENPO then TANTO, matching the order of gdtbKyaku's two-column primary
        ' key, because Rows.Find matches by position; keysTotal holds only the store code for
        ' gdtbTenpoTotal.
        Dim keys(1) As Object
        Dim keysTotal(0) As Object

        decKyaku = 0

        '****************************************
        '*   画面の設定.
        '****************************************
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intLoopCnt

        fncCSV_Write_Item = True

        For Each Row In gdtbMain.Rows

            intLoopCnt += 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intLoopCnt
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            Dim strData As String = ""

            ' TENPO 99999 marks the store-total row. It gets an empty code column and the fixed
            ' label instead of a name lookup.
            If CInt(Row.Item("TENPO")) = 99999 Then
                strData &= ","
                strData &= "店舗合計,"
            Else
                strData &= Row.Item("TENPO").ToString & ","
                strData &= gFnc店舗名称取得(Row.Item("TENPO")) & ","
            End If

            ''コード
            strData &= Row.Item("TANTO").ToString & ","

            ''担当者名称
            strData &= gFnc担当者名称取得(Row.Item("TANTO")) & ","

            ''会員客数
            ''前年対比
            ''前前年対比
            SubCSV_会員処理(strData, Row)

            ''非会員客数
            ''前年対比
            ''前前年対比
            SubCSV_非会員処理(strData, Row)

            ' Three blocks with column prefixes D, W and M follow. Each appends six fields:
            ' customers, item count, count per customer, sales total, share of the store total and
            ' ratio to the Z-prefixed comparison sales.
            keys(0) = Row.Item("TENPO")
            keys(1) = Row.Item("TANTO")
            ' When no customer row exists for this store and staff, the customer column is written
            ' as 0.
            RowKyaku = gdtbKyaku.Rows.Find(keys)
            If RowKyaku Is Nothing Then
                strData &= "0,"
            Else
                ' Format "0" drops the fraction, so 12.6 customers is written as "13".
                strData &= Format(CType(RowKyaku.Item("D_KYAKU"), Decimal), "0") & ","
            End If

            '総本数
            strData &= Row.Item("D_KOSU").ToString & ","

            keys(0) = Row.Item("TENPO")
            keys(1) = Row.Item("TANTO")
            ' This repeats the lookup with the same keys, so decKyaku equals the count just
            ' written, or 0 when there is no row.
            RowKyaku = gdtbKyaku.Rows.Find(keys)
            If RowKyaku Is Nothing Then
                decKyaku = 0
            Else
                ' Implicit Object-to-Decimal assignment, allowed by Option Strict Off.
                decKyaku = RowKyaku.Item("D_KYAKU")
            End If

            '客一人当り
            If CDec(Row.Item("D_KOSU")) = 0 Or decKyaku = 0 Then
                ' The zero guard avoids division by zero. This case writes a bare "0", not "0.0".
                strData &= 0 & ","
            Else
                ' Example: 25 items over 10 customers gives 2.5, written as "2.5".
                strData &= Format(CDec(Row.Item("D_KOSU")) / decKyaku, "##0.0") & ","
            End If

            '売上高計
            strData &= Row.Item("D_URKEI").ToString & ","

            keysTotal(0) = Row.Item("TENPO")
            ' The lookup is by store only, so every staff row of a store divides by the same store
            ' total.
            RowKyaku = gdtbTenpoTotal.Rows.Find(keysTotal)
            ''構成比
            If RowKyaku Is Nothing Then
                ' With no total row for the store, the share is written as "0.00".
                strData &= Format(0, "###0.00") & ","
            ElseIf CDec(Row.Item("D_URKEI")) = 0 Or CDec(RowKyaku.Item("D_URKEI")) = 0 Then
                strData &= Format(0, "###0.00") & ","
            Else
                ' Example: 30000 over a store total of 120000 gives 25, written as "25.00". Or
                ' evaluates both sides, so both sales columns must hold numeric values.
                strData &= Format(CDec(Row.Item("D_URKEI")) / CDec(RowKyaku.Item("D_URKEI")) * 100, "###0.00") & ","
            End If

            ''ZD_前年対比
            If CDec(Row.Item("D_URKEI")) = 0 Or CDec(Row.Item("ZD_URKEI")) = 0 Then
                strData &= Format(0, "###0.00") & ","
            Else
                ' Example: 110000 against a comparison value of 100000 gives "110.00". A zero on
                ' either side writes "0.00".
                strData &= Format(CDec(Row.Item("D_URKEI")) / CDec(Row.Item("ZD_URKEI")) * 100, "###0.00") & ","
            End If

            ''------------------------
            keys(0) = Row.Item("TENPO")
            keys(1) = Row.Item("TANTO")
            RowKyaku = gdtbKyaku.Rows.Find(keys)
            If RowKyaku Is Nothing Then
                strData &= "0,"
            Else
                strData &= Format(CType(RowKyaku.Item("W_KYAKU"), Decimal), "0") & ","
            End If


            '総本数
            strData &= Row.Item("W_KOSU").ToString & ","


            ' The W block repeats the D steps using the W_ and ZW_ columns and the W totals.
            decKyaku = 0
            keys(0) = Row.Item("TENPO")
            keys(1) = Row.Item("TANTO")
            RowKyaku = gdtbKyaku.Rows.Find(keys)
            If RowKyaku Is Nothing Then
                decKyaku = 0
            Else
                decKyaku = RowKyaku.Item("W_KYAKU")
            End If

            '客一人当り
            If CDec(Row.Item("W_KOSU")) = 0 Or decKyaku = 0 Then
                strData &= 0 & ","
            Else
                strData &= Format(CDec(Row.Item("W_KOSU")) / decKyaku, "##0.0") & ","
            End If

            '売上高計
            strData &= Row.Item("W_URKEI").ToString & ","

            keysTotal(0) = Row.Item("TENPO")
            RowKyaku = gdtbTenpoTotal.Rows.Find(keysTotal)
            ''構成比
            If RowKyaku Is Nothing Then
                strData &= Format(0, "###0.00") & ","
            ElseIf CDec(Row.Item("W_URKEI")) = 0 Or CDec(RowKyaku.Item("W_URKEI")) = 0 Then
                strData &= Format(0, "###0.00") & ","
            Else
                ' The denominator is the store's W_URKEI total from gdtbTenpoTotal.
                strData &= Format(CDec(Row.Item("W_URKEI")) / CDec(RowKyaku.Item("W_URKEI")) * 100, "###0.00") & ","
            End If

            ''ZD_前年対比
            If CDec(Row.Item("W_URKEI")) = 0 Or CDec(Row.Item("ZW_URKEI")) = 0 Then
                strData &= Format(0, "###0.00") & ","
            Else
                strData &= Format(CDec(Row.Item("W_URKEI")) / CDec(Row.Item("ZW_URKEI")) * 100, "###0.00") & ","
            End If

            ''----------------
            keys(0) = Row.Item("TENPO")
            keys(1) = Row.Item("TANTO")
            RowKyaku = gdtbKyaku.Rows.Find(keys)
            If RowKyaku Is Nothing Then
                strData &= "0,"
            Else
                strData &= Format(CType(RowKyaku.Item("M_KYAKU"), Decimal), "0") & ","
            End If


            '総本数
            strData &= Row.Item("M_KOSU").ToString & ","


            ' The M block repeats the same steps with the M_ and ZM_ columns.
            decKyaku = 0
            keys(0) = Row.Item("TENPO")
            keys(1) = Row.Item("TANTO")
            RowKyaku = gdtbKyaku.Rows.Find(keys)
            If RowKyaku Is Nothing Then
                decKyaku = 0
            Else
                decKyaku = RowKyaku.Item("M_KYAKU")
            End If

            '客一人当り
            If CDec(Row.Item("M_KOSU")) = 0 Or decKyaku = 0 Then
                strData &= 0 & ","
            Else
                strData &= Format(CDec(Row.Item("M_KOSU")) / decKyaku, "##0.0") & ","
            End If

            '売上高計
            strData &= Row.Item("M_URKEI").ToString & ","

            keysTotal(0) = Row.Item("TENPO")
            RowKyaku = gdtbTenpoTotal.Rows.Find(keysTotal)
            ''構成比
            If RowKyaku Is Nothing Then
                strData &= Format(0, "###0.00") & ","
            ElseIf CDec(Row.Item("M_URKEI")) = 0 Or CDec(RowKyaku.Item("M_URKEI")) = 0 Then
                strData &= Format(0, "###0.00") & ","
            Else
                ' Example: M sales of 5000 against a store M total of 20000 gives "25.00".
                strData &= Format(CDec(Row.Item("M_URKEI")) / CDec(RowKyaku.Item("M_URKEI")) * 100, "###0.00") & ","
            End If

            ''ZD_前年対比
            If CDec(Row.Item("M_URKEI")) = 0 Or CDec(Row.Item("ZM_URKEI")) = 0 Then
                strData &= Format(0, "###0.00") & ","
            Else
                strData &= Format(CDec(Row.Item("M_URKEI")) / CDec(Row.Item("ZM_URKEI")) * 100, "###0.00") & ","
            End If

            ' The finished line ends with a trailing comma, because every field appends one.
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then

            Else
                With gobjCommDB
                    ' The error message is shown only if fetching message 20/20 succeeds; the
                    ' function returns False either way.
                    If .FncGET_MSG(20, 20) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                ' Rows after the failing one are not processed.
                fncCSV_Write_Item = False
                Exit Function
            End If
        Next

    End Function
#End Region

    ''' <summary>
    ''' Appends the member columns to the caller's string through ByRef, as three blocks with KD, KW
    ''' and KM prefixes of six fields each, 18 in all. The order of the appends fixes the CSV column
    ''' positions. Most guards here use &lt;= 0, so negative member values are written as 0 instead
    ''' of being divided.
    ''' </summary>
    Private Sub SubCSV_会員処理(ByRef strData As String, ByVal Row As DataRow)

        Dim decKyaku As Decimal
        Dim keys(1) As Object
        Dim keysTotal(0) As Object

        decKyaku = 0

        keys(0) = Row.Item("TENPO")
        keys(1) = Row.Item("TANTO")
        Dim RowKyaku As DataRow = gdtbKyaku.Rows.Find(keys)
        If RowKyaku Is Nothing Then
            strData &= "0,"
        Else
            ' The member customer count comes from the same gdtbKyaku row as the overall counts,
            ' read from its KD_KYAKU column.
            strData &= Format(CType(RowKyaku.Item("KD_KYAKU"), Decimal), "0") & ","
        End If

        '総本数
        strData &= Row.Item("KD_KOSU").ToString & ","


        keys(0) = Row.Item("TENPO")
        keys(1) = Row.Item("TANTO")
        RowKyaku = gdtbKyaku.Rows.Find(keys)
        If RowKyaku Is Nothing Then
            decKyaku = 0
        Else
            ' The lookup is the same as above; a missing row leaves decKyaku at 0, which the guard
            ' turns into a "0" output.
            decKyaku = RowKyaku.Item("KD_KYAKU")
        End If

        '客一人当り
        If CDec(Row.Item("KD_KOSU")) <= 0 Or decKyaku = 0 Then
            ' In this block, only a zero customer count is caught; a negative KD_KOSU also writes
            ' "0".
            strData &= 0 & ","
        Else
            strData &= Format(CDec(Row.Item("KD_KOSU")) / decKyaku, "##0.0") & ","
        End If

        '売上高計
        strData &= Row.Item("KD_URKEI").ToString & ","


        keysTotal(0) = Row.Item("TENPO")
        RowKyaku = gdtbTenpoTotal.Rows.Find(keysTotal)
        ''構成比
        If RowKyaku Is Nothing Then
            strData &= Format(0, "###0.00") & ","
        ElseIf CDec(Row.Item("KD_URKEI")) <= 0 Or CDec(RowKyaku.Item("D_URKEI")) <= 0 Then
            strData &= Format(0, "###0.00") & ","
        Else
            ' The member share divides by the store's overall D_URKEI total. Example: 6000 member
            ' sales over 120000 gives "5.00".
            strData &= Format(CDec(Row.Item("KD_URKEI")) / CDec(RowKyaku.Item("D_URKEI")) * 100, "###0.00") & ","
        End If

        ''ZD_前年対比
        If CDec(Row.Item("KD_URKEI")) <= 0 Or CDec(Row.Item("KZD_URKEI")) <= 0 Then
            strData &= Format(0, "###0.00") & ","
        Else
            ' The member comparison ratio uses KZD_URKEI. Example: 9000 against 12000 gives
            ' "75.00".
            strData &= Format(CDec(Row.Item("KD_URKEI")) / CDec(Row.Item("KZD_URKEI")) * 100, "###0.00") & ","
        End If

        '--------------------
        keys(0) = Row.Item("TENPO")
        keys(1) = Row.Item("TANTO")
        RowKyaku = gdtbKyaku.Rows.Find(keys)
        If RowKyaku Is Nothing Then
            strData &= "0,"
        Else
            strData &= Format(CType(RowKyaku.Item("KW_KYAKU"), Decimal), "0") & ","
        End If

        '総本数
        strData &= Row.Item("KW_KOSU").ToString & ","


        ' From here, the customer guard also treats a negative count as zero.
        decKyaku = 0
        keys(0) = Row.Item("TENPO")
        keys(1) = Row.Item("TANTO")
        RowKyaku = gdtbKyaku.Rows.Find(keys)
        If RowKyaku Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = RowKyaku.Item("KW_KYAKU")
        End If

        '客一人当り
        If CDec(Row.Item("KW_KOSU")) <= 0 Or decKyaku <= 0 Then
            strData &= 0 & ","
        Else
            strData &= Format(CDec(Row.Item("KW_KOSU")) / decKyaku, "##0.0") & ","
        End If

        '売上高計
        strData &= Row.Item("KW_URKEI").ToString & ","

        keysTotal(0) = Row.Item("TENPO")
        RowKyaku = gdtbTenpoTotal.Rows.Find(keysTotal)
        ''構成比
        If RowKyaku Is Nothing Then
            strData &= Format(0, "###0.00") & ","
        ElseIf CDec(Row.Item("KW_URKEI")) <= 0 Or CDec(RowKyaku.Item("W_URKEI")) = 0 Then
            strData &= Format(0, "###0.00") & ","
        Else
            ' Here the store total is checked only for equality with zero. A negative total still
            ' divides.
            strData &= Format(CDec(Row.Item("KW_URKEI")) / CDec(RowKyaku.Item("W_URKEI")) * 100, "###0.00") & ","
        End If

        ''ZD_前年対比
        If CDec(Row.Item("KW_URKEI")) <= 0 Or CDec(Row.Item("KZW_URKEI")) <= 0 Then
            strData &= Format(0, "###0.00") & ","
        Else
            strData &= Format(CDec(Row.Item("KW_URKEI")) / CDec(Row.Item("KZW_URKEI")) * 100, "###0.00") & ","
        End If

        '----------------------------
        keys(0) = Row.Item("TENPO")
        keys(1) = Row.Item("TANTO")
        RowKyaku = gdtbKyaku.Rows.Find(keys)
        If RowKyaku Is Nothing Then
            strData &= "0,"
        Else
            strData &= Format(CType(RowKyaku.Item("KM_KYAKU"), Decimal), "0") & ","
        End If

        '総本数
        strData &= Row.Item("KM_KOSU").ToString & ","


        ' The KM block repeats the KW steps with the KM_ columns and the store's M_URKEI total.
        decKyaku = 0
        keys(0) = Row.Item("TENPO")
        keys(1) = Row.Item("TANTO")
        RowKyaku = gdtbKyaku.Rows.Find(keys)
        If RowKyaku Is Nothing Then
            decKyaku = 0
        Else
            decKyaku = RowKyaku.Item("KM_KYAKU")
        End If

        '客一人当り
        If CDec(Row.Item("KM_KOSU")) <= 0 Or decKyaku <= 0 Then
            strData &= 0 & ","
        Else
            strData &= Format(CDec(Row.Item("KM_KOSU")) / decKyaku, "##0.0") & ","
        End If

        '売上高計
        strData &= Row.Item("KM_URKEI").ToString & ","

        keysTotal(0) = Row.Item("TENPO")
        RowKyaku = gdtbTenpoTotal.Rows.Find(keysTotal)
        ''構成比
        If RowKyaku Is Nothing Then
            strData &= Format(0, "###0.00") & ","
        ElseIf CDec(Row.Item("KM_URKEI")) <= 0 Or CDec(RowKyaku.Item("M_URKEI")) = 0 Then
            strData &= Format(0, "###0.00") & ","
        Else
            strData &= Format(CDec(Row.Item("KM_URKEI")) / CDec(RowKyaku.Item("M_URKEI")) * 100, "###0.00") & ","
        End If

        ''ZD_前年対比
        If CDec(Row.Item("KM_URKEI")) <= 0 Or CDec(Row.Item("KZM_URKEI")) <= 0 Then
            strData &= Format(0, "###0.00") & ","
        Else
            ' Example: 4000 member sales against KZM_URKEI of 5000 gives "80.00".
            strData &= Format(CDec(Row.Item("KM_URKEI")) / CDec(Row.Item("KZM_URKEI")) * 100, "###0.00") & ","
        End If

    End Sub

End Class
