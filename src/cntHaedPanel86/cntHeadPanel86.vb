Namespace Global.cntHaedPanel86

    ''' <summary>
    ''' 画面ヘッダーパネル。mcntHP_NAME にセットした内容を mcntHP_Disp で表示する。
    ''' 0:表題、1:名称、2:バージョン、3/4:店舗番号、5/6:端末番号、7/8:担当者、9/10:予備、11:プリンター
    ''' </summary>
    Public Class cntHeadPanel86
        Inherits UserControl

        ''' <summary>
        ''' Holds the text for each of the 12 slots, indexed the same as mlbl. Writing here changes
        ''' nothing on screen until mcntHP_Disp copies the values into the labels.
        ''' </summary>
        Public mcntHP_NAME(11) As String

        ''' <summary>
        ''' One label per slot, created once in the constructor and only moved or retitled
        ''' afterwards.
        ''' </summary>
        Private mlbl(11) As Label

        Public Sub New()
            Dim i As Integer
            For i = 0 To 11
                mlbl(i) = New Label
                mlbl(i).AutoSize = False
                mlbl(i).BackColor = Color.Transparent
                mlbl(i).TextAlign = ContentAlignment.MiddleLeft
                Me.Controls.Add(mlbl(i))
            Next
            ' Fonts and alignment are set after the loop because the labels must exist first.
            mlbl(0).Font = New Font(Me.Font.FontFamily, 18.0!, FontStyle.Bold)
            mlbl(0).ForeColor = Color.Navy
            mlbl(1).Font = New Font(Me.Font.FontFamily, 10.0!, FontStyle.Bold)
            mlbl(11).TextAlign = ContentAlignment.MiddleRight
            mlbl(2).TextAlign = ContentAlignment.MiddleRight
            Me.BackColor = Color.FromArgb(220, 230, 245)
            Me.BorderStyle = BorderStyle.FixedSingle
            Me.Size = New Size(800, 80)
            ' mcntHP_Init ends by calling mcntHP_Disp, which also runs subLayout, so the labels
            ' are placed before the control is first shown.
            Call mcntHP_Init()
        End Sub

        ''' <summary>表示内容をすべて消す</summary>
        Public Sub mcntHP_Init()
            Dim i As Integer
            For i = 0 To 11
                mcntHP_NAME(i) = ""
            Next
            Call mcntHP_Disp()
        End Sub

        ''' <summary>mcntHP_NAME の内容を表示する</summary>
        Public Sub mcntHP_Disp()
            Dim i As Integer
            For i = 0 To 11
                mlbl(i).Text = mcntHP_NAME(i)
            Next
            Call subLayout()
            Me.Refresh()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Call subLayout()
        End Sub

        ''' <summary>
        ''' 左に名称と表題、右端にバージョン・プリンター、その左に 店舗/端末/担当者 の見出しと番号を並べる。
        ''' </summary>
        Private Sub subLayout()
            ' Returns while the labels are still being created. mlbl(11) is made last, so once it
            ' exists every label does.
            If mlbl(11) Is Nothing Then Exit Sub
            Dim intW As Integer = Me.ClientSize.Width
            Dim intH As Integer = Me.ClientSize.Height
            ' A client height of 78 gives (78-4)\4 = 18 per row. Any height below 60 falls to the
            ' 14 minimum.
            Dim intRow As Integer = Math.Max((intH - 4) \ 4, 14)
            Dim intRight As Integer = intW - 8
            ' The number columns end at intInfoX+170, which is exactly intRight-160, so they meet
            ' the version and printer column without overlapping.
            Dim intInfoX As Integer = intRight - 330
            Dim i As Integer

            mlbl(1).SetBounds(8, 2, intInfoX - 16, intRow)
            mlbl(0).SetBounds(8, 2 + intRow, intInfoX - 16, intH - intRow - 6)
            ' 見出し(3,5,7,9)と番号(4,6,8,10)を縦に並べる
            For i = 0 To 3
                ' For i = 2, heading 7 and number 8 sit on the third row, at y = 2 + 2*intRow.
                mlbl(3 + i * 2).SetBounds(intInfoX, 2 + intRow * i, 80, intRow)
                mlbl(4 + i * 2).SetBounds(intInfoX + 80, 2 + intRow * i, 90, intRow)
            Next
            mlbl(2).SetBounds(intRight - 160, 2, 160, intRow)
            mlbl(11).SetBounds(intRight - 160, 2 + intRow * 3, 160, intRow)
        End Sub

    End Class

End Namespace
