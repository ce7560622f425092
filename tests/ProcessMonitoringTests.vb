Imports System.IO
Imports VALSALOR.Tools.ProcessMonitoring
Imports VALSALOR.Tools.ProcessMonitoring.Configuration
Imports VALSALOR.Tools.ProcessMonitoring.Results
Imports Xunit

Public Class ProcessMonitoringTests

    <Fact>
    Public Sub Results_AreSavedAndLoadedWithTheirEndType()
        ' A random name under the temp folder keeps runs apart; the file is deleted right after
        ' loading so the final assertion can read a path that no longer exists.
        Dim file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xml")
        Dim cpu = MinMaxAverage.FromValues({2.0, 4.0, 9.0})
        ' Average is the arithmetic mean: (2 + 4 + 9) / 3 = 5, while Min and Max are the extremes
        ' 2 and 9.
        Assert.Equal({2.0, 9.0, 5.0}, {cpu.Min, cpu.Max, cpu.Average})

        ' A single value gives Min, Max and Average all equal to 100, so only Max is checked after
        ' the round trip.
        Dim results As New ProcessMonitoringResults(ProcessEndType.Killed, 3, "runtime limit", #12/15/2026 8:00:00 AM#, #12/15/2026 9:30:00 AM#, cpu, MinMaxAverage.FromValues({100.0}))
        results.ToFile(file)
        Dim loaded = ProcessMonitoringResults.FromFile(file)
        IO.File.Delete(file)

        Assert.Equal(ProcessEndType.Killed, loaded.EndType)
        Assert.Equal(3, loaded.ExitCode)
        Assert.Equal("runtime limit", loaded.TerminateReason)
        Assert.Equal(#12/15/2026 9:30:00 AM#, loaded.EndTime)
        Assert.Equal({2.0, 9.0, 5.0, 100.0}, {loaded.CpuUsagePercent.Min, loaded.CpuUsagePercent.Max, loaded.CpuUsagePercent.Average, loaded.MemoryUsageKb.Max})
        ' A missing file makes FromFile return Nothing instead of throwing.
        Assert.Null(ProcessMonitoringResults.FromFile(file))
    End Sub

    <Fact>
    Public Sub Settings_CoresFilePathsEmptyValuesAndEventKinds()
        Dim settings As New MonitoringSettings
        Dim cpu = settings.TerminationTriggerRules.CpuUsage
        ' Cores is clamped on assignment: 0 and any count above the machine's processors both
        ' become Environment.ProcessorCount, while a value inside the range, such as 1, is kept.
        cpu.Cores = 0
        Assert.Equal(Environment.ProcessorCount, cpu.Cores)
        cpu.Cores = Environment.ProcessorCount + 8
        Assert.Equal(Environment.ProcessorCount, cpu.Cores)
        cpu.Cores = 1
        Assert.Equal(1, cpu.Cores)

        Dim folder = FileTests.NewFolder()
        Dim details = settings.TerminationTriggerRules.FileMonitoring.ContainingText
        details.TriggerData = {"ERROR"}
        ' The combined path is split into the existing Directory and the file name part as
        ' FileMask.
        details.SetPathWithFileMask(Path.Combine(folder, "*.log"))
        Assert.Equal({folder, "*.log"}, {details.Directory.FullName, details.FileMask})
        details.SetPathWithFileMask(Path.Combine(folder, "none", "*.txt"))
        ' When the directory does not exist, Directory and FileMask keep their previous values,
        ' but pathWithFileMask still stores the raw text that was passed in.
        Assert.Equal({folder, "*.log", Path.Combine(folder, "none", "*.txt")}, {details.Directory.FullName, details.FileMask, details.pathWithFileMask})
        ' A NUL character makes the path invalid. This clears Directory and FileMask and also
        ' resets TriggerData, which was set earlier.
        details.SetPathWithFileMask("bad" & ChrW(0) & "/x.log")
        Assert.Null(details.Directory)
        Assert.Equal("", details.FileMask)
        Assert.Null(details.TriggerData)

        Dim broken = Path.Combine(folder, "results.xml")
        ' The XML is cut off before its closing tag, and FromFile answers such a file with
        ' Nothing.
        File.WriteAllText(broken, "<ProcessMonitoringResults><EndType>Unknown</EndType>")
        Assert.Null(ProcessMonitoringResults.FromFile(broken))
        Directory.Delete(folder, True)

        Dim empty = MinMaxAverage.FromValues({})
        ' With no values, Min and Max keep their start values Double.MaxValue and Double.MinValue
        ' and Average is 0, so callers must check for an empty input before using them.
        Assert.Equal({Double.MaxValue, Double.MinValue, 0.0}, {empty.Min, empty.Max, empty.Average})
        ' The constructor overload chooses the kind: a string message means Failure, and an array
        ' of lines means NewContent.
        Assert.Equal(FileMonitoringEventKind.Failure, New FileMonitoringEventArgs("a.log", "locked").EventKind)
        Assert.Equal(FileMonitoringEventKind.NewContent, New FileMonitoringEventArgs("a.log", {"line"}).EventKind)
    End Sub

End Class
