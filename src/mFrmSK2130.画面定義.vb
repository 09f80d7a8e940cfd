' Builds this form's screen and report definition from comma-separated strings held in mXml画面定義,
' and writes a default set of those strings to the definition file when none exists. subXML_NoFile
' fills every string property with defaults and serializes the object to mstrXml画面定義_File in
' Shift_JIS. subXml_to_項目Data splits each string on commas and passes the pieces to converters.
' Those converters copy values by position into slots of the shared arrays gudt項目Data,
' gudtチェックボックス項目Data, gudtラジオボックス項目Data, gudt帳票ヘッダー項目Data and gudtCommandData. Field 0 of each
' definition string is a placeholder that no converter reads, so real values start at index 1.
' Because the converters index fixed positions, each string must carry as many fields as its
' converter reads and its numeric fields must parse, or the conversion throws.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Xml.Serialization
Imports System.IO

Partial Public Class mFrmSK2130
    Inherits System.Windows.Forms.Form

#Region "フィールド"


#End Region

#Region " 定義ファイルを作成処理 "
    ''' <summary>
    ''' Fills every property of mXml画面定義 with a default comma-separated string and then writes the
    ''' whole object to disk, so the definition file exists and is complete for a later load. Each
    ''' string's field count and order must match what the converters below index.
    ''' </summary>
    Private Sub subXML_NoFile()

        '定義ファイルが存在しない時にダミーの定義データをセットしてファイルを作成する。


        'もろもろ定義
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' Xml名称 just above is a header row naming the item columns; it is saved but never parsed
        ' by subXml_to_項目Data. The title row becomes slot 0 with Flag 2 and Home 999, and Home is
        ' later overridden.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0002,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,担当者会員非会員売上一覧                                 ,                  ,"
        ' Read as slot 1: Flag 10, Key 3, position (220,124), Index 1, TabStop 1, Home 3, Order 1,
        ' NoteFlag 0, ToTxtFlag 1, InitFrom 0, InitTo 99999, NnsMaxByte 5, CopyFlag 1. The label
        ' keeps its trailing spaces because text fields are not trimmed.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0010,003,0220,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0176,0000,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,基準日付*:     ,0001,001,0220,0202,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000007,00000000,日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0234,0000,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0286,0000,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:         ,0000,006,0220,0336,0000,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0386,0000,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0442,0000,0001,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        ' The product row has the widest range here, 0 to 999,999,999,999 with NnsMaxByte 13,
        ' which only fits because InitFrom and InitTo are read with CLng.
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0498,0000,0001,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0234,0000,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0001,011,0220,0234,0003,0001,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0001,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,委託   :     　,0000,019,0220,0554,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,レポート : ,0000,015,0220,0582,0000,0001,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0480,0000,0001,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' Check and radio strings share one layout: field 1 is a flag, field 2 the group box
        ' caption, and fields 3 to 6 its X, Y, width and height. Fields 7 to 30 hold six groups of
        ' flag, X, Y and caption, and the trailing comma adds an empty field 31 that is never
        ' read. Here the box sits at (220,510) with size 600×62.
        mXml画面定義.Xmlチェック1 = "Dummy,1,プリント店舗,220,510,600,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
        mXml画面定義.Xmlチェック2 = "Dummy,1,対象担当者  ,222,440,600,062,1,152,024,本年なし対象外,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
        ' The leading full-width space in field 0 has no effect, since field 0 is never read.
        mXml画面定義.Xmlラジオ1 = "　Dummy,1,プリント順　,220,370,600,062,1,100,024,コード順,1,220,024,日売上順,1,340,024,週売上順  ,1,460,024,月売上順,0,588,024,box5    ,0,588,024,box6    ,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,220,114,220,300,1,060,040,日 次   ,1,060,080,週      ,1,060,120,月　次  ,1,060,160,４半期  ,1,060,200,年　次  ,1,060,240,期間指定,"

        ' Report headers are copied as raw text into 30 name fields, so each of these strings
        ' needs at least 31 fields after splitting. Empty fields between commas become empty
        ' names, and the padding in B is kept as is.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,日売上,週売上,月売上,9999/99/99,9999/99/99-9999/99/99,9999/99/99-9999/99/99,担当者,担当者名称,売上点数,ｾｯﾄ率,売上金額,構成比,前年比,売上点数,ｾｯﾄ率,売上金額,構成比,前年比,売上点数,ｾｯﾄ率,売上金額,構成比,前年比,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name is saved by default, and subXml_to_項目Data later copies it to
        ' gstrPrinterNm.
        mXml画面定義.Xmlプリンター = ""
        ' False overwrites any existing file instead of appending, and the Shift_JIS encoding
        ' value sets how the Japanese text is written.
        Dim sw As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(sw, mXml画面定義)
        ' Closing flushes the writer's buffer; until this runs, the file on disk may be
        ' incomplete.
        sw.Close()

    End Sub
#End Region

#Region " xmlデータをプログラム内データに変換処理"

    ''' <summary>
    ''' Converts the definition strings into the shared arrays in a fixed order: item rows go to
    ''' gudt項目Data slots 0 to 15, check and radio groups to slots 1 and 2, and report headers to
    ''' slots 1 to 4, followed by the printer name and console command. mXml画面定義 must already hold
    ''' the strings. A string with too few fields, or text where a number is expected, makes its
    ''' converter throw and stops every later step.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        Dim strDataArray() As String = Split(mXml画面定義.Xmlタイトル, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 0)
        ' Must come after the title row is converted; otherwise the Home value from the file (999
        ' in the default) would replace the 14 set here.
        gudt項目Data(0).mintHome = 14 '位置調整


        ' Slot numbers follow this call order, not the Key field inside each string; for example,
        ' Xml店舗 carries Key 3 but lands in slot 1.
        strDataArray = Split(mXml画面定義.Xml店舗, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 1)

        strDataArray = Split(mXml画面定義.Xml年月, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 2)

        strDataArray = Split(mXml画面定義.Xml日付, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 3)

        strDataArray = Split(mXml画面定義.Xml大分類, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 4)

        strDataArray = Split(mXml画面定義.Xml分類, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 5)

        strDataArray = Split(mXml画面定義.Xml部門, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 6)

        strDataArray = Split(mXml画面定義.Xml仕入先, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 7)

        strDataArray = Split(mXml画面定義.Xmlメーカー, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 8)

        strDataArray = Split(mXml画面定義.Xml商品, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 9)

        strDataArray = Split(mXml画面定義.Xml得意先, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 10)

        strDataArray = Split(mXml画面定義.Xml担当者, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 11)
        strDataArray = Split(mXml画面定義.Xmlクラス, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 12)

        strDataArray = Split(mXml画面定義.Xml委託, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 13)

        strDataArray = Split(mXml画面定義.Xmlレポート, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 14)

        strDataArray = Split(mXml画面定義.Xmlレジ, ",")
        '項目設定用データをセット処理
        Call sub各項目定義変換処理(strDataArray, 15)


        'チェックボックス
        strDataArray = Split(mXml画面定義.Xmlチェック1, ",")
        'チェックボックス設定用データをセット処理
        Call subチェックボックス定義変換処理(strDataArray, 1)
        strDataArray = Split(mXml画面定義.Xmlチェック2, ",")
        'チェックボックス設定用データをセット処理
        Call subチェックボックス定義変換処理(strDataArray, 2)

        'ラジオボックス
        strDataArray = Split(mXml画面定義.Xmlラジオ1, ",")
        'ラジオボックス設定用データをセット処理
        Call subラジオボックス定義変換処理(strDataArray, 1)
        strDataArray = Split(mXml画面定義.Xmlラジオ2, ",")
        'ラジオボックス設定用データをセット処理
        Call subラジオボックス定義変換処理(strDataArray, 2)

        '帳票ヘッダー
        strDataArray = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        '項目設定用データをセット処理
        Call sub帳票ヘッダー項目定義変換処理(strDataArray, 1)
        strDataArray = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        '項目設定用データをセット処理
        Call sub帳票ヘッダー項目定義変換処理(strDataArray, 2)
        strDataArray = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        '項目設定用データをセット処理
        Call sub帳票ヘッダー項目定義変換処理(strDataArray, 3)
        strDataArray = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        '項目設定用データをセット処理
        Call sub帳票ヘッダー項目定義変換処理(strDataArray, 4)


        ' Copied as is, so the default file gives an empty printer name.
        gstrPrinterNm = mXml画面定義.Xmlプリンター


        'Console Command Data設定
        strDataArray = Split(mstrCommand, ",")
        ' Runs last, so a failure in any earlier converter leaves gudtCommandData unchanged.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strDataArray)

    End Sub


    ''' <summary>
    ''' Maps command field j to gudtCommandData(j + 1).mstrConnand for j from 0 to 4. Fields past
    ''' index 4 match no Case and are dropped, and when fewer than five fields arrive the higher
    ''' slots keep their earlier values. Split on an empty command string returns one empty element,
    ''' so slot 1 becomes empty and slots 2 to 5 are left untouched.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        For j As Integer = 0 To strData.GetUpperBound(0)

            '検索範囲自動設定項目用
            Select Case j
                Case 0
                    With gudtCommandData(1)
                        .mstrConnand = strData(0)
                    End With
                Case 1
                    With gudtCommandData(2)
                        .mstrConnand = strData(1)
                    End With
                Case 2
                    With gudtCommandData(3)
                        .mstrConnand = strData(2)
                    End With
                Case 3
                    With gudtCommandData(4)
                        .mstrConnand = strData(3)
                    End With

                Case 4
                    With gudtCommandData(5)
                        .mstrConnand = strData(4)
                    End With

            End Select
        Next


    End Sub

    ''' <summary>
    ''' Copies fields 1 to 30 into mstrHeaderNm1 to mstrHeaderNm30 of slot i unchanged, padding
    ''' spaces included. Field 0 and anything past index 30 are ignored.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal i As Integer)

        ' strData needs at least 31 elements; with fewer, indexing throws IndexOutOfRangeException
        ' and leaves this slot partly filled.
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm5 = strData(5)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm10 = strData(10)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm15 = strData(15)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm20 = strData(20)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm23 = strData(23)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm24 = strData(24)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm25 = strData(25)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm26 = strData(26)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm27 = strData(27)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm28 = strData(28)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm29 = strData(29)
        gudt帳票ヘッダー項目Data(i).mstrHeaderNm30 = strData(30)

    End Sub

    ''' <summary>
    ''' Copies one checkbox group definition into slot i of gudtチェックボックス項目Data by fixed position,
    ''' reading fields 1 to 30, so the string needs at least 31 fields. Numeric fields go through
    ''' CInt, so leading zeros are harmless (062 becomes 62) but text there throws. The per-box
    ''' flags go through CBool, where 1 reads as True and 0 as False.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal i As Integer)

        gudtチェックボックス項目Data(i).mintFlag = CInt(strData(1))
        gudtチェックボックス項目Data(i).mstrGbxNm = strData(2)
        gudtチェックボックス項目Data(i).mintLocationX = CInt(strData(3))
        gudtチェックボックス項目Data(i).mintLocationY = CInt(strData(4))
        gudtチェックボックス項目Data(i).mintSizeWidth = CInt(strData(5))
        gudtチェックボックス項目Data(i).mintSizeHeight = CInt(strData(6))

        ' The first box's flag, X, Y and caption start at field 7, and each later box starts four
        ' fields further on (11, 15, 19, 23, 27).
        gudtチェックボックス項目Data(i).mblnchkNm1Flag = CBool(strData(7))
        gudtチェックボックス項目Data(i).mintchkNm1_X = CInt(strData(8))
        gudtチェックボックス項目Data(i).mintchkNm1_Y = CInt(strData(9))
        gudtチェックボックス項目Data(i).mstrchkNm1 = strData(10)

        gudtチェックボックス項目Data(i).mblnchkNm2Flag = CBool(strData(11))
        gudtチェックボックス項目Data(i).mintchkNm2_X = CInt(strData(12))
        gudtチェックボックス項目Data(i).mintchkNm2_Y = CInt(strData(13))
        gudtチェックボックス項目Data(i).mstrchkNm2 = strData(14)

        gudtチェックボックス項目Data(i).mblnchkNm3Flag = CBool(strData(15))
        gudtチェックボックス項目Data(i).mintchkNm3_X = CInt(strData(16))
        gudtチェックボックス項目Data(i).mintchkNm3_Y = CInt(strData(17))
        gudtチェックボックス項目Data(i).mstrchkNm3 = strData(18)

        gudtチェックボックス項目Data(i).mblnchkNm4Flag = CBool(strData(19))
        gudtチェックボックス項目Data(i).mintchkNm4_X = CInt(strData(20))
        gudtチェックボックス項目Data(i).mintchkNm4_Y = CInt(strData(21))
        gudtチェックボックス項目Data(i).mstrchkNm4 = strData(22)

        gudtチェックボックス項目Data(i).mblnchkNm5Flag = CBool(strData(23))
        gudtチェックボックス項目Data(i).mintchkNm5_X = CInt(strData(24))
        gudtチェックボックス項目Data(i).mintchkNm5_Y = CInt(strData(25))
        gudtチェックボックス項目Data(i).mstrchkNm5 = strData(26)

        gudtチェックボックス項目Data(i).mblnchkNm6Flag = CBool(strData(27))
        gudtチェックボックス項目Data(i).mintchkNm6_X = CInt(strData(28))
        gudtチェックボックス項目Data(i).mintchkNm6_Y = CInt(strData(29))
        gudtチェックボックス項目Data(i).mstrchkNm6 = strData(30)

    End Sub

    ''' <summary>
    ''' Uses the same field layout and conversion as the checkbox converter but writes into
    ''' gudtラジオボックス項目Data slot i, reusing the chkNm field names. In the default Xmlラジオ2, all six
    ''' buttons are enabled at X 60, with Y from 40 to 240 in steps of 40.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal i As Integer)

        gudtラジオボックス項目Data(i).mintFlag = CInt(strData(1))
        gudtラジオボックス項目Data(i).mstrGbxNm = strData(2)
        gudtラジオボックス項目Data(i).mintLocationX = CInt(strData(3))
        gudtラジオボックス項目Data(i).mintLocationY = CInt(strData(4))
        gudtラジオボックス項目Data(i).mintSizeWidth = CInt(strData(5))
        gudtラジオボックス項目Data(i).mintSizeHeight = CInt(strData(6))

        gudtラジオボックス項目Data(i).mblnchkNm1Flag = CBool(strData(7))
        gudtラジオボックス項目Data(i).mintchkNm1_X = CInt(strData(8))
        gudtラジオボックス項目Data(i).mintchkNm1_Y = CInt(strData(9))
        gudtラジオボックス項目Data(i).mstrchkNm1 = strData(10)

        gudtラジオボックス項目Data(i).mblnchkNm2Flag = CBool(strData(11))
        gudtラジオボックス項目Data(i).mintchkNm2_X = CInt(strData(12))
        gudtラジオボックス項目Data(i).mintchkNm2_Y = CInt(strData(13))
        gudtラジオボックス項目Data(i).mstrchkNm2 = strData(14)

        gudtラジオボックス項目Data(i).mblnchkNm3Flag = CBool(strData(15))
        gudtラジオボックス項目Data(i).mintchkNm3_X = CInt(strData(16))
        gudtラジオボックス項目Data(i).mintchkNm3_Y = CInt(strData(17))
        gudtラジオボックス項目Data(i).mstrchkNm3 = strData(18)

        gudtラジオボックス項目Data(i).mblnchkNm4Flag = CBool(strData(19))
        gudtラジオボックス項目Data(i).mintchkNm4_X = CInt(strData(20))
        gudtラジオボックス項目Data(i).mintchkNm4_Y = CInt(strData(21))
        gudtラジオボックス項目Data(i).mstrchkNm4 = strData(22)

        gudtラジオボックス項目Data(i).mblnchkNm5Flag = CBool(strData(23))
        gudtラジオボックス項目Data(i).mintchkNm5_X = CInt(strData(24))
        gudtラジオボックス項目Data(i).mintchkNm5_Y = CInt(strData(25))
        gudtラジオボックス項目Data(i).mstrchkNm5 = strData(26)

        gudtラジオボックス項目Data(i).mblnchkNm6Flag = CBool(strData(27))
        gudtラジオボックス項目Data(i).mintchkNm6_X = CInt(strData(28))
        gudtラジオボックス項目Data(i).mintchkNm6_Y = CInt(strData(29))
        gudtラジオボックス項目Data(i).mstrchkNm6 = strData(30)

    End Sub

    ''' <summary>
    ''' Converts one item row into slot i of gudt項目Data, reading fields 1 to 18 in the column order
    ''' named by the Xml名称 header row. The name, note and memo texts are copied untouched, padding
    ''' included. The other fields are numbers, so the string needs at least 19 fields and each
    ''' numeric field must parse.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal i As Integer)

        gudt項目Data(i).mstrName = strData(1)


        gudt項目Data(i).mintFlag = CInt(strData(2))
        gudt項目Data(i).mintKey = CInt(strData(3))
        gudt項目Data(i).mintPosX = CInt(strData(4))
        gudt項目Data(i).mintPosY = CInt(strData(5))
        gudt項目Data(i).mintIndex = CInt(strData(6))
        gudt項目Data(i).mintTabStop = CInt(strData(7))
        gudt項目Data(i).mintHome = CInt(strData(8))
        gudt項目Data(i).mintOrder = CInt(strData(9))
        gudt項目Data(i).mintNoteFlag = CInt(strData(10))
        gudt項目Data(i).mstrNoteContents = strData(11)
        gudt項目Data(i).mintToTxtFlag = CInt(strData(12))
        ' CLng rather than CInt, because ranges such as 0999999999999 (999,999,999,999) exceed the
        ' Integer maximum of 2,147,483,647 and would overflow.
        gudt項目Data(i).mlngInitFrom = CLng(strData(13))
        gudt項目Data(i).mlngInitTo = CLng(strData(14))
        gudt項目Data(i).mintNnsMaxByte = CInt(strData(15))
        gudt項目Data(i).mintCopyFlag = CInt(strData(16))
        gudt項目Data(i).mstrMemo1 = strData(17)
        gudt項目Data(i).mstrMemo2 = strData(18)

    End Sub


#End Region


End Class
