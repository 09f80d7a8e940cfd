Namespace Global.Frmプリント範囲

    ''' <summary>
    ''' プリント範囲指定画面（プログラムのメイン画面）。ヘッダー・ファンクションキー・定義データ
    ''' （gudt項目Data 他）から並べる入力項目、チェックボックス、ラジオボタンを持つ。
    ''' プログラムのキー（1,5,6,7,8,17）は入力チェックの後 Frmプリント範囲_Out で通知する。
    ''' F3 中止と Shift+F1 担当者はこの画面で処理する。
    ''' </summary>
    Public Class mFrmプリント範囲
        Inherits Form

#Region "型"
        ''' <summary>項目定義</summary>
        Public Structure 項目
            ''' <summary>
            ''' Label text for the item; trimmed before use, and used in the fallback error message
            ''' when mstrMemo1 is blank.
            ''' </summary>
            Public mstrName As String
            ''' <summary>
            ''' Any nonzero value shows the item. The values 10 and 11 only take effect on item 1,
            ''' where the range boxes are replaced by the store selection button and its count
            ''' label.
            ''' </summary>
            Public mintFlag As Integer              '0:非表示、1:表示、10/11:店舗自由選択
            Public mintKey As Integer
            ''' <summary>
            ''' Top-left corner of the item label in form client pixels; the From box starts 140
            ''' pixels to the right of it.
            ''' </summary>
            Public mintPosX As Integer
            Public mintPosY As Integer
            ''' <summary>
            ''' Drives tab order: the From box gets mintIndex*2 and the To box mintIndex*2+1, so
            ''' index 3 gives 6 and 7 and each pair stays adjacent.
            ''' </summary>
            Public mintIndex As Integer
            ''' <summary>
            ''' Only the value 1 makes both boxes tab stops; any other value leaves them out of the
            ''' Tab cycle.
            ''' </summary>
            Public mintTabStop As Integer
            Public mintHome As Integer
            Public mintOrder As Integer
            Public mintNoteFlag As Integer
            Public mstrNoteContents As String
            ''' <summary>
            ''' Has no effect when mintFlag is 0, because the To box is shown only together with the
            ''' From box.
            ''' </summary>
            Public mintToTxtFlag As Integer         '1:To 入力あり
            ''' <summary>
            ''' For numeric items these are both the initial From/To text and the inclusive bounds
            ''' that fnc数値チェック accepts; date and year-month items ignore them.
            ''' </summary>
            Public mlngInitFrom As Long
            Public mlngInitTo As Long
            ''' <summary>
            ''' Maximum length of a numeric item's boxes; values below 1 are raised to 1 by fnc桁数,
            ''' and date and year-month items use fixed lengths instead.
            ''' </summary>
            Public mintNnsMaxByte As Integer
            Public mintCopyFlag As Integer
            ''' <summary>
            ''' Error message for this item on the key panel's message line; when blank, fnc画面チェック
            ''' builds one from mstrName.
            ''' </summary>
            Public mstrMemo1 As String
            Public mstrMemo2 As String
        End Structure

        ''' <summary>チェックボックス／ラジオボタンのグループ定義</summary>
        Public Structure チェックボックス項目
            ''' <summary>
            ''' The group box is laid out from the location and size fields below and is hidden
            ''' unless this is 1.
            ''' </summary>
            Public mintFlag As Integer              '1:グループ表示
            Public mstrGbxNm As String
            Public mintLocationX, mintLocationY, mintSizeWidth, mintSizeHeight As Integer
            ''' <summary>
            ''' Per-choice visibility, position inside the group box, caption and initial state for
            ''' up to six choices, read one choice at a time through sub選択肢取得.
            ''' </summary>
            Public mblnchkNm1Flag, mblnchkNm2Flag, mblnchkNm3Flag, mblnchkNm4Flag, mblnchkNm5Flag, mblnchkNm6Flag As Boolean
            Public mintchkNm1_X, mintchkNm1_Y, mintchkNm2_X, mintchkNm2_Y, mintchkNm3_X, mintchkNm3_Y As Integer
            Public mintchkNm4_X, mintchkNm4_Y, mintchkNm5_X, mintchkNm5_Y, mintchkNm6_X, mintchkNm6_Y As Integer
            Public mstrchkNm1, mstrchkNm2, mstrchkNm3, mstrchkNm4, mstrchkNm5, mstrchkNm6 As String
            Public mblnchkNm1_Chk, mblnchkNm2_Chk, mblnchkNm3_Chk, mblnchkNm4_Chk, mblnchkNm5_Chk, mblnchkNm6_Chk As Boolean
        End Structure

        ''' <summary>コマンドライン引数</summary>
        Public Structure Command項目
            Public mstrConnand As String
        End Structure

        ''' <summary>プログラムへ通知するキー番号</summary>
        Public Enum C_FunctionButton
            ''' <summary>
            ''' Values use the key numbering built in mFrmプリント範囲_KeyDown, so Shift+F5 arrives as 17.
            ''' These six are passed on through Frmプリント範囲_Out; 3 and 13 are handled inside this
            ''' form.
            ''' </summary>
            E_終了 = 1
            E_出力先選択 = 5
            E_印刷 = 6
            E_PDF作成 = 7
            E_CSV作成 = 8
            E_設定 = 17
        End Enum
#End Region

#Region "フィールド"
        ''' <summary>
        ''' Raised with the key number only after fnc画面チェック has run, so a handler can read
        ''' mblnERR_On to decide whether to go on.
        ''' </summary>
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        ''' <summary>
        ''' Raised at the start of Shown, before focus moves to the first input box.
        ''' </summary>
        Public Event Frmプリント範囲_ShownGo()

        ''' <summary>
        ''' All definition arrays are read from index 1; index 0 is never read by any loop here.
        ''' Index i of gudt項目Data belongs to mtxtFrom(i) and mtxtTo(i).
        ''' </summary>
        Public gudtCommandData() As Command項目
        Public gudtチェックボックス項目Data() As チェックボックス項目
        Public gudtラジオボックス項目Data() As チェックボックス項目
        Public gudt項目Data() As 項目
        Public mstr画面定義_File As String
        ''' <summary>
        ''' 99999 leaves the store range editable; any other value is written into both store boxes
        ''' by sub画面初期化 and disables them.
        ''' </summary>
        Public gintIni処理店舗 As Integer
        ''' <summary>
        ''' Replaced by the Shift+F1 dialog and shown in header slot 8.
        ''' </summary>
        Public glngIni担当者 As Long
        ''' <summary>
        ''' Opened by Sub店舗自由選択 only when it is closed, and closed again after the store query.
        ''' </summary>
        Public mcnnMate As NpgsqlConnection
        ''' <summary>
        ''' mintSYSDATE is read by fncシステム日付 as the default date.
        ''' </summary>
        Public gobjCommDB As clsCommDB.mclsCommDB

        Public CntHP As New cntHaedPanel86.cntHeadPanel86
        Public WithEvents CntFP As New cntFkeyPanel86.cntFkeyPanel86
        ''' <summary>
        ''' Indexed 1 to 24 with the same key numbering; copied to the key panel by
        ''' subFkey_Function.
        ''' </summary>
        Public Fkey(24) As Boolean
        ''' <summary>
        ''' Set by F3; nothing in this form clears it again.
        ''' </summary>
        Public mblnChk_Cancel As Boolean
        ''' <summary>
        ''' Rewritten on every fnc画面チェック call.
        ''' </summary>
        Public mblnERR_On As Boolean
        ''' <summary>
        ''' Created once with this form. It is hidden rather than disposed when closed, so the store
        ''' selection survives repeated showings.
        ''' </summary>
        Public WithEvents gFrm店舗選択 As New mFrm店舗選択

        ' 入力項目（表示しない項目も作っておく：帳票が Text を読む）
        Public txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To,
               txt大分類From, txt大分類To, txt分類From, txt分類To, txt部門From, txt部門To,
               txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo, txt商品From, txt商品To,
               txt得意先From, txt得意先To, txt担当者From, txt担当者To, txtクラスFrom, txtクラスTo,
               txt委託From, txt委託To, txtレポートFrom, txtレポートTo, txtレジFrom, txtレジTo,
               txt品番From, txt品番to, txtカラーFrom, txtカラーTo, txtサイズFrom, txtサイズTo,
               txt季節From, txt季節To, txt年月日From, txt年月日To, txt年月日２From, txt年月日２To,
               txt年月日３From, txt年月日３To, txt年月日４From, txt年月日４To As New NnsTextBox.NnsTextBox
        ''' <summary>
        ''' Item 2 uses this label instead of a new one, so it can be reached by the name lbl年月.
        ''' </summary>
        Public lbl年月 As New Label
        ''' <summary>
        ''' The same instances as mchk(g, n); New renames them chk{g}_{n} and puts each group in its
        ''' own group box.
        ''' </summary>
        Public chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6,
               chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6 As New CheckBox
        Public rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6,
               rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6 As New RadioButton

        ''' <summary>
        ''' Items are numbered 1 to 23; arrays declared with this bound have 24 slots and slot 0 is
        ''' left empty.
        ''' </summary>
        Private Const mint項目Max As Integer = 23
        ''' <summary>
        ''' Replaced in New by arrays whose slot 0 is Nothing, so item i's boxes are mtxtFrom(i) and
        ''' mtxtTo(i).
        ''' </summary>
        Private mtxtFrom(mint項目Max), mtxtTo(mint項目Max) As NnsTextBox.NnsTextBox
        Private mlbl項目(mint項目Max), mlblKara(mint項目Max) As Label
        ''' <summary>
        ''' Set by sub画面項目セット処理 and read by validation and by the first-focus search in Shown. A
        ''' store item in free selection mode has both flags False even though it is shown as a
        ''' button.
        ''' </summary>
        Private mblnFrom表示(mint項目Max), mblnTo表示(mint項目Max) As Boolean
        Private mgbxChk(2), mgbxRbn(2) As GroupBox
        ''' <summary>
        ''' First index is the group (1 or 2), second the choice (1 to 6); row 0 and column 0 stay
        ''' empty.
        ''' </summary>
        Private mchk(2, 6) As CheckBox
        Private mrbn(2, 6) As RadioButton
        Private WithEvents btn店舗選択 As New Button
        Private lbl店舗選択 As New Label
        ''' <summary>
        ''' Lets the message line be cleared once after errors are corrected, instead of on every
        ''' check.
        ''' </summary>
        Private mblnErrMsg As Boolean                  '入力エラーのメッセージを表示中
#End Region

#Region "画面作成"
        ''' <summary>
        ''' Builds every control hidden. Size, position and visibility come later from sub画面項目セット処理
        ''' on Load, so the definition data has to be set between construction and showing.
        ''' </summary>
        Public Sub New()
            Dim i As Integer, g As Integer, n As Integer

            Me.Font = New Font(Me.Font.FontFamily, 10.5!)
            ' No automatic scaling, so positions from the definition data stay exact pixels.
            Me.AutoScaleMode = AutoScaleMode.None
            Me.ClientSize = New Size(1008, 720)
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.MaximizeBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
            ' Needed so function keys reach the KeyDown handler even while a text box has focus.
            Me.KeyPreview = True
            Me.BackColor = Color.FromArgb(240, 244, 250)

            CntHP.Dock = DockStyle.Top
            ' Header docked at the top and key panel at the bottom, 96 and 99 pixels high, leaving
            ' the middle for the items.
            CntHP.Height = 96
            CntFP.Dock = DockStyle.Bottom
            CntFP.Height = 99
            Me.Controls.Add(CntHP)
            Me.Controls.Add(CntFP)

            ' The order of this list defines the item numbers: 1 store, 2 year-month, 3 date, and
            ' so on to 20 to 23 for the four full dates. fnc種別 depends on this order.
            mtxtFrom = New NnsTextBox.NnsTextBox() {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From,
                txt分類From, txt部門From, txt仕入先From, txtメーカーFrom, txt商品From, txt得意先From, txt担当者From,
                txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom, txt品番From, txtカラーFrom, txtサイズFrom,
                txt季節From, txt年月日From, txt年月日２From, txt年月日３From, txt年月日４From}
            mtxtTo = New NnsTextBox.NnsTextBox() {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To,
                txt分類To, txt部門To, txt仕入先To, txtメーカーTo, txt商品To, txt得意先To, txt担当者To,
                txtクラスTo, txt委託To, txtレポートTo, txtレジTo, txt品番to, txtカラーTo, txtサイズTo,
                txt季節To, txt年月日To, txt年月日２To, txt年月日３To, txt年月日４To}
            For i = 1 To mint項目Max
                mlbl項目(i) = If(i = 2, lbl年月, New Label)
                mlblKara(i) = New Label
                mlblKara(i).Text = "～"
                mlblKara(i).AutoSize = True
                mlbl項目(i).AutoSize = False
                mlbl項目(i).TextAlign = ContentAlignment.MiddleLeft
                ' Added straight to the form rather than to a container, so PosX and PosY are form
                ' client coordinates.
                Me.Controls.AddRange(New Control() {mlbl項目(i), mtxtFrom(i), mlblKara(i), mtxtTo(i)})
                ' Leaving any box revalidates the whole screen, not just that item.
                AddHandler mtxtFrom(i).Leave, AddressOf subTxt_Leave
                AddHandler mtxtTo(i).Leave, AddressOf subTxt_Leave
                mlbl項目(i).Visible = False : mtxtFrom(i).Visible = False
                mlblKara(i).Visible = False : mtxtTo(i).Visible = False
            Next
            lbl年月.Name = "lbl年月"

            btn店舗選択.Text = "店舗選択..."
            btn店舗選択.Visible = False
            lbl店舗選択.AutoSize = True
            lbl店舗選択.Visible = False
            Me.Controls.AddRange(New Control() {btn店舗選択, lbl店舗選択})

            Dim chkAll() As CheckBox = {chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6,
                                        chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6}
            Dim rbnAll() As RadioButton = {rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6,
                                           rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6}
            For g = 1 To 2
                mgbxChk(g) = New GroupBox
                mgbxRbn(g) = New GroupBox
                mgbxChk(g).Visible = False
                mgbxRbn(g).Visible = False
                For n = 1 To 6
                    ' Maps the flat list to (group, choice): g=2, n=3 gives index 8, which is
                    ' chk2_3.
                    mchk(g, n) = chkAll((g - 1) * 6 + n - 1)
                    mchk(g, n).Name = "chk" & g & "_" & n
                    mchk(g, n).AutoSize = True
                    mgbxChk(g).Controls.Add(mchk(g, n))
                    mrbn(g, n) = rbnAll((g - 1) * 6 + n - 1)
                    mrbn(g, n).Name = "rbn" & g & "_" & n
                    mrbn(g, n).AutoSize = True
                    ' Each group's radio buttons share one group box, so they exclude each other
                    ' only within that group.
                    mgbxRbn(g).Controls.Add(mrbn(g, n))
                Next
                Me.Controls.Add(mgbxChk(g))
                Me.Controls.Add(mgbxRbn(g))
            Next
        End Sub

        ''' <summary>
        ''' gudt項目Data・チェックボックス・ラジオボタンの定義から画面の項目を並べる（何度呼んでもよい）。
        ''' 項目番号と入力欄：1 店舗、2 年月、3 日付、4 大分類、5 分類、6 部門、7 仕入先、8 メーカー、
        ''' 9 商品、10 得意先、11 担当者、12 クラス、13 委託、14 レポート、15 レジ（16～23 は予備）。
        ''' </summary>
        Public Sub sub画面項目セット処理()
            Dim i As Integer, g As Integer, n As Integer
            Dim blnFlag As Boolean, intX As Integer, intY As Integer, strNm As String = "", blnChk As Boolean
            Dim blnFree As Boolean

            ' Without definition data nothing is laid out and every item stays hidden.
            If gudt項目Data Is Nothing Then Exit Sub
            Me.SuspendLayout()
            ' Only indexes present in both the data and the control arrays are handled. With an
            ' upper bound of 10, items 1 to 10 are laid out and 11 to 23 keep their earlier state.
            For i = 1 To Math.Min(gudt項目Data.GetUpperBound(0), mint項目Max)
                With gudt項目Data(i)
                    mblnFrom表示(i) = (.mintFlag <> 0)
                    mblnTo表示(i) = mblnFrom表示(i) And .mintToTxtFlag = 1
                    ' Free selection applies only to item 1.
                    blnFree = (i = 1 And (.mintFlag = 10 Or .mintFlag = 11))
                    mlbl項目(i).Text = Trim(.mstrName)
                    ' Worked layout for PosX 20 and a 5-digit numeric item: width is
                    ' max(5*11+14,60)=69, so From spans 160 to 229, "～" sits at 235, and To starts
                    ' at 261 with width 69.
                    mlbl項目(i).SetBounds(.mintPosX, .mintPosY, 140, 24)
                    mtxtFrom(i).MaxLength = fnc桁数(i)
                    mtxtFrom(i).SetBounds(.mintPosX + 140, .mintPosY, fnc幅(i), 24)
                    mlblKara(i).Location = New Point(mtxtFrom(i).Right + 6, .mintPosY + 3)
                    mtxtTo(i).MaxLength = mtxtFrom(i).MaxLength
                    mtxtTo(i).SetBounds(mtxtFrom(i).Right + 32, .mintPosY, mtxtFrom(i).Width, 24)
                    mtxtFrom(i).TabIndex = .mintIndex * 2
                    mtxtTo(i).TabIndex = .mintIndex * 2 + 1
                    mtxtFrom(i).TabStop = (.mintTabStop = 1)
                    mtxtTo(i).TabStop = (.mintTabStop = 1)
                    ' 店舗自由選択は範囲を入れず、選択画面を開くボタンと選択店舗数を出す
                    If blnFree Then
                        mblnFrom表示(i) = False
                        mblnTo表示(i) = False
                        ' The button takes the From box's place, 2 pixels higher and 28 high, and
                        ' takes its TabIndex too.
                        btn店舗選択.SetBounds(.mintPosX + 140, .mintPosY - 2, 110, 28)
                        btn店舗選択.TabIndex = mtxtFrom(i).TabIndex
                        lbl店舗選択.Location = New Point(btn店舗選択.Right + 8, .mintPosY + 3)
                    End If
                    mlbl項目(i).Visible = (.mintFlag <> 0)
                    mtxtFrom(i).Visible = mblnFrom表示(i)
                    mlblKara(i).Visible = mblnTo表示(i)
                    mtxtTo(i).Visible = mblnTo表示(i)
                    ' 店舗固定（処理店舗が 99999 以外）の時は入力不可
                    mtxtFrom(i).Enabled = Not (i = 1 And gintIni処理店舗 <> 99999) And Not blnFree
                    mtxtTo(i).Enabled = mtxtFrom(i).Enabled
                End With
            Next

            ' Set from item 1 after the loop, so a later call with other definitions hides the
            ' button again.
            btn店舗選択.Visible = (gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11)
            lbl店舗選択.Visible = btn店舗選択.Visible

            For g = 1 To 2
                If gudtチェックボックス項目Data IsNot Nothing AndAlso g <= gudtチェックボックス項目Data.GetUpperBound(0) Then
                    ' Tab indexes 101 and 102 for checkbox groups and 111 and 112 for radio groups
                    ' put them after items whose mintIndex is below 50. Groups whose data is
                    ' missing keep their earlier state.
                    Call subグループ配置(mgbxChk(g), gudtチェックボックス項目Data(g), 100 + g)
                    For n = 1 To 6
                        ' blnChk is read here but not applied; sub画面初期化 sets the initial check
                        ' states.
                        Call sub選択肢取得(gudtチェックボックス項目Data(g), n, blnFlag, intX, intY, strNm, blnChk)
                        Call sub選択肢配置(mchk(g, n), blnFlag, intX, intY, strNm)
                    Next
                End If
                If gudtラジオボックス項目Data IsNot Nothing AndAlso g <= gudtラジオボックス項目Data.GetUpperBound(0) Then
                    Call subグループ配置(mgbxRbn(g), gudtラジオボックス項目Data(g), 110 + g)
                    For n = 1 To 6
                        Call sub選択肢取得(gudtラジオボックス項目Data(g), n, blnFlag, intX, intY, strNm, blnChk)
                        Call sub選択肢配置(mrbn(g, n), blnFlag, intX, intY, strNm)
                    Next
                End If
            Next
            Me.ResumeLayout()
        End Sub

        Private Sub subグループ配置(ByVal gbx As GroupBox, ByVal udt As チェックボックス項目, ByVal intTab As Integer)
            gbx.Text = Trim(udt.mstrGbxNm)
            gbx.SetBounds(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)
            gbx.TabIndex = intTab
            ' The choices inside follow their own Flag, but they are not seen while the group is
            ' hidden.
            gbx.Visible = (udt.mintFlag = 1)
        End Sub

        Private Sub sub選択肢配置(ByVal ctl As Control, ByVal blnFlag As Boolean, ByVal intX As Integer, ByVal intY As Integer, ByVal strNm As String)
            ctl.Text = Trim(strNm)
            ' Relative to the group box, because New added each choice to its group box.
            ctl.Location = New Point(intX, intY)
            ctl.Visible = blnFlag
        End Sub

        ''' <summary>グループ定義の n 番目（1～6）の選択肢を取り出す</summary>
        Private Sub sub選択肢取得(ByVal udt As チェックボックス項目, ByVal n As Integer, ByRef blnFlag As Boolean, ByRef intX As Integer,
                                ByRef intY As Integer, ByRef strNm As String, ByRef blnChk As Boolean)
            With udt
                ' For n outside 1 to 6 the ByRef outputs keep the values from the previous call.
                Select Case n
                    Case 1 : blnFlag = .mblnchkNm1Flag : intX = .mintchkNm1_X : intY = .mintchkNm1_Y : strNm = .mstrchkNm1 : blnChk = .mblnchkNm1_Chk
                    Case 2 : blnFlag = .mblnchkNm2Flag : intX = .mintchkNm2_X : intY = .mintchkNm2_Y : strNm = .mstrchkNm2 : blnChk = .mblnchkNm2_Chk
                    Case 3 : blnFlag = .mblnchkNm3Flag : intX = .mintchkNm3_X : intY = .mintchkNm3_Y : strNm = .mstrchkNm3 : blnChk = .mblnchkNm3_Chk
                    Case 4 : blnFlag = .mblnchkNm4Flag : intX = .mintchkNm4_X : intY = .mintchkNm4_Y : strNm = .mstrchkNm4 : blnChk = .mblnchkNm4_Chk
                    Case 5 : blnFlag = .mblnchkNm5Flag : intX = .mintchkNm5_X : intY = .mintchkNm5_Y : strNm = .mstrchkNm5 : blnChk = .mblnchkNm5_Chk
                    Case 6 : blnFlag = .mblnchkNm6Flag : intX = .mintchkNm6_X : intY = .mintchkNm6_Y : strNm = .mstrchkNm6 : blnChk = .mblnchkNm6_Chk
                End Select
            End With
        End Sub

        ''' <summary>項目の種類 1:日付(yyyy/MM/dd)、2:年月(yyyy/MM)、0:数値</summary>
        Private Function fnc種別(ByVal i As Integer) As Integer
            ' The numbers follow the mtxtFrom order in New. For example, i=21 returns 1, so the
            ' box takes a 10-character yyyy/MM/dd date.
            Select Case i
                Case 3, 20 To 23 : Return 1
                Case 2 : Return 2
                Case Else : Return 0
            End Select
        End Function

        ''' <summary>
        ''' The lengths of yyyy/MM/dd and yyyy/MM, or the defined length for numeric items.
        ''' </summary>
        Private Function fnc桁数(ByVal i As Integer) As Integer
            Select Case fnc種別(i)
                Case 1 : Return 10
                Case 2 : Return 7
                Case Else : Return Math.Max(gudt項目Data(i).mintNnsMaxByte, 1)
            End Select
        End Function

        Private Function fnc幅(ByVal i As Integer) As Integer
            ' 11 pixels per character plus 14, at least 60. A date gets 124, a year-month 91, and
            ' a 2-digit number gets 60.
            Return Math.Max(fnc桁数(i) * 11 + 14, 60)
        End Function
#End Region

#Region "初期値"
        ''' <summary>
        ''' 入力項目・チェック・ラジオ・店舗選択を初期値に戻す。日付はデータベース日付、年月はその年月、
        ''' 数値は InitFrom／InitTo、処理店舗が 99999 以外の店舗はその店舗。
        ''' </summary>
        Public Sub sub画面初期化()
            Dim i As Integer, g As Integer, n As Integer
            Dim blnFlag As Boolean, intX As Integer, intY As Integer, strNm As String = "", blnChk As Boolean
            ' Read once, so every date and year-month item starts on the same day.
            Dim dteSys As Date = fncシステム日付()

            If gudt項目Data Is Nothing Then Exit Sub
            For i = 1 To Math.Min(gudt項目Data.GetUpperBound(0), mint項目Max)
                With gudt項目Data(i)
                    Select Case fnc種別(i)
                        Case 1
                            ' Invariant culture keeps "/" as the separator whatever the machine's
                            ' date settings are.
                            mtxtFrom(i).Text = dteSys.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
                            mtxtTo(i).Text = mtxtFrom(i).Text
                        Case 2
                            mtxtFrom(i).Text = dteSys.ToString("yyyy/MM", Globalization.CultureInfo.InvariantCulture)
                            mtxtTo(i).Text = mtxtFrom(i).Text
                        Case Else
                            ' For numeric items the defaults are the whole allowed range, for
                            ' example InitFrom 0 and InitTo 99999 give "0" and "99999", so the
                            ' defaults pass fnc数値チェック.
                            mtxtFrom(i).Text = CStr(.mlngInitFrom)
                            mtxtTo(i).Text = CStr(.mlngInitTo)
                    End Select
                    ' Runs after the type switch, so a fixed store overrides InitFrom and InitTo.
                    If i = 1 And gintIni処理店舗 <> 99999 Then
                        mtxtFrom(i).Text = CStr(gintIni処理店舗)
                        mtxtTo(i).Text = CStr(gintIni処理店舗)
                    End If
                End With
            Next

            For g = 1 To 2
                For n = 1 To 6
                    If gudtチェックボックス項目Data IsNot Nothing AndAlso g <= gudtチェックボックス項目Data.GetUpperBound(0) Then
                        Call sub選択肢取得(gudtチェックボックス項目Data(g), n, blnFlag, intX, intY, strNm, blnChk)
                        mchk(g, n).Checked = blnChk
                    End If
                    If gudtラジオボックス項目Data IsNot Nothing AndAlso g <= gudtラジオボックス項目Data.GetUpperBound(0) Then
                        Call sub選択肢取得(gudtラジオボックス項目Data(g), n, blnFlag, intX, intY, strNm, blnChk)
                        ' Radio buttons are only switched on, because checking one clears the
                        ' others in its group box. If no choice in a group has blnChk True, the
                        ' current selection stays.
                        If blnChk Then mrbn(g, n).Checked = True
                    End If
                Next
            Next

            ' 店舗自由選択は全店選択に戻す
            For i = 0 To gFrm店舗選択.mintTenpo_Max - 1
                ' Every store is selected again. With no store list loaded, mintTenpo_Max is 0 and
                ' the loop does nothing.
                gFrm店舗選択.mudtTENPO_SET(i).blnTSEL = True
            Next
            gFrm店舗選択.sub一覧表示()
            Call sub店舗選択数表示()

            ' Revalidates, so highlights and the message line match the restored defaults.
            Call fnc画面チェック()
        End Sub

        ''' <summary>データベース日付（gobjCommDB.mintSYSDATE、yyyymmdd）。取れない時は本日</summary>
        Private Function fncシステム日付() As Date
            Dim dteWork As Date
            If gobjCommDB IsNot Nothing AndAlso
               Date.TryParseExact(Format(gobjCommDB.mintSYSDATE, "00000000"), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture,
                                  Globalization.DateTimeStyles.None, dteWork) Then
                Return dteWork
            End If
            Return Date.Today
        End Function
#End Region

#Region "入力チェック"
        Private Sub subTxt_Leave(ByVal sender As Object, ByVal e As EventArgs)
            Call fnc画面チェック()
        End Sub

        ''' <summary>日付・年月の数字だけの入力（20240105、202401）を区切り付きに直す</summary>
        Private Sub sub日付編集(ByVal i As Integer, ByVal txt As TextBox)
            ' Like "########" matches exactly eight digits. Any other text is left unchanged for
            ' validation to judge.
            If fnc種別(i) = 1 And txt.Text Like "########" Then
                txt.Text = Mid(txt.Text, 1, 4) & "/" & Mid(txt.Text, 5, 2) & "/" & Mid(txt.Text, 7, 2)
            ElseIf fnc種別(i) = 2 And txt.Text Like "######" Then
                txt.Text = Mid(txt.Text, 1, 4) & "/" & Mid(txt.Text, 5, 2)
            End If
        End Sub

        ''' <summary>
        ''' 表示中の全入力項目を調べる。誤りがあれば mblnERR_On を立て、その項目を色付けし、項目の
        ''' メッセージ（Memo1）をキーパネルのメッセージ行に出す。誤りがなければ mblnERR_On を降ろす。
        ''' </summary>
        ''' <returns>誤りのある最初の入力欄（なければ Nothing）</returns>
        Public Function fnc画面チェック() As TextBox
            Dim i As Integer
            Dim txtErr As TextBox = Nothing, txtWork As TextBox
            Dim strMsg As String = ""

            If gudt項目Data Is Nothing Then Return Nothing
            For i = 1 To Math.Min(gudt項目Data.GetUpperBound(0), mint項目Max)
                ' Every box is reset to normal first, so a corrected item loses its highlight.
                mtxtFrom(i).BackColor = SystemColors.Window
                mtxtTo(i).BackColor = SystemColors.Window
                ' Reformatting happens before the check, so the reformatted text is both what is
                ' validated and what stays in the box.
                Call sub日付編集(i, mtxtFrom(i))
                Call sub日付編集(i, mtxtTo(i))
                ' At most one box per item is returned, so each item shows only its first fault.
                txtWork = fnc項目チェック(i)
                If txtWork IsNot Nothing Then
                    txtWork.BackColor = Color.MistyRose
                    ' The message comes from the lowest failing item number, not the first in tab
                    ' order.
                    If txtErr Is Nothing Then
                        txtErr = txtWork
                        strMsg = Trim(gudt項目Data(i).mstrMemo1)
                        If strMsg = "" Then strMsg = Trim(gudt項目Data(i).mstrName) & " の入力に誤りがあります。"
                    End If
                End If
            Next

            mblnERR_On = (txtErr IsNot Nothing)
            If mblnERR_On Then
                CntFP.mcntFPstrMsg = strMsg
                ' The key panel is redrawn with mode 5 after the message text is set.
                CntFP.cntsubFP_Disp(5)
                mblnErrMsg = True
            ElseIf mblnErrMsg Then
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(5)
                mblnErrMsg = False
            End If
            Return txtErr
        End Function

        ''' <summary>項目 i を調べ、誤りのある入力欄を返す（正しければ Nothing）</summary>
        Private Function fnc項目チェック(ByVal i As Integer) As TextBox
            ' Hidden or disabled items always pass, including a fixed store and a store in free
            ' selection mode.
            If Not mblnFrom表示(i) Or Not mtxtFrom(i).Enabled Then Return Nothing
            Dim strFrom As String = mtxtFrom(i).Text
            Dim strTo As String = mtxtTo(i).Text

            Select Case fnc種別(i)
                Case 1, 2
                    Dim strFmt As String = If(fnc種別(i) = 1, "yyyy/MM/dd", "yyyy/MM")
                    If Not fnc日付チェック(strFrom, strFmt) Then Return mtxtFrom(i)
                    If mblnTo表示(i) Then
                        If Not fnc日付チェック(strTo, strFmt) Then Return mtxtTo(i)
                        ' Both texts have passed a fixed-width, zero-padded format, so ordinal
                        ' string order equals date order; "2024/01/31" sorts before "2024/02/01".
                        If String.CompareOrdinal(strFrom, strTo) > 0 Then Return mtxtTo(i)
                    End If
                Case Else
                    If Not fnc数値チェック(strFrom, i) Then Return mtxtFrom(i)
                    If mblnTo表示(i) Then
                        If Not fnc数値チェック(strTo, i) Then Return mtxtTo(i)
                        ' Both strings already passed fnc数値チェック, so CLng cannot fail here. From 50
                        ' and To 10 marks the To box.
                        If CLng(strFrom) > CLng(strTo) Then Return mtxtTo(i)
                    End If
            End Select
            Return Nothing
        End Function

        ''' <summary>1 文字以上の数字だけ</summary>
        Private Shared Function fnc数字(ByVal strNum As String) As Boolean
            ' ASCII digits only; an empty string does not match.
            Return System.Text.RegularExpressions.Regex.IsMatch(strNum, "^[0-9]+$")
        End Function

        Private Function fnc日付チェック(ByVal strDate As String, ByVal strFmt As String) As Boolean
            Dim dteWork As Date
            ' Requires exactly as many characters as the pattern, 10 for yyyy/MM/dd and 7 for
            ' yyyy/MM, before parsing.
            Return strDate.Length = strFmt.Length AndAlso
                   Date.TryParseExact(strDate, strFmt, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dteWork)
        End Function

        ''' <summary>数字だけで InitFrom～InitTo の範囲内</summary>
        Private Function fnc数値チェック(ByVal strNum As String, ByVal i As Integer) As Boolean
            ' The 18-digit limit keeps CLng within Long. With InitFrom 1 and InitTo 999, "007"
            ' passes as 7 and "0" fails.
            If Not fnc数字(strNum) OrElse strNum.Length > 18 Then Return False
            Return CLng(strNum) >= gudt項目Data(i).mlngInitFrom And CLng(strNum) <= gudt項目Data(i).mlngInitTo
        End Function
#End Region

#Region "イベント"
        Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            ' Layout must come first: the initial values end with fnc画面チェック, which relies on the
            ' visibility flags set here.
            Call sub画面項目セット処理()
            Call sub画面初期化()
        End Sub

        Private Sub mFrmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            RaiseEvent Frmプリント範囲_ShownGo()
            ' 最初の入力欄へ
            Dim i As Integer, txtFirst As TextBox = Nothing
            For i = 1 To mint項目Max
                ' Picks the visible, enabled From box with the lowest TabIndex. Items without
                ' definitions have mblnFrom表示 False and are never chosen.
                If mblnFrom表示(i) AndAlso mtxtFrom(i).Enabled AndAlso (txtFirst Is Nothing OrElse mtxtFrom(i).TabIndex < txtFirst.TabIndex) Then
                    txtFirst = mtxtFrom(i)
                End If
            Next
            If txtFirst IsNot Nothing Then
                Me.ActiveControl = txtFirst
                txtFirst.SelectAll()
            End If
        End Sub

        ''' <summary>
        ''' F1～F12 はキー 1～12、Shift 付きは 13～24 としてキーパネルへ渡す（店舗選択画面で押されても同じ）
        ''' </summary>
        Private Sub mFrmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown, gFrm店舗選択.KeyDown
            ' Also handles keys from gFrm店舗選択, which has KeyPreview on. Keys pressed with Alt or
            ' Ctrl are ignored. Shift+F1 becomes 13 and Shift+F5 becomes 17.
            If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 And Not e.Alt And Not e.Control Then
                Dim intKey As Integer = e.KeyCode - Keys.F1 + 1
                If e.Shift Then intKey = intKey + 12
                ' Stops the focused control from also acting on the key.
                e.Handled = True
                Call CntFP.cntFkey_Down_Chk(intKey)
            End If
        End Sub

        ''' <summary>
        ''' Key numbers not listed below are ignored.
        ''' </summary>
        Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
            Select Case e
                Case 3      '中止
                    mblnChk_Cancel = True
                    Call sub画面初期化()
                Case 13     '担当者
                    Call sub担当者入力()
                Case C_FunctionButton.E_終了, C_FunctionButton.E_出力先選択, C_FunctionButton.E_印刷,
                     C_FunctionButton.E_PDF作成, C_FunctionButton.E_CSV作成, C_FunctionButton.E_設定
                    ' 入力に誤りがあれば mblnERR_On が立ち、プログラム側で実行を止める
                    Dim txtErr As TextBox = fnc画面チェック()
                    ' The error box gets focus before the event is raised, so sub入力戻し returns
                    ' input to it. The event is raised even when there are errors.
                    If txtErr IsNot Nothing Then txtErr.Focus()
                    RaiseEvent Frmプリント範囲_Out(e)
                    ' プログラム側で開いた画面（設定・プレビュー・保存先）が閉じた後、入力をこの画面に戻す
                    Call sub入力戻し()
            End Select
        End Sub

        ''' <summary>他の画面が閉じた後、キー入力をこの画面の入力欄へ戻す</summary>
        Private Sub sub入力戻し()
            ' Nothing is done while this form is hidden.
            If Not Me.Visible Then Exit Sub
            Me.Activate()
            ' Focus goes back to the control that was active, not to a fixed box.
            If Me.ActiveControl IsNot Nothing Then Me.ActiveControl.Focus()
        End Sub

        ''' <summary>Fkey(1～24) をキーパネルの可否に写して再表示する</summary>
        Public Sub subFkey_Function()
            Dim i As Integer
            For i = 1 To 24
                CntFP.mcntFPintF_FUNC(i) = Fkey(i)
            Next
            ' The key panel is redrawn with mode 1 after the flags are copied.
            CntFP.cntsubFP_Disp(1)
        End Sub
#End Region

#Region "担当者入力"
        ''' <summary>担当者番号を入力させ、glngIni担当者 とヘッダー（8）に反映する</summary>
        Private Sub sub担当者入力()
            ' The dialog starts with the current number and is disposed when the block ends,
            ' whether or not the number was accepted.
            Using frm As New frm担当者入力
                frm.txt担当者.Text = CStr(glngIni担当者)
                If frm.ShowDialog(Me) = DialogResult.OK Then
                    glngIni担当者 = frm.mlng担当者
                    ' "#0" always prints at least one digit, so 0 shows as "0".
                    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "#0")
                    CntHP.mcntHP_Disp()
                End If
            End Using
            Call sub入力戻し()
        End Sub

        ''' <summary>
        ''' OK closes the dialog only for all-digit input; otherwise the dialog stays open with a
        ''' message. Cancel closes it through its DialogResult.
        ''' </summary>
        Private Class frm担当者入力
            Inherits Form

            Public mlng担当者 As Long
            Public txt担当者 As New NnsTextBox.NnsTextBox
            Private WithEvents btnOK As New Button
            Private btnCancel As New Button

            Public Sub New()
                Dim lbl As New Label
                lbl.Text = "担当者番号"
                lbl.SetBounds(12, 18, 90, 22)
                txt担当者.SetBounds(106, 15, 100, 22)
                ' At most five digits, so CLng in btnOK_Click always fits.
                txt担当者.MaxLength = 5
                btnOK.Text = "ＯＫ"
                btnOK.SetBounds(40, 52, 80, 28)
                btnCancel.Text = "取消"
                btnCancel.SetBounds(126, 52, 80, 28)
                btnCancel.DialogResult = DialogResult.Cancel
                Me.Font = New Font(Me.Font.FontFamily, 10.5!)
                Me.Text = "担当者入力"
                Me.ClientSize = New Size(230, 92)
                Me.FormBorderStyle = FormBorderStyle.FixedDialog
                Me.StartPosition = FormStartPosition.CenterParent
                Me.MaximizeBox = False
                Me.MinimizeBox = False
                Me.ShowInTaskbar = False
                ' Enter presses OK and Esc presses 取消.
                Me.AcceptButton = btnOK
                Me.CancelButton = btnCancel
                Me.Controls.AddRange(New Control() {lbl, txt担当者, btnOK, btnCancel})
            End Sub

            Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
                ' fnc数字 is Shared, so this nested class can call it without an instance of the
                ' outer form.
                If fnc数字(txt担当者.Text) Then
                    mlng担当者 = CLng(txt担当者.Text)
                    Me.DialogResult = DialogResult.OK
                Else
                    MsgBox("担当者番号を数字で入力してください。")
                    txt担当者.Focus()
                End If
            End Sub
        End Class
#End Region

#Region "店舗自由選択"
        ''' <summary>
        ''' 店舗項目が自由選択（10/11）の時、店舗マスタ（tenpo）の全店を選択済みで gFrm店舗選択 に
        ''' 入れて表示する。店舗行の「店舗選択...」でいつでも開き直せる。
        ''' </summary>
        Public Sub Sub店舗自由選択()
            Dim i As Integer
            Dim dtbTenpo As New DataTable
            ' Does nothing unless item 1 asks for free selection.
            If gudt項目Data Is Nothing OrElse (gudt項目Data(1).mintFlag <> 10 And gudt項目Data(1).mintFlag <> 11) Then Exit Sub

            ' Only a connection found closed is opened and closed again, so an already open
            ' connection is left as it was.
            Dim blnOpen As Boolean = (mcnnMate.State = ConnectionState.Closed)
            If blnOpen Then mcnnMate.Open()
            ' Ordered by store code, so list positions and array indexes follow code order.
            Using da As New NpgsqlDataAdapter("SELECT tenpo, tenpo_nm FROM tenpo ORDER BY tenpo", mcnnMate)
                da.Fill(dtbTenpo)
            End Using
            If blnOpen Then mcnnMate.Close()

            With gFrm店舗選択
                .mintTenpo_Max = dtbTenpo.Rows.Count
                ' With zero rows this becomes ReDim (-1), an empty array, and the loop below does
                ' nothing.
                ReDim .mudtTENPO_SET(.mintTenpo_Max - 1)
                For i = 0 To .mintTenpo_Max - 1
                    .mudtTENPO_SET(i).blnTSEL = True
                    .mudtTENPO_SET(i).intCd = CInt(dtbTenpo.Rows(i)("tenpo"))
                    .mudtTENPO_SET(i).strNm = dtbTenpo.Rows(i)("tenpo_nm").ToString.Trim
                Next
                .sub一覧表示()
            End With
            Call sub店舗選択数表示()
            ' Mono では Shown がモーダルループの始まる前に来て、その時に出ている画面はループの間使用不可に
            ' されるので、店舗選択画面はループが始まってから出す
            Me.BeginInvoke(New MethodInvoker(
                Sub()
                    ' Runs later from the message loop, after Sub店舗自由選択 has returned.
                    Call sub店舗選択表示()
                    ' 入力はこの画面のまま続ける
                    Call sub入力戻し()
                End Sub))
        End Sub

        Private Sub sub店舗選択表示()
            ' If already shown it is only brought forward, keeping any position the user moved it
            ' to.
            If gFrm店舗選択.Visible Then
                gFrm店舗選択.Activate()
                Exit Sub
            End If
            ' 画面右上の空き（ヘッダーの下）に出す
            gFrm店舗選択.Location = Me.PointToScreen(New Point(Me.ClientSize.Width - gFrm店舗選択.Width - 12, CntHP.Bottom + 8))
            ' Shown as an owned form, so it stays above this one without blocking it.
            gFrm店舗選択.Show(Me)
        End Sub

        Private Sub sub店舗選択数表示()
            Dim i As Integer, intCnt As Integer
            For i = 0 To gFrm店舗選択.mintTenpo_Max - 1
                If gFrm店舗選択.mudtTENPO_SET(i).blnTSEL Then intCnt = intCnt + 1
            Next
            ' Shows selected and total counts, for example "12 / 30 店舗選択".
            lbl店舗選択.Text = intCnt & " / " & gFrm店舗選択.mintTenpo_Max & " 店舗選択"
        End Sub

        ''' <summary>閉じた後に店舗選択画面が（所有者を持ったまま）後始末されないよう切り離す</summary>
        Private Sub mFrmプリント範囲_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
            gFrm店舗選択.Hide()
            ' Detaching the owner keeps the shared selection form alive for the next showing of
            ' this form.
            gFrm店舗選択.Owner = Nothing
        End Sub

        Private Sub btn店舗選択_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn店舗選択.Click
            Call sub店舗選択表示()
        End Sub

        ''' <summary>
        ''' Both hiding or showing the list and changing a check refresh the count label.
        ''' </summary>
        Private Sub gFrm店舗選択_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gFrm店舗選択.VisibleChanged, gFrm店舗選択.選択変更
            Call sub店舗選択数表示()
        End Sub
#End Region

    End Class

End Namespace
