Namespace Global.clsCommDB

    ''' <summary>
    ''' 共通ＤＢ処理。初期設定ファイルの読み書き、データベース接続、システム日付、メッセージ取得、
    ''' ＣＳＶ／ＰＤＦファイルの保存先指定と書出しを受け持つ。
    ''' </summary>
    Public Class mclsCommDB

        '-------------------------------------------------------------------------
        '　変数宣言
        '-------------------------------------------------------------------------
        Public Xml初期設定 As cls初期設定
        ''' <summary>
        ''' pfcDBOpen replaces this with a new connection object, so a reference taken before it
        ''' still points to the old, unopened one.
        ''' </summary>
        Public mcnnMate As New NpgsqlConnection
        ''' <summary>
        ''' Prefixed to the settings file name, which already starts with "\", so this needs no
        ''' trailing separator.
        ''' </summary>
        Public mstrPATH As String

        Public mintSYSDATE As Integer                   'システム日付 yyyymmdd
        Public mintSYSDATE_Time As Integer              'システム時刻 hhmmss
        Public mstrMsg_1 As String                      '取得メッセージ
        Public mintPrintSEQ_999 As Integer              '印刷ＳＥＱ

        ' ＣＳＶ／ＰＤＦ書出し（入力）
        Public mstrCSV_Write_Title As String
        ''' <summary>
        ''' The Filter string goes to the dialog as is. Filter_Chk is the file-name ending that
        ''' pfcCSV_Write_Main checks, ignoring case.
        ''' </summary>
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        ' ＣＳＶ／ＰＤＦ書出し（戻り値）
        Public mstrCSV_Write_File_Name As String
        ''' <summary>0:保存完了、1:ファイル名なし、2:キャンセル、9:拡張子違い・書込み不可</summary>
        Public mintCSV_Write_Status As Integer

        Private Const mstr初期設定_File As String = "\INI\初期設定.xml"
        ''' <summary>
        ''' With the default XmlSerializer mapping, each public field of cls初期設定 is read and written
        ''' as an element of the same name.
        ''' </summary>
        Private mobjSerializer As New Xml.Serialization.XmlSerializer(GetType(cls初期設定))

        '-------------------------------------------------------------------------
        ' 共通開始：初期設定ファイルを読み込む（ファイルなし・読込み不可は False）
        '-------------------------------------------------------------------------
        Public Function pfc共通開始(ByVal objForm As Object) As Boolean
            ' Any failure returns False, including a missing file or bad XML. Xml初期設定 then keeps
            ' its previous value, which is Nothing on the first call.
            Try
                Using sr As New StreamReader(mstrPATH & mstr初期設定_File)
                    Xml初期設定 = CType(mobjSerializer.Deserialize(sr), cls初期設定)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        '-------------------------------------------------------------------------
        ' ＤＢ接続：初期設定の接続文字列で接続する（接続できない時は False）
        '-------------------------------------------------------------------------
        Public Function pfcDBOpen() As Boolean
            Try
                ' Xmlオラクル is used as the Npgsql connection string. pfc共通開始 must have loaded the
                ' settings first, or the null reference is caught and False is returned.
                mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        '-------------------------------------------------------------------------
        ' システム日付・時刻をデータベースから取得する
        '-------------------------------------------------------------------------
        Public Sub pfcGetSysdate()
            ' The values come from the database server's clock. In PostgreSQL, now() is fixed for
            ' the transaction, so date and time come from the same instant.
            Using cmd As New NpgsqlCommand("SELECT to_char(now(), 'YYYYMMDD'), to_char(now(), 'HH24MISS')", mcnnMate)
                Using dr As NpgsqlDataReader = cmd.ExecuteReader()
                    dr.Read()
                    ' Conversion to Integer drops leading zeros, so time "093005" becomes 93005.
                    mintSYSDATE = CInt(dr.GetString(0))
                    mintSYSDATE_Time = CInt(dr.GetString(1))
                End Using
            End Using
        End Sub

        '-------------------------------------------------------------------------
        ' メッセージ取得：見つかった時 True を返し mstrMsg_1 にセットする
        '-------------------------------------------------------------------------
        Public Function FncGET_MSG(ByVal intNo1 As Integer, ByVal intNo2 As Integer) As Boolean
            Using cmd As New NpgsqlCommand("SELECT msg FROM msg WHERE msgno1 = @no1 AND msgno2 = @no2", mcnnMate)
                cmd.Parameters.AddWithValue("no1", intNo1)
                cmd.Parameters.AddWithValue("no2", intNo2)
                ' ExecuteScalar returns Nothing when no row matches. mstrMsg_1 is then left
                ' unchanged.
                Dim objMsg As Object = cmd.ExecuteScalar()
                If objMsg Is Nothing Then
                    Return False
                End If
                mstrMsg_1 = CStr(objMsg)
                Return True
            End Using
        End Function

        '-------------------------------------------------------------------------
        ' 共通終了：初期設定ファイルへ書き戻す
        '-------------------------------------------------------------------------
        Public Sub psb共通終了()
            ' Passing False overwrites the whole file with the current Xml初期設定.
            Using sw As New StreamWriter(mstrPATH & mstr初期設定_File, False)
                mobjSerializer.Serialize(sw, Xml初期設定)
            End Using
        End Sub

        '-------------------------------------------------------------------------
        ' ＣＳＶ／ＰＤＦ保存先指定：保存ダイアログを出してファイル名と状態を返す
        '-------------------------------------------------------------------------
        Public Sub pfcCSV_Write_Main()
            ' Cleared first so that a cancelled dialog leaves an empty file name.
            mstrCSV_Write_File_Name = ""
            Using dlgSave As New SaveFileDialog
                dlgSave.Title = mstrCSV_Write_Title
                dlgSave.InitialDirectory = mstrCSV_Write_Path
                dlgSave.FileName = mstrCSV_Write_Name
                dlgSave.Filter = mstrCSV_Write_Filter
                If dlgSave.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 2
                    Exit Sub
                End If
                mstrCSV_Write_File_Name = dlgSave.FileName
            End Using

            ' A name that is only an extension, such as ".csv", gives status 1.
            If Path.GetFileNameWithoutExtension(mstrCSV_Write_File_Name) = "" Then
                mintCSV_Write_Status = 1
            ElseIf Not mstrCSV_Write_File_Name.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                mintCSV_Write_Status = 9
            Else
                ' 書込みできるフォルダかを確かめる
                Try
                    ' File.Create makes the file, or truncates an existing one to zero length, and
                    ' Close releases it before pfcCSV_Write_Item opens it.
                    File.Create(mstrCSV_Write_File_Name).Close()
                    ' The chosen folder becomes the dialog's InitialDirectory the next time.
                    mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)
                    mintCSV_Write_Status = 0
                Catch ex As Exception
                    mintCSV_Write_Status = 9
                End Try
            End If
        End Sub

        '-------------------------------------------------------------------------
        ' ＣＳＶ１行書出し（Shift_JIS）：False で新規作成、True で追加
        '-------------------------------------------------------------------------
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
            Try
                ' Call with blnAppend False for the first line to start a new file, then True for
                ' each later line.
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Encoding.GetEncoding("Shift_JIS"))
                    ' Any trailing CR/LF characters are removed and exactly one CRLF is added, so
                    ' "a,b" & vbLf is written as "a,b" & vbCrLf.
                    sw.Write(strData.TrimEnd(ControlChars.Cr, ControlChars.Lf) & ControlChars.CrLf)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

    ''' <summary>
    ''' 初期設定ファイル（INI\初期設定.xml）の内容
    ''' </summary>
    Public Class cls初期設定
        ''' <summary>
        ''' Every setting is stored as text, including numeric ones.
        ''' </summary>
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
    End Class

End Namespace
