' Holds a set of display options as mutable public fields with defaults, plus the enums taken by
' three of those fields.
Namespace AppGlobals

    Public Class ReportSettings

        ''' <summary>
        ''' The default is Summary rather than the enum's zero value, Hidden. Removing this
        ''' initialiser would therefore change what a new settings object shows.
        ''' </summary>
        Public Mode As DisplayMode = DisplayMode.Summary
        Public Tolerance As Double = 50
        Public ShowTitles As Boolean = True
        Public ShowLegend As Boolean = True
        Public ShowGrid As Boolean = True
        Public ShowLabels As Boolean = True
        Public ShowHidden As Boolean = False
        Public ShowDebug As Boolean = False
        Public Animation As AnimationStyle = AnimationStyle.None
        Public ShowFlows As Boolean = True
        Public ShowPedestrians As Boolean = False
        Public ShowSignals As Boolean = False
        Public ShowArrows As Boolean = False
        Public Sort As SortingOrder = SortingOrder.Ascending

        Public Enum AnimationStyle
            None = 0
            Arrows = 1
            Pulse = 2
            Fade = 3
        End Enum

        Public Enum SortingOrder
            Ascending = 0
            Descending = 1
            ByName = 2
            ByValue = 3
        End Enum

        ''' <summary>
        ''' Hidden is 0, which is the value an uninitialised field of this enum type would hold.
        ''' </summary>
        Public Enum DisplayMode
            Hidden = 0
            Summary = 1
            Detailed = 2
            Flow = 3
            Full = 4
        End Enum

    End Class

End Namespace
