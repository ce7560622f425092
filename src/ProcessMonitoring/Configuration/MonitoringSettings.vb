' Plain settings objects that describe which process to watch and the rules for its termination.
' MonitoringSettings holds a ProcessSpecification, two flags and a TerminationTriggerRules tree of
' CPU, memory and file-monitoring thresholds. Below TerminationTriggerRules, the CpuUsage,
' MemoryUsage and FileMonitoring objects and both FileMonitoringDetails are read-only properties
' created together with their owner, so callers configure them in place rather than replace them.
' Most thresholds are UnitsWithTimespan triples of a value, a duration and an averaging duration.
' The only logic is the clamping of CpuUsage.Cores and the splitting of a file path into a
' directory and a mask.
Imports VALSALOR.Tools.ProcessMonitoring.Configuration

Namespace ProcessMonitoring.Configuration
	Public Class MonitoringSettings
		Public Property ProcessSpecification As New ProcessSpecification()
		Public Property killChildProcesses As Boolean = False
		Public Property simulateProcessTermination As Boolean = False
		Public Property TerminationTriggerRules As New TerminationTriggerRules
	End Class

	Public Class ProcessSpecification

		Public Property ProcessId As Integer = -1
		Public Property ProcessName As String = String.Empty
		Public Property parentProcessId As Integer = 0
		Public Property waitForProcess As TimeSpan = TimeSpan.MinValue
	End Class

	Public Class TerminationTriggerRules
		Public Property runtimeLimit As TimeSpan = TimeSpan.MinValue
		Public Property noRespondingGuiTimespan As TimeSpan = TimeSpan.MinValue
		Public ReadOnly Property CpuUsage As New CpuUsage
		Public ReadOnly Property MemoryUsage As New MemoryUsage
		Public ReadOnly Property FileMonitoring As New FileMonitoring
	End Class

	Public Class CpuUsage
		Private Cores_lp As Integer
		Public Property Cores As Integer
			Get
				Return Cores_lp
			End Get
			Set(value As Integer)
				' Zero, or anything above the machine's processor count, becomes the processor
				' count, and any other value is kept: with 8 processors, both 12 and 0 give 8,
				' while 3 gives 3.
				If (value = 0 OrElse value > System.Environment.ProcessorCount) Then
					Cores_lp = System.Environment.ProcessorCount
				Else
					Cores_lp = value
				End If
			End Set
		End Property

		Public LowPercent As New UnitsWithTimespan
		Public HighPercent As New UnitsWithTimespan
		Public StaticPercentOffset As New UnitsWithTimespan
		Public ThreadCpuCoreHighPercent As New UnitsWithTimespan
	End Class

	Public Class MemoryUsage
		Public UsePrivateWorkingSet As Boolean
		Public LowMb As New UnitsWithTimespan
		Public HighMb As New UnitsWithTimespan
		Public StaticMbOffset As New UnitsWithTimespan
	End Class

	Public Class UnitsWithTimespan
		Public units As Double = -1
		Public timespan As TimeSpan
		Public averagingTimespan As TimeSpan = System.TimeSpan.MinValue
	End Class

	Public Class FileMonitoring
		Public Property IncludingExistingFiles As Boolean
		Public ReadOnly Property LastModifiedDateChanges As New FileMonitoringDetails(Of TimeSpan)
		Public ReadOnly Property ContainingText As New FileMonitoringDetails(Of IEnumerable(Of String))
	End Class

	Public Class FileMonitoringDetails(Of TTriggerData)
		Public ReadOnly Property Directory As IO.DirectoryInfo
			Get
				Return Directory_lp
			End Get
		End Property
		Private Directory_lp As IO.DirectoryInfo = Nothing
		Public ReadOnly Property FileMask As String
			Get
				Return FileMask_lp
			End Get
		End Property
		Private FileMask_lp As String

		Public ReadOnly Property pathWithFileMask As String
			Get
				Return pathWithFileMask_lp
			End Get
		End Property
		Private pathWithFileMask_lp As String

		''' <summary>
		''' Example: "C:\logs\*.txt" gives the directory C:\logs and the mask *.txt. When the
		''' directory does not exist, Directory and FileMask keep their earlier values while
		''' pathWithFileMask still takes the new string. Any exception clears the directory, the
		''' mask and the trigger data.
		''' </summary>
		Public Sub SetPathWithFileMask(ByVal pathWithFileMask_p As String)
			Try
				Dim Directory = IO.Path.GetDirectoryName(pathWithFileMask_p)
				Dim FileMask As String = IO.Path.GetFileName(pathWithFileMask_p)
				pathWithFileMask_lp = pathWithFileMask_p

				If (IO.Directory.Exists(Directory)) Then
					Directory_lp = New IO.DirectoryInfo(Directory)
					FileMask_lp = FileMask
				End If
			Catch ex As Exception
				Directory_lp = Nothing
				FileMask_lp = ""
				TriggerData_lp = Nothing
			End Try
		End Sub

		Public Property TriggerData As TTriggerData
			Get
				Return TriggerData_lp
			End Get
			Set(value As TTriggerData)
				TriggerData_lp = value
			End Set
		End Property
		Private TriggerData_lp As TTriggerData

	End Class

End Namespace
