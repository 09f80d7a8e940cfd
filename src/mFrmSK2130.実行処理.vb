' Accumulates department sales, store totals and customer counts into shared DataTables and drives
' the print-range screen's function keys (settings, close, preview, print, PDF and CSV output).
' Every output key first runs fnc実行条件チェック, then subプリント実行処理, and continues only when mdecRec_Cnt
' is above zero. Customer counts come from running the gFrm集計合計 form as a modal dialog after its
' range and grouping have been set. They are then merged row by row into gdtbKyaku by (TENPO,
' TANTO) key. The update routines read their input values from the shared gItemData, which the
' caller must fill before each call.
Imports System.Data.OracleClient
Partial Public Class mFrmSK2130
    Inherits System.Windows.Forms.Form

#Region "変数宣言"
#End Region

#Region "マスタデータテーブル作成＆更新処理"
    ''' <summary>
    ''' 部門データテーブル更新（数量・売上）
    ''' </summary>
    ''' <param name="intType">（１：本日・２：本週・３：本月・４：前年同日・５：前年同週・６：前年同月）</param>
    ''' <param name="rowFind">項目単位のデータが格納された行</param>
    ''' <remarks></remarks>
    Private Sub subMain_Update(ByVal intType As Integer, ByVal rowFind As DataRow)
        ' Each period adds to its own total columns, then to exactly one of the H-prefixed
        ' (lngKYAKU = 0) or K-prefixed column pairs. Example for case 1 with decKosu 3, decUrkei
        ' 1500 and lngKYAKU 0: D_KOSU +3, D_URKEI +1500, HD_KOSU +3, HD_URKEI +1500, while KD_
        ' columns stay as they were. Any intType outside 1 to 6 leaves the row unchanged.
        Select Case intType
            Case 1 '本日部門
                ' CDec throws on DBNull, so every column touched here must already hold a number,
                ' on found rows and on new rows alike.
                rowFind("D_KOSU") = CDec(rowFind("D_KOSU")) + gItemData.decKosu
                rowFind("D_URKEI") = CDec(rowFind("D_URKEI")) + gItemData.decUrkei
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HD_KOSU") = CDec(rowFind("HD_KOSU")) + gItemData.decKosu
                    rowFind("HD_URKEI") = CDec(rowFind("HD_URKEI")) + gItemData.decUrkei
                Else
                    rowFind("KD_KOSU") = CDec(rowFind("KD_KOSU")) + gItemData.decKosu
                    rowFind("KD_URKEI") = CDec(rowFind("KD_URKEI")) + gItemData.decUrkei
                End If
            Case 2 '本週部門
                rowFind("W_KOSU") = CDec(rowFind("W_KOSU")) + gItemData.decKosu
                rowFind("W_URKEI") = CDec(rowFind("W_URKEI")) + gItemData.decUrkei
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HW_KOSU") = CDec(rowFind("HW_KOSU")) + gItemData.decKosu
                    rowFind("HW_URKEI") = CDec(rowFind("HW_URKEI")) + gItemData.decUrkei
                Else
                    rowFind("KW_KOSU") = CDec(rowFind("KW_KOSU")) + gItemData.decKosu
                    rowFind("KW_URKEI") = CDec(rowFind("KW_URKEI")) + gItemData.decUrkei
                End If
            Case 3 '本月部門
                rowFind("M_KOSU") = CDec(rowFind("M_KOSU")) + gItemData.decKosu
                rowFind("M_URKEI") = CDec(rowFind("M_URKEI")) + gItemData.decUrkei
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HM_KOSU") = CDec(rowFind("HM_KOSU")) + gItemData.decKosu
                    rowFind("HM_URKEI") = CDec(rowFind("HM_URKEI")) + gItemData.decUrkei
                Else
                    rowFind("KM_KOSU") = CDec(rowFind("KM_KOSU")) + gItemData.decKosu
                    rowFind("KM_URKEI") = CDec(rowFind("KM_URKEI")) + gItemData.decUrkei
                End If
            Case 4 '前年同日部門
                rowFind("ZD_KOSU") = CDec(rowFind("ZD_KOSU")) + gItemData.decKosu
                rowFind("ZD_URKEI") = CDec(rowFind("ZD_URKEI")) + gItemData.decUrkei
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HZD_KOSU") = CDec(rowFind("HZD_KOSU")) + gItemData.decKosu
                    rowFind("HZD_URKEI") = CDec(rowFind("HZD_URKEI")) + gItemData.decUrkei
                Else
                    rowFind("KZD_KOSU") = CDec(rowFind("KZD_KOSU")) + gItemData.decKosu
                    rowFind("KZD_URKEI") = CDec(rowFind("KZD_URKEI")) + gItemData.decUrkei
                End If
            Case 5 '前年同週部門
                rowFind("ZW_KOSU") = CDec(rowFind("ZW_KOSU")) + gItemData.decKosu
                rowFind("ZW_URKEI") = CDec(rowFind("ZW_URKEI")) + gItemData.decUrkei
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HZW_KOSU") = CDec(rowFind("HZW_KOSU")) + gItemData.decKosu
                    rowFind("HZW_URKEI") = CDec(rowFind("HZW_URKEI")) + gItemData.decUrkei
                Else
                    rowFind("KZW_KOSU") = CDec(rowFind("KZW_KOSU")) + gItemData.decKosu
                    rowFind("KZW_URKEI") = CDec(rowFind("KZW_URKEI")) + gItemData.decUrkei
                End If
            Case 6 '前年同月部門
                rowFind("ZM_KOSU") = CDec(rowFind("ZM_KOSU")) + gItemData.decKosu
                rowFind("ZM_URKEI") = CDec(rowFind("ZM_URKEI")) + gItemData.decUrkei
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HZM_KOSU") = CDec(rowFind("HZM_KOSU")) + gItemData.decKosu
                    rowFind("HZM_URKEI") = CDec(rowFind("HZM_URKEI")) + gItemData.decUrkei
                Else
                    rowFind("KZM_KOSU") = CDec(rowFind("KZM_KOSU")) + gItemData.decKosu
                    rowFind("KZM_URKEI") = CDec(rowFind("KZM_URKEI")) + gItemData.decUrkei
                End If
        End Select
    End Sub

    ''' <summary>
    ''' 店舗合計データテーブル追加
    ''' </summary>
    ''' <param name="intType">７：本日店舗売上・８：本週店舗売上・９：本月店舗売上</param>
    ''' <remarks></remarks>
    Private Sub subTenpoTotal_Insert(ByVal intType As Integer)
        Dim rowadd As DataRow
        ' The new row is not in the table until Rows.Add, so the update below works on a detached
        ' row.
        rowadd = gdtbTenpoTotal.NewRow
        '項目セット
        rowadd("TENPO") = gItemData.intTENPO
        '売上カラムをゼロ初期化
        Select Case intType
            Case 7
                ' Only the column for the chosen period is zeroed, because that is the only column
                ' subTenpoTotal_Update reads for that intType.
                rowadd("D_URKEI") = 0
            Case 8
                rowadd("W_URKEI") = 0
            Case 9
                rowadd("M_URKEI") = 0
        End Select
        ' The amount is added before the row is attached, so a new store starts at 0 + decUrkei.
        Call subTenpoTotal_Update(intType, rowadd)
        gdtbTenpoTotal.Rows.Add(rowadd)
    End Sub

    ''' <summary>
    ''' 店舗合計データテーブル更新
    ''' </summary>
    ''' <param name="intType">７：本日店舗売上(６３５)・８：本週店舗売上(６３６)、９：本月店舗売上</param>
    ''' <param name="rowFind">項目単位のデータが格納された行</param>
    ''' <remarks></remarks>
    Private Sub subTenpoTotal_Update(ByVal intType As Integer, ByVal rowFind As DataRow)
        ' A single store-level sales column is kept per period, with no quantity or
        ' customer/non-customer split. Values other than 7 to 9 change nothing.
        Select Case intType
            Case 7 '本日店舗売上(６３５)
                rowFind("D_URKEI") = CDec(rowFind("D_URKEI")) + gItemData.decUrkei
            Case 8 '本週店舗売上(６３６)
                rowFind("W_URKEI") = CDec(rowFind("W_URKEI")) + gItemData.decUrkei
            Case 9 '本月店舗売上(６３７)
                rowFind("M_URKEI") = CDec(rowFind("M_URKEI")) + gItemData.decUrkei
        End Select
    End Sub
#End Region

#Region "実行処理"
    ''' <summary>
    ''' メイン処理
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        ' The print-selection form is created once per call and disposed inside whichever output
        ' branch shows it.
        Dim FrmPrintV As New mFrmRptPrint '印刷先選択画面 
        Dim intStn As Integer
        With gFrmプリント範囲
            '「未処理データあり」メッセージ初期化
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            '終了メッセージを消す
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            Select Case e
                Case .C_FunctionButton.E_設定  'Shift+F5:設定
                    ' The settings dialog is modal; the display is refreshed only after it closes.
                    Dim FrmSK2130_設定 As New FrmSK2130_設定
                    FrmSK2130_設定.ShowDialog()
                    FrmSK2130_設定 = Nothing

                    .CntFP.cntsubFP_Disp(1)

                Case .C_FunctionButton.E_終了 'F1:終了
                    ' The staff value is copied back to the global before both forms close.
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                Case .C_FunctionButton.E_出力先選択 '印刷プレビュー
                    If fnc実行条件チェック() = True Then
                        'Form集計処理実行
                        Call subプリント実行処理()

                        ' With no aggregated records the preview is skipped and no message is set
                        ' here.
                        If mdecRec_Cnt > 0 Then
                            ' gintPrintType is set just before ShowDialog and tells the print form
                            ' how to output: 1 preview, 2 preview then print, 3 PDF.
                            gintPrintType = 1  '画面プレビュー
                            FrmPrintV.ShowDialog()
                            FrmPrintV.Dispose()
                            FrmPrintV = Nothing
                        End If
                    End If


                Case .C_FunctionButton.E_印刷

                    If fnc実行条件チェック() = True Then
                        'Form集計処理実行
                        Call subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                ' Message 24 is shown before the modal print form opens, and
                                ' message 25 after it closes.
                                If .FncGET_MSG(24, 24) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  'メッセージ表示
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            ' Refresh repaints the message now, before the modal dialog blocks the
                            ' UI thread.
                            gFrmプリント範囲.CntFP.Refresh()


                            gintPrintType = 2 '印刷プレビュー後印刷
                            FrmPrintV.ShowDialog()
                            FrmPrintV.Dispose()
                            FrmPrintV = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  'メッセージ表示
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()
                        End If
                    End If

                Case .C_FunctionButton.E_PDF作成 'F7:PDF作成

                    If fnc実行条件チェック() = True Then
                        'Form集計処理実行
                        Call subプリント実行処理()


                        If mdecRec_Cnt > 0 Then

                            With gobjCommDB
                                ' The PDF path shows message 28 before fncPDFFile_Out runs.
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  'メッセージ表示
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            '出力
                            intStn = fncPDFFile_Out()
                            ' The print form opens for PDF only when fncPDFFile_Out returns 0.
                            If intStn = 0 Then
                                gintPrintType = 3  'PDF作成
                                FrmPrintV.ShowDialog()
                                FrmPrintV.Dispose()
                                FrmPrintV = Nothing
                            End If
                        Else
                            ' When the PDF or CSV path finds no records, the message line is
                            ' cleared; the preview and print paths do not do this.
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
                Case .C_FunctionButton.E_CSV作成 'F8:CSV作成
                    If fnc実行条件チェック() = True Then
                        'Form集計処理実行
                        Call subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            ' CSV output skips the print-selection form entirely.
                            Call subＣＳＶ書出処理()
                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If

            End Select
        End With
        e = Nothing
    End Sub

    ''' <summary>
    ''' 実行条件チェック
    ''' </summary>
    ''' <returns>True:問題なし/False:エラーあり</returns>
    ''' <remarks></remarks>
    Private Function fnc実行条件チェック() As Boolean
        ' True is the default result; each failed check returns False early, after showing message
        ' 17.
        fnc実行条件チェック = True
        With gFrmプリント範囲
            ' An error flag already raised on the range screen blocks every output.
            If .mblnERR_On Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  'メッセージ表示
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                Return False
            End If
            ' At least one of the two check boxes must be ticked; with both off nothing is
            ' aggregated.
            If .chk1_1.Checked = False And .chk1_2.Checked = False Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  'メッセージ表示
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                Return False
            End If
        End With


    End Function

#Region "客数集計処理"
    ''' <summary>
    ''' 客数取得メイン処理
    ''' </summary>
    ''' <param name="int期間">（１：本日客数・４：前年同日客数、２：本週客数・５：前年同週客数、３：本月客数・６：前年同月客数）</param>
    ''' <remarks></remarks>
    Private Sub sub客数取得_Main(ByVal int期間 As Integer)
        Dim inti As Integer, intC As Integer
        With gFrm集計合計
            'ｸﾞﾛｰﾊﾞﾙデータの初期化
            .subPara_new()

            ' The data table number, quantity type and display flag are set after subPara_new so
            ' the reset does not overwrite them.
            .gintDataTableNo = 1 '50件用Dataset
            .gintBaraType = 0  '売上数量

            .gblnFrmDisp = True

            .WindowState = FormWindowState.Minimized

            ' The date, store and staff conditions are copied from the range screen before the
            ' flags below, which select the columns to fetch and the grouping.
            Call Sub集計合計範囲指定(int期間)

            .gPara取得(3).blnGetFlag = True  '取得対象　〇
            .gPara明細(1).blnGetFlag = True  '取得対象　売上 常に取得
            ' Grouping order for the results is store (0), then item 11 (1), then item 12 (2).
            .gPara基本(3).intGroup = 0   '集計項目 0指定で店舗順(集計なし）!対象外=999
            .gPara基本(11).intGroup = 1
            .gPara基本(12).intGroup = 2

            ' The output table is cleared so rows from a previous run are not counted again.
            .gudtOutTable_1.Clear()

            ' The aggregation form runs as a modal dialog; its results in gudtOutTable_1 are read
            ' only after it closes.
            .ShowDialog()              '集計用フォーム表示()

            ' With zero result rows intC is -1 and both loops below do nothing.
            intC = .gudtOutTable_1.Rows.Count - 1

            '画面表示分を集計処理
            For inti = 0 To intC
                ' Every result row is merged twice: first under its own staff code in this loop,
                ' then again under the fixed staff key in the next.
                subdtbDataTable_To_dtbKyaku(int期間, 1, .gudtOutTable_1.Rows(inti))
            Next

            '客数集計処理（店間移動 499）
            For inti = 0 To intC
                subdtbDataTable_To_dtbKyaku(int期間, 4, .gudtOutTable_1.Rows(inti))
            Next
        End With
    End Sub

    ''' <summary>
    ''' DataTableから客数dtbへ追加
    ''' </summary>
    ''' <param name="int期間">（１：本日客数・４：前年同日客数、２：本週客数・５：前年同週客数、３：本月客数・６：前年同月客数）</param>
    ''' <param name="intType">１：客数、４：店間移動</param>
    ''' <param name="dROW">取得対象の行</param>
    ''' <remarks></remarks>
    Private Sub subdtbDataTable_To_dtbKyaku(ByVal int期間 As Integer, ByVal intType As Integer, ByVal dROW As DataRow)
        'Keyセット
        Dim KeyOBJ(1) As Object
        ' Rows.Find needs gdtbKyaku to have a two-column primary key in the order TENPO, TANTO,
        ' matching KeyOBJ.
        Dim rowFind As DataRow

        With gItemData
            ' gItemData is overwritten on each call, so it holds only the current row's values. An
            ' intType other than 1 or 4 keeps the previous row's values.
            Select Case intType
                Case 1 '客数
                    .intTENPO = dROW("GTENPO")
                    .lngTanto = CLng(dROW("GTANTO"))
                    .lngKYAKU = gFncKMF_Check(dROW("GKAYKU"))    '部門の客・非客をセット
                    .decKyaku = dROW("URI_ALL_KSUU")

                Case 4 '店間移動
                    .intTENPO = dROW("GTENPO")
                    ' A fixed TANTO key is used so that, for each store, every row of this pass
                    ' adds into one shared row instead of the row's own GTANTO row.
                    .lngTanto = 9999999999999
                    .lngKYAKU = gFncKMF_Check(dROW("GKAYKU"))    '部門の客・非客をセット
                    .decKyaku = dROW("URI_ALL_KSUU")
            End Select
        End With

        '客数dtb
        If gblnItemTenpo = True Then
            ' The per-store row is located or created first, while intTENPO still holds the row's
            ' own store code.
            KeyOBJ(0) = gItemData.intTENPO
            KeyOBJ(1) = gItemData.lngTanto
            ' Find returns Nothing for a new key pair, which sends the values to subKyaku_Insert;
            ' otherwise they are added to the existing row.
            rowFind = gdtbKyaku.Rows.Find(KeyOBJ)
            If rowFind Is Nothing Then
                Call subKyaku_Insert(int期間)
            Else
                Call subKyaku_Update(int期間, rowFind)
            End If
        End If

        '全店計
        If gblnAllTenpo = True Then
            ' intTENPO is overwritten with 99999 for the all-store row. This must stay after the
            ' per-store step, and gItemData keeps 99999 after the call.
            gItemData.intTENPO = 99999
            KeyOBJ(0) = gItemData.intTENPO
            KeyOBJ(1) = gItemData.lngTanto
            rowFind = gdtbKyaku.Rows.Find(KeyOBJ)
            If rowFind Is Nothing Then
                Call subKyaku_Insert(int期間)
            Else
                Call subKyaku_Update(int期間, rowFind)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 客数データテーブル追加
    ''' </summary>
    ''' <param name="int期間">（１：本日客数・４：前年同日客数、２：本週客数・５：前年同週客数、３：本月客数・６：前年同月客数）</param>
    ''' <remarks>総客数・グロス客数は未計上</remarks>
    Private Sub subKyaku_Insert(ByVal int期間 As Integer)
        Dim rowadd As DataRow
        ' No count column is zeroed here, so D_KYAKU and the other count columns need a numeric
        ' value on a new row before subKyaku_Update reads them with CDec.
        rowadd = gdtbKyaku.NewRow
        '項目セット
        rowadd("TENPO") = gItemData.intTENPO
        rowadd("TANTO") = gItemData.lngTanto
        ' The count is added before Rows.Add, so the key pair must not already exist or the add
        ' fails on the primary key.
        Call subKyaku_Update(int期間, rowadd)
        gdtbKyaku.Rows.Add(rowadd)
    End Sub

    ''' <summary>
    ''' 客数データテーブル更新
    ''' </summary>
    ''' <param name="int期間">（１：本日客数・４：前年同日客数、２：本週客数・５：前年同週客数、３：本月客数・６：前年同月客数）</param>
    ''' <param name="rowFind">項目単位のデータが格納された行</param>
    ''' <remarks></remarks>
    Private Sub subKyaku_Update(ByVal int期間 As Integer, ByVal rowFind As DataRow)
        ' Only periods 1 to 3 have cases. For 4 to 6 nothing is added, and an inserted row holds
        ' only its keys.
        Select Case int期間
            Case 1 '本日客数
                rowFind("D_KYAKU") = CDec(rowFind("D_KYAKU")) + gItemData.decKyaku
                ' lngKYAKU comes from gFncKMF_Check on the department; 0 adds to the H column, any
                ' other value to the K column.
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HD_KYAKU") = CDec(rowFind("HD_KYAKU")) + gItemData.decKyaku
                Else
                    rowFind("KD_KYAKU") = CDec(rowFind("KD_KYAKU")) + gItemData.decKyaku
                End If
            Case 2 '本週客数
                rowFind("W_KYAKU") = CDec(rowFind("W_KYAKU")) + gItemData.decKyaku
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HW_KYAKU") = CDec(rowFind("HW_KYAKU")) + gItemData.decKyaku
                Else
                    rowFind("KW_KYAKU") = CDec(rowFind("KW_KYAKU")) + gItemData.decKyaku
                End If
            Case 3 '本月客数
                rowFind("M_KYAKU") = CDec(rowFind("M_KYAKU")) + gItemData.decKyaku
                If gItemData.lngKYAKU = 0 Then
                    rowFind("HM_KYAKU") = CDec(rowFind("HM_KYAKU")) + gItemData.decKyaku
                Else
                    rowFind("KM_KYAKU") = CDec(rowFind("KM_KYAKU")) + gItemData.decKyaku
                End If
        End Select
    End Sub

    ''' <summary>
    ''' 集計範囲指定処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Sub集計合計範囲指定(ByVal int期間 As Integer)
        With gFrm集計合計
            '計上日
            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = gFrm集計明細.gPara基本(1).lngFrom
            .gPara基本(1).lngTo = gFrm集計明細.gPara基本(1).lngTo

            '店舗 明細入力の件数を見て特殊処理
            If gudt項目Data(1).mintFlag <> 0 Then
                ' Flags 10 and 11 replace the From/To store range with the list of stores picked
                ' on the selection screen.
                If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then
                    '選択店舗指定の場合は集計出力先の店舗を設定
                    Call sub店舗_範囲_To_集計合計()
                Else
                    If gintIni処理店舗 = 99999 Then  '呼び出し元｛９９９９９：本部店舗（全店処理）、それ以外：各店舗)
                        '全店の場合は全店指定
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then  '範囲指定
                            ' A range from 0 up to 99999 or more counts as all stores, so no store
                            ' condition is applied. Example: From "0", To "99999" gives no filter;
                            ' From "100", To "200" gives 100 to 200.
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            '範囲指定
                            .gPara基本(3).blnWhereFlag = True
                            ' CLng throws if the text boxes do not hold numbers.
                            .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                            .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                        End If
                    Else
                        '範囲指定
                        .gPara基本(3).blnWhereFlag = True
                        ' When called from a single store, the range is fixed to that store
                        ' whatever the text boxes contain.
                        .gPara基本(3).lngFrom = gintIni処理店舗
                        .gPara基本(3).lngTo = gintIni処理店舗
                    End If
                End If
            End If

            '担当者
            If gudt項目Data(11).mintFlag = 1 Then
                ' The full staff range from 0 up to 9999999999999 or more adds no staff condition;
                ' any narrower range sets From and To.
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then  '範囲指定
                Else
                    '範囲指定
                    .gPara基本(11).blnWhereFlag = True
                    .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)  '０と９９９９９が表示データにセットされると解除
                    .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)   '９９９９９がセットされると解除
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Copies the stores ticked on the selection screen into gFrm集計合計 as a list of store codes,
    ''' with mintTENPO_Free_MAX holding the count.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計合計()
        'まず必要件数を算出
        Dim inti As Integer
        Dim inti2 As Integer
        '選択されている営業店の数をカウント
        Dim int_T_Max As Integer = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max
        With gFrm集計合計
            ' inti2 is the last filled index, so -1 means the list is still empty.
            inti2 = -1
            .gPara基本(3).blnWhereFlag = True
            ' ReDim to -1 empties the array, so the list always starts fresh. With nothing
            ' selected, it stays empty with a count of 0 while the store condition remains on.
            ReDim .mudtTENPO_SET(-1)   '集計店舗指定
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True
            ' Example: flags True, False, True on codes 10, 20, 30 give mudtTENPO_SET {10, 30} and
            ' mintTENPO_Free_MAX 2.
            For inti = 0 To int_T_Max - 1  '（０ｽﾀｰﾄ）
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(inti).blnTSEL = True Then  '店舗選択
                    inti2 = inti2 + 1

                    .mintTENPO_Free_MAX = inti2 + 1   '件数
                    ' Preserve keeps the codes already copied while the array grows by one per
                    ' selected store.
                    ReDim Preserve .mudtTENPO_SET(inti2)
                    .mudtTENPO_SET(inti2) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(inti).intCd

                End If
            Next
        End With
    End Sub

#End Region



#End Region

End Class
