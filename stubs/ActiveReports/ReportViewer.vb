' 市販帳票エンジン ActiveReports (DataDynamics) の単純な代替 (plain stand-in) です。
' ここは帳票のプレビュー画面 (ビューアー) を代替します: 左に見出し、右に 1 ページ、前頁・次頁。

''' <summary>
''' Document のページを 1 枚ずつ表示するコントロール。PageUp / PageDown でもページを移ります。
''' </summary>
Public Class ReportViewer
    Inherits UserControl

    Private Const mcsngZoom As Single = 1.3F                   '表示倍率 (1pt あたりの画素)
    Private ReadOnly mtrvOutline As New TreeView With {.Dock = DockStyle.Left, .Width = 240}
    Private ReadOnly mpnlPage As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.DimGray}
    Private ReadOnly mpicPage As New PictureBox With {.Location = New Point(10, 10), .BackColor = Color.White}
    Private ReadOnly mpnlTool As New Panel With {.Dock = DockStyle.Top, .Height = 30}
    Private ReadOnly mbtnPrev As New Button With {.Text = "前頁", .Location = New Point(4, 3), .Width = 70}
    Private ReadOnly mbtnNext As New Button With {.Text = "次頁", .Location = New Point(78, 3), .Width = 70}
    Private ReadOnly mlblPage As New System.Windows.Forms.Label With {.Location = New Point(160, 8), .AutoSize = True}
    Private mdocShow As Global.DataDynamics.ActiveReports.Document.Document
    Private mintPage As Integer
    Private ReadOnly mdicFont As New Dictionary(Of Single, Font)      '文字の大きさごとのフォント

    Public Sub New()
        mpnlPage.Controls.Add(mpicPage)
        mpnlTool.Controls.AddRange(New Control() {mbtnPrev, mbtnNext, mlblPage})
        Controls.Add(mpnlPage)
        Controls.Add(mtrvOutline)
        Controls.Add(mpnlTool)
        AddHandler mbtnPrev.Click, Sub() ShowPage(mintPage - 1)
        AddHandler mbtnNext.Click, Sub() ShowPage(mintPage + 1)
        AddHandler mtrvOutline.AfterSelect, Sub(s, e) ShowPage(CInt(e.Node.Tag))
        AddHandler mpicPage.Paint, AddressOf subPagePaint
    End Sub

    ''' <summary>表示する帳票。入れると 1 ページ目と見出しを表示します。</summary>
    Public Property Document As Global.DataDynamics.ActiveReports.Document.Document
        Get
            Return mdocShow
        End Get
        Set(ByVal value As Global.DataDynamics.ActiveReports.Document.Document)
            mdocShow = value
            mpicPage.Size = New Size(CInt(value.PageWidth * mcsngZoom), CInt(value.PageHeight * mcsngZoom))
            mtrvOutline.Nodes.Clear()
            For Each bmkAll In value.Bookmarks
                Dim nodsLevel As TreeNodeCollection = mtrvOutline.Nodes
                For Each strLevel As String In bmkAll.Text.Split("\"c)
                    Dim nodFind As TreeNode = nodsLevel.Cast(Of TreeNode).FirstOrDefault(Function(n) n.Text = strLevel)
                    If nodFind Is Nothing Then nodFind = nodsLevel.Add(strLevel) : nodFind.Tag = bmkAll.PageIndex
                    nodsLevel = nodFind.Nodes
                Next
            Next
            ShowPage(0)
        End Set
    End Property

    ''' <summary>表示中のページ (0 から)。</summary>
    Public ReadOnly Property CurrentPage As Integer
        Get
            Return mintPage
        End Get
    End Property

    Public Sub ShowPage(ByVal intPage As Integer)
        If mdocShow Is Nothing OrElse intPage < 0 OrElse intPage >= mdocShow.Pages.Count Then Exit Sub
        mintPage = intPage
        mlblPage.Text = (intPage + 1) & " / " & mdocShow.Pages.Count & " 頁"
        mpicPage.Invalidate()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.PageUp : ShowPage(mintPage - 1) : Return True
            Case Keys.PageDown : ShowPage(mintPage + 1) : Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub subPagePaint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If mdocShow Is Nothing OrElse mdocShow.Pages.Count = 0 Then Exit Sub
        Dim gfx As Graphics = e.Graphics
        gfx.ScaleTransform(mcsngZoom, mcsngZoom)
        For Each itmPaint In mdocShow.Pages(mintPage).Items
            Select Case itmPaint.Kind
                Case "Fill"
                    Using brsFill As New SolidBrush(itmPaint.Color)
                        gfx.FillRectangle(brsFill, itmPaint.X, itmPaint.Y, itmPaint.W, itmPaint.H)
                    End Using
                Case "Line"
                    Using penLine As New Pen(Color.Black, 0.5F)
                        If itmPaint.Align = "Dot" Then penLine.DashStyle = Drawing2D.DashStyle.Dot
                        gfx.DrawLine(penLine, itmPaint.X, itmPaint.Y, itmPaint.X + itmPaint.W, itmPaint.Y + itmPaint.H)
                    End Using
                Case Else
                    ' Text uses the document-wide FontName at the item's size with no bold or
                    ' italic, unlike the per-control Font of ActiveReports controls.
                    If Not mdicFont.ContainsKey(itmPaint.FontSize) Then mdicFont(itmPaint.FontSize) = New Font(mdocShow.FontName, itmPaint.FontSize, GraphicsUnit.Pixel)
                    Using sfmText As New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
                        sfmText.Alignment = If(itmPaint.Align = "Right", StringAlignment.Far, If(itmPaint.Align = "Center", StringAlignment.Center, StringAlignment.Near))
                        gfx.DrawString(itmPaint.Text, mdicFont(itmPaint.FontSize), Brushes.Black, New RectangleF(itmPaint.X, itmPaint.Y, itmPaint.W, itmPaint.H), sfmText)
                    End Using
            End Select
        Next
    End Sub

End Class
