' Event payload carrying a wait duration, which is fixed at construction and exposed read-only.
Namespace ProcessMonitoring.ProcessLocation
	Public Class WaitingForUpcomingProcessEventArgs
		Inherits EventArgs

		Public Sub New(waitTimeLp As TimeSpan)
			WaitTime_lp = waitTimeLp
		End Sub

		Private WaitTime_lp As TimeSpan
		Public ReadOnly Property WaitTime As TimeSpan
			Get
				Return WaitTime_lp
			End Get
		End Property
	End Class
End Namespace
