Namespace Global.clsCommDB

    ''' <summary>
    ''' マスタ参照の共通部分（接続と共通ＤＢ）
    ''' </summary>
    Public Class clsマスタ

        ''' <summary>
        ''' Nothing until assigned. Every fncSQL_Get call runs on this connection.
        ''' </summary>
        Public mcnnMate As NpgsqlConnection
        Public mobjcommDB As mclsCommDB

        ''' <summary>パラメータ（名前, 値, 名前, 値 …）付きでＳＱＬを実行し、結果を返す</summary>
        Protected Function fncSQL_Get(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As DataTable
            Dim dtb As New DataTable
            Using cmd As New NpgsqlCommand(strSQL, mcnnMate)
                ' Arguments are read as name/value pairs. For ("kaisya",1,"from",10,"to",20), i
                ' takes 0, 2 and 4. A trailing name with no value is ignored, and no arguments
                ' gives no parameters.
                For i As Integer = 0 To objPara.Length - 2 Step 2
                    cmd.Parameters.AddWithValue(CStr(objPara(i)), objPara(i + 1))
                Next
                Using da As New NpgsqlDataAdapter(cmd)
                    ' Fill opens a closed connection itself and closes it again afterwards.
                    da.Fill(dtb)
                End Using
            End Using
            Return dtb
        End Function

    End Class

    ''' <summary>店舗マスタ</summary>
    Public Class cls店舗マスタ
        Inherits clsマスタ

        ''' <summary>店舗名称（マスタになければ空文字）</summary>
        Public Function fnc店舗名称取得(ByVal tenpo As Object) As String
            ' CInt runs before the query, so a value that cannot convert throws here.
            Dim dtb As DataTable = fncSQL_Get("SELECT tenpo_nm FROM tenpo WHERE tenpo = @tenpo", "tenpo", CInt(tenpo))
            If dtb.Rows.Count = 0 Then Return ""
            Return CStr(dtb.Rows(0)("tenpo_nm"))
        End Function

    End Class

    ''' <summary>担当者マスタ</summary>
    Public Class cls担当者マスタ
        Inherits clsマスタ

        Public mintKAISYA As Integer            '会社

        ''' <summary>担当者名称（マスタになければ空文字）</summary>
        Public Function fnc担当者名称取得(ByVal tanto As Object) As String
            Dim dtb As DataTable = fncSQL_Get("SELECT tanto_nm FROM tanto WHERE tanto = @tanto", "tanto", CLng(tanto))
            If dtb.Rows.Count = 0 Then Return ""
            Return CStr(dtb.Rows(0)("tanto_nm"))
        End Function

        ''' <summary>
        ''' 会社 mintKAISYA の、所属店舗が strTenpo（"= 5"、" IN ( 0 ,3,15 ) " 等のＳＱＬ条件）に当たり
        ''' 担当者番号が lngFrom～lngTo の担当者を dtb（キー TENPO, TANTO）に追加する。
        ''' blnItemTenpo: (店舗, 担当者) の行、blnAllTenpo: (99999, 担当者) の行。既にある行は追加しない。
        ''' </summary>
        Public Function FncTANTO_DataTable_Get_Tenpo(ByVal dtb As DataTable, ByVal blnItemTenpo As Boolean, ByVal blnAllTenpo As Boolean,
                                                     ByVal strTenpo As String, ByVal lngFrom As Long, ByVal lngTo As Long) As Boolean
            ' strTenpo goes into the SQL text as is, so it must hold both operator and value: "=
            ' 5" gives "tenpo = 5". ORDER BY adds the rows in store, then staff order.
            Dim dtbTanto As DataTable = fncSQL_Get("SELECT tenpo, tanto FROM tanto WHERE kaisya = @kaisya AND tenpo " & strTenpo &
                                                   " AND tanto BETWEEN @from AND @to ORDER BY tenpo, tanto",
                                                   "kaisya", mintKAISYA, "from", lngFrom, "to", lngTo)
            For Each row As DataRow In dtbTanto.Rows
                ' With both flags, staff 7 in stores 3 and 15 adds (3,7), (15,7) and a single
                ' (99999,7), because subTanto_Add skips the duplicate.
                If blnItemTenpo Then subTanto_Add(dtb, row("tenpo"), row("tanto"))
                If blnAllTenpo Then subTanto_Add(dtb, 99999, row("tanto"))
            Next
            ' Returns True whether or not any rows were added.
            Return True
        End Function

        Private Sub subTanto_Add(ByVal dtb As DataTable, ByVal intTenpo As Integer, ByVal lngTanto As Long)
            ' Rows.Find needs dtb to have a primary key of TENPO then TANTO. Without one it throws
            ' MissingPrimaryKeyException.
            If dtb.Rows.Find(New Object() {intTenpo, lngTanto}) IsNot Nothing Then Exit Sub
            Dim row As DataRow = dtb.NewRow
            row("TENPO") = intTenpo
            row("TANTO") = lngTanto
            dtb.Rows.Add(row)
        End Sub

    End Class

    ''' <summary>得意先（会員）マスタ</summary>
    Public Class clsKMFマスタ
        Inherits clsマスタ

        ''' <summary>会員なら客コード、非会員（コード 0・マスタなし）なら 0</summary>
        Public Function fncKMF_Check(ByVal kayku As Object) As Long
            Dim lngKayku As Long = CLng(kayku)
            ' Code 0 returns at once without a query.
            If lngKayku = 0 Then Return 0
            ' Only whether the row exists is checked. No other kmf column is read.
            If fncSQL_Get("SELECT kayku FROM kmf WHERE kayku = @kayku", "kayku", lngKayku).Rows.Count = 0 Then Return 0
            Return lngKayku
        End Function

    End Class

    ''' <summary>システムマスタ</summary>
    Public Class clsシステムマスタ
        Inherits clsマスタ

        Public Structure udtSYSTM
            Public mintKAISYA As Integer        '会社
            Public mintHAJIME As Integer        '期首月
            Public mintSIME As Integer          '締日（0:月末）
        End Structure

        ''' <summary>
        ''' A single entry. Every function uses index 0.
        ''' </summary>
        Public mudtSYSTM(0) As udtSYSTM

        Public Sub subシステム_Clear_All()
            ' Replaces the entry with a default one, so mintKAISYA becomes 0 as well.
            mudtSYSTM = New udtSYSTM(0) {}
        End Sub

        ''' <summary>mudtSYSTM(0).mintKAISYA の期首月・締日を読む（会社がなければ False）</summary>
        Public Function fncシステム_get() As Boolean
            ' mudtSYSTM(0).mintKAISYA must be set first. Only the first row found is read.
            Dim dtb As DataTable = fncSQL_Get("SELECT hajime, sime FROM systm WHERE kaisya = @kaisya", "kaisya", mudtSYSTM(0).mintKAISYA)
            If dtb.Rows.Count = 0 Then Return False
            mudtSYSTM(0).mintHAJIME = CInt(dtb.Rows(0)("hajime"))
            mudtSYSTM(0).mintSIME = CInt(dtb.Rows(0)("sime"))
            Return True
        End Function

    End Class

End Namespace
