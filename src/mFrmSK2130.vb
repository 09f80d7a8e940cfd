' A hidden, disabled launcher form sets up the shared database connection, the master-data objects
' and the settings, then hands control to the print-range dialog gFrmプリント範囲 and closes when that
' dialog returns. Load starts the common DB object, opens or reuses the connection, and passes
' both to every master object and helper form. It then copies the initial settings into globals,
' reads the screen-definition XML and builds the summary data tables. Shown configures the
' dialog's header, function keys and default selections, applies the command-line choice and shows
' the dialog modally. Closing the launcher writes a few settings back, ends the common session,
' closes the connection only if Load opened it, and releases the globals.
Option Explicit On

Imports System
Imports System.Xml
Imports System.Data
Imports System.Drawing
Imports System.Text
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices

Imports System.Windows.Forms
Imports clsCommDB

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class mFrmSK2130
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' True only when Load opened the connection itself; FormClosed closes the connection only in
    ''' that case, so a connection that was already open is left alone.
    ''' </summary>
    Private mblnDBOpen As Boolean
    ''' <summary>画面定義が読めずに閉じた時 True</summary>
    Private mbln画面定義Err As Boolean

    ''' <summary>
    ''' Relative to Application.StartupPath; subXml_画面定義_Read prefixes that path, and Shown hands
    ''' the same relative name to the print-range dialog.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\SK2130_担当者会員非会員売上一覧表.xml"
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' Encoding used by the StreamReader when the screen-definition file is read.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    Public mXml画面定義 As New XmlData
    ''' <summary>
    ''' Built once for XmlData and reused by subXml_画面定義_Read to deserialize the definition file.
    ''' </summary>
    Private serializer As New Xml.Serialization.XmlSerializer(GetType(XmlData))

    Private mdecRec_Cnt As Decimal = 0D
    Private mdecRec_Cnt_M As Decimal = 0D
    Private mdecRec_Cnt_T As Decimal = 0D

    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    Private mstrCommand As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>アプリケーションのメイン エントリ ポイントです。</summary>
    <STAThread()> _
    Public Shared Sub Main()
        ' The form is 104x19 and disabled, so the real interface is the modal dialog opened in
        ' Shown; Application.Run returns once this launcher closes.
        Application.Run(New mFrmSK2130)
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Me
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(104, 19)
        Me.ControlBox = False
        Me.Enabled = False
        Me.ForeColor = System.Drawing.Color.White
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mFrmSK2130"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = ""
        Me.TransparencyKey = System.Drawing.Color.White
        Me.ResumeLayout(False)

    End Sub

#Region ""

    ''' <summary>
    ''' Runs after the dialog returns and Shown closes the launcher.
    ''' </summary>
    Private Sub mFrmSK2130_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed

        ' 初期設定Xmlへ書込み
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' Staff is zero-padded to five digits (123 becomes "00123") and the level is one digit.
        ' These values are placed in the shared settings object before psb共通終了 runs and before
        ' gobjCommDB is released below.
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        Call gobjCommDB.psb共通終了()

        ' Closes the connection only when this form opened it in Load.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        gobjCommDB = Nothing

        gobjTenpo = Nothing

        gobjDbnri = Nothing

        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjRegmf = Nothing
        gobjSystm = Nothing
        gobjClass = Nothing

        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrm集計合計 = Nothing
        gFrmプリント範囲 = Nothing

    End Sub

    ''' <summary>
    ''' Order matters here: the common start, the connection and the settings copy must come before
    ''' the screen definition and the system record are read, because those steps use the globals
    ''' filled here.
    ''' </summary>
    Private Sub mFrmSK2130_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ''------------------------------------------------------------------------------------
        gstrVER = "Ver " + Me.ProductVersion
        gstrAPL_PATH = Application.StartupPath

        '' パスの設定
        gobjCommDB.mstrPATH = gstrAPL_PATH

        ' End stops the program at once, so FormClosed and its cleanup do not run on this path or
        ' after a failed DB open.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' If the shared connection is closed, gobjCommDB opens one and this form takes ownership.
        ' Otherwise the already open connection is handed to gobjCommDB and mblnDBOpen stays
        ' False.
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True

        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False

        End If

        ' 全店選択可にする為に会社コードをセットしておく
        gobjCommDB.Xml初期設定.Xml処理店舗 = "99999"

        ' 納品管理マスター／発注先マスター用の値をセットする。
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        ' Every master object and helper form gets the same connection and the same gobjCommDB, so
        ' all queries go through one session.
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate

        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrm集計合計.gcnnMate = gobjCommDB.mcnnMate

        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB

        ' Fills mintSYSDATE and mintSYSDATE_Time, which are read on the next lines as the start
        ' date and time.
        gobjCommDB.pfcGetSysdate()

        '出力月の初期値をセットする。
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' The setting Xml処理店舗 was set to "99999" a few lines above, so gintIni処理店舗 receives that
        ' value here.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last

        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last

        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日


        ' コマンドラインの取得
        mstrCommand = Command()

        ''------------------------------------------------------------------------------------
        '' Ｘｍｌデータ 読込み
        ''------------------------------------------------------------------------------------
        Call subXml_画面定義_Read()

        ' The system table is cleared, the company code is placed in slot 0 as the lookup key, and
        ' the fetched record in slot 0 supplies the fiscal start and closing day.
        gobjSystm.subシステム_Clear_All()

        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社

        Call gobjSystm.fncシステム_get()

        ' システム情報より取得
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        ''------------------------------------------------------------------------------------
        '合計用データテーブルのカラム追加
        Call subMainDataTable_Set()
        ' The summary tables are given their columns here, before any output can be requested from
        ' the dialog.
        Call subKyakuDataTable_Set()
        Call subTenpoTotalDataTable_Set()
        ''---------------------------------

    End Sub

    ''' <summary>
    ''' Handles the dialog's Frmプリント範囲_ShownGo event wired in Shown. With store 99999 (all stores),
    ''' the dialog is given the store value, its items are set and initialised, and free store
    ''' selection is enabled. Otherwise item 1's ToTxtFlag is cleared and the From date text is
    ''' selected.
    ''' </summary>
    Private Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲

            If gintIni処理店舗 = 99999 Then

                .gintIni処理店舗 = gintIni処理店舗
                Call .sub画面項目セット処理()

                Call .sub画面初期化()
                Call .Sub店舗自由選択()


            Else
                .gudt項目Data(1).mintToTxtFlag = 0
                .txt日付From.SelectAll()
            End If


        End With

    End Sub

    ''' <summary>
    ''' Runs after Load. The handlers must be wired and the arrays, header and keys prepared before
    ''' ShowDialog, since the dialog raises ShownGo when it appears.
    ''' </summary>
    Private Sub FrmSK2130_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        Dim lngWork As Integer

        ' Load の中で閉じても Shown が起きる環境があるため、画面定義が読めなかった時はここで閉じる
        If mbln画面定義Err Then
            Me.Enabled = True
            Me.Close()
            Exit Sub
        End If

        With gFrmプリント範囲
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            ' 画面定義ファイル名の設定
            .mstr画面定義_File = mstr画面定義_File

            ' Each array is allocated and then replaced by the source array itself, so the dialog
            ' and this form refer to the same arrays, and the defaults set further down are
            ' visible through both.
            .gudtCommandData = New Frmプリント範囲.mFrmプリント範囲.Command項目(gudtCommandData.Length) {}
            .gudtCommandData = gudtCommandData

            .gudtチェックボックス項目Data = New Frmプリント範囲.mFrmプリント範囲.チェックボックス項目(gudtチェックボックス項目Data.Length) {}
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            .gudtラジオボックス項目Data = New Frmプリント範囲.mFrmプリント範囲.チェックボックス項目(gudtラジオボックス項目Data.Length) {}
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            .gudt項目Data = New Frmプリント範囲.mFrmプリント範囲.項目(gudt項目Data.Length) {}
            .gudt項目Data = gudt項目Data

            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd

            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            'ヘッダーコントロール
            Call .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle    '表題
            .CntHP.mcntHP_NAME(1) = gstrIni名称
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            ' The format "####0" gives at least one digit without padding, so store 7 shows as
            ' "7".
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            .glngIni担当者 = glngIni担当者

            'プリンタ設定
            If Len(mXml画面定義.Xmlプリンター.Trim()) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター   'プリンター

            End If
            '
            Call .CntHP.mcntHP_Disp()

            'フッダーコントロール（初期化＋表示）
            Call .CntFP.mcntFP_Init()
            ' Keys 1, 3, 5, 6, 7 and 8 get labels and colours; key 3 starts disabled. Slots 13 and
            ' 17 carry a second set labelled "F1 " and "F5 ".
            .CntFP.mcntFPintF_FUNC(0) = True
            ' F1
            .CntFP.mcntFPintF_FUNC(1) = True
            ' F1を追加(Enable=trueにすると自動的に画面に表示される)
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black

            ' F3
            ' 普段は不可(False)にしておき、必要な時Trueにして有効にする
            .CntFP.mcntFPintF_FUNC(3) = False
            ' F3を追加(Enable=trueにすると自動的に画面に表示される)
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red

            'f5
            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示


            'f6
            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字


            'f7
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            'f8
            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            'f1
            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black

            'f5
            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black


            ' Copies the enabled flags for keys 1 to 24 into the dialog's Fkey array, so keys 3,
            ' 13 and 17 begin off.
            For lngWork = 1 To 24
                .Fkey(lngWork) = .CntFP.mcntFPintF_FUNC(lngWork) '' 可(True)、不可(False)を設定
            Next

            'フッダーコントロール（初期化＋表示）
            Call .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False

            ''ヘッダーコントロール
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "#0")
            Call .CntHP.mcntHP_Disp()
            ' After the footer is drawn, all eight defined keys are switched on and
            ' subFkey_Function applies the Fkey states.
            .Fkey(1) = True   '終了
            .Fkey(3) = True   '中止
            .Fkey(5) = True   '表示
            .Fkey(6) = True   '即印字
            .Fkey(7) = True   'PDF
            .Fkey(8) = True   'CSV
            .Fkey(13) = True   '担当者
            .Fkey(17) = True   '設定
            .subFkey_Function()

            ' 初期値セット
            .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
            .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True

            .gudtラジオボックス項目Data(1).mblnchkNm1_Chk = True

            .gudtチェックボックス項目Data(2).mblnchkNm1_Chk = True


            ' Runs after the defaults, so a command-line choice is added to them.
            Call subCommand_処理()

            ' Blocks until the dialog closes. Only then is the launcher closed, which raises
            ' FormClosed and ends Application.Run.
            .ShowDialog()

            ' 使用不可のままでは Close が効かない環境があるため、閉じる前に使用可にする
            Me.Enabled = True
            Me.Close()

        End With

    End Sub

    ''' <summary>
    ''' When radio group 2 has flag 1, the first command datum selects its option. The values 1 to 5
    ''' check options 1 to 5; empty, non-numeric, 0, 6 and any other number check option 6. For
    ''' example "3" checks option 3, and "abc" or "9" checks option 6. Options are only set, never
    ''' cleared, here.
    ''' </summary>
    Private Sub subCommand_処理()
        Dim intA As Integer

        '----------
        ' ｺﾏﾝﾄﾞラインのパラメーターのチェック
        With gFrmプリント範囲
            intA = 2
            If .gudtラジオボックス項目Data(intA).mintFlag = 1 Then

                If gudtCommandData(1).mstrConnand = Nothing Then
                    .gudtラジオボックス項目Data(intA).mblnchkNm6_Chk = True

                ElseIf IsNumeric(gudtCommandData(1).mstrConnand) = False Then
                    .gudtラジオボックス項目Data(intA).mblnchkNm6_Chk = True

                ElseIf CInt(gudtCommandData(1).mstrConnand) = 0 Then
                    .gudtラジオボックス項目Data(intA).mblnchkNm6_Chk = True

                Else
                    Select Case CInt(gudtCommandData(1).mstrConnand)
                        Case 1
                            .gudtラジオボックス項目Data(intA).mblnchkNm1_Chk = True

                        Case 2
                            .gudtラジオボックス項目Data(intA).mblnchkNm2_Chk = True

                        Case 3
                            .gudtラジオボックス項目Data(intA).mblnchkNm3_Chk = True

                        Case 4
                            .gudtラジオボックス項目Data(intA).mblnchkNm4_Chk = True

                        Case 5
                            .gudtラジオボックス項目Data(intA).mblnchkNm5_Chk = True

                        Case 6
                            .gudtラジオボックス項目Data(intA).mblnchkNm6_Chk = True

                        Case Else
                            .gudtラジオボックス項目Data(intA).mblnchkNm6_Chk = True

                    End Select
                End If
            End If


        End With

    End Sub

#End Region

    ''' <summary>
    ''' Reads the screen definition from the startup path. If the file is missing, subXML_NoFile
    ''' runs before the item data is filled.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        ' Xml画面定義ファイルの存在チェック
        mstrXml画面定義_File = gstrAPL_PATH + mstr画面定義_File

        Dim sr As System.IO.StreamReader
        If System.IO.File.Exists(mstrXml画面定義_File) = True Then

            ''------------------------------------------------------------------------------------
            '' Ｘｍｌデータ 読込み
            ''------------------------------------------------------------------------------------
            sr = New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)

            '読み込んで逆シリアル化する
            Try
                ' The deserialized XmlData replaces the default instance, and subXml_to_項目Data
                ' then maps it into the item arrays used by Shown.
                mXml画面定義 =
                   CType(serializer.Deserialize(sr), XmlData)

                '閉じる
                sr.Close()

                subXml_to_項目Data()

            Catch ex As Exception
                ' On failure the message for code 90/90 is shown only if FncGET_MSG finds it. The
                ' reader is closed, and the error flag makes Shown close the launcher, since a
                ' Close from Load does not stop Shown.
                If gobjCommDB.FncGET_MSG(90, 90) = True Then
                    MsgBox(gobjCommDB.mstrMsg_1)
                End If
                '閉じる
                sr.Close()
                mbln画面定義Err = True
                Me.Close()

            End Try


        Else


            'Xmlデータを作成してください
            Call subXML_NoFile()

            '表示データを設定してください
            Call subXml_to_項目Data()

        End If
    End Sub

End Class
