' Holds one graph point with saturation data, built either from a list of saturation levels or
' from a percentage of oversaturated links, and derives summaries from whichever was supplied. The
' source not supplied keeps its default, an empty level list or zero percent, so the summaries
' based on it come out as zero or False.
Imports Graphing

Namespace CyopRecommendations
Friend Class SaturationPoint
    Inherits DataPoint

    Private _saturationLevels As List(Of Single) = New List(Of Single)

    Public ReadOnly Property SaturationLevels As List(Of Single)
        Get
            Return _saturationLevels
        End Get
    End Property


    ''' <summary>
    ''' The levels are sorted ascending at construction, so the last one is the largest; an empty
    ''' list gives 0.
    ''' </summary>
    Public ReadOnly Property MaxSaturationLevel As Single
        Get
            If _saturationLevels.Count = 0 Then
                Return 0
            Else
                Return _saturationLevels(_saturationLevels.Count - 1)
            End If
        End Get
    End Property

    Private _percentageOversaturatedLinks As Double

    Public ReadOnly Property PercentageOversaturatedLinks As Double
        Get
            Return _percentageOversaturatedLinks
        End Get
    End Property

    Public ReadOnly Property ContainsOversaturatedLinks As Boolean
        Get
            ' The comparison is exact, so any nonzero value, including a negative one, counts as
            ' containing oversaturated links.
            If PercentageOversaturatedLinks = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Averages the levels strictly above 90, so 85, 92 and 98 give 95. When no level is above 90
    ''' the division is 0 by 0 and yields NaN.
    ''' </summary>
    Public ReadOnly Property PercentageOverMaxSaturation As Single
        Get
            Dim listOver90 As List(Of Single) = SaturationLevels.FindAll(AddressOf IsOverNinety)
            Dim total_restriction As Single = 0
            For restrictionIDX = 0 To listOver90.Count - 1
                total_restriction += listOver90(restrictionIDX)
            Next
            Return total_restriction / listOver90.Count
        End Get
    End Property

    Private Function IsOverNinety(ByVal level As Single) As Boolean

        If level > 90 Then
            Return True
        Else
            Return False
        End If

    End Function


    Public Sub New(Vector1 As Framework.GenericClasses.Geometry.Vector3D, _
                   SaturationLevels As List(Of Single), _
                   Optional ValidPoint As Boolean = True)
        MyBase.New(Vector1, "", "", ValidPoint)
        ' The caller's list is kept rather than copied, and Sort reorders it in place, so the
        ' caller sees it sorted. A Nothing list fails at Sort.
        _saturationLevels = SaturationLevels
        _saturationLevels.Sort()
    End Sub

    Public Sub New(Vector1 As Framework.GenericClasses.Geometry.Vector3D, _
                   PercentageOversaturatedLinks As Double, _
                   Optional ValidPoint As Boolean = True)
        MyBase.New(Vector1, "", "", ValidPoint)
        _percentageOversaturatedLinks = PercentageOversaturatedLinks
    End Sub

End Class
End Namespace
