' Keeps a point stored in a data-model MetaVector together with a grid-snapped copy used for
' display. RawValue reads and writes the stored vector. Value is the snapped copy, refreshed on
' writes and by the commit methods. Without a grid, Value just follows what was stored.
Namespace Positioning
Public Class PositionVector
    Private ReadOnly _metaVector As Framework.DataModel.Types.MetaVector
    Private ReadOnly _snapper As DiagramNodes.GridSettings
    Private _value As Framework.GenericClasses.Geometry.Vector3D

    Public ReadOnly Property Value As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _value
        End Get
    End Property

    Public Property RawValue As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _metaVector.Value
        End Get
        Set(vectorInGrid As Framework.GenericClasses.Geometry.Vector3D)
            ' In debug mode a NaN coordinate is rejected before anything is stored; in other modes
            ' it is stored as given.
            If App.Common.AppState.DebugMode AndAlso (Double.IsNaN(vectorInGrid.x) Or Double.IsNaN(vectorInGrid.y) Or Double.IsNaN(vectorInGrid.z)) Then
                Throw New System.Exception("Invalid Point!")
            End If

            _metaVector.Value = vectorInGrid
            _value = _metaVector.Value
            If _snapper IsNot Nothing Then
                ' The stored vector keeps the unsnapped input; only Value is snapped, with
                ' rounding on.
                _value = _snapper.Snap(_metaVector.Value, True)
            End If
            Commit()
        End Set
    End Property

    Public Sub Commit()
        _metaVector.Value = _metaVector.Value
    End Sub

    ''' <summary>
    ''' Puts the stored vector on the ground plane (z = 0), keeping x and y; Value follows as for any
    ''' RawValue write.
    ''' </summary>
    Public Sub ConstrainToXYAtZero()
        Dim stored As Framework.GenericClasses.Geometry.Vector3D = RawValue
        RawValue = New Framework.GenericClasses.Geometry.Vector3D(stored.x, stored.y, 0)
    End Sub

    ''' <summary>
    ''' Reloads Value from storage without snapping, so it can sit off the grid until a snap method
    ''' runs; the constructor starts this way.
    ''' </summary>
    Public Sub LoadFromMetaVector()
        _value = _metaVector.Value
    End Sub

    Public Sub New(dataItemIn As Framework.DataModel.Types.MetaVector, snapperIn As DiagramNodes.GridSettings)
        _metaVector = dataItemIn
        _snapper = snapperIn
        LoadFromMetaVector()
    End Sub

    ''' <summary>
    ''' Snaps the current Value with rounding and stores the result, so storage and Value agree
    ''' afterwards.
    ''' </summary>
    Public Sub SnapAndCommit()
        _metaVector.Value = Value
        If _snapper IsNot Nothing Then
            _value = _snapper.Snap(_metaVector.Value, True)
        End If
        _metaVector.Value = _value
        Commit()
    End Sub

    ''' <summary>
    ''' Snaps the stored vector with rounding turned off and puts the result into both storage and
    ''' Value.
    ''' </summary>
    Public Sub CommitWithoutSnapRounding()
        _value = _metaVector.Value
        If _snapper IsNot Nothing Then
            _value = _snapper.Snap(_metaVector.Value, False)
        End If

        _metaVector.Value = _value
        Commit()
    End Sub

    ''' <summary>
    ''' CInt rounds to the nearest integer (halves to even) and throws on overflow. The catch turns
    ''' an overflow into clamping by sign: 3e9 times 1 gives Integer.MaxValue.
    ''' </summary>
    Private Function MultiplyAndRound(amount As Double, factor As Double) As Integer
        Try
            Return CInt(amount * factor)
        Catch
        End Try
        If amount > 0 Then
            Return Integer.MaxValue
        Else
            Return Integer.MinValue
        End If
    End Function
End Class
End Namespace
