' Prints, for each argument, the argument, its lunar date and, where it is a date, its holidays.
Module Program
    Sub Main(ByVal args() As String)
        For Each arg As String In args
            Dim holidays As String = ""
            If IsDate(arg) Then holidays = GongLi.holidayName(CDate(arg))
            Console.WriteLine(arg & " " & GongLi.GetYinLiDate(arg) & " " & holidays)
        Next
    End Sub
End Module
