' Builds the data behind the per-person sales report from the choices on gFrmプリント範囲. It copies the
' check boxes and sort radio buttons into shared globals and fetches staff rows into gdtbMain. It
' then runs gFrm集計明細 nine times: day, week and month ranges one year back, then the entered date
' twice more. Each result is merged through subdtbData_To_dtbMain_Syori with a code from 1 to 9,
' and customer counts are fetched after the first current day, week and month passes. Each pass
' needs gobj日付管理 and sub集計明細_共通項目作成 set up first. Finally the rows are re-sorted and optionally
' filtered, and the user is told when nothing was fetched.
Option Strict Off
Option Explicit On 

Imports System.Data
Imports DataDynamics.ActiveReports

Partial Public Class mFrmSK2130
	Inherits System.Windows.Forms.Form
#Region " メンバー変数定義 "

#End Region

    ''' <summary>
    ''' Order matters here. gobj日付管理 must be loaded and its range functions called before the week
    ''' and month fields are read. Each gFrm集計明細 pass is followed by subdtbData_To_dtbMain_Syori
    ''' with its own code, so moving or dropping a step changes which code receives which range.
    ''' </summary>
    Private Sub subプリント実行処理()
        Dim i As Integer
        Dim w_dtrRow As DataRow
        ' This is the default order when none of the four sort radio buttons is checked, because
        ' the Select Case below only overwrites it on a match.
        Dim w_strSort As String = "TENPO , TANTO "
        Dim w_strTenpo As String = ""
        Dim w_tenpo As Integer
        Dim w_datefrom As Date
        Dim w_dateto As Date
        Dim w_dtbTemp As DataTable
        Dim w_dtvSrc As DataView
        Dim w_drvSrc As DataRowView

        With gFrmプリント範囲
            '--------------------------------------------------------------------------------------
            'プログレスバー加算
            '--------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(0) = 20
            ' Index 0 gets 20, and index 1 steps from 1 to 20 with a cntsubFP_Disp(6) redraw after
            ' each change. Adding a stage means keeping both in step.
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)

            '--------------------------------------------------------------------------------------
            '処理中メッセージgobjCommDB.FncGET_MSG 
            '--------------------------------------------------------------------------------------

            With gobjCommDB
                ' Message 37 is shown only when the lookup returns True; otherwise the panel keeps
                ' its previous message.
                If .FncGET_MSG(37, 37) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            '各チェック保持
            gblnItemTenpo = .chk1_1.Checked         '品目別表示
            ' These check-box states go into globals before any fetch. gblnItemTenpo and
            ' gblnAllTenpo are passed to the staff fetch, and gblnChk1_1 decides whether the
            ' zero-sales filter runs at the end.
            gblnAllTenpo = .chk1_2.Checked         '単品全店表示
            gblnChk1_1 = .chk2_1.Checked           '販売のないレコードを除く

            ' Select Case True takes the first checked button in the order 1_1 to 1_4. It records
            ' the choice in gintRbn1_Type and sorts by store then staff, or by store then the day,
            ' week or month sales total in descending order.
            Select Case True
                Case .rbn1_1.Checked
                    gintRbn1_Type = 1
                    w_strSort = " TENPO , TANTO "

                Case .rbn1_2.Checked
                    gintRbn1_Type = 2
                    w_strSort = " TENPO , D_URKEI DESC "
                Case .rbn1_3.Checked
                    gintRbn1_Type = 3
                    w_strSort = " TENPO , W_URKEI DESC "
                Case .rbn1_4.Checked
                    gintRbn1_Type = 4
                    w_strSort = " TENPO , M_URKEI DESC "
            End Select

            '再印刷 保持
            gblnChk1_1 = .chk2_1.Checked

            'データテーブルの消去
            gdtbMain.Clear()
            ' The tables are emptied so that rows from an earlier run are not mixed into this one.
            gdtbKyaku.Clear()
            gdtbTenpoTotal.Clear()

            ' Staff rows are fetched only when item 0's flag is 1; otherwise gdtbMain stays empty
            ' at this point.
            If gudt項目Data(0).mintFlag = 1 Then
                '担当者別売上状況 取得
                '会社コードセット
                gobjTanto.mintKAISYA = gintIni会社

                ' w_strTenpo becomes a SQL fragment that follows the store column. Its form
                ' depends on whether the configured store is 99999 and on the item-1 flag.
                If gintIni処理店舗 = 99999 Then
                    '2014/04/08 全店⇒品目別に変更
                    '商品マスタがない場合の処理（最優先）
                    If ((gudt項目Data(1).mintFlag = 10) Or (gudt項目Data(1).mintFlag = 11)) Then
                        ' With flag 10 or 11, each store ticked in gFrm店舗選択 joins an IN list. The
                        ' list starts with 0 so it is never empty and each code can be added after
                        ' a comma; ticked codes 3 and 5 give " IN ( 0 ,3,5 ) ".
                        w_tenpo = .gFrm店舗選択.mintTenpo_Max
                        '条件指定 店舗コード
                        w_strTenpo = " IN ( 0 "
                        ' Only the first mintTenpo_Max entries of mudtTENPO_SET are examined.
                        For i = 0 To w_tenpo - 1
                            If .gFrm店舗選択.mudtTENPO_SET(i).blnTSEL = True Then
                                w_strTenpo = w_strTenpo & "," & Format(.gFrm店舗選択.mudtTENPO_SET(i).intCd, "#0")
                            End If
                        Next
                        w_strTenpo = w_strTenpo & " ) "
                    Else
                        '店舗が単独なら店舗を条件にいれる
                        If CInt(.txt店舗From.Text) = CInt(.txt店舗To.Text) Then
                            ' Equal From and To stores give a form like " = 7"; otherwise the
                            ' result is like " BETWEEN 1    AND 9". Both boxes must hold whole
                            ' numbers, since CInt throws on other text.
                            w_strTenpo = " = " & Format(CInt(.txt店舗From.Text), "#0")
                        Else
                            w_strTenpo = " BETWEEN " & Format(CInt(.txt店舗From.Text), "#0")

                            w_strTenpo = w_strTenpo & "    AND " & Format(CInt(.txt店舗To.Text), "#0")
                        End If
                    End If
                Else
                    ' When the configured store is not 99999, only the From store is used and the
                    ' To box is ignored.
                    w_strTenpo = " = " & Format(CInt(.txt店舗From.Text), "0#")
                End If

                'ADD 2005/08/03 課コードの変移にも対応 
                Call gobjTanto.FncTANTO_DataTable_Get_Tenpo(gdtbMain, gblnItemTenpo, gblnAllTenpo, w_strTenpo, CLng(.txt担当者From.Text), CLng(.txt担当者To.Text))

            End If
            '日付範囲取得
            '-------------------------------------
            gobj日付管理.mint週開始 = gintIni週開始曜日
            gobj日付管理.mint期首 = gint期首
            gobj日付管理.mint締日 = gint締日

            ' For the first three passes, both ends of the day range come from the From date moved
            ' back one year, so that range covers a single day.
            w_datefrom = CType(.txt日付From.Text, Date)
            w_datefrom = w_datefrom.AddYears(-1)

            w_dateto = CType(.txt日付From.Text, Date)
            w_dateto = w_dateto.AddYears(-1)

            ' The Date is first turned into text using the current culture's short date format,
            ' and then the slashes are removed. The integer is yyyyMMdd only when that format is
            ' yyyy/MM/dd; any other layout changes the number or makes CInt fail.
            gobj日付管理.mintStartDate = CInt(Replace((w_datefrom), "/", ""))
            gobj日付管理.mintEndDate = CInt(Replace((w_dateto), "/", ""))
            ' Fnc日付範囲取得 and Fnc年月範囲取得 fill the week and month start and end fields that the
            ' following passes read, so they must run after mintStartDate and mintEndDate are set.
            gobj日付管理.Fnc日付範囲取得()

            '2008/10/03 月度別件数取得の処理とともに新規追加
            gobj日付管理.Fnc年月範囲取得()

            ' This total adds the row count of gudtOutTable_1 after each of the nine passes and is
            ' checked at the end to decide whether any data was found.
            mdecRec_Cnt = 0

            '----------------------------------------------
            '日付範囲表示に必要な共通項目の作成
            '----------------------------------------------
            sub集計明細_共通項目作成()
            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)

            '----------------------------------------------
            '売上取得処理
            '----------------------------------------------
            With gFrm集計明細
                ' Each pass writes its range into gPara基本(1) and then opens gFrm集計明細 modally;
                ' gudtOutTable_1 is read as soon as ShowDialog returns.
                .gPara基本(1).lngFrom = gobj日付管理.mintStartDate      '見出し欄 日付[from]
                .gPara基本(1).lngTo = gobj日付管理.mintEndDate         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count

            End With

            '----------------------------------------------
            '日付範囲売上取得処理
            '----------------------------------------------
            Call subdtbData_To_dtbMain_Syori(4)

            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(6)

            '----------------------------------------------
            '日付範囲表示に必要な共通項目の作成()
            '----------------------------------------------
            sub集計明細_共通項目作成()
            '----------------------------------------------
            '週売上取得処理
            '----------------------------------------------
            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 4
            .CntFP.cntsubFP_Disp(6)
            With gFrm集計明細
                ' The week pass, and the month pass after it, read fields computed from the
                ' year-shifted dates. Their results merge with codes 5 and 6, after the day result
                ' merged with code 4.
                .gPara基本(1).lngFrom = gobj日付管理.mintStart週日付      '見出し欄 日付[from]
                .gPara基本(1).lngTo = gobj日付管理.mintEnd週日付         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count

            End With
            '----------------------------------------------
            '日付範囲売上取得処理
            '----------------------------------------------
            Call subdtbData_To_dtbMain_Syori(5)

            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 5
            .CntFP.cntsubFP_Disp(6)

            '----------------------------------------------
            '日付範囲表示に必要な共通項目の作成
            '----------------------------------------------
            sub集計明細_共通項目作成()
            '----------------------------------------------
            '月売上取得処理
            '----------------------------------------------
            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 6
            .CntFP.cntsubFP_Disp(6)
            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart月日付      '見出し欄 日付[from]
                .gPara基本(1).lngTo = gobj日付管理.mintEnd月日付         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count

            End With

            '----------------------------------------------
            '日付範囲売上取得処理
            '----------------------------------------------
            Call subdtbData_To_dtbMain_Syori(6)

            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 7
            .CntFP.cntsubFP_Disp(6)
            '対象日付          ( 単位 日 )
            '対象日付の取得
            gobj日付管理.mint週開始 = gintIni週開始曜日
            gobj日付管理.mint期首 = gint期首
            gobj日付管理.mint締日 = gint締日

            ' The dates are reset from the entered From text without the year shift, and the range
            ' functions run again, so the week and month fields now describe the current period.
            ' The text box value is stripped directly, so it must already be slash-separated
            ' digits.
            gobj日付管理.mintStartDate = CInt(Replace((.txt日付From.Text), "/", ""))
            gobj日付管理.mintEndDate = CInt(Replace((.txt日付From.Text), "/", ""))
            gobj日付管理.Fnc日付範囲取得()

            '2008/10/03 月度別件数取得の処理とともに新規追加
            gobj日付管理.Fnc年月範囲取得()
            '----------------------------------------------
            '日付範囲表示に必要な共通項目の作成
            '----------------------------------------------
            sub集計明細_共通項目作成()
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 8
            .CntFP.cntsubFP_Disp(6)
            '----------------------------------------------
            '日売上取得処理
            '日付範囲売上取得処理
            '----------------------------------------------
            With gFrm集計明細
                ' The current-year day pass uses the From date alone as both ends of the range.
                .gPara基本(1).lngFrom = CLng(Replace((gFrmプリント範囲.txt日付From.Text), "/", ""))       '見出し欄 日付[from]
                .gPara基本(1).lngTo = CLng(Replace((gFrmプリント範囲.txt日付From.Text), "/", ""))         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count

            End With

            ' Codes 1, 2 and 3 hold the current day, week and month results. Each is followed by
            ' sub客数取得_Main with the matching number.
            Call subdtbData_To_dtbMain_Syori(1)
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 9
            .CntFP.cntsubFP_Disp(6)
            '客数取得
            Call sub客数取得_Main(1)

            '----------------------------------------------
            '週日付範囲表示に必要な共通項目の作成()
            '----------------------------------------------
            sub集計明細_共通項目作成()
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 10
            .CntFP.cntsubFP_Disp(6)
            '----------------------------------------------
            '週売上取得処理
            '日付範囲売上取得処理
            '----------------------------------------------
            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart週日付      '見出し欄 日付[from]
                .gPara基本(1).lngTo = gobj日付管理.mintEnd週日付         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count

            End With
            Call subdtbData_To_dtbMain_Syori(2)

            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 11
            .CntFP.cntsubFP_Disp(6)


            '客数取得
            Call sub客数取得_Main(2)


            '日付範囲表示に必要な共通項目の作成
            sub集計明細_共通項目作成()
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 12
            .CntFP.cntsubFP_Disp(6)
            '----------------------------------------------
            '月売上取得処理
            '日付範囲売上取得処理
            '----------------------------------------------
            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart月日付      '見出し欄 日付[from]
                .gPara基本(1).lngTo = gobj日付管理.mintEnd月日付         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With
            Call subdtbData_To_dtbMain_Syori(3)
            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 13
            .CntFP.cntsubFP_Disp(6)
            '客数取得
            Call sub客数取得_Main(3)


            '----------------------------------------------
            '日付範囲表示に必要な共通項目の作成
            '----------------------------------------------
            sub集計明細_共通項目作成()
            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 14
            .CntFP.cntsubFP_Disp(6)
            '----------------------------------------------
            '日売上取得処理
            '----------------------------------------------
            With gFrm集計明細
                ' The third set of passes reuses the same day, week and month ranges as codes 1–3.
                ' Only the codes passed to subdtbData_To_dtbMain_Syori differ (7, 8 and 9), and no
                ' customer counts are fetched after them.
                .gPara基本(1).lngFrom = CLng(Replace((gFrmプリント範囲.txt日付From.Text), "/", ""))       '見出し欄 日付[from]
                .gPara基本(1).lngTo = CLng(Replace((gFrmプリント範囲.txt日付From.Text), "/", ""))         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With
            '----------------------------------------------
            '日付範囲売上取得処理
            '----------------------------------------------
            Call subdtbData_To_dtbMain_Syori(7)

            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 15
            .CntFP.cntsubFP_Disp(6)

            '----------------------------------------------
            '日付範囲表示に必要な共通項目の作成
            '----------------------------------------------
            sub集計明細_共通項目作成()
            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 16

            .CntFP.cntsubFP_Disp(6)
            '----------------------------------------------
            '週売上取得処理
            '----------------------------------------------
            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart週日付      '見出し欄 日付[from]
                .gPara基本(1).lngTo = gobj日付管理.mintEnd週日付         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count

            End With
            '----------------------------------------------
            '日付範囲売上取得処理
            '----------------------------------------------
            Call subdtbData_To_dtbMain_Syori(8)

            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 17
            .CntFP.cntsubFP_Disp(6)

            '----------------------------------------------
            '日付範囲表示に必要な共通項目の作成
            '----------------------------------------------
            sub集計明細_共通項目作成()
            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 18
            .CntFP.cntsubFP_Disp(6)
            '----------------------------------------------
            '月売上取得処理
            '----------------------------------------------
            With gFrm集計明細
                .gPara基本(1).lngFrom = gobj日付管理.mintStart月日付      '見出し欄 日付[from]
                .gPara基本(1).lngTo = gobj日付管理.mintEnd月日付         '見出し欄 日付[to]
                .ShowDialog()
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
            End With
            '----------------------------------------------
            '日付範囲売上取得処理
            '----------------------------------------------
            Call subdtbData_To_dtbMain_Syori(9)

            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 19
            .CntFP.cntsubFP_Disp(6)


            '----------------------------------------------
            'ソート処理
            '----------------------------------------------
            '------------------------------------------------------------------------------------------
            'プログレスバー加算
            '------------------------------------------------------------------------------------------
            .CntFP.mcntFPintPbar(1) = 20

            .CntFP.cntsubFP_Disp(6)
            'END 2006/07/18 男女区分を抽出キーから外したことで店番の出力順序が保障されないため

            w_dtvSrc = gdtbMain.DefaultView
            w_dtbTemp = gdtbMain.Clone

            w_dtvSrc.Sort = w_strSort

            For Each w_drvSrc In w_dtvSrc
                w_dtbTemp.ImportRow(w_drvSrc.Row)
            Next

            ' gdtbMain is pointed at the new table after the old one is cleared, so any other
            ' reference still holding the old table sees it empty.
            gdtbMain.Clear()
            gdtbMain = w_dtbTemp

            ' The no-sales filter runs from the last row to the first, so removing a row never
            ' shifts a row that is still to be visited.
            If gblnChk1_1 = True Then
                For i = gdtbMain.Rows.Count - 1 To 0 Step -1
                    w_dtrRow = gdtbMain.Rows(i)
                    ' A row is dropped only when quantity and sales are both zero for day, week
                    ' and month alike; any single non-zero value keeps it.
                    If (CDec(w_dtrRow.Item("D_KOSU")) = 0 And CDec(w_dtrRow.Item("D_URKEI")) = 0) AndAlso _
                       (CDec(w_dtrRow.Item("W_KOSU")) = 0 And CDec(w_dtrRow.Item("W_URKEI")) = 0) AndAlso _
                       (CDec(w_dtrRow.Item("M_KOSU")) = 0 And CDec(w_dtrRow.Item("M_URKEI")) = 0) Then
                        gdtbMain.Rows.Remove(w_dtrRow)
                    End If
                Next i
            End If


            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            ' mdecRec_Cnt counts the rows the fetches returned, not the rows left after the filter
            ' above. This branch therefore runs only when all nine passes returned nothing.
            If mdecRec_Cnt = 0 Then
                '--------------------------------------------------------------------------------------
                '該当データなしgobjCommDB.FncGET_MSG 
                '--------------------------------------------------------------------------------------

                With gobjCommDB
                    If .FncGET_MSG(15, 15) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                ' Focus goes back to the store box when the user can edit it, otherwise to the
                ' date box, and the progress step is then reset to 0.
                If .txt店舗From.Enabled = True Then
                    .txt店舗From.Focus()
                Else
                    .txt日付From.Focus()

                End If

                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)
            End If

        End With

    End Sub

#Region "<< ｴｸｾﾙ出力関連 >>"
    ''' <summary>
    ''' エクセル出力用XMLデータ構造体
    ''' </summary>
    Public Structure XmlData
        ''' <summary>
        ''' Every field is a String and stays Nothing until assigned. The structure only groups the
        ''' screen name, title, selection texts, check and radio states, report headers and printer
        ''' name for the Excel output.
        ''' </summary>
        Public Xml名称 As String            '<-- 画面名称
        Public Xmlタイトル As String        '<-- 帳票タイトル
        Public Xml店舗 As String            '<-- 店舗
        Public Xml年月 As String            '<-- 年月
        Public Xml日付 As String            '<-- 日付
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xmlチェック1 As String       '<-- チェックボックス状態1
        Public Xmlチェック2 As String       '<-- チェックボックス状態2
        Public Xmlラジオ1 As String         '<-- ラジオボタン状態1
        Public Xmlラジオ2 As String         '<-- ラジオボタン状態2
        Public Xml帳票ヘッダーA As String   '<-- ヘッダーA 合計金額
        Public Xml帳票ヘッダーB As String   '<-- ヘッダーB 伝票枚数ヘッダー
        Public Xml帳票ヘッダーC As String   '<-- ヘッダーC 客数ヘッダー
        Public Xml帳票ヘッダーD As String
        Public Xmlプリンター As String      '<-- プリンター名称
    End Structure

#End Region

End Class
