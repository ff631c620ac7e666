Imports Framework.GenericClasses.Geometry

Namespace TransytDiagram
    ''' <summary>
    ''' For networks whose link numbers follow no scheme: links are laid out as the base does, and
    ''' a link's movement is the turn from it onto the first link it feeds, read from the laid-out
    ''' geometry (within 45 degrees of straight on is ahead).
    ''' </summary>
    Public Class AlternateLayout
        Inherits LayoutBase

        Public Sub New(ByVal dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
            MyBase.New(dataFileIn)
        End Sub

        Public Overrides Function GetMovementDirection(ByVal link As DiagramLink) As MovementDirection
            For Each connection As SourceConnector In link.DownstreamConnections
                Dim linkConnection As LinkSourceConnector = TryCast(connection, LinkSourceConnector)
                If linkConnection Is Nothing OrElse linkConnection.ParentLink Is Nothing Then Continue For

                Dim direction As Vector3D = link.line.EndBend.Position.RawValue - link.line.StartBend.Position.RawValue
                Dim downstream As DiagramLink = linkConnection.ParentLink
                Dim downstreamDirection As Vector3D = downstream.line.EndBend.Position.RawValue - downstream.line.StartBend.Position.RawValue
                If direction.Length() = 0 OrElse downstreamDirection.Length() = 0 Then Return MovementDirection.None

                Dim turn As Double = direction.SignedAngle(downstreamDirection)
                If Math.Abs(turn) <= Math.PI / 4 Then Return MovementDirection.Ahead
                Return If(turn > 0, MovementDirection.Left, MovementDirection.Right)
            Next
            Return MovementDirection.None
        End Function

    End Class
End Namespace
