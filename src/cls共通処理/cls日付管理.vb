Namespace Global.cls共通処理

    ''' <summary>
    ''' 日付範囲の算出。mintStartDate（yyyymmdd）を含む週と月度を求める。
    ''' </summary>
    Public Class cls日付管理

        Public mint週開始 As Integer            '週の開始曜日（0:日曜 ～ 6:土曜）
        Public mint期首 As Integer              '期首月
        Public mint締日 As Integer              '締日（0 または月末を超える日: 月末締め）
        Public mintStartDate As Integer         '対象日付 yyyymmdd
        Public mintEndDate As Integer

        Public mintStart週日付 As Integer       '週 開始日 yyyymmdd
        Public mintEnd週日付 As Integer         '週 終了日
        Public mintStart月日付 As Integer       '月度 開始日
        Public mintEnd月日付 As Integer         '月度 終了日

        ''' <summary>mintStartDate を含む、mint週開始 の曜日から始まる７日間</summary>
        Public Function Fnc日付範囲取得() As Boolean
            Dim dtm As Date
            If Not fnc日付変換(mintStartDate, dtm) Then Return False
            ' VB Mod keeps the sign, hence the second Mod. On a Wednesday (3) with a start day of
            ' 6, (3-6) Mod 7 = -3, then +7 Mod 7 = 4, so the date moves back 4 days to Saturday.
            dtm = dtm.AddDays(-((((dtm.DayOfWeek - mint週開始) Mod 7) + 7) Mod 7))
            mintStart週日付 = fnc日付数値(dtm)
            mintEnd週日付 = fnc日付数値(dtm.AddDays(6))
            Return True
        End Function

        ''' <summary>mintStartDate を含む、mint締日 で締める月度（前月締日の翌日 ～ 当月締日）</summary>
        Public Function Fnc年月範囲取得() As Boolean
            Dim dtm As Date
            If Not fnc日付変換(mintStartDate, dtm) Then Return False
            Dim dtm締日 As Date = fnc締日付(dtm)
            ' With mint締日 20, day 25 gives the 21st of this month to the 20th of next month. Day
            ' 10 gives the 21st of last month to the 20th of this month.
            If dtm > dtm締日 Then
                '締日を過ぎていれば翌月度
                mintStart月日付 = fnc日付数値(dtm締日.AddDays(1))
                ' AddMonths may clamp the day, but fnc締日付 uses only the year and month.
                mintEnd月日付 = fnc日付数値(fnc締日付(dtm.AddMonths(1)))
            Else
                mintStart月日付 = fnc日付数値(fnc締日付(dtm.AddMonths(-1)).AddDays(1))
                mintEnd月日付 = fnc日付数値(dtm締日)
            End If
            Return True
        End Function

        ' その月の締日（0 または月末を超える締日は月末）
        Private Function fnc締日付(ByVal dtm As Date) As Date
            Dim intDays As Integer = Date.DaysInMonth(dtm.Year, dtm.Month)
            ' For example, mint締日 31 in a 30-day month gives day 30.
            Return New Date(dtm.Year, dtm.Month, If(mint締日 <= 0 OrElse mint締日 > intDays, intDays, mint締日))
        End Function

        Private Function fnc日付変換(ByVal intDate As Integer, ByRef dtm As Date) As Boolean
            ' The value is padded to 8 digits. An impossible date fails, and the callers then
            ' return False with their results unchanged.
            Return Date.TryParseExact(intDate.ToString("00000000"), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture,
                                      System.Globalization.DateTimeStyles.None, dtm)
        End Function

        Private Function fnc日付数値(ByVal dtm As Date) As Integer
            Return dtm.Year * 10000 + dtm.Month * 100 + dtm.Day
        End Function

    End Class

End Namespace
