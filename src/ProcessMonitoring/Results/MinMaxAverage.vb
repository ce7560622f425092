' Summarises a sequence of doubles as its minimum, maximum and mean in a single pass. An empty
' sequence yields Min = Double.MaxValue, Max = Double.MinValue and Average = 0.
Namespace ProcessMonitoring.Results
	<Serializable> _
	Public Structure MinMaxAverage
		Public Min As Double
		Public Max As Double
		Public Average As Double

		Public Shared Function FromValues(ByVal values As IEnumerable(Of Double)) As MinMaxAverage
			Dim retVal As New MinMaxAverage With {
				.Min = Double.MaxValue,
				.Max = Double.MinValue,
				.Average = 0
			}

			Dim n As Integer = 0
			For Each v In values
				n += 1
				If (v < retVal.Min) Then retVal.Min = v
				If (v > retVal.Max) Then retVal.Max = v
				' Running mean: for the values 2, 4, 9 the average moves through 2, then 3, then
				' 5.
				retVal.Average += (v - retVal.Average) / n
			Next

			Return retVal
		End Function
	End Structure
End Namespace
