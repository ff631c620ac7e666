' Holds the "Advanced" settings group of a traffic stream modelling node as ten child data nodes:
' initial queue, vehicle-in-service choices, random parameter, cycle time control, and analysis
' and demand set selections. The constructors build each child with this object as owner, and the
' default constructor also sets starting values on the first eight. Merge pairs the cloning
' constructor with AddChild to produce a filled copy under another parent. WriteXml loads values
' from child XML elements, and WriteText writes the same element names inside an <Advanced> block,
' so the output of one can be read back by the other. Change events from every child are passed up
' through DataChangedEvent, and Dispose releases the children and the parent link.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
    Public Class TrafficStreamModellingAdvanced
        Implements IDisposable
        Implements IModelObject
#Region "TRANSYT Events"
        ''' <summary>
        ''' Raised only from ReportDataChange when any of the ten child nodes raises its own change
        ''' event; this object never raises it for itself.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "TRANSYT Parent"
        ''' <summary>
        ''' Set once by a constructor and cleared to Nothing by Dispose(True), after which both
        ''' Parent properties return Nothing.
        ''' </summary>
        Private m_Parent As TrafficStreamModelling
        Public ReadOnly Property Parent() As TrafficStreamModelling
            Get
                Return m_Parent
            End Get
        End Property
        ''' <summary>
        ''' Returns the same parent reference as Parent, typed as IModelObject for the hierarchy
        ''' interface.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property
#End Region

#Region "TRANSYT schema"
        ''' <summary>
        ''' Either the "Advanced" child of the parent's schema or, for a clone, the source object's
        ''' schema; WriteText passes it to the permission check.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property
#End Region

#Region "TRANSYT Identifier"

#End Region

#Region "TRANSYT Variables"

        ''' <summary>
        ''' Every child field is declared WithEvents so the Handles clause on ReportDataChange
        ''' subscribes to its DataChangedEvent; assigning a new instance moves the subscription, and
        ''' setting the field to Nothing in Dispose removes it.
        ''' </summary>
        Dim WithEvents _InitialQueue As ScalarNode
        ''' <summary> 
        ''' Initialising Queue
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property InitialQueue() As ScalarNode
            Get
                Return _InitialQueue
            End Get
        End Property

        Dim WithEvents _TypeOfVehicleInService As LinkVehicleInServiceSetting
        ''' <summary> 
        ''' The type of Stream data that will be entered into TRANSYT.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TypeOfVehicleInService() As LinkVehicleInServiceSetting
            Get
                Return _TypeOfVehicleInService
            End Get
        End Property

        Dim WithEvents _VehicleInService As VehicleInServiceInclusionSetting
        ''' <summary> 
        ''' Vehicles in Service that will be entered into TRANSYT
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property VehicleInService() As VehicleInServiceInclusionSetting
            Get
                Return _VehicleInService
            End Get
        End Property

        Dim WithEvents _TypeOfRandomParameter As RandomParameterSetting
        ''' <summary> 
        ''' Stream Parameter type.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TypeOfRandomParameter() As RandomParameterSetting
            Get
                Return _TypeOfRandomParameter
            End Get
        End Property

        Dim WithEvents _RandomParameter As DoubleField
        ''' <summary> 
        ''' Stream Parameter number.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property RandomParameter() As DoubleField
            Get
                Return _RandomParameter
            End Get
        End Property

        ''' <summary>
        ''' Read with ReadXml and written with WriteXml, unlike most other fields, which use
        ''' LoadFromXml and SaveToXml or ToXmlValue.
        ''' </summary>
        Dim WithEvents _AutoCycleTime As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property AutoCycleTime() As BoolDataItem
            Get
                Return _AutoCycleTime
            End Get
        End Property

        ''' <summary>
        ''' Read with ReadXml and written with GetXmlText.
        ''' </summary>
        Dim WithEvents _CycleTimeControllerStream As MetaString
        ''' <summary> 
        ''' Stream name of starting stream of group
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property CycleTimeControllerStream() As MetaString
            Get
                Return _CycleTimeControllerStream
            End Get
        End Property

        Dim WithEvents _CycleTime As IntNode
        ''' <summary> 
        ''' Stream cycle time
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property CycleTime() As IntNode
            Get
                Return _CycleTime
            End Get
        End Property

        ''' <summary>
        ''' Merged through its own AddChild rather than CopyFrom, and given no starting value in the
        ''' constructor.
        ''' </summary>
        Dim WithEvents _AnalysisSetDataGroup As SimpleDataItem
        ''' <summary> 
        ''' Analysis set to be used
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Like AnalysisSetDataGroup, merged through AddChild and left out of the constructor's
        ''' default initialisation.
        ''' </summary>
        Dim WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
        ''' <summary> 
        ''' Demand set to be used
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
            Get
                Return _DemandSetDataGroup
            End Get
        End Property

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Equivalent to calling the two-argument constructor with SetDefaults set to True.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStreamModelling)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' The parent's schema must already exist, because the "Advanced" child is read from it
        ''' before any field is created; each field is then created with this object as owner and
        ''' its element name.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStreamModelling, ByVal SetDefaults As Boolean)
            m_Parent = parentIn
            m_Schema = m_Parent.Schema.Children("Advanced")

            _InitialQueue = New ScalarNode(Me, "InitialQueue")
            _TypeOfVehicleInService = New LinkVehicleInServiceSetting(Me, "TypeOfVehicleInService")
            _VehicleInService = New VehicleInServiceInclusionSetting(Me, "VehicleInService")
            _TypeOfRandomParameter = New RandomParameterSetting(Me, "TypeOfRandomParameter")
            _RandomParameter = New DoubleField(Me, "RandomParameter")
            _AutoCycleTime = New BoolDataItem(Me, "AutoCycleTime")
            _CycleTimeControllerStream = New MetaString(Me, "CycleTimeControllerStream")
            _CycleTime = New IntNode(Me, "CycleTime")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

            ' With SetDefaults False the fields keep whatever their own constructors give them;
            ' the two data group nodes are never passed to InitializeFieldValue in either case.
            If SetDefaults = True Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TypeOfVehicleInService)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleInService)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TypeOfRandomParameter)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomParameter)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoCycleTime)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTimeControllerStream)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTime)

            End If
        End Sub
        ''' <summary>
        ''' Copies structure only: each new field reuses the schema of the matching field in
        ''' itemToClone, but no values are copied, and parentIn's schema is not consulted. Merge
        ''' follows this with AddChild to fill in the values.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStreamModelling, ByVal itemToClone As TrafficStreamModellingAdvanced)
            m_Parent = parentIn
            m_Schema = itemToClone.Schema

            _InitialQueue = New ScalarNode(Me, itemToClone._InitialQueue.Schema)
            _TypeOfVehicleInService = New LinkVehicleInServiceSetting(Me, itemToClone._TypeOfVehicleInService.Schema)
            _VehicleInService = New VehicleInServiceInclusionSetting(Me, itemToClone._VehicleInService.Schema)
            _TypeOfRandomParameter = New RandomParameterSetting(Me, itemToClone._TypeOfRandomParameter.Schema)
            _RandomParameter = New DoubleField(Me, itemToClone._RandomParameter.Schema)
            _AutoCycleTime = New BoolDataItem(Me, itemToClone._AutoCycleTime.Schema)
            _CycleTimeControllerStream = New MetaString(Me, itemToClone._CycleTimeControllerStream.Schema)
            _CycleTime = New IntNode(Me, itemToClone._CycleTime.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)

        End Sub
#End Region

#Region "Dispose"
        ''' <summary>
        ''' Set to True by Dispose(Boolean) even when disposing is False, so any later call skips
        ''' the release block.
        ''' </summary>
        Private m_isDisposed As Boolean = False
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Guarded by m_isDisposed, so a second call does nothing. Each field is disposed and then
        ''' set to Nothing, which also removes its WithEvents subscription; afterwards any method
        ''' that touches a field would dereference Nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If (Not m_isDisposed) Then
                If (disposing) Then
                    _InitialQueue.Dispose()
                    _InitialQueue = Nothing
                    _TypeOfVehicleInService.Dispose()
                    _TypeOfVehicleInService = Nothing
                    _VehicleInService.Dispose()
                    _VehicleInService = Nothing
                    _TypeOfRandomParameter.Dispose()
                    _TypeOfRandomParameter = Nothing
                    _RandomParameter.Dispose()
                    _RandomParameter = Nothing
                    _AutoCycleTime.Dispose()
                    _AutoCycleTime = Nothing
                    _CycleTimeControllerStream.Dispose()
                    _CycleTimeControllerStream = Nothing
                    _CycleTime.Dispose()
                    _CycleTime = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _DemandSetDataGroup.Dispose()
                    _DemandSetDataGroup = Nothing
                    m_Parent = Nothing
                End If
            End If
            m_isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Tells the runtime not to run a finaliser for this object, since cleanup has already
            ' run.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Clone"
        ''' <summary>
        ''' Builds a copy of this object under parentIn in two steps: the cloning constructor
        ''' creates empty fields with matching schemas, then AddChild copies every value from Me.
        ''' The order matters because AddChild writes into fields that must already exist. parentIn
        ''' must be a TrafficStreamModelling, or DirectCast throws InvalidCastException.
        ''' </summary>
        Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim DataTo As TrafficStreamModelling = DirectCast(parentIn, TrafficStreamModelling)
            Dim ToItem As New TrafficStreamModellingAdvanced(DataTo, Me)
            ToItem.AddChild(Me)
            Return ToItem
        End Function

        ''' <summary>
        ''' Copies values from another instance field by field. The eight settings use CopyFrom,
        ''' while the two data groups use their own AddChild. otherData must be a
        ''' TrafficStreamModellingAdvanced, and neither object may be disposed, because each line
        ''' dereferences fields on both sides.
        ''' </summary>
        Sub AddChild(ByVal otherData As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim itemToClone As TrafficStreamModellingAdvanced = DirectCast(otherData, TrafficStreamModellingAdvanced)
            _InitialQueue.CopyFrom(itemToClone._InitialQueue)
            _TypeOfVehicleInService.CopyFrom(itemToClone._TypeOfVehicleInService)
            _VehicleInService.CopyFrom(itemToClone._VehicleInService)
            _TypeOfRandomParameter.CopyFrom(itemToClone._TypeOfRandomParameter)
            _RandomParameter.CopyFrom(itemToClone._RandomParameter)
            _AutoCycleTime.CopyFrom(itemToClone._AutoCycleTime)
            _CycleTimeControllerStream.CopyFrom(itemToClone._CycleTimeControllerStream)
            _CycleTime.CopyFrom(itemToClone._CycleTime)
            _AnalysisSetDataGroup.AddChild(itemToClone._AnalysisSetDataGroup)
            _DemandSetDataGroup.AddChild(itemToClone._DemandSetDataGroup)

        End Sub

#End Region

#Region "Serialisation"
        ''' <summary>
        ''' Loads values from node: each child element is found by name with SelectSingleNode
        ''' relative to node. A missing element leaves that field unchanged, so partial XML only
        ''' overwrites the values it contains.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            Dim nodeOfInterest As XmlNode

            nodeOfInterest = node.SelectSingleNode("InitialQueue")
            If nodeOfInterest IsNot Nothing Then
                _InitialQueue.LoadFromXml(nodeOfInterest)
            End If

            nodeOfInterest = node.SelectSingleNode("TypeOfVehicleInService")
            If nodeOfInterest IsNot Nothing Then
                _TypeOfVehicleInService.LoadFromXml(nodeOfInterest)
            End If

            nodeOfInterest = node.SelectSingleNode("VehicleInService")
            If nodeOfInterest IsNot Nothing Then
                _VehicleInService.LoadFromXml(nodeOfInterest)
            End If

            nodeOfInterest = node.SelectSingleNode("TypeOfRandomParameter")
            If nodeOfInterest IsNot Nothing Then
                _TypeOfRandomParameter.LoadFromXml(nodeOfInterest)
            End If

            nodeOfInterest = node.SelectSingleNode("RandomParameter")
            If nodeOfInterest IsNot Nothing Then
                _RandomParameter.LoadFromXml(nodeOfInterest)
            End If

            ' This field, CycleTimeControllerStream and the two data groups are read with ReadXml,
            ' and the rest with LoadFromXml, matching the read calls to the node types declared
            ' above.
            nodeOfInterest = node.SelectSingleNode("AutoCycleTime")
            If nodeOfInterest IsNot Nothing Then
                _AutoCycleTime.ReadXml(nodeOfInterest)
            End If

            nodeOfInterest = node.SelectSingleNode("CycleTimeControllerStream")
            If nodeOfInterest IsNot Nothing Then
                _CycleTimeControllerStream.ReadXml(nodeOfInterest)
            End If

            nodeOfInterest = node.SelectSingleNode("CycleTime")
            If nodeOfInterest IsNot Nothing Then
                _CycleTime.LoadFromXml(nodeOfInterest)
            End If

            nodeOfInterest = node.SelectSingleNode("AnalysisSetDataGroup")
            If nodeOfInterest IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(nodeOfInterest)
            End If

            nodeOfInterest = node.SelectSingleNode("DemandSetDataGroup")
            If nodeOfInterest IsNot Nothing Then
                _DemandSetDataGroup.ReadXml(nodeOfInterest)
            End If

        End Sub

        ''' <summary>
        ''' Writes nothing at all, not even an empty block, when IsSchemaPermitted rejects this
        ''' object's schema. The block tags use WriteLine, but the child elements use Write, so all
        ''' ten appear on one line between them.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
                streamWriter.WriteLine("<Advanced>")     ' Start data block

                Dim strDataToWrite As String
                strDataToWrite = _InitialQueue.ToXmlValue()
                ' An empty value becomes a self-closing tag: ToXmlValue returning "" writes
                ' <InitialQueue/>, while "5" writes <InitialQueue>5</InitialQueue>. The value is
                ' inserted exactly as returned.
                If strDataToWrite = "" Then
                    streamWriter.Write("<InitialQueue/>")
                Else
                    streamWriter.Write("<InitialQueue>" & strDataToWrite & "</InitialQueue>")
                End If

                ' The three settings fields serialise with SaveToXml, while InitialQueue and
                ' RandomParameter use ToXmlValue.
                strDataToWrite = _TypeOfVehicleInService.SaveToXml()
                If strDataToWrite = "" Then
                    streamWriter.Write("<TypeOfVehicleInService/>")
                Else
                    streamWriter.Write("<TypeOfVehicleInService>" & strDataToWrite & "</TypeOfVehicleInService>")
                End If

                strDataToWrite = _VehicleInService.SaveToXml()
                If strDataToWrite = "" Then
                    streamWriter.Write("<VehicleInService/>")
                Else
                    streamWriter.Write("<VehicleInService>" & strDataToWrite & "</VehicleInService>")
                End If

                strDataToWrite = _TypeOfRandomParameter.SaveToXml()
                If strDataToWrite = "" Then
                    streamWriter.Write("<TypeOfRandomParameter/>")
                Else
                    streamWriter.Write("<TypeOfRandomParameter>" & strDataToWrite & "</TypeOfRandomParameter>")
                End If

                strDataToWrite = _RandomParameter.ToXmlValue()
                If strDataToWrite = "" Then
                    streamWriter.Write("<RandomParameter/>")
                Else
                    streamWriter.Write("<RandomParameter>" & strDataToWrite & "</RandomParameter>")
                End If

                ' The bool node's WriteXml returns its text here rather than writing to a stream.
                strDataToWrite = _AutoCycleTime.WriteXml()
                If strDataToWrite = "" Then
                    streamWriter.Write("<AutoCycleTime/>")
                Else
                    streamWriter.Write("<AutoCycleTime>" & strDataToWrite & "</AutoCycleTime>")
                End If

                ' The string node and both data groups serialise with GetXmlText.
                strDataToWrite = _CycleTimeControllerStream.GetXmlText()
                If strDataToWrite = "" Then
                    streamWriter.Write("<CycleTimeControllerStream/>")
                Else
                    streamWriter.Write("<CycleTimeControllerStream>" & strDataToWrite & "</CycleTimeControllerStream>")
                End If

                strDataToWrite = _CycleTime.SaveToXml()
                If strDataToWrite = "" Then
                    streamWriter.Write("<CycleTime/>")
                Else
                    streamWriter.Write("<CycleTime>" & strDataToWrite & "</CycleTime>")
                End If

                strDataToWrite = _AnalysisSetDataGroup.GetXmlText()
                If strDataToWrite = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & strDataToWrite & "</AnalysisSetDataGroup>")
                End If

                ' Written last; element order here matches the order WriteXml reads, though
                ' WriteXml looks up each element by name and does not rely on order.
                strDataToWrite = _DemandSetDataGroup.GetXmlText()
                If strDataToWrite = "" Then
                    streamWriter.Write("<DemandSetDataGroup/>")
                Else
                    streamWriter.Write("<DemandSetDataGroup>" & strDataToWrite & "</DemandSetDataGroup>")
                End If


                ' This WriteLine also ends the single line that holds all the child elements.
                streamWriter.WriteLine("</Advanced>")   ' End data block
            End If
        End Sub
#End Region

#Region "Children Data Changes"
        ''' <summary>
        ''' One handler for all ten children. It re-raises with the original sender and arguments
        ''' unchanged, so listeners above see which child node changed, not this object.
        ''' </summary>
        Private Sub ReportDataChange(sender As IHierarchyNode, data As IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _TypeOfVehicleInService.DataChangedEvent, _VehicleInService.DataChangedEvent, _TypeOfRandomParameter.DataChangedEvent, _RandomParameter.DataChangedEvent, _AutoCycleTime.DataChangedEvent, _CycleTimeControllerStream.DataChangedEvent, _CycleTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, data)
        End Sub

#End Region


    End Class

End Namespace
