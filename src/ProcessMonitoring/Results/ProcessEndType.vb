Namespace ProcessMonitoring.Results
	''' <summary>
	''' How the monitored process ended: by itself, or killed by the monitor.
	''' </summary>
	Public Enum ProcessEndType
		Exited
		Killed
	End Enum
End Namespace
