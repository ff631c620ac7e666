' Holds one link's visibility settings, which cannot be changed after construction: an Rr67 flag,
' its storage and turning radius, and a restricted flag with the restricting link.
Namespace NetworkModel
''' <summary>
''' The sole constructor sets every field, so the initial values here are never observed.
''' </summary>
Public Class VisibilityRestriction
    Public ReadOnly Rr67Enabled As Boolean = False
    Public ReadOnly Rr67Storage As New MeasureModel.Occupancy()
    Public ReadOnly Rr67TurningRadius As Double = -1.0
    Public ReadOnly VisibilityRestricted As Boolean
    Public ReadOnly VisibilityRestrictedByStopline As NetworkModel.CtmLink
    ''' <summary>
    ''' Object arguments are stored by reference and null is accepted. ReadOnly fixes only the
    ''' references, so changes made to the shared objects are still seen here.
    ''' </summary>
    Public Sub New(ByVal rr67In As Boolean, ByVal Rr67StorageIn As MeasureModel.Occupancy, ByVal Rr67TurningRadiusIn As Double, ByVal VisibilityRestrictedIn As Boolean, ByVal VisibilityRestrictedByStoplineIn As NetworkModel.CtmLink)
        Me.Rr67Enabled = rr67In
        Me.Rr67Storage = Rr67StorageIn
        Me.Rr67TurningRadius = Rr67TurningRadiusIn
        Me.VisibilityRestricted = VisibilityRestrictedIn
        Me.VisibilityRestrictedByStopline = VisibilityRestrictedByStoplineIn
    End Sub
End Class
End Namespace
