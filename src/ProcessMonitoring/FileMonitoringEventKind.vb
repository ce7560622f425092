Namespace ProcessMonitoring
	''' <summary>
	''' What a file monitoring event reports: new lines in a file, or a failure to read it.
	''' </summary>
	Public Enum FileMonitoringEventKind
		NewContent
		Failure
	End Enum
End Namespace
