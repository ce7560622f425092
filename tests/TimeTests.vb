Imports System.Globalization
Imports System.Threading
Imports Xunit

Public Class TimeTests

    <Fact>
    Public Sub Stopwatches_MeasureTwoStepsOneAtATimeAndPrintTheReport()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' Starting one watch of the set stops the running one, so Read and Write never overlap and
        ' their ticks add up to the set's Duration.
        Dim watches As New JF_Stopwatchs_cls("Import")
        Dim read = watches.AddNewStopWatch("Read")
        Dim write = watches.AddNewStopWatch("Write")

        read.Start()
        Thread.Sleep(30)
        ' Starting Write stops Read, as the two asserts below check.
        write.Start()
        Assert.False(read.StopWatchProp.IsRunning)
        Assert.True(write.StopWatchProp.IsRunning)
        Thread.Sleep(30)
        watches.StopAll()

        ' The 25 ms bound leaves room below each 30 ms sleep.
        Assert.True(read.TimeTicks >= TimeSpan.FromMilliseconds(25).Ticks)
        Assert.True(write.TimeTicks >= TimeSpan.FromMilliseconds(25).Ticks)
        Assert.Equal(read.TimeTicks + write.TimeTicks, watches.Duration.Ticks)

        ' The report has one line per entry joined by CRLF: title, the timestamp lines, one line
        ' per watch with its seconds and share of the total, then the total. Labels are dot-padded
        ' to 32 characters before ': '.
        Dim lines = watches.ResultsPrint().Split({vbCrLf}, StringSplitOptions.None)
        Dim column = Function(label As String) label.PadRight(32, "."c) & ": "
        Assert.Equal(column("Perf Results from") & "Import", lines(0))
        Assert.StartsWith(column("Start time:"), lines(1))
        Assert.DoesNotContain("not set", lines(1) & lines(2))
        ' Each watch line shows seconds with 4 decimals and its percentage with 2.
        Assert.Matches("^" & column("Read") & "\[ +0\.\d{4}\(sec\) = +\d+\.\d\d %\]$", lines(3))
        Assert.StartsWith(column("Write") & "[", lines(4))
        Assert.Matches("^" & Text.RegularExpressions.Regex.Escape(column("Total Time (TT)")) & "\[0\.\d{4}\(sec\)\]$", lines(5))
    End Sub

    <Fact>
    Public Sub DateStamps_OfAFixedDateInSeveralFormatsAndDurations()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' d is 2026-12-15 08:05:09.007. Its milliseconds show only in the DDMMYYHMSMS format.
        Dim d = #12/15/2026 8:05:09 AM#.AddMilliseconds(7)
        ' Without a format the stamp is yyMMdd_HHhmmm, here '261215_08h05m'.
        Assert.Equal("261215_08h05m", JF_ToolsFile.DateTimeForFileExtend(d))
        Assert.Equal("261215", JF_ToolsFile.DateTimeForFileExtend(d, JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDD))
        Assert.Equal("261215_08h", JF_ToolsFile.DateTimeForFileExtend(d, JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDH))
        Assert.Equal("261215_08h05m09s", JF_ToolsFile.DateTimeForFileExtend(d, JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDHMS))
        Assert.Equal("2026-12-15_08h05m09s", JF_ToolsFile.DateTimeForFileExtend(d, JF_ToolsFile.DateTimeFormat_enum.Format_YYYY_MM_DD_H_M_S))
        Assert.Equal("2026-12-15", JF_ToolsFile.DateTimeForFileExtend(d, JF_ToolsFile.DateTimeFormat_enum.Format_YYYY_MM_DD))
        ' Formatting JF_DateReset yields today's date.
        Assert.Equal(Today.ToString("yyyy-MM-dd"), JF_ToolsFile.DateTimeForFileExtend(JF_ToolsFile.JF_DateReset, JF_ToolsFile.DateTimeFormat_enum.Format_YYYY_MM_DD))

        ' The compact forms drop the letters. The default is yyMMddHHmm, and the long form uses
        ' '-' between time parts.
        Assert.Equal("2612150805", JF_ToolsFile.DateTimeCompact(d))
        Assert.Equal("261215080509", JF_ToolsFile.DateTimeCompact(d, JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDHMS))
        Assert.Equal("2026-12-15_08-05-09", JF_ToolsFile.DateTimeCompact(d, JF_ToolsFile.DateTimeFormat_enum.Format_YYYY_MM_DD_H_M_S))
        Assert.Equal("2026-12-15", JF_ToolsFile.DateTimeCompact(d, JF_ToolsFile.DateTimeFormat_enum.Format_YYYY_MM_DD))
        ' A third argument of 4 or 3 gives a four-digit year, where the default gives two.
        Assert.Equal("15.12.2026 08:05:09.007", JF_ToolsFile.DateTimeFormat(d, JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHMSMS, 4))
        Assert.Equal("15.12.26", JF_ToolsFile.DateTimeFormat(d, JF_ToolsFile.DateTimeFormat2_enum.DDMMYY))
        Assert.Equal("15.12.2026 08:05", JF_ToolsFile.DateTimeFormat(d, JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHM, 3))

        ' DateTimeF defaults to a two-digit year with hours and minutes.
        Assert.Equal("15.12.26 08:05", JF_Time_cls.DateTimeF(d))
        Assert.Equal("15.12.2026 08:05:09", JF_Time_cls.DateTimeF(d, JF_Time_cls.DateTimeF_enum.dd_MM_yyyy_hh_mm_ss))
        Assert.Equal("08:05", JF_Time_cls.DateTimeF(d, JF_Time_cls.DateTimeF_enum.hh_mm))

        ' Minutes are used only above 60 seconds: 90 s gives 1.50 minutes, while 60 s stays in
        ' seconds. 500 ms is shown in milliseconds with the given format and brackets. 5000 ticks,
        ' half a millisecond, is shown in ticks.
        Assert.Equal("1.50(min)", JF_Time_cls.DurationOfTimeSpann_toStr(TimeSpan.FromSeconds(90)))
        Assert.Equal("60.00(sec)", JF_Time_cls.DurationOfTimeSpann_toStr(TimeSpan.FromSeconds(60)))
        Assert.Equal("500.00[msec]", JF_Time_cls.DurationOfTimeSpann_toStr(TimeSpan.FromMilliseconds(500), 3, "0.00", "[", "]"))
        Assert.Equal("5000(ticks)", JF_Time_cls.DurationOfTimeSpann_toStr(TimeSpan.FromTicks(5000)))
        ' 2.5 seconds lie between the two dates, padded to 6 characters.
        Assert.Equal("  2.50(sec)", JF_Time_cls.DurationTimeResultToMinMilliseconds(d, d.AddSeconds(2.5), 6))

        ' After 10 minutes with 25 of 100 done, the share is 0.25 and the whole run is estimated
        ' at 10 / 0.25 = 40 minutes, ending at 08:40. With nothing done no estimate is made, done
        ' becomes -1 and ok False.
        Dim done As Double, ok As Boolean
        Assert.Equal("[ 25/of:100(25.0 %)] Start Time:[12/15/2026 08:00] etim.End:[~12/15/2026 08:40] etim.duration:[~  40.0(min)]",
                     JF_Time_cls.TimeCalcEstimation_AsString(100, 25, #12/15/2026 8:00:00 AM#, #12/15/2026 8:10:00 AM#, done, ok))
        Assert.Equal(0.25, done)
        Assert.True(ok)
        Assert.Equal("Estimation-time not calulated", JF_Time_cls.TimeCalcEstimation_AsString(100, 0, #12/15/2026 8:00:00 AM#, #12/15/2026 8:10:00 AM#, done, ok))
        Assert.Equal(-1, done)
        Assert.False(ok)
    End Sub

    <Fact>
    Public Sub DateComparisons_ToleranceEdgesNothingAndSwap()
        Dim d = #12/15/2026 10:00:00 AM#
        ' The tolerance is inclusive: dates 100 ms apart with 100 ms allowed do not differ, but
        ' 101 ms apart do. Two Nothing dates do not differ, while a date against Nothing does,
        ' even with a day of tolerance.
        Assert.False(JF_Time_cls.DateTimeDiffers(d, d.AddMilliseconds(100), 100))
        Assert.True(JF_Time_cls.DateTimeDiffers(d, d.AddMilliseconds(-101), 100))
        Assert.False(JF_Time_cls.DateTimeDiffers(Nothing, Nothing, 100))
        Assert.True(JF_Time_cls.DateTimeDiffers(d, Nothing, TimeSpan.FromDays(1)))

        ' Only hour and minute count, so dates and seconds are ignored and 10:05:59 on the 1st
        ' equals 10:05:00 on the 15th.
        Assert.True(JF_Time_cls.DateTimeCompareByHourMin(#12/1/2026 10:05:59 AM#, #12/15/2026 10:05:00 AM#))
        Assert.False(JF_Time_cls.DateTimeCompareByHourMin(d, d.AddMinutes(1)))
        ' The tolerance only lets the second time lie up to that span after the first: +5 minutes
        ' passes and -1 minute fails. Across midnight, 23:58 and 00:01 differ by hour and minute
        ' but pass when the date is included.
        Assert.True(JF_Time_cls.DateTimeCompareByHourMin(d, d.AddMinutes(5), TimeSpan.FromMinutes(5)))
        Assert.False(JF_Time_cls.DateTimeCompareByHourMin(d, d.AddMinutes(-1), TimeSpan.FromMinutes(5)))
        Assert.False(JF_Time_cls.DateTimeCompareByHourMin(#12/15/2026 11:58:00 PM#, #12/16/2026 12:01:00 AM#, TimeSpan.FromMinutes(5)))
        Assert.True(JF_Time_cls.DateTimeCompareByDateHourMin(#12/15/2026 11:58:00 PM#, #12/16/2026 12:01:00 AM#, TimeSpan.FromMinutes(5)))
        ' 10:00:00 and 10:00:30 fall in the same minute and match, while the same time a day later
        ' does not.
        Assert.True(JF_Time_cls.DateTimeCompareByDateHourMin(d, d.AddSeconds(30)))
        Assert.False(JF_Time_cls.DateTimeCompareByDateHourMin(d, d.AddDays(1)))
        ' The end of the span is inclusive, and a time before the start lies outside.
        Assert.True(JF_Time_cls.DateTimeCompareIsInTimeSpan(d, TimeSpan.FromMinutes(10), d.AddMinutes(10), Nothing))
        Assert.False(JF_Time_cls.DateTimeCompareIsInTimeSpan(d, TimeSpan.FromMinutes(10), d.AddMinutes(-1), Nothing))

        ' Only the time of day is counted, so 00:01:30 is 90 seconds. TimeDif_Seconds subtracts
        ' the second date from the first.
        Assert.Equal(90, JF_Time_cls.Time_ToSeconds(New Date(1, 1, 1, 0, 1, 30)))
        Assert.Equal(90, JF_Time_cls.TimeDif_Seconds(d, d.AddSeconds(-90)))
        Dim withMilliseconds = #12/15/2026 10:05:09 AM#.AddMilliseconds(7)
        ' Parsing through a format cuts the date to that format's precision: to the minute, to the
        ' whole day, or unchanged with milliseconds.
        Assert.Equal(#12/15/2026 10:05:00 AM#, JF_Time_cls.DateTimeParse(withMilliseconds, JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHM))
        Assert.Equal(#12/15/2026#, JF_Time_cls.DateTimeParse(withMilliseconds, JF_ToolsFile.DateTimeFormat2_enum.DDMMYY))
        Assert.Equal(withMilliseconds, JF_Time_cls.DateTimeParse(withMilliseconds, JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHMSMS))

        ' min and max come back swapped when they were out of order, and the call returns True. A
        ' second call on the now-ordered pair returns False.
        Dim min = #1/5/2026#, max = #1/3/2026#
        Assert.True(JF_Time_cls.DateTimeMaxMinSet(min, max))
        Assert.Equal({#1/3/2026#, #1/5/2026#}, {min, max})
        Assert.False(JF_Time_cls.DateTimeMaxMinSet(min, max))
        ' With two more dates, those become the new pair in order, here 6 and 7 January.
        Assert.True(JF_Time_cls.DateTimeMaxMinSet(min, max, #1/7/2026#, #1/6/2026#))
        Assert.Equal({#1/6/2026#, #1/7/2026#}, {min, max})
        ' An unset min is left at Date.MinValue, and the call returns False.
        Dim unset As Date = Nothing
        Assert.False(JF_Time_cls.DateTimeMaxMinSet(unset, max))
        Assert.Equal(Date.MinValue, unset)
    End Sub

    <Fact>
    Public Sub Stopwatches_StartStopAndResetTogetherAndFilterTheReport()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' Watches can be added by name or as an existing object. StartAll runs them together,
        ' unlike a single Start.
        Dim watches As New JF_Stopwatchs_cls()
        Dim a = watches.AddNewStopWatch("A")
        Dim b = watches.AddStopWatch(New JF_Stopwatch_cls("B"))
        Dim idle = watches.AddNewStopWatch("Idle")
        watches.StartAll()
        Assert.True(a.StopWatchProp.IsRunning AndAlso b.StopWatchProp.IsRunning AndAlso idle.StopWatchProp.IsRunning)
        Thread.Sleep(20)
        watches.StopAll()
        Assert.False(a.StopWatchProp.IsRunning OrElse b.StopWatchProp.IsRunning OrElse idle.StopWatchProp.IsRunning)
        ' Idle is reset to zero ticks, so the threshold filters below can drop it.
        idle.Reset()

        ' The Duration argument is a tick threshold, and only watches above it count. 0 leaves A
        ' and B, and the larger of their two tick counts leaves none.
        Assert.Equal(a.TimeTicks + b.TimeTicks, watches.Duration.Ticks)
        Assert.Equal(a.TimeTicks + b.TimeTicks, watches.Duration(0).Ticks)
        Assert.Equal(0, watches.Duration(Math.Max(a.TimeTicks, b.TimeTicks)).Ticks)
        ' A multi-line title is printed after 'addtitional info', with later lines indented to the
        ' value column.
        watches.ProcessCurTitleDetails = "run 1" & vbCrLf & "host A"
        ' ResultsPrint(0) omits watches at or below 0 ticks, so Idle is missing, and a set started
        ' watch by watch prints its start time as not set. The second argument is the label width
        ' including ': ', 34 by default and 20 in the later call.
        Dim report = watches.ResultsPrint(0)
        Assert.StartsWith("Perf Results from...............: Stopwatches" & vbCrLf &
                          "addtitional info................: run 1" & vbCrLf & New String(" "c, 34) & "host A" & vbCrLf &
                          "Start time:.....................: !!-- not set --!!", report)
        Assert.DoesNotContain("Idle", report)
        Assert.Contains(vbCrLf & "addtitional info..: run 1" & vbCrLf & New String(" "c, 20) & "host A" & vbCrLf & "Start time:.......: ", watches.ResultsPrint(0, 20))
        ' ToString lists every watch, Idle included.
        Assert.Contains(vbCrLf & "Idle............................: [   0.0000(sec) =  0.00 %]", watches.ToString)

        ' Start(False) starts B without stopping A. StartReset then restarts A and stops the other
        ' running watch.
        a.Start()
        b.Start(False)
        Assert.True(a.StopWatchProp.IsRunning AndAlso b.StopWatchProp.IsRunning)
        a.StartReset()
        Assert.True(a.StopWatchProp.IsRunning)
        Assert.False(b.StopWatchProp.IsRunning)
        watches.StopAll()
        ' After ResetAll the set's duration is 0 and StopTime is 1 January 1900.
        watches.ResetAll()
        Assert.Equal(0, watches.Duration.Ticks)
        Assert.Equal(New Date(1900, 1, 1), watches.StopTime)
        Assert.Equal("A:  0(ticks)", a.ToString)
        Assert.Equal("  0(ticks)", a.TimeElapsed_str)
        ' The second argument 6 is the label width, here 'A...' plus ': '.
        Assert.Equal("A...: [   0.0000(sec) =  0.00 %]", a.TimeDuraAsProzentAnteil_str(10, 6))
    End Sub

    <Fact>
    Public Sub TimeScheduler_RulesForRebootRedoWaitTimesDateRangesAndTheEndOfTime()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        ' Each call judges one time against a schedule of bracketed segments and leaves its
        ' results in the scheduler's properties, which the asserts then read. The TimeSpan is the
        ' window after a start point, and the last two numbers are the defaults for TWR and TWW.
        Dim scheduler As New TimeScheduler_cls("Rules")
        Dim halfHour = TimeSpan.FromMinutes(30)
        ' 12/19/2026 is a Saturday and 12/20 a Sunday. WD=6 with the reboot range sets RebootDo
        ' and JobExecuteMax 0 only on the Saturday, while on Sunday the plain TS segment gives the
        ' default of one job.
        Dim schedule = "[TS=00:00-23:59][WD=6 REBOOT=02:00-03:00]"
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/19/2026 2:30:00 AM#, schedule, halfHour, 4, 30))
        Assert.True(scheduler.JobClientControl_Obj.RebootDo)
        Assert.Equal(0, scheduler.JobClientControl_Obj.JobExecuteMax)
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/20/2026 2:30:00 AM#, schedule, halfHour, 4, 30))
        Assert.False(scheduler.JobClientControl_Obj.RebootDo)
        Assert.Equal(1, scheduler.JobClientControl_Obj.JobExecuteMax)

        ' The asserts fit REDO counted in seconds: 1800 gives slots every 30 minutes from 08:00.
        ' 08:35 lies 5 minutes after the 08:30 slot and inside the 10-minute window, while 08:45
        ' is 15 minutes after it and fails.
        schedule = "[REDO=1800 JOBSMAX=2 TS=08:00-12:00]"
        Dim tenMinutes = TimeSpan.FromMinutes(10)
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 8:35:00 AM#, schedule, tenMinutes, 4, 30))
        Assert.Equal(#12/15/2026 8:30:00 AM#, scheduler.TS_TimeL_DT)
        Assert.Equal(2, scheduler.JobClientControl_Obj.JobExecuteMax)
        ' A last run at 08:32, already inside the 08:30 slot, makes the same time invalid.
        Assert.False(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 8:35:00 AM#, #12/15/2026 8:32:00 AM#, schedule, tenMinutes, 4, 30))
        Assert.False(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 8:45:00 AM#, schedule, tenMinutes, 4, 30))
        ' 25200 seconds is 7 hours, so 08:00 + 7 h = 15:00, and 15:05 falls in the window.
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 3:05:00 PM#, "[REDO=25200 TS=08:00-20:00]", tenMinutes, 4, 30))
        ' Key=value pairs may be separated by line breaks and several blanks. WD=1-5 covers
        ' Tuesday 12/15.
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 9:00:00 AM#, "[TS=08:00-12:00" & vbCrLf & "WD=1-5  JOBSMAX=3]", halfHour, 4, 30))
        Assert.Equal(3, scheduler.JobClientControl_Obj.JobExecuteMax)

        ' TRW=7 is read into TWR, while the unreadable TWW=x keeps the passed default of 45.
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 9:00:00 AM#, "[TRW=7 TWW=x TS=08:00-12:00]", halfHour, 5, 45))
        Assert.Equal({7, 45}, {scheduler.TWR, scheduler.TWW})
        ' A range whose end is before its start runs across midnight: 23:30 is inside 22:00-02:00,
        ' and noon is not.
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 11:30:00 PM#, "[TS=22:00-02:00]", halfHour, 4, 30))
        Assert.False(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 12:00:00 PM#, "[TS=22:00-02:00]", halfHour, 4, 30))
        ' WD=7 matches Sunday 12/20.
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/20/2026 9:00:00 AM#, "[WD=7 TS=08:00-12:00]", halfHour, 4, 30))

        ' DA dates are written dd.MM.yyyy. At 18:10 the point 18:00 is 10 minutes back, inside the
        ' half-hour window.
        schedule = "[DA=01.12.2026-31.12.2026 TP=18:00]"
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#12/15/2026 6:10:00 PM#, schedule, halfHour, 4, 30))
        Assert.True(scheduler.ScheduleIsDateSpan)
        Assert.False(scheduler.ScheduleString_is_AtEndOfTime)
        Assert.Contains("- Par:Descripton................: Rules", scheduler.ToString)
        Assert.Contains("- Res:IsAllVaild................: True", scheduler.ToString)
        ' 5 January 2027 is past the span, so nothing runs and the schedule is flagged as at its
        ' end of time. A TP at 13:00 passes, while a TS with only a start fails at 13:10 and sets
        ' that flag.
        Assert.False(scheduler.ScheduleString_Valid_by_Time(#1/5/2027 6:10:00 PM#, schedule, halfHour, 4, 30))
        Assert.Equal(0, scheduler.JobClientControl_Obj.JobExecuteMax)
        Assert.True(scheduler.ScheduleString_is_AtEndOfTime)
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#1/5/2027 1:10:00 PM#, "[TP=13:00]", halfHour, 4, 30))
        Assert.False(scheduler.ScheduleString_Valid_by_Time(#1/5/2027 1:10:00 PM#, "[TS=08:00]", halfHour, 4, 30))
        Assert.True(scheduler.ScheduleString_is_AtEndOfTime)

        ' A blank schedule is valid.
        Assert.True(scheduler.ScheduleString_Valid_by_Time(#1/5/2027 6:10:00 PM#, "  ", halfHour, 4, 30))
    End Sub

    <Fact>
    Public Sub TimeScheduler_JudgesASeveralSegmentScheduleAtSeveralTimes()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        ' 12/15 is a Tuesday, 12/19 a Saturday and 12/24 a Thursday. The judge keeps the window,
        ' TWR and TWW fixed, so only the time changes.
        Dim schedule = "[TS=08:00-12:00 WD=1-5 JOBSMAX=3][TP=13:00][TP=15:00][DA=24.12.2026 TP=18:00]"
        Dim scheduler As New TimeScheduler_cls("Nightly")
        Dim judge = Function(at As Date) scheduler.ScheduleString_Valid_by_Time(at, schedule, TimeSpan.FromMinutes(30), 4, 30)

        Assert.True(judge(#12/15/2026 10:00:00 AM#))
        Assert.Equal(3, scheduler.JobClientControl_Obj.JobExecuteMax)

        ' On Saturday no segment applies, and JobExecuteMax falls to 0.
        Assert.False(judge(#12/19/2026 10:00:00 AM#))
        Assert.Equal(0, scheduler.JobClientControl_Obj.JobExecuteMax)

        ' At 14:00 the result names 13:00, the last point already passed, not the coming 15:00,
        ' and the single-point segment allows one job.
        Assert.True(judge(#12/15/2026 2:00:00 PM#))
        Assert.Equal(1, scheduler.JobClientControl_Obj.JobExecuteMax)
        Assert.Equal(#12/15/2026 1:00:00 PM#, scheduler.ResultSchedulerTimePoint)
        Assert.Contains("- Has:TimePoint.................: True", scheduler.ToString)

        ' The DA segment limits 18:00 to 24 December: 18:05 on the 24th passes, the 23rd fails,
        ' and 18:40 is past the half-hour window.
        Assert.True(judge(#12/24/2026 6:05:00 PM#))
        Assert.Equal(#12/24/2026 6:00:00 PM#, scheduler.ResultSchedulerTimePoint)
        Assert.False(judge(#12/23/2026 6:05:00 PM#))
        Assert.False(judge(#12/24/2026 6:40:00 PM#))
    End Sub

End Class
