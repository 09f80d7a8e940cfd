' 市販帳票エンジン ActiveReports (DataDynamics) の単純な代替 (plain stand-in) です。
' ここは帳票のコントロール (Label, TextBox, Line) を代替します。位置と大きさはポイント単位です。

''' <summary>
''' コントロールの共通部分。DataField があれば Run が毎行フィールドの値を Text に入れます。
''' SummaryType: SubTotal (グループ内の合計を OutputFormat で), PageNumber (頁番号), PageCount (総頁数)。
''' </summary>
Public MustInherit Class ReportControl
    Public Property Name As String
    Public Property Text As String
    Public Property Visible As Boolean = True
    Public Property DataField As String
    Public Property OutputFormat As String
    ''' <summary>
    ''' The format settings are plain strings here, whereas ActiveReports types SummaryType as an
    ''' enum.
    ''' </summary>
    Public Property SummaryType As String

    ''' <summary>
    ''' These values are points read from the layout XML, while ActiveReports measures control
    ''' position and size in inches.
    ''' </summary>
    Friend msngLeft, msngTop, msngWidth, msngHeight, msngFontSize As Single
    Friend mstrAlign As String
    Friend mdecSum As Decimal                       'SubTotal の合計

    Friend Shared Function Num(ByVal xmlE As XmlElement, ByVal strAttr As String, ByVal sngDefault As Single) As Single
        Dim strValue As String = xmlE.GetAttribute(strAttr)
        Return If(strValue = "", sngDefault, Single.Parse(strValue, Globalization.CultureInfo.InvariantCulture))
    End Function

    Friend Overridable Sub Load(ByVal xmlCtl As XmlElement, ByVal sngFontSize As Single)
        Name = xmlCtl.GetAttribute("Name")
        Text = xmlCtl.GetAttribute("Text")
        Visible = (xmlCtl.GetAttribute("Visible") <> "False")
        DataField = xmlCtl.GetAttribute("DataField")
        OutputFormat = xmlCtl.GetAttribute("OutputFormat")
        SummaryType = xmlCtl.GetAttribute("SummaryType")
        mstrAlign = xmlCtl.GetAttribute("Align")
        msngLeft = Num(xmlCtl, "Left", 0)
        msngTop = Num(xmlCtl, "Top", 0)
        msngWidth = Num(xmlCtl, "Width", 0)
        msngFontSize = Num(xmlCtl, "FontSize", sngFontSize)
        msngHeight = Num(xmlCtl, "Height", msngFontSize * 1.5F)
    End Sub

    Friend Overridable Function ToItem(ByVal sngX As Single, ByVal sngY As Single) As Global.DataDynamics.ActiveReports.Document.PageItem
        Return New Global.DataDynamics.ActiveReports.Document.PageItem With {.Kind = "Text", .X = sngX + msngLeft, .Y = sngY + msngTop,
            .W = msngWidth, .H = msngHeight, .Text = Text, .Align = mstrAlign, .FontSize = msngFontSize}
    End Function
End Class

Public Class Label
    Inherits ReportControl
End Class

Public Class TextBox
    Inherits ReportControl
End Class

''' <summary>罫線。X1,Y1 から X2,Y2 まで。Style="Dot" は点線。</summary>
Public Class Line
    Inherits ReportControl

    Friend Overrides Sub Load(ByVal xmlCtl As XmlElement, ByVal sngFontSize As Single)
        MyBase.Load(xmlCtl, sngFontSize)
        msngLeft = Num(xmlCtl, "X1", 0)
        msngTop = Num(xmlCtl, "Y1", 0)
        msngWidth = Num(xmlCtl, "X2", 0) - msngLeft
        msngHeight = Num(xmlCtl, "Y2", 0) - msngTop
        mstrAlign = xmlCtl.GetAttribute("Style")
    End Sub

    Friend Overrides Function ToItem(ByVal sngX As Single, ByVal sngY As Single) As Global.DataDynamics.ActiveReports.Document.PageItem
        Dim itmLine As Global.DataDynamics.ActiveReports.Document.PageItem = MyBase.ToItem(sngX, sngY)
        itmLine.Kind = "Line"
        Return itmLine
    End Function
End Class
