' Ties the diagram's scale settings to a BendLine drawn for the scale. The line is built from the
' settings' BendsScale and snapped with the parent sheet's grid. The numeric scale is read from
' and written to the settings item on every access, so the node itself caches nothing.
Imports Framework.GenericClasses.Geometry

Namespace DiagramNodes
Public Class WorldScale
    Inherits DiagramNode
    Private _diagramData As DiagramContext
    Private _parentWorld As DiagramSheet
    Private _scaleItem As BendContracts.IScaleSettings
    Private _scaleLine As BendLine

    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return _parentWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld As DiagramSheet
        Get
            Return _parentWorld
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
        Get
            Return _scaleItem
        End Get
    End Property

    Public ReadOnly Property XDataNodeItemScale As BendContracts.IScaleSettings
        Get
            Return _scaleItem
        End Get
    End Property

    Public ReadOnly Property ScaleLine As BendLine
        Get
            Return _scaleLine
        End Get
    End Property

    ''' <summary>
    ''' Read from the settings item on every access, so a SetScale call shows up at once.
    ''' </summary>
    Public ReadOnly Property Scale As Double
        Get
            Return XDataNodeItemScale.Scale.Value
        End Get
    End Property

    Public Sub New(diagramDataIn As DiagramContext, parentIn As DiagramSheet, dataItemIn As BendContracts.IScaleSettings)
        MyBase.New()
        _diagramData = diagramDataIn
        _parentWorld = parentIn
        _scaleItem = dataItemIn
        ' ParentWorld.Grid is read here, so the sheet has to build its grid before this node.
        _scaleLine = New BendLine(diagramDataIn, Me, dataItemIn.BendsScale, ParentWorld.Grid, False)
    End Sub

    Protected Overrides Sub OnDisposing()
        _diagramData = Nothing
        _parentWorld = Nothing
        _scaleItem = Nothing
        If (_scaleLine Is Nothing) = False Then
            _scaleLine.Dispose()
        End If
        _scaleLine = Nothing
    End Sub

    Protected Overrides Sub OnRebuilt()

    End Sub

    Protected Overrides Sub OnRecalculated()
        ' Recalculating the scale only means recalculating its drawn line.
        _scaleLine.Recalculate()
    End Sub

    Protected Overrides Sub OnPreRaise()

    End Sub

    ''' <summary>
    ''' Writes straight into the settings item; no rebuild or recalculation starts here.
    ''' </summary>
    Public Sub SetScale(newScale As Double)
        XDataNodeItemScale.Scale.Value = newScale
    End Sub


End Class
End Namespace
