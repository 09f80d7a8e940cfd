''' <summary>
''' 担当者会員非会員売上一覧表の共通変数とプログラムで使うオブジェクト
''' </summary>
Public Module ModSK2130_Main

    '-------------------------------------------------------------------------
    '　プログラム情報
    '-------------------------------------------------------------------------
    Public gstrPGMID As String = "SK2130"
    Public gstrVER As String
    Public gHeaderTitle As String
    Public gstrAPL_PATH As String
    Public gstrPrinterNm As String

    '-------------------------------------------------------------------------
    '　共通オブジェクト（subグローバル生成で作成）
    '-------------------------------------------------------------------------
    Public gobjCommDB As clsCommDB.mclsCommDB
    ''' <summary>
    ''' Created here as an unopened connection that is a separate object from gobjCommDB.mcnnMate.
    ''' pfcDBOpen opens only the latter.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public gFrmプリント範囲 As Frmプリント範囲.mFrmプリント範囲
    ''' <summary>
    ''' Each summary form exists once. Every showing of the same instance replaces its
    ''' gudtOutTable_1 contents.
    ''' </summary>
    Public gFrm集計明細 As Frm集計明細.mFrm集計明細
    Public gFrm集計合計 As Frm集計合計.mFrm集計合計
    Public gFrmMs_Get As clsCommDB.clsマスタ
    Public gobjPassWord As mFrmPassWord
    Public gcntFP As cntFkeyPanel86.cntFkeyPanel86
    Public gobj日付管理 As cls共通処理.cls日付管理

    ' マスタ
    Public gobjTenpo As clsCommDB.cls店舗マスタ
    Public gobjTanto As clsCommDB.cls担当者マスタ
    Public gobjKmf As clsCommDB.clsKMFマスタ
    Public gobjSystm As clsCommDB.clsシステムマスタ
    ''' <summary>
    ''' These are plain clsマスタ instances, whose only query function is protected.
    ''' </summary>
    Public gobjDbnri As clsCommDB.clsマスタ
    Public gobjBunri As clsCommDB.clsマスタ
    Public gobjBumon As clsCommDB.clsマスタ
    Public gobjSiire As clsCommDB.clsマスタ
    Public gobjMaker As clsCommDB.clsマスタ
    Public gobjRegmf As clsCommDB.clsマスタ
    Public gobjSyohn As clsCommDB.clsマスタ
    Public gobjClass As clsCommDB.clsマスタ

    ' 集計テーブル
    Public gdtbMain As DataTable
    Public gdtbKyaku As DataTable
    Public gdtbTenpoTotal As DataTable
    Public gItemData As udtItemData

    ' 画面定義
    Public gudt項目Data() As Frmプリント範囲.mFrmプリント範囲.項目
    Public gudtCommandData() As Frmプリント範囲.mFrmプリント範囲.Command項目
    Public gudtチェックボックス項目Data() As Frmプリント範囲.mFrmプリント範囲.チェックボックス項目
    Public gudtラジオボックス項目Data() As Frmプリント範囲.mFrmプリント範囲.チェックボックス項目
    Public gudt帳票ヘッダー項目Data() As udt帳票ヘッダー項目

    '-------------------------------------------------------------------------
    '　初期設定（INI\初期設定.xml）
    '-------------------------------------------------------------------------
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer

    '-------------------------------------------------------------------------
    '　実行条件
    '-------------------------------------------------------------------------
    Public gintPrintType As Integer                 '1:プレビュー、2:印刷、3:PDF
    Public gintRbn1_Type As Integer                 'プリント順
    Public gblnItemTenpo As Boolean                 '個別店舗
    Public gblnAllTenpo As Boolean                  '店舗合計
    Public gblnChk1_1 As Boolean                    '本年なし対象外

    ''' <summary>集計ワーク</summary>
    Public Structure udtItemData
        Public intTENPO As Integer
        Public lngTanto As Long
        Public lngKYAKU As Long
        Public decKosu As Decimal
        Public decUrkei As Decimal
        Public decKyaku As Decimal
    End Structure

    ''' <summary>帳票ヘッダー項目</summary>
    Public Structure udt帳票ヘッダー項目
        ''' <summary>
        ''' Thirty header names per entry. gudt帳票ヘッダー項目Data holds 5 entries (0 to 4).
        ''' </summary>
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Public mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Public mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Public mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    ''' <summary>
    ''' A module's Sub New runs once, before the first use of any member of the module, so every
    ''' object exists before any caller touches it.
    ''' </summary>
    Sub New()
        Call subグローバル生成()
    End Sub

    ''' <summary>
    ''' プログラムで使うオブジェクトと集計テーブルを新しく作る。
    ''' </summary>
    Public Sub subグローバル生成()
        ' Calling this again replaces every object, form and table. References kept elsewhere
        ' still point to the old instances.
        gobjCommDB = New clsCommDB.mclsCommDB
        mcnnMate = New NpgsqlConnection
        gFrmプリント範囲 = New Frmプリント範囲.mFrmプリント範囲
        gFrm集計明細 = New Frm集計明細.mFrm集計明細
        gFrm集計合計 = New Frm集計合計.mFrm集計合計
        gFrmMs_Get = New clsCommDB.clsマスタ
        gobjPassWord = New mFrmPassWord
        gobj日付管理 = New cls共通処理.cls日付管理

        gobjTenpo = New clsCommDB.cls店舗マスタ
        gobjTanto = New clsCommDB.cls担当者マスタ
        gobjKmf = New clsCommDB.clsKMFマスタ
        gobjSystm = New clsCommDB.clsシステムマスタ
        gobjDbnri = New clsCommDB.clsマスタ
        gobjBunri = New clsCommDB.clsマスタ
        gobjBumon = New clsCommDB.clsマスタ
        gobjSiire = New clsCommDB.clsマスタ
        gobjMaker = New clsCommDB.clsマスタ
        gobjRegmf = New clsCommDB.clsマスタ
        gobjSyohn = New clsCommDB.clsマスタ
        gobjClass = New clsCommDB.clsマスタ

        gdtbMain = New DataTable
        gdtbKyaku = New DataTable
        gdtbTenpoTotal = New DataTable

        ' ReDim without Preserve gives default-valued elements: 24 items, 6 commands, 3 check
        ' boxes, 3 radio items and 5 header sets.
        ReDim gudt項目Data(23)
        ReDim gudtCommandData(5)
        ReDim gudtチェックボックス項目Data(2)
        ReDim gudtラジオボックス項目Data(2)
        ReDim gudt帳票ヘッダー項目Data(4)
    End Sub

    '-------------------------------------------------------------------------
    '　名称取得
    '-------------------------------------------------------------------------
    Public Function gFnc店舗名称取得(ByVal objTenpo As Object) As String
        ' The argument is passed on as is. fnc店舗名称取得 converts it with CInt and returns "" when the
        ' store has no row.
        Return gobjTenpo.fnc店舗名称取得(objTenpo)
    End Function

    Public Function gFnc担当者名称取得(ByVal objTanto As Object) As String
        Return gobjTanto.fnc担当者名称取得(objTanto)
    End Function

    ''' <summary>会員チェック（0:非会員）</summary>
    Public Function gFncKMF_Check(ByVal objKyaku As Object) As Long
        ' Returns the customer code itself for a member. It returns 0 both for code 0 and for a
        ' code not found in kmf.
        Return gobjKmf.fncKMF_Check(objKyaku)
    End Function

End Module
