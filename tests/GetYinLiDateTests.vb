''' <summary>
''' Checks GongLi.GetYinLiDate against fixed dates with known answers, and then against every day
''' from the .NET ChineseLunisolarCalendar's earliest supported date through 2100. For each day it
''' rebuilds the month and day text from that calendar and compares it with the output after 年.
''' </summary>
Public Class GetYinLiDateTests
    <Fact>
    Public Sub GivesTheLunarDate()
        Assert.Equal("甲辰龙年正月初一", GongLi.GetYinLiDate("2024-02-10"))
        Assert.Equal("癸卯兔年腊月三十", GongLi.GetYinLiDate("2024-02-09"))
        Assert.Equal("癸卯兔年润二月初一", GongLi.GetYinLiDate("2023-03-22"))
        Assert.Equal("甲子鼠年润十月初一", GongLi.GetYinLiDate("1984-11-23"))
        Assert.Equal("庚子鼠年冬月十一", GongLi.GetYinLiDate("1901-01-01"))
        Assert.Equal("", GongLi.GetYinLiDate("hello"))
        ' Dates just outside 1901 to 2100, like non-dates, should give an empty string.
        Assert.Equal("", GongLi.GetYinLiDate("1900-06-01"))
        Assert.Equal("", GongLi.GetYinLiDate("2101-06-01"))
    End Sub

    <Fact>
    Public Sub AgreesWithChineseLunisolarCalendarOnEveryDay()
        Dim calendar As New ChineseLunisolarCalendar()
        Dim months As String = "正二三四五六七八九十冬腊"
        Dim days As String = "初一初二初三初四初五初六初七初八初九初十十一十二十三十四十五十六十七十八十九二十廿一廿二廿三廿四廿五廿六廿七廿八廿九三十"
        Dim day As Date = #2/19/1901#
        Do While day <= #12/31/2100#
            Dim lunarYear As Integer = calendar.GetYear(day)
            Dim leapMonth As Integer = calendar.GetLeapMonth(lunarYear)
            Dim monthIndex As Integer = calendar.GetMonth(day)
            ' Each day name is two characters, so day d starts at (d-1)*2+1; day 21 starts at 41,
            ' giving 廿一.
            Dim expected As String = Mid(days, (calendar.GetDayOfMonth(day) - 1) * 2 + 1, 2)
            ' In a leap year the calendar numbers months 1 to 13, and the leap month repeats the
            ' one before it. So 2023's leap month 3 takes the name 二 from monthIndex - 1 and is
            ' marked 润.
            If leapMonth > 0 AndAlso monthIndex >= leapMonth Then
                expected = Mid(months, monthIndex - 1, 1) & "月" & expected
                If monthIndex = leapMonth Then expected = "润" & expected
            Else
                expected = Mid(months, monthIndex, 1) & "月" & expected
            End If
            Dim actual As String = GongLi.GetYinLiDate(day.ToString("yyyy-MM-dd"))
            ' The date is prefixed on both sides so that a failure shows which day differed.
            Assert.Equal(day.ToString("yyyy-MM-dd") & " " & expected, day.ToString("yyyy-MM-dd") & " " & actual.Substring(actual.IndexOf("年") + 1))
            day = day.AddDays(1)
        Loop
    End Sub
End Class
