Imports System.Globalization
Imports System.Threading
Imports Xunit

Public Class TimeTests

    <Fact>
    Public Sub Stopwatches_MeasureTwoStepsOneAtATimeAndPrintTheReport()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Dim watches As New JF_Stopwatchs_cls("Import")
        Dim read = watches.AddNewStopWatch("Read")
        Dim write = watches.AddNewStopWatch("Write")

        read.Start()
        Thread.Sleep(30)
        write.Start()
        Assert.False(read.StopWatchProp.IsRunning)
        Assert.True(write.StopWatchProp.IsRunning)
        Thread.Sleep(30)
        watches.StopAll()

        Assert.True(read.TimeTicks >= TimeSpan.FromMilliseconds(25).Ticks)
        Assert.True(write.TimeTicks >= TimeSpan.FromMilliseconds(25).Ticks)
        Assert.Equal(read.TimeTicks + write.TimeTicks, watches.Duration.Ticks)

        Dim lines = watches.ResultsPrint().Split({vbCrLf}, StringSplitOptions.None)
        Dim column = Function(label As String) label.PadRight(32, "."c) & ": "
        Assert.Equal(column("Perf Results from") & "Import", lines(0))
        Assert.StartsWith(column("Start time:"), lines(1))
        Assert.DoesNotContain("not set", lines(1) & lines(2))
        Assert.Matches("^" & column("Read") & "\[ +0\.\d{4}\(sec\) = +\d+\.\d\d %\]$", lines(3))
        Assert.StartsWith(column("Write") & "[", lines(4))
        Assert.Matches("^" & Text.RegularExpressions.Regex.Escape(column("Total Time (TT)")) & "\[0\.\d{4}\(sec\)\]$", lines(5))
    End Sub

    <Fact>
    Public Sub TimeScheduler_JudgesASeveralSegmentScheduleAtSeveralTimes()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Dim schedule = "[TS=08:00-12:00 WD=1-5 JOBSMAX=3][TP=13:00][TP=15:00][DA=24.12.2026 TP=18:00]"
        Dim scheduler As New TimeScheduler_cls("Nightly")
        Dim judge = Function(at As Date) scheduler.ScheduleString_Valid_by_Time(at, schedule, TimeSpan.FromMinutes(30), 4, 30)

        Assert.True(judge(#12/15/2026 10:00:00 AM#))
        Assert.Equal(3, scheduler.JobClientControl_Obj.JobExecuteMax)

        Assert.False(judge(#12/19/2026 10:00:00 AM#))
        Assert.Equal(0, scheduler.JobClientControl_Obj.JobExecuteMax)

        Assert.True(judge(#12/15/2026 2:00:00 PM#))
        Assert.Equal(1, scheduler.JobClientControl_Obj.JobExecuteMax)
        Assert.Equal(#12/15/2026 1:00:00 PM#, scheduler.ResultSchedulerTimePoint)

        Assert.True(judge(#12/24/2026 6:05:00 PM#))
        Assert.Equal(#12/24/2026 6:00:00 PM#, scheduler.ResultSchedulerTimePoint)
        Assert.False(judge(#12/23/2026 6:05:00 PM#))
        Assert.False(judge(#12/24/2026 6:40:00 PM#))
    End Sub

End Class
