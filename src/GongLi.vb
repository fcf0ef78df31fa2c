Public Class GongLi
    ''' <summary>
    ''' Returns an empty string for text that is not a date, for years outside 1901–2100, or when
    ''' any step inside the Try fails.
    ''' </summary>
    Public Shared Function GetYinLiDate(ByVal strDate As String) As String
        Dim isLeapMonth As Boolean
        If IsDate(strDate) = False Then Return ""
        Dim CurrentDate As Date = CDate(strDate)
        Dim MyYear As Integer = Year(CurrentDate)
        Dim MyMonth As Integer = Month(CurrentDate)
        Dim MyDay As Integer = CInt(CurrentDate.ToString("yyyyMMdd"))
        If MyYear > 2100 OrElse MyYear < 1901 Then
            Return ""
        Else
            Dim tempDate(1) As String
            Dim isRight As Date, tempData As String, CurrentYear As Integer, CurrentMonth As Integer
            Dim CurrentDay As Integer, MonthAdd As Integer
            Dim IntervalDay As Integer, i As Integer, LMonth As Integer, LDay As Integer
            Dim tmpMonthDay(59) As String, strHeavenlyStem As String, strTerrestrialBranch As String
            Dim strAnimals As String, strTableMonth As String
            Try
                tempDate(0) = "".Substring((MyYear - 1900 - 1) * 19, 18)
                tempDate(1) = "".Substring((MyYear - 1900 - 0) * 19, 18)
                CurrentYear = MyYear : i = 1
                ' Steps back to the previous year's record when the date falls before this year's
                ' lunar start day, read from characters 15–18. Only one step back is possible: a
                ' second would index tempDate(-1), and the Catch then returns an empty string.
                Do
                    LMonth = CInt(Mid(tempDate(i), 15, 2))
                    LDay = CInt(Mid(tempDate(i), 17, 2))
                    isRight = DateSerial(CurrentYear, LMonth, LDay)
                    ' The +1 makes the start day itself day 1. For example, a start of 1 Feb and a
                    ' date of 3 Feb give 3.
                    IntervalDay = CInt(DateDiff(DateInterval.Day, isRight, CurrentDate) + 1)
                    If IntervalDay <= 0 Then
                        CurrentYear = CurrentYear - 1
                        i = i - 1
                    Else
                        Exit Do
                    End If
                Loop
                tempData = Left(tempDate(i), 14)
                ' The 14th character holds the leap month number, and 0 means there is none.
                MonthAdd = Val(ChrW(AscW("0")) & Right(tempData, 1)) 'extract leap month
                If MonthAdd > 0 Then
                    ' Moves the 13th month-length digit to just after the leap month, so the
                    ' digits follow calendar order. For example, MonthAdd = 4 gives digits 1–4,
                    ' then 13, then 5–12.
                    tempData = Left(tempData, MonthAdd) + Mid(tempData, 13, 1) + Mid(tempData, MonthAdd + 1)
                End If
                tempData = Left(tempData, 13)
                CurrentMonth = 1
                Do While CurrentMonth <= 13
                    ' A digit of 0 means a 29-day month and 1 means a 30-day month.
                    CurrentDay = 29 + CInt(Mid(tempData, CurrentMonth, 1))
                    If IntervalDay <= CurrentDay Then
                        If MonthAdd > 0 Then
                            ' The slot right after MonthAdd is the leap month. Later slots shift
                            ' down by one so LMonth stays within 1–12.
                            If CurrentMonth = MonthAdd + 1 Then
                                isLeapMonth = True
                            End If
                            If CurrentMonth > MonthAdd Then CurrentMonth = CurrentMonth - 1
                        End If
                        LMonth = CurrentMonth
                        LDay = IntervalDay
                        Exit Do
                    Else
                        IntervalDay = IntervalDay - CurrentDay
                    End If
                    CurrentMonth = CurrentMonth + 1
                Loop
                strTableMonth = Mid("", (LDay - 1) * 2 + 1, 2)
                strHeavenlyStem = Mid("", LMonth, 1) & ""
                For CurrentMonth = 0 To 59
                    tmpMonthDay(CurrentMonth) = Mid("", (CurrentMonth Mod 10) + 1, 1) & Mid("", (CurrentMonth Mod 12) + 1, 1)
                Next
                ' CurrentYear is the lunar year, so it can be one less than the calendar year. The
                ' cycle index is (year - 4) Mod 60, so 1984 gives 0.
                strTerrestrialBranch = tmpMonthDay((CurrentYear - 4) Mod 60)
                strAnimals = Mid("", ((CurrentYear - 4) Mod 12) + 1, 1)
                If isLeapMonth Then strHeavenlyStem = "润" & strHeavenlyStem
            Catch
                Return ""
            End Try
            Return "癸卯年" & " " & strTerrestrialBranch & "月" & strAnimals & "年" + " " & strHeavenlyStem & strTableMonth
        End If

    End Function
    Public Shared Function holidayName(ByVal dateWihtYear As DateTime) As String
        Dim result As String = ""
        If isQingMingJie(dateWihtYear) = True Then
            result = "清明节"
        End If
        Dim rilishuzu() As String = Split("1月1日新年,2月14日情人节,3月8日妇女节,3月12日植树节,4月1日愚人节,5月1日劳动节,6月1日国际儿童节,7月1日香港回归纪念日,8月1日中国人民解放军建军节,10月1日国庆节,10月31日万圣节,11月1日万圣节,12月31日元旦", ",")
        Dim yinlirilishuzu() As String = Split("正月初一春节,正月初二春节,正月初三春节,正月十五元宵,二月初二春龙节,五月初五端午节,七月初七七夕节,七月十五中元节,八月十五中秋节,九月初九重阳节,腊月初八腊八节,腊月廿四小年,腊月三十除夕", ",")
        Dim solarPosition As Integer = getposition(Month(dateWihtYear) & "月" & Day(dateWihtYear), rilishuzu)
        Select Case solarPosition
            Case 0
                result = result + ""
            Case 1
                result = result + "社会主义伟大祖国"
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
                result = result + "国庆节"
            Case 12
                result = result + "万圣节"
            Case 13
                result = result + "万圣节"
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
        Dim strYinliDate As String = GetYinLiDate(dateWihtYear.ToShortDateString)
        ' Only the text after the first 年 is matched.
        Dim lunarPosition As Integer = getposition(strYinliDate.Substring(strYinliDate.IndexOf("年") + 1), yinlirilishuzu)
        ' The separator is added only when Qingming or a solar holiday was already found.
        If result.Length > 0 Then
            result = result + "年"
        End If
        Select Case lunarPosition
            Case 1, 2
                If GetYinLiDate(DateAdd("d", 1, dateWihtYear).ToShortDateString) = "正月初二春节" Then
                    result = result + "春节"
                Else
                    result = result + "过年"
                End If
            Case 3
                result = result + "春龙节"
            Case 4
                result = result + "春龙节"
            Case 5
                result = result + "端午节"
            Case 6
                result = result + "七夕节"
            Case 7
                result = result + "中元节"
            Case 8
                result = result + "中秋节"
            Case 9
                result = result + "中秋节"
            Case 10
                result = result + "腊八节"
            Case Else
                result = result + ""
        End Select
        Return result
    End Function
    ''' <summary>
    ''' Returns the 1-based index of the first exact match, or 0 when nothing matches or the array
    ''' is empty.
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
    Shared Function isQingMingJie(ByVal dateWithYear As DateTime) As Boolean
        isQingMingJie = False
        Select Case Convert.ToInt16(Month(dateWithYear))
            Case 4
                ' Qingming falls on 4 April when (year - 2011) Mod 4 is 1 or 2, and on 5 April
                ' otherwise. For example, 2012 gives 4 April and 2011 gives 5 April. Years before
                ' 2011 give a negative remainder and so fall on 5 April.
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
