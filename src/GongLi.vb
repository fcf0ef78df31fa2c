''' <summary>
''' Converts Gregorian dates to traditional Chinese lunar dates and names the festivals that fall on
''' a given day. GetYinLiDate reads a packed per-year record from YearTable to find the lunar new
''' year and the month lengths, then counts forward to the lunar month and day. It returns a string
''' such as stem-branch year, zodiac animal, 年, month and day. holidayName builds its result from
''' three sources: isQingMingJie, a Gregorian lookup through getposition, and a lunar lookup on that
''' returned string.
''' </summary>
Public Class GongLi
    ' One 19-character record per lunar year from 1900 to 2100: the lengths of months 1-12 and of the
    ' leap month (0 for 29 days, 1 for 30), the leap month's number in hex (0 for none), MMDD of 正月初一, a comma.
    Private Const YearTable As String = "010010111101080131,010010101110000219,101001010111000208,010101001101050129,110100100110000216,110110010101000204,011001010101140125,010101101010000213,100110101101000202,010101011101020122,010010101110000210,101001011011060130,101001001101000218,110100100101000206,110100100101150126,101101010100000214,110101101010000203,101011011010020123,100101011011000211,010010010111170201,010010010111000220,101001001011000208,101101001011050128,011010100101000216,011011010100000205,101010110101140124,001010110110000213,100101010111000202,010100101111020123,010010010111000210,011001010110060130,110101001010000217,111010100101000206,011010101001150126,010110101101000214,001010110110000204,100001101110130124,100100101110000211,110010001101170131,110010010101000219,110101001010000208,110110001010160127,101101010101000215,010101101010000205,101001011011140125,001001011101000213,100100101101000202,110100101011020122,101010010101000210,101101010101070129,011011001010000217,101101010101000206,010100110101150127,010011011010000214,101001011011000203,010001010111130124,010100101011000212,101010011010080131,111010010101000218,011010101010000208,101011101010060128,101010110101000215,010010110110000205,101010101110040125,101001010111000213,010100100110000202,111100100110030121,110110010101000209,010110110101070130,010101101010000217,100101101101000206,010011011101050127,010010101101000215,101001001101000203,110101001101040123,110100100101000211,110101010101080131,101101010100000218,101101101010000207,100101011010160128,100101011011000216,010010011011000205,101010010111040125,101001001011000213,1011001001110A0202,011010100101000220,011011010100000209,101011110100060129,101010110110000217,100101010111000206,010010101111050127,010010010111000215,011001001011000204,011101001010030123,111010100101000210,011010110101080131,010110101100000219,101010110110000207,100101101101050128,100100101110000216,110010010110000205,110110010101040124,110101001010000212,110110100101000201,011101010101020122,010101101010000209,101010111011070129,001001011101000218,100100101101000207,110010101011050126,101010010101000214,101101001010000203,101110101010040123,101011010101000210,010101011101090131,010010111010000219,101001011011000208,010100010111160128,010100101011000216,101010010011000205,011110010101040125,011010101010000212,101011010101000201,010110110101020122,010010110110000210,101001101110060129,101001001110000217,110100100110000206,111010100110050126,110101010011000213,010110101010000203,011101101010030123,100101101101000211,0100101011110B0131,010010101101000219,101001001101000208,110100001011160128,110100100101000215,110101010010000204,110111010100050124,101101011010000212,010101101101000201,010101011011020122,010010011011000210,101001010111070130,101001001011000217,101010100101000206,101100100101150126,011011010010000214,101011011010000202,010010110110130123,100100110111000211,010010011111080201,010010010111000219,011001001011000208,011010001010160128,111010100101000215,011010110010000204,101001101100140124,101010101110000212,100100101110000202,110100101110030121,110010010110000209,110101010101070129,110101001010000217,110110100101000205,010111010101050126,010101101010000214,101001101101000203,010101011101040123,010100101101000211,101010011011080131,101010010101000219,101101001010000207,101101101010060127,101011010101000215,010101011010000205,101010111010040124,101001011011000212,010100101011000202,101100100111030122,011010010011000209,011100110011070129,011010101010000217,101011010101000206,010010110101150126,010010110110000214,101001010111000203,010101001110040124,110100010110000210,111010010110080130,110101010010000218,110110101010000207,011010101010160127,010101101101000215,010010101110000205,101010011101040125,101000101101000212,110100010101000201,111100100101020121,110101010010000209"
    ''' <summary>
    ''' Returns an empty string for text that is not a date, for years outside 1901–2100, and for
    ''' any exception raised during the conversion.
    ''' </summary>
    Public Shared Function GetYinLiDate(ByVal strDate As String) As String
        Dim isLeapMonth As Boolean
        If IsDate(strDate) = False Then Return ""
        Dim CurrentDate As Date = CDate(strDate)
        Dim MyYear As Integer = Year(CurrentDate)
        If MyYear > 2100 OrElse MyYear < 1901 Then
            Return ""
        Else
            Dim yearRecord(1) As String
            Dim NewYearDate As Date, monthLengths As String, CurrentYear As Integer, CurrentMonth As Integer
            Dim DaysInMonth As Integer, MonthAdd As Integer
            Dim IntervalDay As Integer, i As Integer, LMonth As Integer, LDay As Integer
            Dim strStemBranches(59) As String, strMonth As String, strStemBranch As String
            Dim strAnimals As String, strDay As String
            Try
                ' Each record is 19 characters including the comma, so year Y starts at
                ' (Y-1900)*19. For 1901, the prior year's record starts at 0 and the current
                ' year's at 19.
                yearRecord(0) = YearTable.Substring((MyYear - 1900 - 1) * 19, 18)
                yearRecord(1) = YearTable.Substring((MyYear - 1900 - 0) * 19, 18)
                CurrentYear = MyYear : i = 1
                ' Steps back to the previous year's record when the date falls before this year's
                ' lunar start day, read from characters 15–18. Only one step back is possible: a
                ' second would index yearRecord(-1), and the Catch then returns an empty string.
                Do
                    LMonth = CInt(Mid(yearRecord(i), 15, 2))
                    LDay = CInt(Mid(yearRecord(i), 17, 2))
                    NewYearDate = DateSerial(CurrentYear, LMonth, LDay)
                    ' IntervalDay is 1-based: the lunar new year's day itself gives 1, and any
                    ' earlier date gives 0 or less.
                    IntervalDay = CInt(DateDiff(DateInterval.Day, NewYearDate, CurrentDate) + 1)
                    If IntervalDay <= 0 Then
                        CurrentYear = CurrentYear - 1
                        i = i - 1
                    Else
                        Exit Do
                    End If
                Loop
                ' The first 14 characters are twelve month-length digits, the leap month's length
                ' digit and the hex leap-month number. The four MMDD characters are dropped.
                monthLengths = Left(yearRecord(i), 14)
                MonthAdd = Val("&H" & Right(monthLengths, 1)) 'extract leap month
                If MonthAdd > 0 Then
                    monthLengths = Left(monthLengths, MonthAdd) + Mid(monthLengths, 13, 1) + Mid(monthLengths, MonthAdd + 1)
                End If
                monthLengths = Left(monthLengths, 13)
                CurrentMonth = 1
                ' Subtracts each month's length from IntervalDay until the remainder fits inside
                ' the current month. That remainder becomes the lunar day, counting from 1.
                Do While CurrentMonth <= 13
                    DaysInMonth = 29 + CInt(Mid(monthLengths, CurrentMonth, 1))
                    If IntervalDay <= DaysInMonth Then
                        If MonthAdd > 0 Then
                            ' Slot MonthAdd+1 holds the leap month. Every later slot is shifted
                            ' back by one. With MonthAdd=5, slot 6 is the leap fifth month and
                            ' slot 7 is month 6.
                            If CurrentMonth = MonthAdd + 1 Then
                                isLeapMonth = True
                            End If
                            If CurrentMonth > MonthAdd Then CurrentMonth = CurrentMonth - 1
                        End If
                        LMonth = CurrentMonth
                        LDay = IntervalDay
                        Exit Do
                    Else
                        IntervalDay = IntervalDay - DaysInMonth
                    End If
                    CurrentMonth = CurrentMonth + 1
                Loop
                ' Each day name is two characters, so day N starts at (N-1)*2+1. Day 15, for
                ' example, starts at character 29.
                strDay = Mid("初一初二初三初四初五初六初七初八初九初十十一十二十三十四十五十六十七十八十九二十廿一廿二廿三廿四廿五廿六廿七廿八廿九三十", (LDay - 1) * 2 + 1, 2)
                strMonth = Mid("正二三四五六七八九十冬腊", LMonth, 1) & "月"
                ' CurrentMonth is reused here as a plain counter; the month result is already held
                ' in LMonth. Entry k pairs stem k Mod 10 with branch k Mod 12, which yields the
                ' 60-entry cycle.
                For CurrentMonth = 0 To 59
                    strStemBranches(CurrentMonth) = Mid("甲乙丙丁戊己庚辛壬癸", (CurrentMonth Mod 10) + 1, 1) & Mid("子丑寅卯辰巳午未申酉戌亥", (CurrentMonth Mod 12) + 1, 1)
                Next
                ' Uses CurrentYear, the lunar year, which is one less than the calendar year for
                ' dates before the lunar new year. For 1984, (1984-4) Mod 60 = 0, which selects
                ' the first entry.
                strStemBranch = strStemBranches((CurrentYear - 4) Mod 60)
                ' Uses the same offset as the stem-branch: 1984 gives index 0, the first animal.
                strAnimals = Mid("鼠牛虎兔龙蛇马羊猴鸡狗猪", ((CurrentYear - 4) Mod 12) + 1, 1)
                If isLeapMonth Then strMonth = "润" & strMonth
            Catch
                Return ""
            End Try
            ' The year part always ends in 年. Callers rely on this: holidayName cuts at that
            ' character to get just the month and day.
            Return strStemBranch & strAnimals & "年" & strMonth & strDay
        End If

    End Function
    ''' <summary>
    ''' When more than one name applies, they are joined in this order: Qingming, then the Gregorian
    ''' name, then the lunar name. A single space separates the Gregorian part from the lunar part.
    ''' </summary>
    Public Shared Function holidayName(ByVal dateWihtYear As DateTime) As String
        Dim result As String = ""
        If isQingMingJie(dateWihtYear) = True Then
            result = "清明节"
        End If
        ' The keys use "M月D" without leading zeros so that they match the key built on the next
        ' lines from Month and Day.
        Dim rilishuzu() As String = Split("1月1,2月14,3月8,3月12,4月1,5月1,6月1,7月1,8月1,10月1,10月31,11月1,12月31", ",")
        Dim yinlirilishuzu() As String = Split("正月初一,正月初二,二月初二,正月十五,五月初五,七月初七,七月十五,八月十五,九月初九,腊月初八,正月初三,腊月廿四,腊月三十", ",")
        Dim solarPosition As Integer = getposition(Month(dateWihtYear) & "月" & Day(dateWihtYear), rilishuzu)
        Select Case solarPosition
            Case 0
                result = result + ""
            Case 1
                result = result + "新年"
            Case 2
                result = result + "情人节"
            Case 3
                result = result + "妇女节"
            Case 4
                result = result + "植树节"
            Case 5
                result = result + "愚人节"
            Case 6
                result = result + "劳动节"
            Case 7
                result = result + "国际儿童节"
            Case 8
                result = result + "香港回归纪念日"
            Case 9
                result = result + "中国人民解放军建军节"
            Case 10
                result = result + "国庆节"
            Case 11
                result = result + "万圣节"
            Case 12
                result = result + "万圣节"
            Case 13
                result = result + "元旦"
            Case 14
                result = result + "元旦"
            Case 15
                result = result + "元旦"
            Case 16
                result = result + "元旦"
            Case 17
                result = result + "元旦"
            Case 18
                result = result + "水电员节"
        End Select
        If Year(dateWihtYear) < 1999 And solarPosition = 18 Then
            result = ""
        End If
        ' The date makes a round trip through the current culture's short date format, because
        ' GetYinLiDate parses text. If the date is out of range, the result is empty, IndexOf
        ' returns -1, and Substring(0) gives "", which matches no entry.
        Dim strYinliDate As String = GetYinLiDate(dateWihtYear.ToShortDateString)
        ' Only the month-and-day text is compared. A leap month carries a prefix before the month
        ' name, so its days never match these entries.
        Dim lunarPosition As Integer = getposition(strYinliDate.Substring(strYinliDate.IndexOf("年") + 1), yinlirilishuzu)
        ' Adds a separator only when a Gregorian or Qingming name already exists and a lunar name
        ' will follow.
        If result.Length > 0 And lunarPosition > 0 Then
            result = result + " "
        End If
        Select Case lunarPosition
            ' Positions 1, 2 and 11 are the first three days of the first month. Only the day
            ' whose next day is the second of the first month is named 春节; the other two get 过年.
            Case 1, 2, 11
                If GetYinLiDate(DateAdd("d", 1, dateWihtYear).ToShortDateString).EndsWith("正月初二") Then
                    result = result + "春节"
                Else
                    result = result + "过年"
                End If
            Case 3
                result = result + "春龙节"
            Case 4
                result = result + "元宵"
            Case 5
                result = result + "端午节"
            Case 6
                result = result + "七夕节"
            Case 7
                result = result + "中元节"
            Case 8
                result = result + "中秋节"
            Case 9
                result = result + "重阳节"
            Case 10
                result = result + "腊八节"
            Case 12
                result = result + "小年"
            Case 13
                ' This entry is the thirtieth of the twelfth month, so it matches only in years
                ' when that month has 30 days.
                result = result + "除夕"
            Case Else
                result = result + ""
        End Select
        Return result
    End Function
    ''' <summary>
    ''' Linear search that returns the 1-based index of the first element equal to str. It returns 0
    ''' when nothing matches or the array is empty, so 0 can serve as the "no match" case in
    ''' callers' Select blocks.
    ''' </summary>
    Public Shared Function getposition(ByVal str As String, ByVal strArray() As String) As Integer
        getposition = 0
        For i As Integer = 1 To strArray.Length
            If str = strArray(i - 1) Then
                getposition = i
                Exit For
            End If
        Next i
    End Function
    ''' <summary>
    ''' Treats the fourth or fifth of April as Qingming, depending on the year's offset from 2011
    ''' modulo 4.
    ''' </summary>
    Shared Function isQingMingJie(ByVal dateWithYear As DateTime) As Boolean
        isQingMingJie = False
        Select Case Convert.ToInt16(Month(dateWithYear))
            Case 4
                ' VB's Mod keeps the sign of the dividend. Years before 2011 give 0 to -3, and the
                ' negative values fall to Case Else. For example, 2012 gives 1, which means April
                ' 4, and 2011 gives 0, which means April 5.
                Dim qingmingday As Integer = (Convert.ToInt16(Year(dateWithYear)) - 2011) Mod 4
                Select Case qingmingday
                    Case 1, 2
                        qingmingday = 4
                    Case Else
                        qingmingday = 5
                End Select
                If Convert.ToInt16(Day(dateWithYear)) = qingmingday Then
                    isQingMingJie = True
                End If
        End Select
    End Function
End Class
