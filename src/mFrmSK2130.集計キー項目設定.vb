' Copies the From/To ranges typed on gFrmプリント範囲 into the parameter arrays of gFrm集計明細, and writes
' a PDF through gobjCommDB. sub集計明細_共通項目作成 calls subPara_new, then sets fixed groups, get flags
' and an Oracle index hint. It then picks the store filter in one of three ways: the checked-store
' list built by sub店舗_範囲_To_集計, a typed range, or the single configured store. Each other item is
' filtered only when its flag in gudt項目Data is 1 and its range is narrower than the full span.
' fncPDFFile_Out shows a message for the write status and returns that status.
Imports DataDynamics.ActiveReports

Imports cntHaedPanel86
Imports cntFkeyPanel86
Imports SK2130.ModSK2130_Main
Imports SK2130.ModSK2130_SP

Partial Public Class mFrmSK2130
    Inherits System.Windows.Forms.Form


#Region " 集計キー項目設定 "

    ''' <summary>
    ''' Every range box read here must hold numeric text, because CLng throws on empty or
    ''' non-numeric strings.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()
        With gFrm集計明細
            .subPara_new()

            .gintDataTableNo = 1
            .gintBaraType = 0               'バラタイプ設定
            .gblnFrmDisp = True             '現在日付の設定
            .gintTanaDate = 0               '週末日付設定-日付不要(初期値)

            .WindowState = FormWindowState.Minimized

            .gPara基本(3).intGroup = 0
            .gPara基本(11).intGroup = 1
            .gPara基本(12).intGroup = 2
            .gPara取得(51).blnGetFlag = True
            .gPara明細(1).blnGetFlag = True
            .gPara明細(4).blnGetFlag = True

            .gParaヒント(4).strHinto = " " & "/*+ " & "INDEX(urtzm urtzm_idx_1) " & "*/" & " "  'オラクル用のヒント


            '-------------------------------------------------------------
            'datatable作成 WHERE文項目設定
            '-------------------------------------------------------------
            If gudt項目Data(1).mintFlag <> 0 Then
                ' With flag 10 or 11, the store filter comes from the stores checked on the
                ' store-selection form, not from the typed From/To range.
                If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then
                    sub店舗_範囲_To_集計()
                ElseIf gintIni処理店舗 = 99999 Then '店別の場合
                    ' In the per-store case, From 0 with To 99999 or higher leaves the store
                    ' filter off. From 5 with To 20 turns it on for stores 5 through 20.
                    If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And _
                       CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                        .gPara基本(3).blnWhereFlag = False
                    Else
                        .gPara基本(3).blnWhereFlag = True
                        .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                        .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                    End If
                Else
                    ' Any other configured store fixes both bounds to that one store, so a setting
                    ' of 123 gives From 123 and To 123.
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If
            End If

            ' Slot 1 is always filtered, whatever is typed on the range form.
            .gPara基本(1).blnWhereFlag = True
            ' The empty Then branch means a full span leaves the filter off. From 0 To 9999 adds
            ' no filter, while From 0 To 500 turns slot 4 on.
            If gudt項目Data(4).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And _
                    CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then
                Else
                    .gPara基本(4).blnWhereFlag = True
                    .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                    .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)
                End If
            End If
            If gudt項目Data(5).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then
                Else
                    .gPara基本(5).blnWhereFlag = True
                    .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                    .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                End If
            End If
            If gudt項目Data(6).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                Else
                    .gPara基本(6).blnWhereFlag = True
                    .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                    .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                End If
            End If
            If gudt項目Data(7).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                Else
                    .gPara基本(7).blnWhereFlag = True
                    .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                    .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                End If
            End If
            If gudt項目Data(8).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                Else
                    .gPara基本(8).blnWhereFlag = True
                    .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                    .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                End If
            End If
            ' The gudt項目Data index does not match the gPara基本 slot. Item 12 feeds slot 9, 9 feeds
            ' 10, 11 feeds 11, 10 feeds 12, 13 feeds 19, 14 feeds 15 and 15 feeds 20.
            If gudt項目Data(12).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then
                Else
                    .gPara基本(9).blnWhereFlag = True
                    .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                    .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)
                End If
            End If

            If gudt項目Data(9).mintFlag = 1 Then
                ' The thirteen-digit top value exceeds Integer but fits Long, so CLng and the
                ' comparison handle full product codes.
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(10).blnWhereFlag = True
                    .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                    .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)
                End If
            End If
            If gudt項目Data(11).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(11).blnWhereFlag = True
                    .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                    .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                End If
            End If
            If gudt項目Data(10).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(12).blnWhereFlag = True
                    .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                    .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                End If
            End If
            '11/18
            If gudt項目Data(13).mintFlag = 1 Then
                ' This test uses equality instead of >=, so a To value above 999999999 turns the
                ' filter on here, unlike the other items.
                If CLng(gFrmプリント範囲.txt委託From.Text) = 0 And CLng(gFrmプリント範囲.txt委託To.Text) = 999999999 Then
                Else
                    .gPara基本(19).blnWhereFlag = True
                    .gPara基本(19).lngFrom = CLng(gFrmプリント範囲.txt委託From.Text)
                    .gPara基本(19).lngTo = CLng(gFrmプリント範囲.txt委託To.Text)
                End If
            End If

            If gudt項目Data(14).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999 Then
                Else
                    .gPara基本(15).blnWhereFlag = True
                    .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                    .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートTo.Text)
                End If
            End If
            If gudt項目Data(15).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then
                Else
                    .gPara基本(20).blnWhereFlag = True
                    .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                    .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジTo.Text)
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Copies the codes of the checked stores into mudtTENPO_SET, in list order, and leaves
    ''' mintTENPO_Free_MAX equal to their count. If nothing is checked, the array stays empty and
    ''' the count is 0, while the store WHERE flag is still set.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()
        Dim intcnt As Integer
        Dim intW As Integer
        Dim i As Integer

        i = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrm集計明細

            ' Starting at -1 puts the first checked store at index 0. With positions 0 and 3
            ' checked, the array becomes {code at 0, code at 3} and the count becomes 2.
            intW = -1

            .gPara基本(3).blnWhereFlag = True
            .mudtTENPO_SET = New Integer() {}
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True

            ' Reads positions 0 to mintTenpo_Max - 1; a maximum of 0 skips the loop.
            For intcnt = 0 To i - 1
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intcnt).blnTSEL = True Then
                    intW = intW + 1
                    .mintTENPO_Free_MAX = intW + 1
                    ' ReDim Preserve grows the array by one slot on each hit and keeps the codes
                    ' already stored.
                    ReDim Preserve .mudtTENPO_SET(intW)

                    .mudtTENPO_SET(intW) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intcnt).intCd
                End If
            Next
        End With
    End Sub

#End Region

#Region "  表計算   "

    '**********************************************************************
    ' 処 理 名 ： PDF出力
    ' 関 数 名 ： fncPDFFile_Out
    ' 引    数 ： なし
    ' 備    考 ： なし
    '**********************************************************************
    Private Function fncPDFFile_Out() As Integer
        Dim intStatus As Integer                'データ取得ステータス

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        ' The default name joins the stripped title and the program ID. For example, "売上集計" and
        ' "SK2130" give "売上集計_SK2130.PDF".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & _
                                        gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        ' All the write settings above must be assigned before this call, and the status is read
        ' only after it returns.
        gobjCommDB.pfcCSV_Write_Main()
        intStatus = gobjCommDB.mintCSV_Write_Status

        ' Each status picks a message number: 0 uses 29, 1 uses 21, 2 uses 23 and any other value
        ' uses 20. The text is replaced only when FncGET_MSG returns True, yet cntsubFP_Disp(5)
        ' runs in every branch, so it can show whatever message was set before.
        Select Case intStatus
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End Select

        ' The raw status is returned, so callers can tell the outcomes apart.
        fncPDFFile_Out = intStatus
    End Function

#End Region

End Class
