' Event payload holding the located process, which is set once at construction and exposed
' read-only.
Imports System.Diagnostics

Namespace ProcessMonitoring.ProcessLocation

	Public Class ProcessLocatedEventArgs
		Inherits EventArgs

		Public Sub New(locatedProcess As Process)
			LocatedProcess_lp = locatedProcess
		End Sub

		Private LocatedProcess_lp As Process
		Public ReadOnly Property LocatedProcess As Process
			Get
				Return LocatedProcess_lp
			End Get
		End Property
	End Class
End Namespace
