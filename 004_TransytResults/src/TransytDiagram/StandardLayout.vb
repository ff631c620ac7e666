Namespace TransytDiagram
    ''' <summary>
    ''' For networks numbered to the standard scheme: a link number's last digit is its movement
    ''' (1 left, 2 ahead, 3 right) and the digit before it the side it approaches from (1 north,
    ''' 2 east, 3 south, 4 west). Link numbers outside the scheme are laid out as the base does.
    ''' </summary>
    Public Class StandardLayout
        Inherits LayoutBase

        Public Sub New(ByVal dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
            MyBase.New(dataFileIn)
        End Sub

        Public Overrides Function GetMovementDirection(ByVal link As DiagramLink) As MovementDirection
            Dim linkNumber As Integer
            If Not Integer.TryParse(link.ID, linkNumber) Then Return MovementDirection.None
            Select Case linkNumber Mod 10
                Case 1
                    Return MovementDirection.Left
                Case 2
                    Return MovementDirection.Ahead
                Case 3
                    Return MovementDirection.Right
                Case Else
                    Return MovementDirection.None
            End Select
        End Function

        Public Overrides Function GetApproachHeading(ByVal link As DiagramLink) As Double
            Dim linkNumber As Integer
            If Integer.TryParse(link.ID, linkNumber) Then
                Dim approach As Integer = (linkNumber \ 10) Mod 10
                If approach >= 1 AndAlso approach <= 4 Then
                    Return ((approach - 1 + Orientation) Mod 4) * 90.0
                End If
            End If
            Return MyBase.GetApproachHeading(link)
        End Function

    End Class
End Namespace
