Imports System.Reflection
Imports System.Collections
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テスト共通：テストの行をデータベースに入れ、プログラムを開始から終了まで動かす。
''' </summary>
Public Module mdlテスト共通

    ' プログラムは Application.StartupPath（テストではテストホストのフォルダ）の INI を使う。
    Public Const gstrテスト接続 As String = "Host=localhost;Port=5432;Username=sk2130;Password=sk2130;Database=sk2130"
    ''' <summary>
    ''' The program looks for its INI folder beside Application.StartupPath, so the tests use the
    ''' same place to reset files and to check what the program wrote.
    ''' </summary>
    Public ReadOnly gstrINIフォルダ As String = Path.Combine(Application.StartupPath, "INI")
    Public ReadOnly gstr画面定義File As String = Path.Combine(gstrINIフォルダ, "SK2130_担当者会員非会員売上一覧表.xml")
    Public ReadOnly gstr初期設定File As String = Path.Combine(gstrINIフォルダ, "初期設定.xml")

    '-------------------------------------------------------------------------
    ' データベース
    '-------------------------------------------------------------------------
    Public Sub subSQL実行(ByVal strSQL As String, ByVal ParamArray objValues() As Object)
        ' Each statement opens its own connection. The i-th value is bound as parameter p{i}, so
        ' the SQL refers to the values as @p0, @p1 and so on, in argument order.
        Using cnn As New NpgsqlConnection(gstrテスト接続)
            cnn.Open()
            Using cmd As New NpgsqlCommand(strSQL, cnn)
                For i As Integer = 0 To objValues.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, objValues(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>売上・マスタを空にし、システムマスタを初期値に戻す</summary>
    Public Sub subテストデータ初期化()
        ' Empties the sales, store, staff and member tables and sets fixed values in the company 1
        ' system row, so every test builds its own data from nothing.
        subSQL実行("TRUNCATE urtzm, tenpo, tanto, kmf")
        subSQL実行("UPDATE systm SET hajime = 4, sime = 0 WHERE kaisya = 1")
    End Sub

    Public Sub sub店舗追加(ByVal intTenpo As Integer, ByVal str名称 As String)
        subSQL実行("INSERT INTO tenpo (kaisya, tenpo, tenpo_nm) VALUES (1, @p0, @p1)", intTenpo, str名称)
    End Sub

    Public Sub sub担当者追加(ByVal lngTanto As Long, ByVal str名称 As String, ByVal intTenpo As Integer)
        subSQL実行("INSERT INTO tanto (kaisya, tanto, tanto_nm, tenpo) VALUES (1, @p0, @p1, @p2)", lngTanto, str名称, intTenpo)
    End Sub

    Public Sub sub会員追加(ByVal lngKayku As Long)
        subSQL実行("INSERT INTO kmf (kayku, kayku_nm) VALUES (@p0, '会員')", lngKayku)
    End Sub

    Public Sub sub売上追加(ByVal intDate As Integer, ByVal intTenpo As Integer, ByVal lngTanto As Long, ByVal lngKayku As Long,
                         ByVal decKosu As Decimal, ByVal decUrkei As Decimal, ByVal decKsuu As Decimal)
        ' Columns follow the argument order: date as a yyyymmdd integer, store, staff, customer,
        ' points (kosu), amount (urkei) and customer count (ksuu). The expected customer counts in
        ' the tests are sums of ksuu.
        subSQL実行("INSERT INTO urtzm (urdate, tenpo, tanto, kayku, kosu, urkei, ksuu) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                 intDate, intTenpo, lngTanto, lngKayku, decKosu, decUrkei, decKsuu)
    End Sub

    ''' <summary>
    ''' 帳票・ＣＳＶ用の売上例（基準日 2025/06/11、週は月曜始まりで 06/09～06/15、月は 06/01～06/30）。
    ''' 店舗1 本店（101 山田、102 鈴木）、店舗2 駅前店（201 佐藤）、会員 5001。
    ''' </summary>
    Public Sub sub売上例追加()
        ' Customers 0 and 7777 have no member row, so their sales count as non-member. The
        ' 2024/06/11 row feeds only the prior-year figures, the 06/10 row only the week and month,
        ' and the 06/02 row only the month.
        sub店舗追加(1, "本店")
        sub店舗追加(2, "駅前店")
        sub担当者追加(101, "山田", 1)
        sub担当者追加(102, "鈴木", 1)
        sub担当者追加(201, "佐藤", 2)
        sub会員追加(5001)
        sub売上追加(20250611, 1, 101, 5001, 3, 4500, 1)    '当日 会員
        sub売上追加(20250611, 1, 101, 0, 2, 1800, 2)       '当日 非会員
        sub売上追加(20250610, 1, 102, 0, 4, 6000, 3)       '当週
        sub売上追加(20250602, 1, 101, 5001, 5, 5000, 1)    '当月
        sub売上追加(20240611, 1, 101, 0, 4, 3000, 2)       '前年同日
        sub売上追加(20250611, 2, 201, 7777, 6, 7000, 3)    '当日 マスタにない客（非会員）
    End Sub

    '-------------------------------------------------------------------------
    ' ファイル
    '-------------------------------------------------------------------------
    ''' <summary>初期設定を出荷時の内容に戻し、画面定義ファイルを消す</summary>
    Public Sub subファイル初期化()
        ' The shipped settings are copied from INI原本 beside the test assembly over the working
        ' copy, replacing whatever an earlier test wrote there.
        Directory.CreateDirectory(gstrINIフォルダ)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "INI原本", "初期設定.xml"), gstr初期設定File, True)
        File.Delete(gstr画面定義File)
    End Sub

    '-------------------------------------------------------------------------
    ' プログラムの実行
    '-------------------------------------------------------------------------
    ''' <summary>
    ''' mFrmSK2130 を開始し、範囲画面が出たら sub操作 を行い、F1 で終わらせる。
    ''' 操作中に出たメッセージボックスの文言を返す。モーダル画面は fnc応答 が扱い（True を返す）、
    ''' 扱わなかったプレビュー画面は閉じる。subLoad後 は mFrmSK2130 の Load の後に呼ばれる。
    ''' </summary>
    Public Function fncプログラム実行(ByVal sub操作 As Action(Of Frmプリント範囲.mFrmプリント範囲),
                                 Optional ByVal fnc応答 As Func(Of Form, Boolean) = Nothing,
                                 Optional ByVal subLoad後 As Action(Of mFrmSK2130) = Nothing) As List(Of String)
        ' The timer fills this list on the UI thread, and it is read here only after that thread's
        ' job has ended.
        Dim lstMsg As New List(Of String)
        Dim exErr As Exception = Nothing
        ' Exceptions from the UI thread, from the operation and from the run itself all end up in
        ' exErr. A later one replaces an earlier one, and the last is rethrown on the test thread
        ' at the end.
        Dim subErr As ThreadExceptionEventHandler = Sub(s, e) exErr = e.Exception

        subUIスレッド実行(
            Sub()
                AddHandler Application.ThreadException, subErr
                Try
                    ' Globals are rebuilt on every run, and the range form is read from gFrmプリント範囲
                    ' only after they are built.
                    subグローバル生成()
                    Dim frmMain As New mFrmSK2130
                    Dim frm範囲 As Frmプリント範囲.mFrmプリント範囲 = gFrmプリント範囲
                    If subLoad後 IsNot Nothing Then
                        AddHandler frmMain.Load, Sub() subLoad後(frmMain)
                    End If
                    ' The operation is posted with BeginInvoke from Shown, so it runs from the
                    ' message loop once the range form is on screen. If that form is still visible
                    ' afterwards, F1 is pressed on it to end the program.
                    AddHandler frm範囲.Shown,
                        Sub() frm範囲.BeginInvoke(New MethodInvoker(
                            Sub()
                                Try
                                    sub操作(frm範囲)
                                Catch ex As Exception
                                    exErr = ex
                                End Try
                                If Not frm範囲.IsDisposed AndAlso frm範囲.Visible Then
                                    frm範囲.CntFP.cntFkey_Down_Chk(1)
                                End If
                            End Sub))

                    ' The timer ticks every 200 ms, and its ticks also run while a modal form or
                    ' message box runs its own loop; that is how sub画面応答 gets to answer them. Once
                    ' 120 seconds have passed, each tick adds 時間切れ and closes every form.
                    Dim dtm期限 As Date = Now.AddSeconds(120)
                    Using tmr As New Windows.Forms.Timer With {.Interval = 200}
                        AddHandler tmr.Tick, Sub() sub画面応答(lstMsg, fnc応答, dtm期限)
                        tmr.Start()
                        ' Application.Run blocks until the main form closes.
                        Application.Run(frmMain)
                        tmr.Stop()
                    End Using
                Catch ex As Exception
                    exErr = ex
                Finally
                    RemoveHandler Application.ThreadException, subErr
                    ' 残った画面（店舗選択など）を片付けて次の実行に持ち越さない
                    For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                        frm.Dispose()
                    Next
                End Try
            End Sub)
        If exErr IsNot Nothing Then
            ' The caught exception is kept as the InnerException.
            Throw New Exception("プログラムの実行中に例外", exErr)
        End If
        Return lstMsg
    End Function

    ' 画面はすべて１本のＵＩスレッドで順に動かす（スレッドごとに画面を作ると落ちることがある）
    Private ReadOnly mqueUI As New Concurrent.BlockingCollection(Of Action)
    ''' <summary>
    ''' A single STA thread, started on first use, runs every queued job in order. It is a
    ''' background thread, so it does not keep the test process alive.
    ''' </summary>
    Private mthdUI As Thread

    Private Sub subUIスレッド実行(ByVal subJob As Action)
        ' The lock makes sure only one thread is created even when two callers arrive at once.
        SyncLock mqueUI
            If mthdUI Is Nothing Then
                mthdUI = New Thread(
                    Sub()
                        ' The culture is set once on this thread, so date and number formatting in
                        ' every job uses ja-JP.
                        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
                        For Each subWork As Action In mqueUI.GetConsumingEnumerable()
                            subWork()
                        Next
                    End Sub)
                mthdUI.SetApartmentState(ApartmentState.STA)
                mthdUI.IsBackground = True
                mthdUI.Start()
            End If
        End SyncLock
        ' The caller waits for the job's Finally to signal the event. 180 seconds is longer than
        ' the 120-second deadline in fncプログラム実行, so that deadline normally acts first.
        Using evtEnd As New ManualResetEventSlim
            mqueUI.Add(Sub()
                           Try
                               subJob()
                           Finally
                               evtEnd.Set()
                           End Try
                       End Sub)
            If Not evtEnd.Wait(180000) Then
                Throw New TimeoutException("プログラムが終わりません")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Runs on each timer tick and handles at most one form before returning, so the next tick
    ''' deals with whatever appears next.
    ''' </summary>
    Private Sub sub画面応答(ByVal lstMsg As List(Of String), ByVal fnc応答 As Func(Of Form, Boolean), ByVal dtm期限 As Date)
        If Now > dtm期限 Then
            lstMsg.Add("時間切れ")
            For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                frm.Close()
            Next
            Exit Sub
        End If
        ' メッセージボックスを先に閉じる（その下のモーダル画面はメッセージの後で扱う）
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If frm.GetType.Name = "MessageBoxForm" AndAlso frm.Visible Then
                ' The message text is read from a non-public field of the message box form.
                lstMsg.Add(CStr(frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                frm.Controls.OfType(Of Button).First().PerformClick()   '利用者のように ＯＫ を押す
                Exit Sub
            End If
        Next
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' Only modal, undisposed forms are considered. The range form is skipped because the
            ' operation drives it itself.
            If frm.IsDisposed OrElse Not frm.Modal OrElse frm Is gFrmプリント範囲 Then
                Continue For
            End If
            ' Forms are tried in OpenForms order, and the first one fnc応答 accepts ends the tick.
            If fnc応答 IsNot Nothing AndAlso fnc応答(frm) Then
                Exit Sub
            End If
            If TypeOf frm Is mFrmRptPrint Then
                frm.Close()
                Exit Sub
            End If
        Next
    End Sub

    '-------------------------------------------------------------------------
    ' X のキーボードフォーカス
    '-------------------------------------------------------------------------
    Private Declare Function XOpenDisplay Lib "libX11" (ByVal ptrName As IntPtr) As IntPtr
    Private Declare Function XSetInputFocus Lib "libX11" (ByVal ptrDisplay As IntPtr, ByVal ptrWindow As IntPtr, ByVal intRevert As Integer, ByVal ptrTime As IntPtr) As Integer
    Private Declare Function XSync Lib "libX11" (ByVal ptrDisplay As IntPtr, ByVal intDiscard As Integer) As Integer
    Private Declare Function XCloseDisplay Lib "libX11" (ByVal ptrDisplay As IntPtr) As Integer

    ''' <summary>
    ''' ウィンドウマネージャー（xdotool windowfocus）のように画面へ X のキーボードフォーカスを与え、
    ''' その画面がアクティブになるまで待つ
    ''' </summary>
    Public Sub subXフォーカス(ByVal frm As Form)
        ' IntPtr.Zero makes Xlib open the display named by the DISPLAY environment variable.
        Dim ptrDisplay As IntPtr = XOpenDisplay(IntPtr.Zero)
        ' The form's Handle is passed as the X window, and XSync flushes the request before the
        ' connection is closed.
        XSetInputFocus(ptrDisplay, frm.Handle, 2, IntPtr.Zero)      '2: RevertToParent、0: CurrentTime
        XSync(ptrDisplay, 0)
        XCloseDisplay(ptrDisplay)
        Dim dtm期限 As Date = Now.AddSeconds(5)
        ' DoEvents pumps messages for up to 5 seconds until WinForms reports the form as active.
        ' The assert fails the test if it never does.
        Do Until Form.ActiveForm Is frm OrElse Now > dtm期限
            Application.DoEvents()
        Loop
        Assert.Same(frm, Form.ActiveForm)
    End Sub

    ''' <summary>保存ダイアログにファイル名を入れて保存を押す（Nothing はキャンセル）。保存ダイアログでなければ False</summary>
    Public Function fnc保存ダイアログ応答(ByVal frm As Form, ByVal strFile As String) As Boolean
        If frm.GetType.Name <> "DialogForm" Then
            Return False
        End If
        ' Any DialogForm is treated as the save dialog. Its FileDialog comes from the private
        ' owner field, and the file name box and buttons come from private FileDialog fields,
        ' looked up by name.
        Dim objDialog As Object = frm.GetType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        Dim fncField As Func(Of String, Object) =
            Function(strName) GetType(FileDialog).GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objDialog)
        If strFile Is Nothing Then
            CType(fncField("cancelButton"), Button).PerformClick()
        Else
            CType(fncField("fileNameComboBox"), ComboBox).Text = strFile
            CType(fncField("openSaveButton"), Button).PerformClick()
        End If
        Return True
    End Function

    ''' <summary>画面の中から名前で部品を探す</summary>
    Public Function fnc部品(ByVal ctlParent As Control, ByVal strName As String) As Control
        ' Searches all nested controls and returns Nothing when no control has that name.
        Return ctlParent.Controls.Find(strName, True).FirstOrDefault()
    End Function

End Module
