' Wraps diagram model objects in a tree of DiagramNode objects whose parent links point up to a
' DiagramSheet. Child corner or top nodes hold PositionVector wrappers over the model's MetaVector
' points. Every node shares one update sequence: Rebuild runs Recalculate then OnRebuilt, and
' Recalculate runs OnPreRaise, raises RebuildAndRecalcEvent, then OnRecalculated, so geometry is
' fixed up before listeners hear of it. Child nodes pass their rebuild up to the parent's event,
' while background, compass and label nodes pass recalculation down to their children.
' DiagramContext holds a bitmap cache shared by all nodes and swaps in a fresh sheet on hard
' changes.
Imports Framework.DataModel.Types
Imports Framework.GenericClasses.Geometry
Imports Core
Imports ItemEditors
Imports BendContracts
Imports Positioning
Imports Rendering
Imports App.Graphics
Imports App.FileLoading
Imports App.Common


Namespace DiagramNodes

    ''' <summary>
    ''' Subclasses never raise RebuildAndRecalcEvent themselves; they only fill in the four hooks,
    ''' and the public methods here fix the order in which those hooks run.
    ''' </summary>
    Public MustInherit Class DiagramNode
        Implements IDisposable

        ''' <summary>
        ''' Takes no arguments, so a handler knows which node changed only from the object it
        ''' subscribed to.
        ''' </summary>
        Public Delegate Sub RebuildHandler()

        Public MustOverride ReadOnly Property DiagramData As DiagramContext
        Public MustOverride ReadOnly Property Parent As DiagramNode

        ''' <summary>
        ''' Corner and top nodes return Nothing here and GridSettings throws, so callers cannot
        ''' assume every node has a model object.
        ''' </summary>
        Public MustOverride ReadOnly Property XDataNodeItem As IModelObject
        Protected MustOverride Sub OnRebuilt()
        Protected MustOverride Sub OnPreRaise()
        Protected MustOverride Sub OnRecalculated()
        Protected MustOverride Sub OnDisposing()
        ''' <summary>
        ''' Full order for one call is OnPreRaise, RebuildAndRecalcEvent, OnRecalculated, then
        ''' OnRebuilt; corner nodes use OnRebuilt to re-raise their parent's event, so a corner
        ''' Rebuild also reaches the parent's listeners.
        ''' </summary>
        Public Sub Rebuild()
            Recalculate()
            OnRebuilt()

        End Sub
        ''' <summary>
        ''' Listeners are notified before OnRecalculated runs, so a change a subclass makes there
        ''' (such as the compass top being pushed out) is not seen by this node's own handlers in
        ''' the same call.
        ''' </summary>
        Public Sub Recalculate()
            RaiseRebuildEvent()
            OnRecalculated()

        End Sub
        ''' <summary>
        ''' Public so a parent can fire a child's event without running the child's OnRecalculated;
        ''' OnPreRaise goes first so fixes such as separating coincident corners are in place before
        ''' handlers read positions.
        ''' </summary>
        Public Sub RaiseRebuildEvent()
            OnPreRaise()
            RaiseEvent RebuildAndRecalcEvent()
        End Sub
        ''' <summary>
        ''' Makes OnDisposing run at most once per node, however often Dispose is called.
        ''' </summary>
        Private _disposed As Boolean = False
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not _disposed Then
                ' Set before the hook runs, so a Dispose reached again from inside OnDisposing
                ' returns at once.
                _disposed = True
                OnDisposing()
            End If
        End Sub

        ''' <summary>
        ''' Raised only from RaiseRebuildEvent, after OnPreRaise; Recalculate, Rebuild and the
        ''' parents' OnRecalculated hooks all reach it through that method.
        ''' </summary>
        Public Event RebuildAndRecalcEvent As RebuildHandler

    End Class


    ''' <summary>
    ''' Base for nodes tied to an editable data item through a DataItemEditor; it adds the test for
    ''' being the active field and takes its model object from that data item.
    ''' </summary>
    Public MustInherit Class SelectableNode
        Inherits DiagramNode

        Protected _inputValidator As DataItemEditor = Nothing
        ''' <summary>
        ''' False unless a subclass overrides it, which keeps such nodes from ever being current.
        ''' </summary>
        Public Overridable ReadOnly Property Selectable As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' And and AndAlso share one precedence level and group left to right, so the Equals call
        ''' runs only when Selectable is true and a validator exists; a missing validator gives
        ''' False instead of a null dereference.
        ''' </summary>
        Public ReadOnly Property IsCurrent As Boolean
            Get
                Return Selectable _
               And InputValidator IsNot Nothing _
               AndAlso InputValidator.DataItem.Equals(DiagramData.DataFile.SelectedItems.ActiveDataField)
            End Get
        End Property

        ''' <summary>
        ''' DiagramData and Parent stay MustOverride here, so a subclass supplies them; this
        ''' constructor keeps only the validator.
        ''' </summary>
        Public Sub New(netconDataIn As DiagramContext, parentIn As DiagramNode, validatorIn As DataItemEditor)
            MyBase.New
            _inputValidator = validatorIn
        End Sub

        Public ReadOnly Property InputValidator As DataItemEditor
            Get
                Return _inputValidator
            End Get
        End Property
        Protected Overrides Sub OnDisposing()
        End Sub

        ''' <summary>
        ''' Answers with the parent of the edited data item; it reads through the validator, so a
        ''' validator must have been supplied.
        ''' </summary>
        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _inputValidator.DataItem.Parent
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Node for a line model object, with one corner node for each end point.
    ''' </summary>
    Public Class LineNode
        Inherits DiagramNode

        Private _diagramData As DiagramContext
        Private _world As DiagramSheet
        Private _model As IModel
        Private _cornerA As LineCornerNode
        Private _cornerB As LineCornerNode
        Private _transform As New Matrix4

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _world
            End Get
        End Property


        ''' <summary>
        ''' Same object as Parent, typed as DiagramSheet so the corner constructors can reach its
        ''' Grid.
        ''' </summary>
        Public ReadOnly Property ParentWorld As DiagramSheet
            Get
                Return _world
            End Get
        End Property

        Public ReadOnly Property CornerNodeA As LineCornerNode
            Get
                Return _cornerA
            End Get
        End Property

        Public ReadOnly Property CornerNodeB As LineCornerNode
            Get
                Return _cornerB
            End Get
        End Property

        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnRecalculated()
        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _model
            End Get
        End Property
        ''' <summary>
        ''' Same object as XDataNodeItem but typed as IModel, so callers can reach Start and End
        ''' without a cast.
        ''' </summary>
        Public ReadOnly Property XDataNodeItemModel3D As IModel
            Get
                Return _model
            End Get
        End Property

        ''' <summary>
        ''' _world must be assigned before the corners are built, because each corner's constructor
        ''' reads ParentModel3D.ParentWorld.Grid; creating the corners first would hit a null sheet.
        ''' </summary>
        Public Sub New(diagramDataIn As DiagramContext, parentIn As DiagramSheet, dataItemIn As IModel)
            MyBase.New()

            _diagramData = diagramDataIn
            _world = parentIn
            _model = dataItemIn

            _cornerA = New LineCornerNode(diagramDataIn, Me, dataItemIn.Start)
            _cornerB = New LineCornerNode(diagramDataIn, Me, dataItemIn.[End])
        End Sub
        Protected Overrides Sub OnDisposing()

        End Sub

    End Class

    ''' <summary>
    ''' One end of a line: it wraps the model's MetaVector in a PositionVector bound to the sheet's
    ''' grid and has no model object of its own.
    ''' </summary>
    Public Class LineCornerNode
        Inherits DiagramNode

        Private _diagramData As DiagramContext
        Private _parentLine As LineNode
        Private _metaVector As Framework.DataModel.Types.MetaVector
        Private _position As PositionVector

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _parentLine
            End Get
        End Property

        Public ReadOnly Property ParentModel3D As LineNode
            Get
                Return _parentLine
            End Get
        End Property

        Public ReadOnly Property Position As PositionVector
            Get
                Return _position
            End Get
        End Property

        ''' <summary>
        ''' Corners answer Nothing; the underlying point is exposed through XDataNodeItemModel3DNode
        ''' instead.
        ''' </summary>
        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemModel3DNode As Framework.DataModel.Types.MetaVector
            Get
                Return _metaVector
            End Get
        End Property

        Public Sub New(diagramDataIn As DiagramContext, parentIn As LineNode, dataItemIn As Framework.DataModel.Types.MetaVector)
            MyBase.New()

            _diagramData = diagramDataIn
            _metaVector = dataItemIn
            _parentLine = parentIn
            _position = New PositionVector(_metaVector, ParentModel3D.ParentWorld.Grid)
        End Sub
        ''' <summary>
        ''' Only clears references; afterwards Parent is Nothing, so the node must not be rebuilt
        ''' once disposed.
        ''' </summary>
        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing

            _position = Nothing
            _metaVector = Nothing
            _parentLine = Nothing
        End Sub

        ''' <summary>
        ''' Re-announces the parent line through its event (running the line's OnPreRaise first), so
        ''' listeners on the line hear when one end is rebuilt; the line's OnRecalculated does not
        ''' run.
        ''' </summary>
        Protected Overrides Sub OnRebuilt()
            Parent.RaiseRebuildEvent()
        End Sub

        Protected Overrides Sub OnRecalculated()

        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub
    End Class


    ''' <summary>
    ''' Node for a background image spanning two corner points, with its bitmap drawn from the
    ''' context's shared cache.
    ''' </summary>
    Public Class BackgroundNode
        Inherits DiagramNode

        Private _diagramData As DiagramContext
        Private _world As DiagramSheet
        Private _background As IBackground
        Private _cornerA As BackgroundCornerNode
        Private _cornerB As BackgroundCornerNode

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _world
            End Get
        End Property

        Public ReadOnly Property ParentWorld As DiagramSheet
            Get
                Return _world
            End Get
        End Property

        Public ReadOnly Property CornerNodeA As BackgroundCornerNode
            Get
                Return _cornerA
            End Get
        End Property

        Public ReadOnly Property CornerNodeB As BackgroundCornerNode
            Get
                Return _cornerB
            End Get
        End Property


        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _background
            End Get
        End Property
        Public ReadOnly Property XDataNodeItemBackground As IBackground
            Get
                Return _background
            End Get
        End Property


        ''' <summary>
        ''' Goes through the context cache, which is keyed on the description and image together.
        ''' Image is read only the first time that pair is seen, and later calls return that bitmap
        ''' until ClearBitmapCache.
        ''' </summary>
        Public ReadOnly Property Picture As Bitmap
            Get
                Return DiagramData(XDataNodeItemBackground.Description.Value, XDataNodeItemBackground.Image.Value)
            End Get
        End Property


        Public Sub New(diagramDataIn As DiagramContext, parentIn As DiagramSheet, xbackgroundIn As IBackground)
            MyBase.New()

            _diagramData = diagramDataIn
            _world = parentIn
            _background = xbackgroundIn

            ' _background and _world must both be set first: the corner points come from
            ' XDataNodeItemBackground, which reads _background, and each corner constructor reads
            ' the grid through ParentWorld.
            _cornerA = New BackgroundCornerNode(diagramDataIn, Me, XDataNodeItemBackground.Start)
            _cornerB = New BackgroundCornerNode(diagramDataIn, Me, XDataNodeItemBackground.[End])
        End Sub
        ''' <summary>
        ''' The background owns its corners and disposes them; each corner's own flag turns any
        ''' later Dispose of the same corner into a no-op.
        ''' </summary>
        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _world = Nothing
            _background = Nothing

            If _cornerA IsNot Nothing Then
                _cornerA.Dispose()
            End If
            _cornerA = Nothing
            If _cornerB IsNot Nothing Then
                _cornerB.Dispose()
            End If
            _cornerB = Nothing
        End Sub

        Protected Overrides Sub OnRebuilt()
        End Sub

        ''' <summary>
        ''' Fires each corner's event without running the corners' own Recalculate; this comes after
        ''' the background's event, so corner listeners see positions already separated by
        ''' OnPreRaise.
        ''' </summary>
        Protected Overrides Sub OnRecalculated()
            _cornerA.RaiseRebuildEvent()
            _cornerB.RaiseRebuildEvent()
        End Sub

        Protected Overrides Sub OnPreRaise()

            ' Keeps the two corners from sitting on one point: when their distance is exactly 0,
            ' corner A's raw value moves 1 along x, e.g. A and B both at (20,30,0) leaves B and
            ' sets A to (21,30,0). The test reads Value, the shift writes RawValue, and a distance
            ' such as 0.001 is left alone.
            If (_cornerB.Position.Value - CornerNodeA.Position.Value).Length() = 0 Then
                With CornerNodeA.Position
                    .RawValue = .RawValue + New Vector3D(1, 0, 0)
                End With
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One corner of a background; its PositionVector is built from the grid of the sheet that owns
    ''' the parent background.
    ''' </summary>
    Public Class BackgroundCornerNode
        Inherits DiagramNode

        Private _diagramData As DiagramContext
        Private _parentBackground As BackgroundNode
        Private _metaVector As Framework.DataModel.Types.MetaVector

        Private _position As PositionVector

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _parentBackground
            End Get
        End Property

        Public ReadOnly Property ParentBackground As BackgroundNode
            Get
                Return _parentBackground
            End Get
        End Property

        Public ReadOnly Property Position As PositionVector
            Get
                Return _position
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemBackgroundNode As Framework.DataModel.Types.MetaVector
            Get
                Return _metaVector
            End Get
        End Property


        Public Sub New(diagramDataIn As DiagramContext, parentIn As BackgroundNode, xpositionIn As Framework.DataModel.Types.MetaVector)
            MyBase.New()

            _diagramData = diagramDataIn
            _metaVector = xpositionIn
            _parentBackground = parentIn
            _position = New PositionVector(_metaVector, ParentBackground.ParentWorld.Grid)
        End Sub
        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing

            _position = Nothing

            _metaVector = Nothing

            _parentBackground = Nothing
        End Sub

        ''' <summary>
        ''' Re-raises the background's event, which runs BackgroundNode.OnPreRaise first, so a
        ''' corner rebuilt onto the other corner is nudged apart before listeners redraw.
        ''' </summary>
        Protected Overrides Sub OnRebuilt()
            Parent.RaiseRebuildEvent()
        End Sub

        Protected Overrides Sub OnRecalculated()

        End Sub

        Protected Overrides Sub OnPreRaise()

        End Sub
    End Class


    ''' <summary>
    ''' Node for a compass with a center and a top point; the center is held directly as a
    ''' PositionVector, the top as a child CompassTopNode.
    ''' </summary>
    Public Class CompassNode
        Inherits DiagramNode
        Private _diagramData As DiagramContext
        Private _world As DiagramSheet
        Private _compass As ICompass
        Private _topNode As CompassTopNode
        Private _position As PositionVector


        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _world
            End Get
        End Property

        Public ReadOnly Property ParentWorld As DiagramSheet
            Get
                Return _world
            End Get
        End Property

        Public ReadOnly Property CompassTopNode As CompassTopNode
            Get
                Return _topNode
            End Get
        End Property

        Public ReadOnly Property Position As PositionVector ' Compass-center
            Get
                Return _position
            End Get
        End Property


        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _compass
            End Get
        End Property
        Public ReadOnly Property XDataNodeItemCompass As ICompass
            Get
                Return _compass
            End Get
        End Property


        Public Sub New(diagramDataIn As DiagramContext, parentIn As DiagramSheet, xcompassIn As ICompass)
            MyBase.New()


            _diagramData = diagramDataIn
            _world = parentIn
            _compass = xcompassIn

            ' _world is set before both the center position and the top node, since each builds a
            ' PositionVector from the sheet's Grid, the top node reaching it through
            ' ParentCompass.
            _position = New PositionVector(XDataNodeItemCompass.Center, ParentWorld.Grid)

            _topNode = New DiagramNodes.CompassTopNode(diagramDataIn, Me, XDataNodeItemCompass.Top)
        End Sub
        ''' <summary>
        ''' Disposes the top node it owns; the center position is only dropped.
        ''' </summary>
        Protected Overrides Sub OnDisposing()

            _diagramData = Nothing
            _world = Nothing
            _compass = Nothing

            _position = Nothing

            If _topNode IsNot Nothing Then
                _topNode.Dispose()
            End If
            _topNode = Nothing
        End Sub
        Protected Overrides Sub OnRebuilt()

        End Sub

        ''' <summary>
        ''' Keeps the top point at least 10 units from the center so the center-to-top direction can
        ''' be taken; distances of 10 or more are left untouched.
        ''' </summary>
        Protected Overrides Sub OnRecalculated()

            Dim topDistance As Double = (Position.Value - _topNode.Position.Value).Length()

            'FORCE DISTANCE BETWEEN NODES
            If topDistance < 10 Then
                ' A zero gap has no direction to scale, so the top is placed straight up, 10 units
                ' along y from the center.
                If topDistance = 0 Then

                    _topNode.Position.RawValue = Position.RawValue + New Vector3D(0, 10, 0)

                Else

                    ' Otherwise the top is pushed out along its current direction to exactly 10:
                    ' center (0,0,0) and top (3,4,0) give distance 5, unit direction (0.6,0.8,0)
                    ' and new top (6,8,0). The distance test uses Value, the direction and new
                    ' point use RawValue.
                    _topNode.Position.RawValue =
                    (Position.RawValue + (CompassTopNode.Position.RawValue - Position.RawValue).Normalized() * 10)
                End If
            End If
            ' Runs on every compass recalculation, corrected or not; the compass's own event has
            ' already fired, so only the top node's listeners hear a moved point in this call.
            _topNode.Recalculate()

        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub
    End Class

    ''' <summary>
    ''' Top point of a compass; its PositionVector uses the grid of the compass's sheet.
    ''' </summary>
    Public Class CompassTopNode
        Inherits DiagramNode
        Private _diagramData As DiagramContext
        Private _parentCompass As CompassNode
        Private _metaVector As Framework.DataModel.Types.MetaVector
        Private _position As PositionVector


        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _parentCompass
            End Get
        End Property

        Public ReadOnly Property ParentCompass As CompassNode
            Get
                Return _parentCompass
            End Get
        End Property


        Public ReadOnly Property Position As PositionVector
            Get
                Return _position
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemCompassNode As Framework.DataModel.Types.MetaVector
            Get
                Return _metaVector
            End Get
        End Property

        Public Sub New(diagramDataIn As DiagramContext, parentIn As CompassNode, xpositionIn As Framework.DataModel.Types.MetaVector)
            MyBase.New()

            _diagramData = diagramDataIn
            _parentCompass = parentIn
            _metaVector = xpositionIn
            _position = New PositionVector(XDataNodeItemCompassNode, ParentCompass.ParentWorld.Grid)

        End Sub
        Protected Overrides Sub OnDisposing()

            _diagramData = Nothing
            _parentCompass = Nothing
            _metaVector = Nothing
            _position = Nothing
        End Sub
        ''' <summary>
        ''' Re-raising the compass event does not run CompassNode.OnRecalculated, so the 10-unit
        ''' minimum is enforced only when the compass itself is recalculated.
        ''' </summary>
        Protected Overrides Sub OnRebuilt()
            Parent.RaiseRebuildEvent()
        End Sub

        Protected Overrides Sub OnRecalculated()

        End Sub

        Protected Overrides Sub OnPreRaise()

        End Sub

    End Class


    ''' <summary>
    ''' Grid parameters for a sheet, a spacing of 5 anchored at SizeMin, plus snapping of points
    ''' onto that grid; its hooks do nothing.
    ''' </summary>
    Public Class GridSettings
        Inherits DiagramNode


        Private _diagramData As DiagramContext
        Private _world As DiagramSheet

        Dim _sizeMin As Vector3D
        Dim _sizeMax As Vector3D

        Private _spacing As Double

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _world
            End Get
        End Property


        Public ReadOnly Property ParentWorld As DiagramSheet
            Get
                Return _world
            End Get
        End Property


        Public ReadOnly Property SizeMin As Vector3D
            Get
                Return _sizeMin
            End Get
        End Property
        Public ReadOnly Property SizeMax As Vector3D
            Get
                Return _sizeMax
            End Get
        End Property

        Public ReadOnly Property Spacing As Double
            Get
                Return _spacing
            End Get
        End Property

        ''' <summary>
        ''' Public field, not a property; it gates snapping only for calls that leave applyGridFine
        ''' at True.
        ''' </summary>
        Public SnapEnabled As Boolean = False
        ''' <summary>
        ''' Snaps when SnapEnabled is on, or always when a caller passes applyGridFine False;
        ''' otherwise the point returns unchanged. Only x and y move, z is kept.
        ''' </summary>
        Public Function Snap(point As Vector3D, Optional applyGridFine As Boolean = True) As Vector3D
            If Not applyGridFine OrElse SnapEnabled Then
                ' CInt rounds to the nearest step, halves to the even step: with SizeMin.x -100
                ' and spacing 5, x 12 gives 22.4, step 22, result 10; x 17.5 gives 23.5, step 24,
                ' result 20; x 12.5 gives 22.5, step 22, result 10. Points beyond SizeMax are not
                ' clamped, and a quotient outside Integer range makes CInt throw
                ' OverflowException.
                Dim xSteps As Integer = CInt((point.x - SizeMin.x) / Spacing)
                Dim xVal As Double = SizeMin.x + Spacing * CDbl(xSteps)
                Dim ySteps As Integer = CInt((point.y - SizeMin.y) / Spacing)
                Dim yVal As Double = SizeMin.y + Spacing * CDbl(ySteps)
                Return New Vector3D(xVal, yVal, point.z)
            Else
                Return point
            End If
        End Function

        ''' <summary>
        ''' Grid settings stand for no model object, so asking for one throws rather than returning
        ''' Nothing as corner nodes do.
        ''' </summary>
        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        ''' <summary>
        ''' Spacing and both bounds are set only here and exposed read-only.
        ''' </summary>
        Public Sub New(diagramDataIn As DiagramContext, parentIn As DiagramSheet)
            MyBase.New()

            _diagramData = diagramDataIn
            _world = parentIn
            _spacing = 5.0

            _sizeMin = New Vector3D(-100, -100, -100)
            _sizeMax = New Vector3D(100, 100, 100)

        End Sub
        Protected Overrides Sub OnDisposing()

            _diagramData = Nothing
            _world = Nothing

        End Sub
        Protected Overrides Sub OnRebuilt()

        End Sub
        Protected Overrides Sub OnRecalculated()

        End Sub
        Protected Overrides Sub OnPreRaise()

        End Sub

    End Class


    ''' <summary>
    ''' Node for a label spanning two corner nodes, built in the same order as BackgroundNode.
    ''' </summary>
    Public Class LabelNode
        Inherits DiagramNode


        Private _diagramData As DiagramContext
        Private _world As DiagramSheet
        Private _label As ILabel
        Private _nodeA As LabelCornerNode
        Private _nodeB As LabelCornerNode


        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _world
            End Get
        End Property

        Public ReadOnly Property ParentWorld As DiagramSheet
            Get
                Return _world
            End Get
        End Property

        Public ReadOnly Property NodeA As LabelCornerNode
            Get
                Return _nodeA
            End Get
        End Property

        Public ReadOnly Property NodeB As LabelCornerNode
            Get
                Return _nodeB
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _label
            End Get
        End Property
        Public ReadOnly Property XDataNodeItemLabel As ILabel
            Get
                Return _label
            End Get
        End Property


        Public Sub New(diagramDataIn As DiagramContext, parentIn As DiagramSheet, xlabelIn As ILabel)
            MyBase.New()

            _diagramData = diagramDataIn
            _world = parentIn
            _label = xlabelIn

            _nodeA = New LabelCornerNode(diagramDataIn, Me, XDataNodeItemLabel.Start)
            _nodeB = New LabelCornerNode(diagramDataIn, Me, XDataNodeItemLabel.[End])
        End Sub
        Protected Overrides Sub OnDisposing()

            _diagramData = Nothing
            _world = Nothing

            _label = Nothing

            If _nodeA IsNot Nothing Then
                _nodeA.Dispose()
            End If
            _nodeA = Nothing
            If _nodeB IsNot Nothing Then
                _nodeB.Dispose()
            End If
            _nodeB = Nothing
        End Sub
        Protected Overrides Sub OnRebuilt()

        End Sub

        ''' <summary>
        ''' Unlike BackgroundNode, calls each corner's full Recalculate, so the corners'
        ''' OnRecalculated hooks run as well as their events.
        ''' </summary>
        Protected Overrides Sub OnRecalculated()
            _nodeA.Recalculate()
            _nodeB.Recalculate()
        End Sub

        Protected Overrides Sub OnPreRaise()

            ' Same zero-gap rule as the background: if both corners read the same Value, A's
            ' RawValue shifts by (1,0,0).
            If (_nodeB.Position.Value - NodeA.Position.Value).Length() = 0 Then
                With NodeA.Position
                    .RawValue = .RawValue + New Vector3D(1, 0, 0)
                End With
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One corner of a label; its PositionVector uses the grid of the label's sheet.
    ''' </summary>
    Public Class LabelCornerNode
        Inherits DiagramNode


        Private _diagramData As DiagramContext
        Private _parentLabel As LabelNode
        Private _metaVector As Framework.DataModel.Types.MetaVector
        Private _position As PositionVector

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _parentLabel
            End Get
        End Property

        Public ReadOnly Property ParentLabel As LabelNode
            Get
                Return _parentLabel
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemLabelNode As Framework.DataModel.Types.MetaVector
            Get
                Return _metaVector
            End Get
        End Property

        Public ReadOnly Property Position As PositionVector
            Get
                Return _position
            End Get
        End Property

        Public Sub New(diagramDataIn As DiagramContext, parentIn As LabelNode, xpositionIn As Framework.DataModel.Types.MetaVector)
            MyBase.New()

            _diagramData = diagramDataIn
            _parentLabel = parentIn
            _metaVector = xpositionIn
            _position = New PositionVector(_metaVector, ParentLabel.ParentWorld.Grid)

        End Sub

        Protected Overrides Sub OnDisposing()

            _diagramData = Nothing
            _parentLabel = Nothing
            _metaVector = Nothing


            _position = Nothing
        End Sub
        ''' <summary>
        ''' Announces the change through the parent label, whose OnPreRaise separates coincident
        ''' corners first.
        ''' </summary>
        Protected Overrides Sub OnRebuilt()
            Parent.RaiseRebuildEvent()
        End Sub

        Protected Overrides Sub OnRecalculated()

        End Sub

        Protected Overrides Sub OnPreRaise()

        End Sub

    End Class


    ''' <summary>
    ''' Shared state for one diagram: a subclass supplies the data file, options, current sheet and
    ''' managers, while this base keeps the bitmap cache and the change-notification sequence.
    ''' </summary>
    Public MustInherit Class DiagramContext
        ''' <summary>
        ''' hard tells handlers whether the sheet was replaced.
        ''' </summary>
        Public Delegate Sub DiagramDataChangedHandler(hard As Boolean, sender As Object)

        MustOverride ReadOnly Property DataFile As Framework.DataFileNS.DataFile
        MustOverride ReadOnly Property GraphicsOptionsFile As OverlaySettings
        MustOverride ReadOnly Property World As DiagramSheet
        MustOverride ReadOnly Property ViewManager As Framework.Netcon.ViewsManager
        MustOverride ReadOnly Property ShapesManager As RouteDrawing.RouteRenderer
        MustOverride Sub ResetWorld()

        Public Event DiagramDataChanged As DiagramDataChangedHandler
        ''' <summary>
        ''' Belongs to the context, not the sheet, so pictures survive hard resets until
        ''' ClearBitmapCache.
        ''' </summary>
        Private _pictureCache As New Dictionary(Of String, Bitmap)
        ''' <summary>
        ''' Default property, so a context can be indexed directly as context(description, image).
        ''' The key combines the description and the image path. A failed load throws before
        ''' anything is cached.
        ''' </summary>
        Default Public ReadOnly Property GetPicture(description As String, image As String) As Bitmap
            Get
                ' The null character keeps different splits apart: ("ab","c") and ("a","bc") give
                ' different keys, as long as neither string holds a null character; the same image
                ' under two descriptions is loaded twice.
                Dim key As String = description & vbNullChar & image
                If _pictureCache.ContainsKey(key) Then
                    Return _pictureCache(key)
                Else
                    ' The cache keeps ownership: every later lookup of this key returns this same
                    ' instance, so callers must not dispose it.
                    Dim bitmap As Bitmap = FileIo.LoadBitmap(image)
                    _pictureCache.Add(key, bitmap)
                    Return bitmap
                End If
            End Get
        End Property

        ''' <summary>
        ''' Forgets every entry; the next lookup of any key loads the file again through
        ''' FileIo.LoadBitmap.
        ''' </summary>
        Public Sub ClearBitmapCache()
            _pictureCache.Clear()
        End Sub

        ''' <summary>
        ''' Overridable so subclasses can extend it; the base part disposes only the current sheet.
        ''' </summary>
        Public Overridable Sub Dispose()
            World.Dispose()
        End Sub

        ''' <summary>
        ''' A hard change replaces the sheet through ResetWorld; in both cases the sheet World then
        ''' returns is recalculated, listeners are told, and the status is reset.
        ''' </summary>
        Public Sub NotifyChanged(hard As Boolean, sender As Object)

            Dim oldWorld As DiagramSheet = Nothing
            If hard Then
                ' The old sheet is captured before ResetWorld and disposed only after the event,
                ' so handlers can still read it while they switch to the new one.
                oldWorld = World

                ResetWorld()

            End If

            ' World is read after ResetWorld, so on a hard change the replacement sheet is
            ' recalculated before listeners hear of it.
            World.Recalculate()
            RaiseEvent DiagramDataChanged(hard, Me)

            If oldWorld IsNot Nothing Then
                oldWorld.Dispose()
            End If

            AppState.StatusManager.ResetStatus()

        End Sub


    End Class

End Namespace
