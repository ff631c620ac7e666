' Supports drawing a time-range bar and checking licences. SplitRange turns a range that may wrap
' past the maximum into one or two plain ranges. GetRectanglesForRange then scales each piece onto
' the pixel span between two points to build thin rectangles.
Imports App.Common
Imports TRANSYT.DataFileNS

Namespace App.RouteCreation
Friend Class TrafficHelpers

    ''' <summary>
    ''' When the start lies after the end, the range wraps past the maximum, so it is returned as
    ''' two pieces. For example, start 50, end 10 and maximum 60 give (0,10) and (50,60). Equal
    ''' bounds give a single zero-length piece.
    ''' </summary>
    Public Shared Function SplitRange(rangeStart As Double, rangeEnd As Double, rangeMaximum As Double) As IEnumerable(Of Tuple(Of Double, Double))
        Dim result As New List(Of Tuple(Of Double, Double))
        If rangeStart > rangeEnd Then
            result.Add(New Tuple(Of Double, Double)(0, rangeEnd))
            result.Add(New Tuple(Of Double, Double)(rangeStart, rangeMaximum))
        Else
            result.Add(New Tuple(Of Double, Double)(rangeStart, rangeEnd))
        End If
        Return result
    End Function

    Public Shared Function GetRectanglesForRange(vertex0 As PointF, vertex4 As PointF, saturationFlowPeriodMinimum As Double, saturationFlowPeriodMaximum As Double, xAxisMaximum As Double, Optional lineWidth As Integer = 1) As IEnumerable(Of RectangleF)
        Dim result As New List(Of RectangleF)
        For Each item As Tuple(Of Double, Double) In SplitRange(saturationFlowPeriodMinimum, saturationFlowPeriodMaximum, xAxisMaximum)
            Dim distance As Double = vertex4.X - vertex0.X
            ' Each piece maps proportionally onto the X span, with CInt rounding. For example, X0
            ' 100, X4 300, maximum 60 and piece (50,60) give x 267 and width 33. The rectangle is
            ' lineWidth tall and its bottom edge sits at vertex0.Y.
            result.Add(New RectangleF(CInt(vertex0.X + item.Item1 / xAxisMaximum * distance), vertex0.Y - lineWidth, CInt((item.Item2 - item.Item1) / xAxisMaximum * distance), lineWidth))
        Next
        Return result
    End Function

    Public Shared Function HasArcadyLicence() As Boolean
        Dim arcady7 As Boolean = AppHost.ElvitroApplication.Licences.IsLicensed("ARCADY 7")
        Dim arcady8RabModule As Boolean = AppHost.ElvitroApplication.Licences.IsLicensed("ARCADY 8 - Roundabout Module")
        Dim arcady9RabModule As Boolean = AppHost.ElvitroApplication.Licences.IsLicensed("ARCADY 9 - Roundabout Module")
        ' Or does not short-circuit, so all three lookups run, and holding any one of the three
        ' licences is enough.
        Return arcady7 Or arcady8RabModule Or arcady9RabModule
    End Function

    Public Shared Function HasPicadyLicence() As Boolean
        Dim picady5 As Boolean = AppHost.ElvitroApplication.Licences.IsLicensed("PICADY 5")
        Dim picady8 As Boolean = AppHost.ElvitroApplication.Licences.IsLicensed("PICADY 8 - Priority Intersection Module")
        Dim picady9 As Boolean = AppHost.ElvitroApplication.Licences.IsLicensed("PICADY 9 - Priority Intersection Module")
        Return picady5 Or picady8 Or picady9
    End Function

    Public Shared Function HasControllerStreams(dataFile As DataFileTransyt) As Boolean
        Return dataFile.TransytData.Network.ControllerStreams.ControllerStreams.Count > 0
    End Function
End Class
End Namespace
