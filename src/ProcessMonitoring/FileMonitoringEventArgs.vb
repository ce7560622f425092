' Payload for one file-monitoring event. Every constructor sets the path. The message and line
' overloads fix the kind to Failure or NewContent, and the general overload accepts any kind but
' leaves FailureMessage and AddedLines as Nothing.
Namespace ProcessMonitoring
	Public Class FileMonitoringEventArgs
		Inherits EventArgs

		Public Sub New(filePath_p As String, eventKind_p As FileMonitoringEventKind)
			Me.FilePath = filePath_p
			Me.EventKind = eventKind_p
		End Sub

		Public Sub New(filePath_p As String, failureMessage_p As String)
			Me.FilePath = filePath_p
			Me.EventKind = FileMonitoringEventKind.Failure
			Me.FailureMessage = failureMessage_p
		End Sub

		Public Sub New(filePath_p As String, addedLines_p As IEnumerable(Of String))
			Me.FilePath = filePath_p
			Me.EventKind = FileMonitoringEventKind.NewContent
			Me.AddedLines = addedLines_p
		End Sub

		Public Property EventKind As FileMonitoringEventKind
		Public Property FilePath As String
		Public Property FailureMessage As String
		Public Property AddedLines As IEnumerable(Of String)
	End Class
End Namespace
