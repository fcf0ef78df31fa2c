''' <summary>
''' Checks GongLi.holidayName on solar, lunar and coinciding holidays. It checks
''' GongLi.isQingMingJie in years when Qingming falls on different April days, and
''' GongLi.getposition on matches, non-matches and an empty array.
''' </summary>
Public Class HolidayTests
    <Fact>
    Public Sub NamesTheHolidaysOfADate()
        Assert.Equal("万圣节", GongLi.holidayName(#10/31/2024#))
        Assert.Equal("中秋节", GongLi.holidayName(#9/17/2024#))
        Assert.Equal("元宵", GongLi.holidayName(#2/24/2024#))
        Assert.Equal("除夕", GongLi.holidayName(#2/9/2024#))
        Assert.Equal("清明节", GongLi.holidayName(#4/4/2024#))
        ' Coinciding holidays are joined by one space, with the solar one first.
        Assert.Equal("国庆节 中秋节", GongLi.holidayName(#10/1/2001#))
        Assert.Equal("", GongLi.holidayName(#3/1/2024#))
        Assert.Equal("春节", GongLi.holidayName(#2/10/2024#))
        Assert.Equal("过年", GongLi.holidayName(#2/11/2024#))
        Assert.Equal("过年", GongLi.holidayName(#2/12/2024#))
    End Sub

    <Fact>
    Public Sub TellsQingming()
        Assert.True(GongLi.isQingMingJie(#4/4/2012#))
        Assert.True(GongLi.isQingMingJie(#4/5/2011#))
        Assert.False(GongLi.isQingMingJie(#4/4/2011#))
        Assert.False(GongLi.isQingMingJie(#5/4/2012#))
    End Sub

    <Fact>
    Public Sub FindsTheFirstExactMatch()
        ' Expected positions are one-based, with 0 for no exact match; a partial match such as ab
        ' does not count.
        Assert.Equal(2, GongLi.getposition("b", {"ab", "b", "b"}))
        Assert.Equal(0, GongLi.getposition("a", {"ab", "b"}))
        Assert.Equal(0, GongLi.getposition("a", New String() {}))
    End Sub
End Class
