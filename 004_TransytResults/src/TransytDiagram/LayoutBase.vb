Imports Framework.GenericClasses.Geometry

Namespace TransytDiagram
    ''' <summary>
    ''' Lays out an imported network whose links carry no diagram geometry: tells for each link the
    ''' direction it approaches its end node from and the turn it makes there. Orientation turns
    ''' the approach directions by quarter turns clockwise.
    ''' </summary>
    Public MustInherit Class LayoutBase

        Protected ReadOnly DataFile As TRANSYT.DataFileNS.DataFileTransyt

        Public Property Orientation As Integer

        Protected Sub New(ByVal dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
            DataFile = dataFileIn
        End Sub

        Public MustOverride Function GetMovementDirection(ByVal link As DiagramLink) As MovementDirection

        ''' <summary>
        ''' The compass heading, in degrees clockwise from north, of the side the link comes in
        ''' from. The links entering a node from no other node are spread a quarter turn apart,
        ''' in their order at the node.
        ''' </summary>
        Public Overridable Function GetApproachHeading(ByVal link As DiagramLink) As Double
            Dim index As Integer = 0
            Dim node As TrafficNodeDiagram = If(link.EndTrafficNode, link.StartTrafficNode)
            If node IsNot Nothing Then
                For Each nodeLink As DiagramLink In node.UpstreamLinks
                    If nodeLink Is link Then Exit For
                    If nodeLink.StartTrafficNode Is Nothing Then index += 1
                Next
            End If
            Return ((index + Orientation) Mod 4) * 90.0
        End Function

        ''' <summary>
        ''' A unit vector from the link's end node towards the side it comes in from (north is +y).
        ''' </summary>
        Public Function GetApproachVector(ByVal link As DiagramLink) As Vector3D
            Dim heading As Double = Vector3D.DegreesToRadians(GetApproachHeading(link))
            Return New Vector3D(Math.Sin(heading), Math.Cos(heading), 0.0)
        End Function

    End Class
End Namespace
