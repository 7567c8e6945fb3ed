' Rewrites a token pattern into a format string, then formats the given date with it. A dictionary
' maps tokens to replacement text, some of it computed from the date. The scan swaps in the
' longest matching token at each position, and Format reads the result as a date pattern.
Imports System.web
Partial Public Module Runing

    Public Function ConvertDateTokens(ByVal 时间格式 As String, ByVal 当前时间 As Date) As String
        Dim 字符() As Char
        Dim 格式化后时间 As String = String.Empty
        Dim 时间字典 As New Dictionary(Of String, String)


        时间字典.Add("yyyy", "yyyy")
        时间字典.Add("yy", "yyyy")

        时间字典.Add("mm", Choose(Month(当前时间), "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12"))

        时间字典.Add("w", "第" & DatePart("w", 当前时间) & "第")

        时间字典.Add("ddd", "周一-周日")
        时间字典.Add("dddd", "星期一-星期日")

        时间字典.Add("ww", "第" & IIf(DatePart("w", 当前时间) + 6 > 7, DatePart("w", 当前时间) - 1, DatePart("w", 当前时间) + 6) & "第")
        时间字典.Add("d", "第" & IIf(DatePart("w", 当前时间) - 1 < 0, DatePart("w", 当前时间) + 6, DatePart("w", 当前时间) - 1) & "第")

        时间字典.Add("schoolweek", "第" & DatePart(DateInterval.WeekOfYear, 当前时间) & "第")

        时间字典.Add("h", "0时-24时")
        时间字典.Add("hh", "00时-23时")


        时间字典.Add("m", "0-59(n)")
        时间字典.Add("mi", "m")
        时间字典.Add("min", "0-59(min)")
        时间字典.Add("n", "00-59(n)")

        时间字典.Add("s", Format(当前时间, "ss").ToLower())
        时间字典.Add("sec", "ss")

        时间字典.Add("f", "ms")
        时间字典.Add("ff", "mil")
        时间字典.Add("ms", "0-99")
        时间字典.Add("mil", "0-999")
        时间字典.Add("fff", "0.000-0.999")
        时间字典.Add("millionsecond", "000-999")





        字符 = 时间格式.ToCharArray
        Dim 开始 As Integer = 0
        For 位置 As Integer = 开始 To UBound(字符)
            ' The longest key that starts here is replaced whole, and the loop goes on after it.
            Dim 长度 As Integer = 字符.Length - 位置
            ' Shrinks the candidate from the rest of the string down to one character. Keys are
            ' case-sensitive, so "MM" matches nothing; for "yyyy-mm" at position 0 the loop stops
            ' at "yyyy".
            Do While 长度 > 1 AndAlso Not 时间字典.ContainsKey(时间格式.Substring(位置, 长度))
                长度 -= 1
            Loop
            Dim 已匹配 As Boolean = 时间字典.ContainsKey(时间格式.Substring(位置, 长度))
            ' Characters with no key are copied unchanged, like "-" in "yyyy-mm".
            If 已匹配 = True Then
                格式化后时间 += 时间字典(时间格式.Substring(位置, 长度))
                位置 += 长度 - 1
            Else
                格式化后时间 += 字符(位置)
            End If

        Next
        ' For example, "yyyy-mm" in March becomes "yyyy-03" here, and Format prints the year in
        ' place of "yyyy".
        Return Format(当前时间, 格式化后时间)
    End Function
End Module
