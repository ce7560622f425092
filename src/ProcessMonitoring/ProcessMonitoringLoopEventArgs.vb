' Two writable flags, both False at first, that event handlers can set for the raiser to read
' back.
Namespace ProcessMonitoring
	Public Class ProcessMonitoringLoopEventArgs
		Inherits EventArgs

		Public Property CancelMonitoring As Boolean = False

		Public Property KillMonitoredProcess As Boolean = False
	End Class
End Namespace
