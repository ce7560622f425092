' Serializable record of how a monitored process ended: end type, exit code, terminate reason,
' start and end times, and CPU and memory summaries as MinMaxAverage values. ToFile and FromFile
' round-trip the record through XmlSerializer, which needs the public parameterless constructor
' and the public read/write properties.
Namespace ProcessMonitoring.Results
	<Serializable> _
	Public Class ProcessMonitoringResults

		Public Sub New()

		End Sub

		Public Sub New(ByVal endType As ProcessEndType, ByVal exitCode As Integer, ByVal terminateReason As String, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal cpuUsagePercent As MinMaxAverage, ByVal memoryUsageKb As MinMaxAverage)
			Me.EndType = endType
			Me.ExitCode = exitCode
			Me.TerminateReason = terminateReason
			Me.StartTime = startTime
			Me.EndTime = endTime
			Me.CpuUsagePercent = cpuUsagePercent
			Me.MemoryUsageKb = memoryUsageKb
		End Sub

		Public Property EndType As ProcessEndType
		Public Property ExitCode As Integer
		Public Property TerminateReason As String

		Public Property StartTime As DateTime
		Public Property EndTime As DateTime

		Public Property CpuUsagePercent As MinMaxAverage
		Public Property MemoryUsageKb As MinMaxAverage

		''' <summary>
		''' An existing file is overwritten. Exceptions raised while opening or writing the file are
		''' caught and ignored, so a failed write gives the caller no signal.
		''' </summary>
		Public Sub ToFile(ByVal fileDPNE As String)

			Dim xmlSerializer As New Xml.Serialization.XmlSerializer(Me.GetType)

			Try
				Using writer As New IO.StreamWriter(fileDPNE)
					xmlSerializer.Serialize(writer, Me)
					writer.Close()
				End Using
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Returns Nothing when the file is missing or unreadable, or when it does not deserialize
		''' into a ProcessMonitoringResults, because every exception inside the Try is dropped.
		''' </summary>
		Public Shared Function FromFile(ByVal fileDPNE As String) As ProcessMonitoringResults
			Dim retVal As ProcessMonitoringResults = Nothing

			Dim xmlSerializer As New Xml.Serialization.XmlSerializer(GetType(ProcessMonitoringResults))

			Try
				Using fs As New IO.FileStream(fileDPNE, IO.FileMode.Open)
					Dim o As Object = xmlSerializer.Deserialize(fs)
					retVal = CType(o, ProcessMonitoringResults)
				End Using
			Catch ex As Exception

			End Try

			Return retVal
		End Function

	End Class

End Namespace
