' Point counts kept in two units: PointsPcu and PointsVeh map integer keys to integer counts,
' beside a PointCount.
Namespace App.Traffic.Analysis
    Friend Interface IPointCounts
        ReadOnly Property PointCount As Integer
        ReadOnly Property PointsPcu As Dictionary(Of Integer, Integer)
        ReadOnly Property PointsVeh As Dictionary(Of Integer, Integer)
    End Interface
End Namespace
