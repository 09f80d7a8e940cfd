' 市販帳票エンジン ActiveReports (DataDynamics) の単純な代替 (plain stand-in) です。
' ここは帳票の基底クラス ActiveReport: フィールド、セクション、レイアウト (.rpx) の読込みと実行 (Run) を代替します。

''' <summary>
''' 非連結帳票のフィールド 1 件。帳票が Value を書き、Run が連結コントロールへ写します。
''' </summary>
Public Class Field
    Public Property Name As String
    Public Property Value As Object
End Class

''' <summary>
''' フィールドの集まり。名前は大文字小文字を区別しません。
''' </summary>
Public Class FieldCollection
    Private ReadOnly mdicField As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

    Public Sub Add(ByVal strName As String)
        mdicField(strName) = New Field With {.Name = strName}
    End Sub

    Default Public ReadOnly Property Item(ByVal strName As String) As Field
        Get
            Return mdicField(strName)
        End Get
    End Property

    Friend Function Contains(ByVal strName As String) As Boolean
        Return mdicField.ContainsKey(strName)
    End Function
End Class

''' <summary>
''' セクションの集まり。レイアウトの順 (グループヘッダー…, 明細, グループフッター…) に並びます。
''' </summary>
Public Class SectionCollection
    Friend ReadOnly mlstSection As New List(Of Section)

    Default Public ReadOnly Property Item(ByVal strName As String) As Section
        Get
            Return mlstSection.First(Function(s) s.Name = strName)
        End Get
    End Property
End Class

''' <summary>
''' 帳票の基底クラス。Run は DataInitialize を 1 回、FetchData を EOF まで呼び、ページを Document に組みます。
''' </summary>
Public Class ActiveReport

    ''' <summary>FetchData の引数。EOF = True でデータの終わり。</summary>
    Public Class FetchEventArgs
        Inherits EventArgs
        Public Property EOF As Boolean
    End Class

    Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
    Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

    Public ReadOnly Property Fields As New FieldCollection
    Public ReadOnly Property Sections As New SectionCollection
    Public ReadOnly Property Document As New Global.DataDynamics.ActiveReports.Document.Document

    Private msngMargin As Single                    '余白 (pt)
    Private mpgNow As Global.DataDynamics.ActiveReports.Document.Page   '印字中のページ
    Private msngY As Single                         'ページ内の次の印字位置 (余白の内側)
    Private mblnPageTop As Boolean                  'ページ見出しの直後 (まだ何も印字していない)
    Private ReadOnly mlstPageCount As New List(Of Global.DataDynamics.ActiveReports.Document.PageItem)   '総頁数を後で入れる項目
    Private ReadOnly mlstBookmark As New List(Of String)    '次に印字するセクションの見出し

    ''' <summary>
    ''' t のアセンブリに埋め込まれたレイアウト (resourceName) を読み、セクションとコントロールを作ります。
    ''' </summary>
    Public Sub LoadLayout(ByVal t As Type, ByVal resourceName As String)
        Dim xmlDoc As New XmlDocument
        Using stmRpx As Stream = t.Assembly.GetManifestResourceStream(resourceName)
            xmlDoc.Load(stmRpx)
        End Using
        Dim xmlRoot As XmlElement = xmlDoc.DocumentElement
        Document.Name = t.Name
        Document.PageWidth = ReportControl.Num(xmlRoot, "PageWidth", 842)
        Document.PageHeight = ReportControl.Num(xmlRoot, "PageHeight", 595)
        Document.FontName = xmlRoot.GetAttribute("FontName")
        msngMargin = ReportControl.Num(xmlRoot, "Margin", 20)
        Dim sngFontSize As Single = ReportControl.Num(xmlRoot, "FontSize", 9)

        For Each xmlSec As XmlElement In xmlRoot.SelectNodes("Section")
            Dim secNew As Section
            Select Case xmlSec.GetAttribute("Type")
                Case "GroupHeader" : secNew = New GroupHeader
                Case "GroupFooter" : secNew = New GroupFooter
                Case Else : secNew = New Detail
            End Select
            secNew.mrptOwner = Me
            secNew.Name = xmlSec.GetAttribute("Name")
            secNew.Height = ReportControl.Num(xmlSec, "Height", 0)
            secNew.DataField = xmlSec.GetAttribute("DataField")
            secNew.mblnNewPage = (xmlSec.GetAttribute("NewPage") = "Before")
            For Each xmlCtl As XmlElement In xmlSec.ChildNodes.OfType(Of XmlElement)()
                Dim ctlNew As ReportControl
                Select Case xmlCtl.Name
                    Case "Label" : ctlNew = New Label
                    Case "TextBox" : ctlNew = New TextBox
                    Case Else : ctlNew = New Line
                End Select
                ctlNew.Load(xmlCtl, sngFontSize)
                secNew.Controls.mlstControl.Add(ctlNew)
            Next
            Sections.mlstSection.Add(secNew)
        Next
    End Sub

    ''' <summary>
    ''' 帳票を実行します。FetchData の度に連結コントロールへ値を写し、グループヘッダーの DataField の値が
    ''' 変わればそのグループを閉じ (フッターの集計 → Format → 印字)、明細の Format の後に明細を印字します。
    ''' DataField の無いグループヘッダーは各ページの見出し、その対のフッターは最後に 1 回印字します。
    ''' </summary>
    Public Sub Run()
        Dim lstHead As List(Of Section) = Sections.mlstSection.Where(Function(s) TypeOf s Is GroupHeader).ToList
        Dim lstFoot As List(Of Section) = Sections.mlstSection.Where(Function(s) TypeOf s Is GroupFooter).Reverse.ToList
        Dim secDetail As Section = Sections.mlstSection.First(Function(s) TypeOf s Is Detail)
        Dim strKey(lstHead.Count - 1) As String
        Dim blnFirst As Boolean = True
        Dim eFetch As New FetchEventArgs

        RaiseEvent DataInitialize(Me, EventArgs.Empty)
        Do
            eFetch.EOF = True
            RaiseEvent FetchData(Me, eFetch)
            If eFetch.EOF Then Exit Do

            ' 値の変わった一番外側のグループ (先頭行は全グループ)
            Dim intOpen As Integer = If(blnFirst, 0, -1)
            For intI As Integer = 0 To lstHead.Count - 1
                If intOpen < 0 AndAlso lstHead(intI).DataField <> "" AndAlso strKey(intI) <> FieldText(lstHead(intI).DataField) Then
                    intOpen = intI
                End If
            Next
            ' 前の行の値のまま、内側から順にグループを閉じる
            If Not blnFirst AndAlso intOpen >= 0 Then Call subGroupClose(lstFoot, intOpen)

            ' 連結コントロールへ今の行の値を写す
            For Each secAll As Section In Sections.mlstSection
                For Each ctlAll As ReportControl In secAll.Controls.mlstControl
                    ' Any control with a SummaryType is skipped here, and the only summary this
                    ' stub computes is SubTotal, apart from the PageNumber and PageCount handling
                    ' in subPut. Real ActiveReports also computes other summary types such as
                    ' GrandTotal, but here such a control keeps the Text read from the layout.
                    If ctlAll.DataField <> "" AndAlso ctlAll.SummaryType = "" AndAlso Fields.Contains(ctlAll.DataField) Then
                        ctlAll.Text = FieldText(ctlAll.DataField)
                    End If
                Next
            Next

            If intOpen >= 0 Then
                For intI As Integer = intOpen To lstHead.Count - 1
                    strKey(intI) = If(lstHead(intI).DataField = "", Nothing, FieldText(lstHead(intI).DataField))
                    For Each ctlSum As ReportControl In lstFoot(intI).Controls.mlstControl
                        ctlSum.mdecSum = 0
                    Next
                    If lstHead(intI).DataField <> "" Then
                        If lstHead(intI).mblnNewPage AndAlso mpgNow IsNot Nothing AndAlso Not mblnPageTop Then Call subNewPage()
                        lstHead(intI).OnFormat()
                        Call subPrint(lstHead(intI))
                    End If
                Next
            End If

            ' フッターの SubTotal へ今の行を足す
            For Each secFoot As Section In lstFoot
                For Each ctlSum As ReportControl In secFoot.Controls.mlstControl
                    If ctlSum.SummaryType = "SubTotal" AndAlso Fields.Contains(ctlSum.DataField) Then
                        Dim decValue As Decimal
                        Decimal.TryParse(FieldText(ctlSum.DataField), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, decValue)
                        ctlSum.mdecSum += decValue
                    End If
                Next
            Next

            secDetail.OnFormat()
            Call subPrint(secDetail)
            blnFirst = False
        Loop

        If Not blnFirst Then Call subGroupClose(lstFoot, 0)
        If mpgNow Is Nothing Then Call subNewPage()
        For Each itmCount As Global.DataDynamics.ActiveReports.Document.PageItem In mlstPageCount
            itmCount.Text = CStr(Document.Pages.Count)
        Next
    End Sub

    ''' <summary>グループ intFrom から内側のグループを、内側から閉じます。</summary>
    Private Sub subGroupClose(ByVal lstFoot As List(Of Section), ByVal intFrom As Integer)
        For intI As Integer = lstFoot.Count - 1 To intFrom Step -1
            For Each ctlSum As ReportControl In lstFoot(intI).Controls.mlstControl
                If ctlSum.SummaryType = "SubTotal" Then
                    ctlSum.Text = If(ctlSum.OutputFormat = "", ctlSum.mdecSum.ToString, Format(ctlSum.mdecSum, ctlSum.OutputFormat))
                End If
            Next
            lstFoot(intI).OnFormat()
            Call subPrint(lstFoot(intI))
        Next
    End Sub

    Private Function FieldText(ByVal strName As String) As String
        Dim objValue As Object = Fields(strName).Value
        Return If(objValue Is Nothing, "", objValue.ToString)
    End Function

    Friend Sub subAddBookmark(ByVal strText As String)
        mlstBookmark.Add(strText)
    End Sub

    ''' <summary>新しいページを始め、DataField の無いグループヘッダーを見出しとして印字します。</summary>
    Private Sub subNewPage()
        mpgNow = New Global.DataDynamics.ActiveReports.Document.Page
        Document.Pages.Add(mpgNow)
        msngY = 0
        For Each secHead As Section In Sections.mlstSection
            If TypeOf secHead Is GroupHeader AndAlso secHead.DataField = "" AndAlso secHead.Visible Then Call subPut(secHead)
        Next
        mblnPageTop = True
    End Sub

    ''' <summary>セクションを印字します。入りきらなければ改ページします。</summary>
    Private Sub subPrint(ByVal secOut As Section)
        If Not secOut.Visible OrElse secOut.Height = 0 Then Exit Sub
        If mpgNow Is Nothing OrElse (Not mblnPageTop AndAlso msngY + secOut.Height > Document.PageHeight - msngMargin * 2) Then
            Call subNewPage()
        End If
        For Each strMark As String In mlstBookmark
            Document.Bookmarks.Add(New Global.DataDynamics.ActiveReports.Document.Bookmark With {.Text = strMark, .PageIndex = Document.Pages.Count - 1})
        Next
        mlstBookmark.Clear()
        Call subPut(secOut)
        mblnPageTop = False
    End Sub

    ''' <summary>セクションのコントロールを今の位置でページへ書き、位置を進めます。</summary>
    Private Sub subPut(ByVal secOut As Section)
        Dim sngX As Single = msngMargin, sngY As Single = msngMargin + msngY
        If secOut.BackColor <> Color.White AndAlso secOut.BackColor.A > 0 Then
            mpgNow.Items.Add(New Global.DataDynamics.ActiveReports.Document.PageItem With {.Kind = "Fill", .X = sngX, .Y = sngY,
                             .W = Document.PageWidth - msngMargin * 2, .H = secOut.Height, .Color = secOut.BackColor})
        End If
        For Each ctlOut As ReportControl In secOut.Controls.mlstControl
            If Not ctlOut.Visible Then Continue For
            Dim itmNew As Global.DataDynamics.ActiveReports.Document.PageItem = ctlOut.ToItem(sngX, sngY)
            Select Case ctlOut.SummaryType
                Case "PageNumber" : itmNew.Text = CStr(Document.Pages.Count)
                Case "PageCount" : mlstPageCount.Add(itmNew)
            End Select
            mpgNow.Items.Add(itmNew)
        Next
        msngY += secOut.Height
    End Sub

End Class
