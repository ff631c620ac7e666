' Wraps a bend collection as a path of points and measures how far along that path it runs before
' meeting another path. GetDistanceTo walks its own segments against every segment of the target,
' using BendCrossings for a 2D segment intersection, and also counts a shared end point as a
' meeting.
Imports Framework.GenericClasses.Geometry
Imports FrameworkModelUnits
Imports ConflictItems
Imports TransytResults
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytIntergreenCalculator.Intergreens.Model

	'Connection Item:

	Public Class ConnectionItem
		Implements IBendedPath

		Private bendList As IBendCollection


		Public Sub New(ByVal bendsIn As IBendCollection)
			bendList = bendsIn
		End Sub

		Protected Sub New()
			bendList = Nothing
		End Sub

		Public Overridable ReadOnly Property Bends As IEnumerable(Of Vector3D) Implements IBendedPath.Bends
			Get
				' Read lazily from the bend collection on each enumeration; the protected
				' constructor leaves no collection, so a subclass built with it must override
				' this.
				Return bendList.Bend.Select(Function(b) b.Position.Value)
			End Get
		End Property

		Public Function GetDistanceTo(ByVal targetConnection As IBendedPath, ByVal lengthPerSecond As Double) As UnitDistance? Implements IBendedPath.GetDistanceTo

			'Works out the Intersection distance from me, to target_connection
			'return nothing if the two do not cross over or end at the same point
			Dim total_distance As New UnitDistance(0, Cpdm.Units.Phase.Metre)
			Dim d As UnitDistance? = Nothing

			' total_distance holds the scaled length of the segments already passed, and a later
			' crossing overwrites d, so the last one found is kept. For example, path
			' (0,0)-(10,0)-(10,10) against (5,-5)-(5,5) with lengthPerSecond 1 meets at (5,0) and
			' gives 5.
			For Each my_segment In Pairwise(Bends)
				For Each their_segment In Pairwise(targetConnection.Bends)

					'First find out if the two bendsets cross at any point:
					Dim crossPoint = BendCrossings(my_segment, their_segment)

					If Not crossPoint Is Nothing Then
						Dim x = (crossPoint - my_segment.Item1).Length() / lengthPerSecond
						d = total_distance + New UnitDistance(x, Cpdm.Units.Phase.Metre)

					End If

				Next

				total_distance += New UnitDistance((SegmentLength(my_segment) / lengthPerSecond), Cpdm.Units.Phase.Metre)
			Next

			' A shared end point overrides any crossing and gives the full scaled length; Last
			' throws on a path with no bends.
			If Bends.Last() = targetConnection.Bends.Last() Then
				d = total_distance
			End If

			Return d
		End Function

		Private Function BendCrossings(ByVal line1tuple As Tuple(Of Vector3D, Vector3D), ByVal line2tuple As Tuple(Of Vector3D, Vector3D)) As Vector3D

			Dim l11x As Double = line1tuple.Item1.x
			Dim l12x As Double = line1tuple.Item2.x
			Dim l21x As Double = line2tuple.Item1.x
			Dim l22x As Double = line2tuple.Item2.x

			Dim l11y As Double = line1tuple.Item1.y
			Dim l12y As Double = line1tuple.Item2.y
			Dim l21y As Double = line2tuple.Item1.y
			Dim l22y As Double = line2tuple.Item2.y

			' Only x and y are used, and the result has z 0. Both denominators are the same
			' expression, and it is zero for parallel segments, which makes the ratios NaN or
			' infinite.
			Dim uaD = (l22y - l21y) * (l12x - l11x) - (l22x - l21x) * (l12y - l11y)
			Dim uaN = (l22x - l21x) * (l11y - l21y) - (l22y - l21y) * (l11x - l21x)

			Dim ubD = (l22y - l21y) * (l12x - l11x) - (l22x - l21x) * (l12y - l11y)
			Dim ubN = (l12x - l11x) * (l11y - l21y) - (l12y - l11y) * (l11x - l21x)

			Dim ua = uaN / uaD
			Dim ub = ubN / ubD

			If Double.IsNaN(ua) Or Double.IsInfinity(ua) Or Double.IsNaN(ub) Or Double.IsInfinity(ub) Then
				Return Nothing
			End If

			' Both ratios must lie in (0, 1], so a point where consecutive segments join counts
			' once, at the end of the earlier segment.
			If ua > 1 Or ua <= 0 Then
				Return Nothing
			End If

			If ub > 1 Or ub <= 0 Then
				Return Nothing
			End If

			'' We now succesfully determine that they intersect, 
			'within the start- and end- points

			'Return crossing point
			Return New Vector3D(l11x + ua * (l12x - l11x), l11y + ua * (l12y - l11y), 0)
		End Function

	End Class

End Namespace
