' Shared helpers for comparing, formatting and measuring Date values. The tolerance comparisons
' treat Nothing as a value of its own. The hour/minute checks test either a match or a directional
' window. TimeCalcEstimation_AsString projects a total run time from progress so far and formats
' it through DurationOfTimeSpann_toStr. DateTimeF and DateTimeParse render or truncate a date to a
' precision picked by an enum, and DateTimeMaxMinSet puts two ByRef dates into ascending order.
' The class holds no state, so the methods can be called in any order.
Option Explicit On
Option Strict On

Public Class JF_Time_cls


    ''' <summary>compares with tollerance Milliseconds. contains also the test with Nothing/Null, see @return</summary>
    ''' <returns>true: only: if one is Nothing but not the other </returns>
    Public Shared Function DateTimeDiffers(DateTime1_p As Date?, DateTime2_p As Date?, DateTimeMax_msec As Integer) As Boolean
        ' Converts the millisecond tolerance to a TimeSpan and delegates. A negative value makes
        ' any two non-Nothing dates differ, because an absolute difference is never below zero.
        Return DateTimeDiffers(DateTime1_p, DateTime2_p, TimeSpan.FromMilliseconds(DateTimeMax_msec))
    End Function

    ''' <summary>compares with tollerance TimeSpan. contains also the test with Nothing/Null, see @return</summary>
    ''' <returns>true: only:: if one is Nothing but not the other </returns>
    Public Shared Function DateTimeDiffers(DateTime1_p As Date?, DateTime2_p As Date?, DateSpanMax_p As TimeSpan
                                                           ) As Boolean
        Dim bRetVal As Boolean = True
        ' Both Nothing counts as equal, while exactly one Nothing counts as differing on the next
        ' line.
        If DateTime1_p Is Nothing And DateTime2_p Is Nothing Then Return False
        If DateTime1_p Is Nothing Or DateTime2_p Is Nothing Then Return True
        ' The bound is inclusive. For example, 10:00:00.000 and 10:00:00.400 with a 500 ms
        ' tolerance give 4,000,000 ticks, which is within 5,000,000, so the result is False.
        If Math.Abs(DateTime1_p.Value.Subtract(DateTime2_p.Value).Ticks) <= DateSpanMax_p.Ticks Then
            bRetVal = False
        Else
            bRetVal = True
        End If

        Return bRetVal
    End Function

    ''' <summary> handy function for progress/time Estimation. Handles also errors (catch)</summary>
    ''' <param name="DoRunOk_r">false if and only if exception catched</param>
    ''' <param name="PercentDone_r"></param>
    ''' <returns></returns>
    ''' <remarks>see AlgoFun_test</remarks>
    Public Shared Function TimeCalcEstimation_AsString(EntireN_p As Long, CurrentN_p As Long, StartTime_p As Date,
                                                    CompareTime_p As Date, Optional ByRef PercentDone_r As Double = -1, Optional ByRef DoRunOk_r As Boolean = True) As String
        Dim sRetVal As String = ""
        Dim dtbEstimatedEnd = JF_ToolsFile.JF_DateReset
        ' Reset before the Try so a False left over from an earlier call does not survive a
        ' successful run.
        DoRunOk_r = True
        Try
            ' When CurrentN_p is 0 the ratio is Infinity and CLng below throws, so the Catch
            ' returns the fallback text with DoRunOk_r False. For example, 25 of 100 done after 10
            ' minutes gives scale 4, so ts is 40 minutes.
            Dim scale = CDbl(EntireN_p) / CDbl(CurrentN_p)
            ' Elapsed time up to CompareTime_p, which is usually the current time.
            Dim tsDur = CompareTime_p.Subtract(StartTime_p) ' now()-start
            ' The scaled elapsed time is the projected total duration from the start, not the time
            ' remaining.
            Dim ts = New TimeSpan(CLng(scale * (tsDur).Ticks))
            dtbEstimatedEnd = StartTime_p + ts

            ' A fraction from 0 to 1, which the P1 format shows as a percentage.
            PercentDone_r = CDbl(CurrentN_p) / CDbl(EntireN_p)

            ' CurrentN_p is padded to the width of EntireN_p so that repeated lines align. With
            ' EntireN_p 100, a count of 25 becomes " 25".
            sRetVal = String.Format("[{0}/of:{1}({2,6:P1})] Start Time:[{3:g}] etim.End:[~{4:g}] etim.duration:[~{5}]",
                                    CurrentN_p.ToString.PadLeft(EntireN_p.ToString.Length), EntireN_p, PercentDone_r, StartTime_p, dtbEstimatedEnd, JF_Time_cls.DurationOfTimeSpann_toStr(ts, 6, "0.0", "(", ")"))
        Catch ex As Exception
            ' Returned whenever any step above throws. PercentDone_r is set to -1 so callers can
            ' tell this case from real progress.
            sRetVal = "Estimation-time not calulated"
            PercentDone_r = -1
            DoRunOk_r = False
        End Try
        Return sRetVal
    End Function

    ''' <summary>be aware the dates?</summary>
    Public Shared Function DateTimeCompareByHourMin(DateTimePoint As Date, DateTimeCompare As Date) As Boolean
        ' Only the hour and minute are compared, ignoring the date and seconds. For example,
        ' 08:15:59 on one day matches 08:15:00 on another.
        Return (DateTimePoint.Hour = DateTimeCompare.Hour And DateTimePoint.Minute = DateTimeCompare.Minute)
    End Function

    ''' <summary>compare if DateTimePoint and less or equal with TimeDifMax </summary>
    Public Shared Function DateTimeCompareByHourMin(DateTimePoint As Date, DateTimeComp As Date, TimeDifMax As TimeSpan) As Boolean
        ' Only the time of day is used, and the comparison time must lie at or after the point, by
        ' no more than TimeDifMax. A window across midnight fails: point 23:58 with comparison
        ' 00:01 gives a negative difference and returns False.
        Dim tsDiff = DateTimeComp.TimeOfDay - DateTimePoint.TimeOfDay
        Return tsDiff.Ticks >= 0 And tsDiff.Ticks <= TimeDifMax.Ticks
    End Function

    Public Shared Function DateTimeCompareByDateHourMin(DateTimePoint As Date, DateTimeComp As Date) As Boolean
        ' True only when the calendar date matches and the hour and minute match as well.
        Return Date.Compare(DateTimePoint.Date, DateTimeComp.Date) = 0 _
            And DateTimeCompareByHourMin(DateTimePoint, DateTimeComp)
    End Function

    Public Shared Function DateTimeCompareByDateHourMin(DateTimePoint As Date, DateTimeComp As Date, TimeDifMax As TimeSpan) As Boolean
        ' Same directional window as the time-of-day overload, but on the full date and time, so
        ' it works across midnight.
        Dim tsDiff = DateTimeComp - DateTimePoint
        Return tsDiff.Ticks >= 0 And tsDiff.Ticks <= TimeDifMax.Ticks
    End Function


    Public Shared Function DurationTimeResultToMinMilliseconds(StartDate As Date, EndDate As Date, PadLeft_with As Integer) As String
        ' Formats the elapsed time with two decimals and the unit in parentheses.
        Return DurationOfTimeSpann_toStr(EndDate.Subtract(StartDate), PadLeft_with_p:=PadLeft_with, ResultPrintFormat_p:="0.00" _
                                         , UnitCharLeft:="(", UnitCharRight:=")")
    End Function

    'LeftDTP, LeftDTPSpan, NowDTP, RightRefDTP
    Public Shared Function DateTimeCompareIsInTimeSpan(LeftDTP As Date, LeftDTPSpan As TimeSpan, NowDTP As Date, RightRefDTP As Date) As Boolean
        ' True when NowDTP lies from LeftDTP to LeftDTP plus LeftDTPSpan, both ends inclusive.
        Dim tsDiff = NowDTP - LeftDTP
        Return tsDiff.Ticks >= 0 And tsDiff.Ticks <= LeftDTPSpan.Ticks

    End Function

    ''' <summary>creates an estimated timespan in sec/msec/ticks according to the length of the Timespan</summary>
    Public Shared Function DurationOfTimeSpann_toStr(TimeSpann_p As TimeSpan, Optional PadLeft_with_p As Integer = 3, Optional ResultPrintFormat_p As String = "0.00" _
                                                     , Optional ByVal UnitCharLeft As String = "(", Optional ByVal UnitCharRight As String = ")"
                                                     ) As String
        Dim sRetVal As String

        ' Picks the largest unit whose total exceeds one. For example, 90 seconds gives
        ' TotalMinutes 1.5, shown as "1.50(min)". Exactly one minute is not above 1, so it shows
        ' as "60.00(sec)".
        If TimeSpann_p.TotalMinutes > 1 Then
            sRetVal = Format(TimeSpann_p.TotalMinutes, ResultPrintFormat_p).PadLeft(PadLeft_with_p) & UnitCharLeft & "min" & UnitCharRight
        ElseIf TimeSpann_p.TotalSeconds > 1 Then
            sRetVal = Format(TimeSpann_p.TotalSeconds, ResultPrintFormat_p).PadLeft(PadLeft_with_p) & UnitCharLeft & "sec" & UnitCharRight
        ElseIf TimeSpann_p.TotalMilliseconds >= 1 Then
            sRetVal = Format(TimeSpann_p.TotalMilliseconds, ResultPrintFormat_p).PadLeft(PadLeft_with_p) & UnitCharLeft & "msec" & UnitCharRight
        Else
            ' Spans under one millisecond, and negative spans, print raw ticks without
            ' ResultPrintFormat_p.
            sRetVal = TimeSpann_p.Ticks.ToString.PadLeft(PadLeft_with_p) & UnitCharLeft & "ticks" & UnitCharRight
        End If
        Return sRetVal
    End Function

#Region "DateTimeF"

    ''' <summary>
    ''' The values are powers of two, but DateTimeF matches each one singly, so a combined value
    ''' falls to its Case Else.
    ''' </summary>
    Public Enum DateTimeF_enum
        dd_MM_yy = 2
        dd_MM_yyyy = 4
        dd_MM_yy_hh_mm = 8
        dd_MM_yy_hh_mm_ss = 16
        dd_MM_yyyy_hh_mm = 32
        dd_MM_yyyy_hh_mm_ss = 64
        hh_mm_ss = 128
        hh_mm = 256

    End Enum


    ''' <param name="toLocalTime">true: converts to local time</param>
    Public Shared Function DateTimeF(DateTime_p As Date, Optional DateTimeFormat_enum_p As DateTimeF_enum = DateTimeF_enum.dd_MM_yy_hh_mm, Optional toLocalTime As Boolean = False) As String

        Dim sRetVal As String = ""
        ' ToLocalTime treats a Date of Unspecified kind as UTC and leaves a Local one unchanged.
        If toLocalTime Then DateTime_p = DateTime_p.ToLocalTime
        Dim d = DateTime_p.Day.ToString("00")
        Dim m = DateTime_p.Month.ToString("00")
        ' The last two digits of the zero-padded four-digit year.
        Dim y = DateTime_p.Year.ToString("0000").Substring(2)
        Dim y4 = DateTime_p.Year.ToString("0000")

        ' Hour is on the 24-hour clock.
        Dim h = DateTime_p.Hour.ToString("00")
        Dim min = DateTime_p.Minute.ToString("00")
        Dim sec = DateTime_p.Second.ToString("00")

        Select Case DateTimeFormat_enum_p
            Case DateTimeF_enum.dd_MM_yy
                sRetVal = d & "." & m & "." & y
            Case DateTimeF_enum.dd_MM_yyyy
                sRetVal = d & "." & m & "." & y4
            Case DateTimeF_enum.dd_MM_yy_hh_mm
                sRetVal = d & "." & m & "." & y & " " & h & ":" & min
            Case DateTimeF_enum.dd_MM_yy_hh_mm_ss
                sRetVal = d & "." & m & "." & y & " " & h & ":" & min & ":" & sec
            Case DateTimeF_enum.dd_MM_yyyy_hh_mm
                sRetVal = d & "." & m & "." & y4 & " " & h & ":" & min
            Case DateTimeF_enum.dd_MM_yyyy_hh_mm_ss
                sRetVal = d & "." & m & "." & y4 & " " & h & ":" & min & ":" & sec
            Case DateTimeF_enum.hh_mm_ss
                sRetVal = h & ":" & min & ":" & sec
            Case DateTimeF_enum.hh_mm
                sRetVal = h & ":" & min
            Case Else
                ' Reached by any value outside the listed members. It converts to local time even
                ' when toLocalTime is False.
                sRetVal = DateTime_p.ToLocalTime.ToString
        End Select

        Return sRetVal

    End Function
    ''' <returns>>returns the time in seconds</returns>
    Public Shared Function Time_ToSeconds(DateTime_p As Date) As Long
        Dim sRetVal As Long
        ' Ticks counted from 0001-01-01, turned into total seconds. CLng rounds half to even.
        Dim tsp_p = New TimeSpan(DateTime_p.Ticks)


        sRetVal = CLng(tsp_p.TotalSeconds)
        Return sRetVal
    End Function

    ''' <summary>get the absolute/ualigned in SECONDs</summary>
    Public Shared Function TimeDif_Seconds(DateTime1_p As Date, DateTime2_p As Date) As Long

        ' Each date is rounded to whole seconds before subtracting, so 10:00:00.4 and 10:00:00.6
        ' give 1 rather than 0.
        Return Math.Abs(Time_ToSeconds(DateTime1_p) - Time_ToSeconds(DateTime2_p))
    End Function

    ''' <remarks>lower boarder if zero</remarks>
    Public Shared Function DateTimeParse(DateTime_p As Date, DateTimeFormat2_p As JF_ToolsFile.DateTimeFormat2_enum
                                         ) As Date
        Dim dtb As Date
        ' Rebuilds the date from its components up to the chosen precision, dropping the finer
        ' parts. An unlisted enum value returns the input unchanged.
        Select Case DateTimeFormat2_p

            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYY
                ' Keeps only the date, at midnight.
                dtb = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day)

            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYYH
                Dim dt1 = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day)
                dtb = dt1.AddHours(DateTime_p.Hour)

            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHM
                Dim dt1 = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day)
                dt1 = dt1.AddHours(DateTime_p.Hour)
                dtb = dt1.AddMinutes(DateTime_p.Minute)

            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHMS
                Dim dt1 = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day)
                dt1 = dt1.AddHours(DateTime_p.Hour)
                dt1 = dt1.AddMinutes(DateTime_p.Minute)
                dtb = dt1.AddSeconds(DateTime_p.Second)

            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHMSMS
                Dim dt1 = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day)
                dt1 = dt1.AddHours(DateTime_p.Hour)
                dt1 = dt1.AddMinutes(DateTime_p.Minute)
                dt1 = dt1.AddSeconds(DateTime_p.Second)
                dtb = dt1.AddMilliseconds(DateTime_p.Millisecond)

            Case Else
                dtb = DateTime_p
        End Select

        Return dtb
    End Function

    ''' <summary>if first parameter is gretare than the next, they will be swapped. You may also use Date1 as the only to be checked!</summary>
    ''' <param name="DateTime2"></param>
    ''' <return>true: if swap was done</return>
    Public Shared Function DateTimeMaxMinSet(ByRef DateTime1Min_pr As Date, ByRef DateTime2Max_pr As Date,
                           Optional DateTime1 As Date = Nothing, Optional DateTime2 As Date = Nothing) As Boolean
        Dim bRetVal As Boolean = False
        ' An omitted optional Date equals Nothing, which is Date.MinValue, so an explicit MinValue
        ' argument also falls back to the ByRef value.
        If DateTime1 = Nothing Then
            DateTime1 = DateTime1Min_pr
        End If
        If DateTime2 = Nothing Then
            DateTime2 = DateTime2Max_pr
        End If

        ' If either candidate is still MinValue, neither ByRef value is touched and the result is
        ' False.
        If DateTime1 <> Nothing And DateTime2 <> Nothing Then
            ' For example, a minimum of 5 Jan and a maximum of 3 Jan are swapped to 3 Jan and 5
            ' Jan, and the result is True.
            If DateTime1 > DateTime2 Then
                DateTime1Min_pr = DateTime2
                DateTime2Max_pr = DateTime1
                bRetVal = True
            Else
                ' Without a swap, the ByRef values still take the candidates, so supplied
                ' DateTime1 or DateTime2 values overwrite them.
                DateTime1Min_pr = DateTime1
                DateTime2Max_pr = DateTime2
            End If
        End If
        Return bRetVal
    End Function

#End Region


End Class
