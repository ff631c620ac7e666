' A non-selectable diagram node for one arrow running from a flow info box to a destination
' location. It keeps three data item editors, for normal, bus and tram flow, and their display
' values supply the arrow's text. The direction is recalculated in OnPreRaise as a unit vector
' from the box's location to the destination. The arrow reports the box as its parent, and
' disposal drops its references to the box, the destination and the diagram data.
Imports DiagramNodes
Imports Framework.GenericClasses.Geometry
Imports ItemEditors
Imports TransytDiagram

Namespace DiagramModel

    Public Class FlowInfoArrow
        Inherits SelectableNode

#Region "Members"

        Private _diagramData As TransytDiagramData = Nothing
        Private _parentFlowInfoBox As FlowInfoBox
        Private _destinationLocation As LocalLocation
        Private _validatorNormal As DataItemEditor
        Private _validatorBus As DataItemEditor
        Private _validatorTram As DataItemEditor
        ''' <summary>
        ''' Stays Nothing until OnPreRaise first runs, so Direction is only meaningful after a
        ''' raise.
        ''' </summary>
        Private _direction As Vector3D = Nothing

#End Region

#Region "Properties"

        Public ReadOnly Property Visible As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Selectable As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _parentFlowInfoBox
            End Get
        End Property

        Public ReadOnly Property ParentFlowInfoBox As FlowInfoBox
            Get
                Return _parentFlowInfoBox
            End Get
        End Property

#End Region

        Protected Overrides Sub OnPreRaise()
            ' This is the normalised vector from the box's location to the destination. A box at
            ' (0,0,0) and a destination at (3,4,0) give (0.6,0.8,0).
            _direction = (_destinationLocation.Position.Value - ParentFlowInfoBox.DiagramObjectLocalLocation.Position.Value).Normalized()
        End Sub

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Protected Overrides Sub OnRebuilt()

        End Sub

        Protected Overrides Sub OnRecalculated()

        End Sub

        Public ReadOnly Property Direction As Vector3D
            Get
                Return _direction
            End Get
        End Property

        ''' <summary>
        ''' This is the class's default property, so arrow(kind) returns the text for one vehicle
        ''' kind. Any other value gives an empty string.
        ''' </summary>
        Default Public ReadOnly Property GetText(ByVal kind As ValidatorKind) As String
            Get
                Select Case kind
                    Case ValidatorKind.Normal
                        Return _validatorNormal.DisplayValue
                    Case ValidatorKind.Bus
                        Return _validatorBus.DisplayValue
                    Case ValidatorKind.Tram
                        Return _validatorTram.DisplayValue
                    Case ValidatorKind.Total
                        ' Total converts each display value with CInt before adding, so "12", "3"
                        ' and "0" give "15". A display value that cannot be converted to a number
                        ' makes CInt throw.
                        Return (CInt(_validatorNormal.DisplayValue) + CInt(_validatorBus.DisplayValue) + CInt(_validatorTram.DisplayValue)).ToString()
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Public Sub New(ByVal netconDataIn As TransytDiagramData, ByVal parentIn As FlowInfoBox, ByVal destinationLocationIn As LocalLocation, ByVal validatorNormalIn As DataItemEditor, ByVal validatorBusIn As DataItemEditor, ByVal validatorTramIn As DataItemEditor, ByVal isEntryIn As Boolean, ByVal uturnIn As Boolean, ByVal bypassIn As Boolean, ByVal validMovementIn As Boolean, ByVal forceUnitsIn As Boolean)
            ' The base node receives the normal-flow editor as its own item.
            MyBase.New(netconDataIn, parentIn, validatorNormalIn)

            _validatorNormal = validatorNormalIn
            _validatorBus = validatorBusIn
            _validatorTram = validatorTramIn
            _diagramData = netconDataIn
            _destinationLocation = destinationLocationIn
            _parentFlowInfoBox = parentIn
        End Sub

        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _parentFlowInfoBox = Nothing
            _destinationLocation = Nothing
        End Sub

        Public Enum ValidatorKind
            Normal = 0
            Bus = 1
            Tram = 2
            Total = 3
        End Enum

    End Class

End Namespace
