Namespace Global.Frm集計明細

    ''' <summary>
    ''' 基本項目の集計条件。添字が売上集計(urtzm)の列を表す（1 計上日、3 店舗、4 大分類、5 分類、
    ''' 6 部門、7 仕入先、8 メーカー、9 クラス、10 商品、11 担当者、12 得意先、15 レポート、19 委託、20 レジ）。
    ''' </summary>
    Public Structure udtPara基本
        ''' <summary>
        ''' sub集計実行 only tests this against 0, 1 and 2, so any other value keeps the column out of
        ''' GROUP BY. Columns that share the same value are listed in ascending index order.
        ''' </summary>
        Public intGroup As Integer          '集計キー順 0,1,2（999:キー対象外）
        ''' <summary>
        ''' The range is inclusive because it becomes a BETWEEN. For index 3 with mblnTenpoFree set,
        ''' lngFrom and lngTo are ignored and the selected store list is used instead.
        ''' </summary>
        Public blnWhereFlag As Boolean      'True: lngFrom～lngTo を抽出条件にする
        Public lngFrom As Long
        Public lngTo As Long
    End Structure

    ''' <summary>取得対象の指定</summary>
    Public Structure udtPara取得
        Public blnGetFlag As Boolean
    End Structure

    ''' <summary>ＳＱＬヒント（SELECT の直後に入れる）</summary>
    Public Structure udtParaヒント
        ''' <summary>
        ''' The text is joined straight after the SELECT keyword with nothing in between, and a
        ''' single space follows it.
        ''' </summary>
        Public strHinto As String
    End Structure

    ''' <summary>
    ''' 集計フォーム（集計明細・集計合計）の共通部分。表示されると gPara* の条件で urtzm を集計して
    ''' gudtOutTable_1 に入れ、自分で閉じる。集計キーは intGroup 0,1,2 の順（列名は "G" + 列名）、
    ''' 集計する値は派生フォームが渡す。
    ''' </summary>
    Public MustInherit Class mFrm集計共通
        Inherits Form

        ''' <summary>
        ''' Every query in sub集計実行 runs on this connection, so it must be assigned before the form
        ''' is shown.
        ''' </summary>
        Public gcnnMate As NpgsqlConnection
        Public gintDataTableNo As Integer           '出力先データテーブル番号（1: gudtOutTable_1）
        Public gintBaraType As Integer              'バラタイプ（0: 売上数量）
        Public gblnFrmDisp As Boolean               '集計中フォーム表示

        ''' <summary>
        ''' The index is the urtzm column number given by mstr列名, so only indexes 1 to 20 are ever
        ''' read.
        ''' </summary>
        Public gPara基本() As udtPara基本
        Public gPara取得() As udtPara取得
        Public gPara明細() As udtPara取得

        ''' <summary>
        ''' Each showing of the form rebuilds this table with the key columns first and the
        ''' aggregate columns after them. Callers read it once ShowDialog returns.
        ''' </summary>
        Public gudtOutTable_1 As New DataTable

        ''' <summary>
        ''' Only the first mintTENPO_Free_MAX entries are used. The array must hold at least that
        ''' many, or Array.Copy throws.
        ''' </summary>
        Public mudtTENPO_SET() As Integer           '選択店舗コード
        Public mintTENPO_Free_MAX As Integer        '選択店舗数
        Public mblnTenpoFree As Boolean             'True: 店舗条件は選択店舗

        ' gPara基本 の添字ごとの urtzm の列名（空は列なし）
        Private Shared ReadOnly mstr列名() As String = {"", "urdate", "", "tenpo", "dbnri", "bunri", "bumon", "siire", "maker", "clas",
                                                        "syohn", "tanto", "kayku", "", "", "report", "", "", "", "itaku", "regi"}
        ''' <summary>
        ''' Appended word for word after the key columns. Each derived class fixes it in its
        ''' constructor.
        ''' </summary>
        Private ReadOnly mstr集計列 As String      '集計する値（SELECT の集計列）

        ''' <summary>
        ''' subPara_new is called from the base constructor, so an override runs before the derived
        ''' class's own field initializers and constructor body.
        ''' </summary>
        Protected Sub New(ByVal str集計列 As String)
            mstr集計列 = str集計列
            Me.Text = "集計中"
            Me.ShowInTaskbar = False
            subPara_new()
        End Sub

        ''' <summary>集計パラメータの初期化：条件なし、From/To 0、集計キー対象外(999)</summary>
        Public Overridable Sub subPara_new()
            ' Allocates 31 entries (0 to 30) with blnWhereFlag False and From/To 0, so there are
            ' no conditions until a caller sets them.
            gPara基本 = New udtPara基本(30) {}
            For i As Integer = 0 To gPara基本.Length - 1
                ' Using 999 keeps every column out of the grouping until intGroup is set to 0, 1
                ' or 2.
                gPara基本(i).intGroup = 999
            Next
            gPara取得 = New udtPara取得(60) {}
            gPara明細 = New udtPara取得(20) {}
            ' An empty store list: with mblnTenpoFree set and a count of 0, ANY of an empty array
            ' matches no rows.
            mudtTENPO_SET = New Integer() {}
            mintTENPO_Free_MAX = 0
            mblnTenpoFree = False
        End Sub

        ''' <summary>SELECT の直後に入れるＳＱＬヒント</summary>
        Protected Overridable Function fncヒント() As String
            Return ""
        End Function

        Private Sub mFrm集計共通_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            Try
                ' If the query throws, the Finally still queues the close, and the exception
                ' leaves this handler.
                Call sub集計実行()
            Finally
                ' Shown の中で直接閉じると、Mono では次の ShowDialog で Shown が起きない。閉じるのは後回しにする。
                ' Close は範囲画面がアクティブなままだと Mono で捨てられるので、DialogResult で閉じる。
                Me.BeginInvoke(New MethodInvoker(Sub() Me.DialogResult = DialogResult.OK))
            End Try
        End Sub

        ''' <summary>
        ''' urtzm を条件で抽出し、集計キーごとに集計して gudtOutTable_1 に入れ直す。
        ''' 店舗自由選択時の店舗条件は mudtTENPO_SET の先頭 mintTENPO_Free_MAX 件（0件なら該当なし）。
        ''' </summary>
        Private Sub sub集計実行()
            Dim strWhere As String = ""
            Dim strKey As String = ""
            Dim strSelect As String = ""
            Dim n As Integer

            Using cmd As New NpgsqlCommand("", gcnnMate)
                '抽出条件
                For n = 1 To mstr列名.Length - 1
                    If mstr列名(n) <> "" AndAlso gPara基本(n).blnWhereFlag Then
                        If n = 3 AndAlso mblnTenpoFree Then
                            '選択店舗
                            Dim intList(mintTENPO_Free_MAX - 1) As Integer
                            Array.Copy(mudtTENPO_SET, intList, mintTENPO_Free_MAX)
                            strWhere = strWhere & " AND tenpo = ANY(@tenpo)"
                            cmd.Parameters.AddWithValue("tenpo", intList)
                        Else
                            ' Parameter names carry the index so each one is unique. For example,
                            ' index 11 gives "tanto BETWEEN @f11 AND @t11".
                            strWhere = strWhere & " AND " & mstr列名(n) & " BETWEEN @f" & n & " AND @t" & n
                            cmd.Parameters.AddWithValue("f" & n, gPara基本(n).lngFrom)
                            cmd.Parameters.AddWithValue("t" & n, gPara基本(n).lngTo)
                        End If
                    End If
                Next

                '集計キー
                For intG As Integer = 0 To 2
                    For n = 1 To mstr列名.Length - 1
                        If mstr列名(n) <> "" AndAlso gPara基本(n).intGroup = intG Then
                            strKey = strKey & If(strKey = "", "", ", ") & mstr列名(n)
                            ' The alias is G plus the upper-case name, for example tenpo gives
                            ' "GTENPO". The quotes keep the upper case in PostgreSQL. The trailing
                            ' ", " is followed by mstr集計列.
                            strSelect = strSelect & mstr列名(n) & " AS ""G" & mstr列名(n).ToUpper() & """, "
                        End If
                    Next
                Next

                ' Every condition starts with " AND ", and Substring(4) drops the first " AND".
                ' For example, " AND urdate BETWEEN @f1 AND @t1" becomes " WHERE urdate BETWEEN
                ' @f1 AND @t1". With no keys there is no GROUP BY, so one total row comes back,
                ' and COALESCE turns an empty sum into 0.
                cmd.CommandText = "SELECT" & fncヒント() & " " & strSelect & mstr集計列 & " FROM urtzm" &
                                  If(strWhere = "", "", " WHERE" & strWhere.Substring(4)) &
                                  If(strKey = "", "", " GROUP BY " & strKey & " ORDER BY " & strKey)

                ' Reset drops the old columns as well as the rows, so Fill builds the schema from
                ' this query rather than merging into the previous one.
                gudtOutTable_1.Reset()
                Using da As New NpgsqlDataAdapter(cmd)
                    da.Fill(gudtOutTable_1)
                End Using
            End Using
        End Sub

    End Class

    ''' <summary>
    ''' 売上集計フォーム。表示されると gPara* の条件で売上点数・売上金額を集計して gudtOutTable_1 に入れ、
    ''' 自分で閉じる（列 GTENPO、GTANTO、GKAYKU、URIALL_KOSU、URIALL_URKEI）。
    ''' </summary>
    Public Class mFrm集計明細
        Inherits mFrm集計共通

        Public gintTanaDate As Integer              '週末日付（0: 不要）
        ''' <summary>
        ''' Only index 4 is read, by fncヒント.
        ''' </summary>
        Public gParaヒント() As udtParaヒント

        Public Sub New()
            MyBase.New("COALESCE(SUM(kosu), 0) AS ""URIALL_KOSU"", COALESCE(SUM(urkei), 0) AS ""URIALL_URKEI""")
        End Sub

        ''' <summary>集計パラメータの初期化（ヒントも空にする）</summary>
        Public Overrides Sub subPara_new()
            ' The base runs first so gPara基本, gPara取得, gPara明細 and the store selection are reset
            ' too.
            MyBase.subPara_new()
            ' Allocates 11 entries. fncヒント reads index 4, so the array needs at least 5.
            gParaヒント = New udtParaヒント(10) {}
            For i As Integer = 0 To gParaヒント.Length - 1
                gParaヒント(i).strHinto = ""
            Next
        End Sub

        Protected Overrides Function fncヒント() As String
            Return gParaヒント(4).strHinto
        End Function

    End Class

End Namespace
