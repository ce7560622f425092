Imports System.IO
Imports VALSALOR.Tools.ProcessMonitoring.Results
Imports Xunit

Public Class ProcessMonitoringTests

    <Fact>
    Public Sub Results_AreSavedAndLoadedWithTheirEndType()
        Dim file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xml")
        Dim cpu = MinMaxAverage.FromValues({2.0, 4.0, 9.0})
        Assert.Equal({2.0, 9.0, 5.0}, {cpu.Min, cpu.Max, cpu.Average})

        Dim results As New ProcessMonitoringResults(ProcessEndType.Killed, 3, "runtime limit", #12/15/2026 8:00:00 AM#, #12/15/2026 9:30:00 AM#, cpu, cpu)
        results.ToFile(file)
        Dim loaded = ProcessMonitoringResults.FromFile(file)
        IO.File.Delete(file)

        Assert.Equal(ProcessEndType.Killed, loaded.EndType)
        Assert.Equal(3, loaded.ExitCode)
        Assert.Equal("runtime limit", loaded.TerminateReason)
        Assert.Equal(#12/15/2026 9:30:00 AM#, loaded.EndTime)
        Assert.Null(ProcessMonitoringResults.FromFile(file))
    End Sub

End Class
