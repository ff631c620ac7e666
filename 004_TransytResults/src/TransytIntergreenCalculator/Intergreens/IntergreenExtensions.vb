' Sequence helpers that turn a list of points into consecutive segments and measure them.
Imports Framework.GenericClasses.Geometry

Namespace TransytIntergreenCalculator.Intergreens
	Public Module IntergreenExtensions

		Public Function Pairwise(Of T)(ByVal source As IEnumerable(Of T)) As IEnumerable(Of Tuple(Of T, T))
			' Fewer than two items give no pairs; source is enumerated several times, so a lazy
			' sequence is re-evaluated each time.
			If Not source.Count > 1 Then Return New Tuple(Of T, T)() {}
			'Returns a list of tuples of the form
			'[0] = 0,1
			'[1] = 1,2
			'..
			'[n-2] = n-2, n-1 
			Return source.Take(source.Count - 1).Zip(source.Skip(1), Function(a, b) Tuple.Create(a, b))
		End Function

		Public Function SegmentLength(ByVal ConsecutivePair As Tuple(Of Vector3D, Vector3D)) As Double
			Return (ConsecutivePair.Item1 - ConsecutivePair.Item2).Length()
		End Function

	End Module
End Namespace
