' Turns a three-by-three grid of checkboxes into a single chosen merge position, reported as an X
' and Y offset. Each checkbox handler follows the same steps: when its box becomes checked, it
' clears every other checkbox on the control and then raises OnSelectedLocationChanged. The
' offsets in the event come from the four displacement properties: the left and right columns use
' LeftDisplacement or RightDisplacement for X, and the top and bottom rows use UpDisplacement or
' DownDisplacement for Y. The centre row and column report 0. PositionChangedEventArgs carries
' that pair to listeners and cannot be changed after it is built.
Namespace LaneSimulationUi
Friend Class MergePositionButtonGrid

    ''' <summary>
    ''' These values are read only when a box becomes checked, so changing one later raises nothing
    ''' until the next check. Until they are set they stay 0, and every cell then reports (0, 0).
    ''' </summary>
    Public Property UpDisplacement As Integer
    Public Property DownDisplacement As Integer
    Public Property LeftDisplacement As Integer
    Public Property RightDisplacement As Integer

    ''' <summary>
    ''' Raised only when a box becomes checked, never on unchecking, so listeners see one event per
    ''' new selection.
    ''' </summary>
    Public Event OnSelectedLocationChanged As EventHandlerCustom

    ''' <summary>
    ''' The handlers differ only in which displacement pair they report. For example, with
    ''' LeftDisplacement = -1 and DownDisplacement = 2, checking this box raises (-1, 2).
    ''' </summary>
    Private Sub chkBottomLeft_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBottomLeft.CheckedChanged
        ' Clearing the other boxes sets Checked to False, which fires their handlers in turn. This
        ' guard makes those calls return at once, so the loop does not recurse and only one event
        ' is raised.
        If CType(sender, CheckBox).Checked Then
            ' Only direct children of Me.Controls are visited. A checkbox placed inside a nested
            ' container would stay checked, and the grid would stop being mutually exclusive.
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(LeftDisplacement, DownDisplacement))
        End If
    End Sub

    Private Sub chkBottomCentre_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBottomCentre.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            ' The centre column has no horizontal offset, so X is fixed at 0 whatever
            ' LeftDisplacement and RightDisplacement hold.
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(0, DownDisplacement))
        End If
    End Sub

    Private Sub chkBottomRight_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBottomRight.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(RightDisplacement, DownDisplacement))
        End If
    End Sub

    Private Sub chkMiddleRight_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkMiddleRight.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            ' The middle row has no vertical offset, so Y is 0 and only RightDisplacement is
            ' reported.
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(RightDisplacement, 0))
        End If
    End Sub

    Private Sub chkTopRight_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkTopRight.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(RightDisplacement, UpDisplacement))
        End If
    End Sub

    Private Sub chkTopCentre_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkTopCentre.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(0, UpDisplacement))
        End If
    End Sub


    Private Sub chkTopLeft_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkTopLeft.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(LeftDisplacement, UpDisplacement))
        End If
    End Sub

    Private Sub chkMiddleLeft_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkMiddleLeft.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(LeftDisplacement, 0))
        End If
    End Sub

    Private Sub chkCentre_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCentre.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            For Each c As Windows.Forms.Control In Me.Controls
                If TypeOf (c) Is CheckBox And Not (c.Equals(sender)) Then
                    CType(c, CheckBox).Checked = False
                End If
            Next
            ' The centre cell always reports (0, 0), whatever values the displacement properties
            ' hold.
            RaiseEvent OnSelectedLocationChanged(Me, New PositionChangedEventArgs(0, 0))
        End If
    End Sub
End Class

''' <summary>
''' Holds the X and Y offsets chosen in MergePositionButtonGrid. Both values are set once in the
''' constructor and exposed read-only.
''' </summary>
Friend Class PositionChangedEventArgs
    Inherits EventArgs

    Private m_Xunit As Integer
    Private m_Yunit As Integer

    Public ReadOnly Property XUnit As Integer
        Get
            Return m_Xunit
        End Get

    End Property

    Public ReadOnly Property YUnit As Integer
        Get
            Return m_Yunit
        End Get

    End Property

    Public Sub New(ByVal xUnit As Integer, ByVal yUnit As Integer)
        m_Xunit = xUnit
        m_Yunit = yUnit
    End Sub

End Class
End Namespace
