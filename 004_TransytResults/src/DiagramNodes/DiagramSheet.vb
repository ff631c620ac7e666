' Builds and owns the fixed furniture of a network diagram: one node per label and per background
' found in the network file, plus a grid, a compass and a world scale. Each child gets the shared
' diagram context and this sheet as its parent. The sheet passes recalculation and disposal on to
' all of them. Derived classes supply the rest of the diagram and may override OnLoaded.
Namespace DiagramNodes
Public MustInherit Class DiagramSheet
    Inherits DiagramNode
    Private _labels As New System.Collections.Generic.List(Of LabelNode)
    Private _backgrounds As New System.Collections.Generic.List(Of BackgroundNode)
    Private _grid As GridSettings
    Private _compass As CompassNode
    Private _scale As WorldScale

    Public ReadOnly Property Labels As System.Collections.Generic.ICollection(Of LabelNode)
        Get
            Return _labels
        End Get
    End Property

    Public ReadOnly Property Backgrounds As System.Collections.Generic.ICollection(Of BackgroundNode)
        Get
            Return _backgrounds
        End Get
    End Property

    Public ReadOnly Property Grid As GridSettings
        Get
            Return _grid
        End Get
    End Property

    Public ReadOnly Property Compass As CompassNode
        Get
            Return _compass
        End Get
    End Property

    Public ReadOnly Property Scale As WorldScale
        Get
            Return _scale
        End Get
    End Property

    Public Sub New(diagramDataIn As DiagramContext, dataItem As BendContracts.INetworkFile)
        MyBase.New()
        For Each labelItem As BendContracts.ILabel In dataItem.Netcon.Labels.Label
            Dim label As New LabelNode(diagramDataIn, Me, labelItem)
            _labels.Add(label)
        Next
        For Each backgroundItem As BendContracts.IBackground In dataItem.Netcon.Backgrounds.Background
            Dim background As New BackgroundNode(diagramDataIn, Me, backgroundItem)
            _backgrounds.Add(background)
        Next
        ' The grid must exist before the scale is built, because the WorldScale constructor passes
        ' ParentWorld.Grid to its scale line; building the scale first would hand it Nothing.
        _grid = New GridSettings(diagramDataIn, Me)
        _compass = New CompassNode(diagramDataIn, Me, dataItem.Netcon.Compass)
        _scale = New WorldScale(diagramDataIn, Me, dataItem.Netcon.Scale)
    End Sub

    ''' <summary>
    ''' Disposes every child and drops the references, so the collections and child properties
    ''' return Nothing afterwards.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        For Each background As BackgroundNode In _backgrounds
            background.Dispose()
        Next
        _backgrounds = Nothing
        If (_compass Is Nothing) = False Then
            _compass.Dispose()
        End If
        _compass = Nothing
        If (_grid Is Nothing) = False Then
            _grid.Dispose()
        End If
        _grid = Nothing
        For Each label As LabelNode In _labels
            label.Dispose()
        Next
        _labels = Nothing
        If (_scale Is Nothing) = False Then
            _scale.Dispose()
        End If
        _scale = Nothing
    End Sub

    Protected Overrides Sub OnRebuilt()
    End Sub

    ''' <summary>
    ''' The sheet holds no derived geometry of its own, so recalculating it means recalculating each
    ''' child in the order shown.
    ''' </summary>
    Protected Overrides Sub OnRecalculated()
        For Each label As LabelNode In Labels
            label.Recalculate()
        Next
        For Each background As BackgroundNode In Backgrounds
            background.Recalculate()
        Next
        Compass.Recalculate()
        Grid.Recalculate()
        _scale.Recalculate()
    End Sub

    ''' <summary>
    ''' Does nothing here; derived sheets may override it.
    ''' </summary>
    Public Overridable Sub OnLoaded()
    End Sub

End Class
End Namespace
