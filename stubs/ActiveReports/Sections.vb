' 市販帳票エンジン ActiveReports (DataDynamics) の単純な代替 (plain stand-in) です。
' ここは帳票のセクション (GroupHeader, Detail, GroupFooter) とそのコントロールの集まりを代替します。

''' <summary>
''' セクションのコントロール。レイアウトに書かれた順の番号で引きます。
''' </summary>
Public Class ControlCollection
    Friend ReadOnly mlstControl As New List(Of ReportControl)

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As ReportControl
        Get
            Return mlstControl(intIndex)
        End Get
    End Property
End Class

''' <summary>
''' セクションの共通部分。Format は印字の直前に起きます。
''' </summary>
Public MustInherit Class Section
    Public Event Format(ByVal sender As Object, ByVal e As EventArgs)

    Public Property Name As String
    Public Property Visible As Boolean = True
    Public Property BackColor As Color = Color.White
    ''' <summary>高さ (pt)。0 のセクションは印字しません。</summary>
    Public Property Height As Single
    ''' <summary>グループヘッダーのグループ分けの項目名 (空ならページ見出し)。</summary>
    Public Property DataField As String
    Public ReadOnly Property Controls As New ControlCollection

    Friend mrptOwner As ActiveReport
    ''' <summary>
    ''' This is a Friend flag in this stub, whereas an ActiveReports group header exposes it as the
    ''' public NewPage property.
    ''' </summary>
    Friend mblnNewPage As Boolean                   'グループの前で改ページ

    ''' <summary>このセクションを次に印字するページへ見出しを付けます。「\」で階層を区切ります。</summary>
    Public Sub AddBookmark(ByVal strText As String)
        mrptOwner.subAddBookmark(strText)
    End Sub

    Friend Sub OnFormat()
        RaiseEvent Format(Me, EventArgs.Empty)
    End Sub
End Class

Public Class GroupHeader
    Inherits Section
End Class

Public Class Detail
    Inherits Section
End Class

Public Class GroupFooter
    Inherits Section
End Class
