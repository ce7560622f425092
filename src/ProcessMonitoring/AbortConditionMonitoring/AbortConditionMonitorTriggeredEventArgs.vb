' Carries the result of an abort-condition check as an event payload: whether the condition is
' met, plus the source's friendly name and its monitoring conditions as text. All three values are
' set in the constructor and exposed read-only.
Namespace ProcessMonitoring.AbortConditionMonitoring
	Public Class AbortConditionMonitorTriggeredEventArgs
		Inherits EventArgs

		Public Sub New(conditionIsMet As Boolean, sourceFriendlyName As String, sourceMonitoringConditions As String)
			conditionIsMet_Lp = conditionIsMet
			SourceFriendlyName_lp = sourceFriendlyName
			SourceMonitoringConditions_lp = sourceMonitoringConditions
		End Sub

		Private conditionIsMet_Lp As Boolean
		Public ReadOnly Property ConditionIsMet As Boolean
			Get
				Return conditionIsMet_Lp
			End Get
		End Property

		Private SourceFriendlyName_lp As String
		Public ReadOnly Property SourceFriendlyName As String
			Get
				Return SourceFriendlyName_lp
			End Get
		End Property

		Private SourceMonitoringConditions_lp As String
		Public ReadOnly Property SourceMonitoringConditions As String
			Get
				Return SourceMonitoringConditions_lp
			End Get
		End Property
	End Class
End Namespace
