' Event payload announcing that a process is to be killed. It carries the process, whether child
' processes are included and whether the kill is only simulated. Both flags default to False, and
' all values are fixed at construction and exposed read-only.
Namespace ProcessMonitoring
	Public Class KillingProcessEventArgs
		Inherits EventArgs

		Public Sub New(process As System.Diagnostics.Process, Optional includingChildProcesses As Boolean = False, Optional simulateKilling As Boolean = False)
			Process_lp = process
			IncludingChildProcesses_lp = includingChildProcesses
			SimulateKilling_lp = simulateKilling
		End Sub

		Private Process_lp As System.Diagnostics.Process
		Public ReadOnly Property Process As System.Diagnostics.Process
			Get
				Return Process_lp
			End Get
		End Property

		Private IncludingChildProcesses_lp As Boolean
		Public ReadOnly Property IncludingChildProcesses As Boolean
			Get
				Return IncludingChildProcesses_lp
			End Get
		End Property

		Private SimulateKilling_lp As Boolean
		Public ReadOnly Property SimulateKilling As Boolean
			Get
				Return SimulateKilling_lp
			End Get
		End Property
	End Class
End Namespace
