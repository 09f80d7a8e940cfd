' 市販帳票エンジン ActiveReports (DataDynamics) の単純な代替 (plain stand-in) です。
' ここは実行済み帳票のページ (Document) と、その出力を代替します: 印刷 (プリンターの代わりにページを
' テキストファイルへ書く) と PDF 出力 (PDFsharp、日本語は IPA ゴシックを埋め込む)。

Namespace Document

    ''' <summary>
    ''' ページに印字されたもの 1 件。Kind: Text, Line (X,Y から W,H だけ), Fill (背景色)。位置はポイント。
    ''' </summary>
    Public Class PageItem
        Public Property Kind As String
        Public Property X As Single
        Public Property Y As Single
        Public Property W As Single
        Public Property H As Single
        Public Property Text As String
        ''' <summary>Left (空), Center, Right。罫線では Dot が点線。</summary>
        Public Property Align As String
        Public Property FontSize As Single
        Public Property Color As Color
    End Class

    ''' <summary>見出し (AddBookmark の文字列) とその載るページ (0 から)。</summary>
    Public Class Bookmark
        Public Property Text As String
        Public Property PageIndex As Integer
    End Class

    ''' <summary>
    ''' 1 ページ。GetText は印字された文字を行ごとに桁位置へ並べたテキストです (1 桁 = 3pt、全角 2 桁)。
    ''' </summary>
    Public Class Page
        Public ReadOnly Property Items As New List(Of PageItem)

        Public Function GetText() As String
            Const sngCol As Single = 3.0F
            Dim sbPage As New StringBuilder
            For Each grpRow In Items.Where(Function(i) (i.Kind = "Text" AndAlso i.Text <> "") OrElse (i.Kind = "Line" AndAlso i.H = 0 AndAlso i.Align <> "Dot")) _
                                    .GroupBy(Function(i) CInt(Math.Round(i.Y))).OrderBy(Function(g) g.Key)
                Dim sbLine As New StringBuilder
                For Each itmRow As PageItem In grpRow.OrderBy(Function(i) i.X)
                    Dim strText As String = If(itmRow.Kind = "Line", New String("-"c, CInt(itmRow.W / sngCol)), itmRow.Text)
                    Dim intCol As Integer
                    Select Case itmRow.Align
                        Case "Right" : intCol = CInt((itmRow.X + itmRow.W) / sngCol) - TextWidth(strText)
                        Case "Center" : intCol = CInt((itmRow.X + itmRow.W / 2) / sngCol) - TextWidth(strText) \ 2
                        Case Else : intCol = CInt(itmRow.X / sngCol)
                    End Select
                    Dim intLen As Integer = TextWidth(sbLine.ToString)
                    If intLen > 0 AndAlso intCol <= intLen Then intCol = intLen + 1
                    sbLine.Append(Space(Math.Max(intCol - intLen, 0))).Append(strText)
                Next
                sbPage.AppendLine(sbLine.ToString)
            Next
            Return sbPage.ToString
        End Function

        ''' <summary>桁数 (全角 2、半角 1)。</summary>
        Private Shared Function TextWidth(ByVal strText As String) As Integer
            Return strText.Sum(Function(c) If(AscW(c) >= &H1100 AndAlso Not (AscW(c) >= &HFF61 AndAlso AscW(c) <= &HFF9F), 2, 1))
        End Function
    End Class

    ''' <summary>
    ''' 実行済み帳票のページと見出し、その印刷と PDF 出力。
    ''' </summary>
    Public Class Document
        Public ReadOnly Property Pages As New List(Of Page)
        Public ReadOnly Property Bookmarks As New List(Of Bookmark)
        Public Property Name As String
        Public Property PageWidth As Single
        Public Property PageHeight As Single
        Public Property FontName As String
        ''' <summary>最後に Print が書いたファイル。</summary>
        Public Property PrintFile As String

        ''' <summary>
        ''' プリンターの代わり: 全ページのテキスト (ページの間は改ページ文字) を一時フォルダーの
        ''' 「帳票名_日時.txt」へ書き、そのパスを返して標準出力にも知らせます。
        ''' </summary>
        Public Function Print() As String
            PrintFile = Path.Combine(Path.GetTempPath(), Name & "_" & Format(Now, "yyyyMMdd_HHmmss_fff") & ".txt")
            File.WriteAllText(PrintFile, String.Join(vbFormFeed, Pages.Select(Function(p) p.GetText())), New UTF8Encoding(False))
            Console.WriteLine("Print (printer stand-in): " & PrintFile)
            Return PrintFile
        End Function

        ''' <summary>全ページを PDF にして strFileName へ書きます。</summary>
        Public Sub ExportPdf(ByVal strFileName As String)
            JpFontResolver.subInstall()
            Dim pdfOut As New PdfSharp.Pdf.PdfDocument
            Dim dicFont As New Dictionary(Of Single, PdfSharp.Drawing.XFont)
            For Each pgOut As Page In Pages
                Dim pdfPage As PdfSharp.Pdf.PdfPage = pdfOut.AddPage()
                pdfPage.Width = PdfSharp.Drawing.XUnit.FromPoint(PageWidth)
                pdfPage.Height = PdfSharp.Drawing.XUnit.FromPoint(PageHeight)
                Using gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(pdfPage)
                    For Each itmOut As PageItem In pgOut.Items
                        Select Case itmOut.Kind
                            Case "Fill"
                                gfx.DrawRectangle(New PdfSharp.Drawing.XSolidBrush(PdfSharp.Drawing.XColor.FromArgb(itmOut.Color.ToArgb)), itmOut.X, itmOut.Y, itmOut.W, itmOut.H)
                            Case "Line"
                                ' Every line is drawn black and 0.5 pt wide, but an ActiveReports
                                ' Line has settable LineColor and LineWeight, so no per-line
                                ' colour or weight reaches the PDF.
                                Dim penLine As New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColors.Black, 0.5)
                                If itmOut.Align = "Dot" Then penLine.DashStyle = PdfSharp.Drawing.XDashStyle.Dot
                                gfx.DrawLine(penLine, itmOut.X, itmOut.Y, itmOut.X + itmOut.W, itmOut.Y + itmOut.H)
                            Case Else
                                If itmOut.Text = "" Then Continue For
                                If Not dicFont.ContainsKey(itmOut.FontSize) Then
                                    ' Fonts are keyed only by size and built from the
                                    ' document-wide FontName in regular style, but ActiveReports
                                    ' controls each carry their own Font, so bold or a different
                                    ' face is lost in this stub.
                                    dicFont(itmOut.FontSize) = New PdfSharp.Drawing.XFont(FontName, itmOut.FontSize, PdfSharp.Drawing.XFontStyle.Regular,
                                                                   New PdfSharp.Drawing.XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode))
                                End If
                                Dim fmtText As PdfSharp.Drawing.XStringFormat = PdfSharp.Drawing.XStringFormats.TopLeft
                                If itmOut.Align = "Right" Then fmtText = PdfSharp.Drawing.XStringFormats.TopRight
                                If itmOut.Align = "Center" Then fmtText = PdfSharp.Drawing.XStringFormats.TopCenter
                                gfx.DrawString(itmOut.Text, dicFont(itmOut.FontSize), PdfSharp.Drawing.XBrushes.Black,
                                               New PdfSharp.Drawing.XRect(itmOut.X, itmOut.Y, itmOut.W, itmOut.H), fmtText)
                        End Select
                    Next
                End Using
            Next
            pdfOut.Save(strFileName)
        End Sub
    End Class

    ''' <summary>
    ''' PDFsharp へ日本語フォントを渡します (Mono には GDI のフォント読出しが無いため)。
    ''' どの書体名にも、最初に見つかった IPA ゴシック (Debian の fonts-ipafont-gothic) を使います。
    ''' </summary>
    Friend Class JpFontResolver
        Implements PdfSharp.Fonts.IFontResolver

        Private Shared ReadOnly mstrFontFile() As String = {"/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf",
                                                             "/usr/share/fonts/truetype/fonts-japanese-gothic.ttf",
                                                             Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "ipag.ttf")}
        Private Shared mblnInstalled As Boolean

        Friend Shared Sub subInstall()
            If mblnInstalled Then Exit Sub
            PdfSharp.Fonts.GlobalFontSettings.FontResolver = New JpFontResolver
            mblnInstalled = True
        End Sub

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            Return New PdfSharp.Fonts.FontResolverInfo("IPAGothic")
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            Dim strFile As String = mstrFontFile.FirstOrDefault(Function(f) File.Exists(f))
            If strFile Is Nothing Then Throw New FileNotFoundException("日本語フォント (fonts-ipafont-gothic) がありません: " & String.Join(", ", mstrFontFile))
            Return File.ReadAllBytes(strFile)
        End Function
    End Class

End Namespace
