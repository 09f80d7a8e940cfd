' Exports the report to a CSV file for the mFrmSK2130 form. subＣＳＶ書出処理 fills the CSV settings on
' the shared gobjCommDB object, runs its save step, and branches on the status that step leaves in
' mintCSV_Write_Status. On status 0 the file gets a header line, then the column-title row, then
' the item rows from fncCSV_Write_Item, each step running only if the one before it returned True.
' Progress and result messages come from FncGET_MSG and are shown on the CntFP control of the
' print-range form, while write failures in the header and title steps show a message box instead.
Partial Public Class mFrmSK2130
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ＣＳＶ書出
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub subＣＳＶ書出処理()

        'パブリック変数心配
        Dim intIniCSV_WRITE_Status As Integer


        '書出し中メッセージ表示
        If gobjCommDB.FncGET_MSG(26, 26) Then
            ' Message 26 is shown before the save step starts. If FncGET_MSG returns False,
            ' mcntFPstrMsg keeps whatever text it already held.
            gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
        End If
        ' The display call runs whether or not the message lookup succeeded, and it uses the same
        ' argument 5 in every branch of this method.
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        'CSVファイル書出し項目設定
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        ' When the flag is 1, the save step starts from the folder of the last fully completed
        ' export, so gstrIniCSV_WRITE_PATHLast must be set before this point. Otherwise it starts
        ' from the folder configured in gstrIniCSV_WRITE_PATH.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        ' The default file name is the header title with full-width and half-width spaces removed,
        ' then an underscore, the program ID and ".csv". For example, a title of "A B" with ID
        ' "P1" gives "AB_P1.csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        ' The filter string uses the standard file-dialog format of description, a pipe, then the
        ' pattern.
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        ' The extension is given in upper case, matching the pattern in the filter above.
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        'CSVファイル書出し実行
        gobjCommDB.pfcCSV_Write_Main()

        'CSVファイル書出し戻り値取得
        ' The status must be read after pfcCSV_Write_Main returns, since it is set by that
        ' call.
        intIniCSV_WRITE_Status = gobjCommDB.mintCSV_Write_Status

        '戻り値チェック
        Select Case intIniCSV_WRITE_Status

            '--------------------------------------------
            ' 0:保存完了、
            '--------------------------------------------
            Case 0

                ' The order is fixed: the header line, then the title row (written inside
                ' fncCSV_Write_Head), then the item rows. If the header or title step fails, its
                ' own message box has already been shown, and no completion message appears.
                If fncCSV_Write_Head() Then
                    If fncCSV_Write_Item() Then

                        'データＣＳＶファイル書出完了ˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇ
                        If gobjCommDB.FncGET_MSG(27, 27) Then
                            ' The completion message 27 is set only when all three writing steps
                            ' return True.
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                        End If
                        ' The path saved just below is the one the save step left in
                        ' mstrCSV_Write_Path, so a later export with the last-path flag set starts
                        ' in that folder.
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        '直近CSVファイル名設定
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                        'ˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇˇ

                    End If
                End If

                '--------------------------------------------
                ' 1:ファイル名前入力が無い
                '--------------------------------------------
            Case 1
                'ファイル名称未入力メッセージ
                If gobjCommDB.FncGET_MSG(21, 21) Then
                    ' Status 1 means no file name was given. Message 21 is shown, and nothing is
                    ' written.
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                '--------------------------------------------
                ' 2:キャンセル
                '--------------------------------------------
            Case 2

                'ファイル書込みキャンセルメッセージ
                If gobjCommDB.FncGET_MSG(22, 22) Then
                    ' Status 2 means the user cancelled. Message 22 is shown, and nothing is
                    ' written.
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                '--------------------------------------------
                ' 上記以外
                '--------------------------------------------
            Case Else
                '任意のエラーコード指定ファイル名前変更エラーメッセージ
                If gobjCommDB.FncGET_MSG(20, 20) Then
                    ' Any status other than 0, 1 or 2, including negative values, falls here and
                    ' shows message 20.
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        End Select

    End Sub

    ''' <summary>
    ''' Writes the first line of the file, then the column-title row. It returns True only if both
    ''' writes succeed.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean

        Dim w_FncRtn As Boolean

        Dim w_HEAD As String = String.Empty
        ' The header line is the spaceless title followed by the program ID in parentheses and a
        ' CRLF. For example, "A B" with ID "P1" gives "AB(P1)" and a line break.
        w_HEAD = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf

        ' The header write passes False as the second argument, while the title row passes True.
        ' Apart from the text, this is the only difference between the two calls.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, w_HEAD) Then
            ' The title row is attempted only after the header write succeeds. Its result becomes
            ' this method's result, and it shows its own error message on failure.
            If fncCSV_Write_Title() Then

                w_FncRtn = True
            Else
                w_FncRtn = False
            End If
        Else
            ' On a failed header write, message 20 is shown in a modal box rather than on the
            ' CntFP control.
            If gobjCommDB.FncGET_MSG(20, 20) Then
                MsgBox(gobjCommDB.mstrMsg_1)
            End If
            w_FncRtn = False
        End If

        Return w_FncRtn

    End Function

    ''' <summary>
    ''' Builds the single column-title row: four key columns, then member, non-member and total
    ''' blocks for day, week and month, 58 labels in all. Each label ends with a comma, so the
    ''' row ends with one too.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean

        Dim w_FncRtn As Boolean

        '------------------------------------------------------------
        'CSVタイトル行作成
        '------------------------------------------------------------
        Dim w_TITLE_LINE As String = String.Empty
        ' The row starts with four fixed key columns. Every block after them has the same six
        ' measures in the same order, so a change to one block's measures must be repeated in all
        ' nine blocks to keep the columns aligned.
        w_TITLE_LINE = "店舗,店舗名称,担当者,担当者名称,"
        ' Day labels use the from-date text with slashes removed, so text typed as "yyyy/MM/dd"
        ' becomes "yyyyMMdd" inside the label.
        w_TITLE_LINE = w_TITLE_LINE & "会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿前年比,"

        ' Week labels join the integer start and end values from gobj日付管理 with a hyphen. These
        ' values are read as they are at call time and are not recalculated here.
        w_TITLE_LINE = w_TITLE_LINE & "会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿前年比,"

        ' Month labels follow the same start-hyphen-end pattern, using the month fields.
        w_TITLE_LINE = w_TITLE_LINE & "会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿前年比,"

        ' The non-member blocks repeat the member blocks' day, week and month labels with a
        ' different prefix.
        w_TITLE_LINE = w_TITLE_LINE & "非会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿前年比,"

        w_TITLE_LINE = w_TITLE_LINE & "非会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿前年比,"

        w_TITLE_LINE = w_TITLE_LINE & "非会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "非会員月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿前年比,"

        ' The last three blocks have no member prefix and use the same day, week and month labels.
        w_TITLE_LINE = w_TITLE_LINE & "日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "日売上＿" & Replace(gFrmプリント範囲.txt日付From.Text, "/", "") & "＿前年比,"

        w_TITLE_LINE = w_TITLE_LINE & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "週売上＿" & gobj日付管理.mintStart週日付 & "-" & gobj日付管理.mintEnd週日付 & "＿前年比,"

        w_TITLE_LINE = w_TITLE_LINE & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上客数,"
        w_TITLE_LINE = w_TITLE_LINE & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上点数,"
        w_TITLE_LINE = w_TITLE_LINE & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿ｾｯﾄ率,"
        w_TITLE_LINE = w_TITLE_LINE & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿売上金額,"
        w_TITLE_LINE = w_TITLE_LINE & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿構成比,"
        w_TITLE_LINE = w_TITLE_LINE & "月売上＿" & gobj日付管理.mintStart月日付 & "-" & gobj日付管理.mintEnd月日付 & "＿前年比,"


        ' The whole row is written in one call, with no CRLF appended here, unlike the header
        ' line.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, w_TITLE_LINE) Then

            w_FncRtn = True

        Else
            ' On failure, message 20 is shown in a modal box, and False is returned to
            ' fncCSV_Write_Head, which then also returns False.
            If gobjCommDB.FncGET_MSG(20, 20) Then
                MsgBox(gobjCommDB.mstrMsg_1)
            End If
            w_FncRtn = False

        End If

        Return w_FncRtn

    End Function

End Class
