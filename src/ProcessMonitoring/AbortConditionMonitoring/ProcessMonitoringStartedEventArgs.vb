' Event payload with no data; only the raising of the event matters.
Namespace ProcessMonitoring.AbortConditionMonitoring
	Public Class ProcessMonitoringStartedEventArgs
		Inherits EventArgs

	End Class
End Namespace
