' Holds one vehicle summary result set under a NormalResults parent as twelve typed field objects,
' each created with this object as owner and a name that doubles as its XML element name. Values
' arrive through the constructors, through AddChild copying from another summary, or through
' WriteXml loading matching child elements of an XML node, and WriteText emits them as one
' VehicleSummary element. Merge pairs the clone constructor with AddChild to produce a copy under
' a new parent. Change events from all twelve fields go through one handler and are re-raised as
' this object's DataChangedEvent, and Dispose releases every field and the parent link.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities
Namespace TransytResults
''' <summary>
''' The interface members of IResultsVehicleSummary are served by the read-only properties below,
''' and each returns the live field object, so callers change a value through that object rather
''' than by replacing it.
''' </summary>
Public Class NormalVehicleSummary
    Implements IDisposable,
               Core.IModelObject,
               TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary
    ''' <summary>
    ''' Raised only by itemChangedHandler, and the node it passes is the child field that changed,
    ''' not this summary.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Not ReadOnly because Dispose clears it to Nothing, after which Parent returns Nothing.
    ''' </summary>
    Private m_parent As TransytResults.NormalResults
    ''' <summary>
    ''' In the normal constructor this is looked up by name from the parent's schema, while the
    ''' clone constructor takes it from the source item; WriteText passes it to the permission
    ''' check.
    ''' </summary>
    Private ReadOnly m_schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Set by Dispose(Boolean) on every call, including when disposing is False, so a second
    ''' Dispose does nothing.
    ''' </summary>
    Private m_isDisposed As Boolean
    Public ReadOnly Property Parent() As TransytResults.NormalResults
        Get
            Parent = m_parent
        End Get
    End Property
    ''' <summary>
    ''' Private explicit implementation, so the parent is visible as an IModelObject only through
    ''' the IHierarchyNode interface.
    ''' </summary>
    Private ReadOnly Property _Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            _Parent = m_parent
        End Get
    End Property
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Schema = m_schema
        End Get
    End Property
    ''' <summary>
    ''' Each backing field is declared WithEvents, so assigning it in a constructor hooks
    ''' itemChangedHandler and setting it to Nothing in Dispose unhooks it.
    ''' </summary>
    Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)> Public ReadOnly Property SignalledLoS() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.SignalledLoS
        Get
            SignalledLoS = _SignalledLoS
        End Get
    End Property
    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.DegreeOfSaturation
        Get
            DegreeOfSaturation = _DegreeOfSaturation
        End Get
    End Property
    Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PracticalReserveCapacity
        Get
            PracticalReserveCapacity = _PracticalReserveCapacity
        End Get
    End Property
    Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedFlowEnteringLTS
        Get
            CalculatedFlowEnteringLTS = _CalculatedFlowEnteringLTS
        End Get
    End Property
    Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedSatFlow
        Get
            CalculatedSatFlow = _CalculatedSatFlow
        End Get
    End Property
    Private WithEvents _ActualGreen As DataTypes.DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.ActualGreen
        Get
            ActualGreen = _ActualGreen
        End Get
    End Property
    Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem

    <CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanDelayPerPCU
        Get
            MeanDelayPerPCU = _MeanDelayPerPCU
        End Get
    End Property
    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode

    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanMaxQueue
        Get
            MeanMaxQueue = _MeanMaxQueue
        End Get
    End Property
    Private WithEvents _UtilisedStorage As DataTypes.DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property UtilisedStorage() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.UtilisedStorage
        Get
            UtilisedStorage = _UtilisedStorage
        End Get
    End Property
    Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfDelay
        Get
            WeightedCostOfDelay = _WeightedCostOfDelay
        End Get
    End Property
    Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfStops
        Get
            WeightedCostOfStops = _WeightedCostOfStops
        End Get
    End Property
    Private WithEvents _PerformanceIndex As DataTypes.DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PerformanceIndex
        Get
            PerformanceIndex = _PerformanceIndex
        End Get
    End Property


    ''' <summary>
    ''' Delegates with SetDefaults True, so every field is passed to InitializeFieldValue.
    ''' </summary>
    Public Sub New(parentIn As TransytResults.NormalResults)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' Throws NullReferenceException when parentIn is Nothing, because the parent's schema is read
    ''' before any field exists.
    ''' </summary>
    Public Sub New(parentIn As TransytResults.NormalResults, SetDefaults As Boolean)
        MyBase.New()
        m_parent = parentIn
        ' The schema comes from the parent's child entry named VehicleSummary, which must exist
        ' for the field lookups below to have a schema.
        m_schema = m_parent.Schema.Children("VehicleSummary")
        ' The name string given to each field matches the element name that WriteXml selects and
        ' WriteText writes, so renaming one side alone breaks round-tripping.
        _SignalledLoS = New Framework.DataModel.Types.MetaString(CType(Me, Core.IModelObject), "SignalledLoS")
        _DegreeOfSaturation = New DataTypes.DoubleField(CType(Me, Core.IModelObject), "DegreeOfSaturation")
        _PracticalReserveCapacity = New DataTypes.DoubleField(CType(Me, Core.IModelObject), "PracticalReserveCapacity")
        _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(CType(Me, Core.IModelObject), "CalculatedFlowEnteringLTS")
        _CalculatedSatFlow = New DataTypes.FlowPcuNode(CType(Me, Core.IModelObject), "CalculatedSatFlow")
        _ActualGreen = New DataTypes.DoubleField(CType(Me, Core.IModelObject), "ActualGreen")
        _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(CType(Me, Core.IModelObject), "MeanDelayPerPCU")
        _MeanMaxQueue = New DataTypes.ScalarNode(CType(Me, Core.IModelObject), "MeanMaxQueue")
        _UtilisedStorage = New DataTypes.DoubleField(CType(Me, Core.IModelObject), "UtilisedStorage")
        _WeightedCostOfDelay = New DataTypes.DoubleField(CType(Me, Core.IModelObject), "WeightedCostOfDelay")
        _WeightedCostOfStops = New DataTypes.DoubleField(CType(Me, Core.IModelObject), "WeightedCostOfStops")
        _PerformanceIndex = New DataTypes.DoubleField(CType(Me, Core.IModelObject), "PerformanceIndex")
        ' With SetDefaults False the fields are left exactly as their constructors made them, and
        ' InitializeFieldValue is skipped for all twelve.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
        End If
    End Sub
    ''' <summary>
    ''' Builds an empty structural copy: the fields get the source's field schemas but no values,
    ''' and Merge fills them afterwards through AddChild.
    ''' </summary>
    Public Sub New(parentIn As TransytResults.NormalResults, itemToClone As TransytResults.NormalVehicleSummary)
        MyBase.New()
        m_parent = parentIn
        ' The schema is taken from itemToClone rather than from parentIn, so the copy keeps the
        ' source's schema even when the new parent differs.
        m_schema = itemToClone.Schema
        ' Reusing each source field's Schema avoids the by-name lookup of the normal constructor;
        ' the new field is still owned by Me, not by itemToClone.
        _SignalledLoS = New Framework.DataModel.Types.MetaString(CType(Me, Core.IModelObject), itemToClone._SignalledLoS.Schema)
        _DegreeOfSaturation = New DataTypes.DoubleField(CType(Me, Core.IModelObject), itemToClone._DegreeOfSaturation.Schema)
        _PracticalReserveCapacity = New DataTypes.DoubleField(CType(Me, Core.IModelObject), itemToClone._PracticalReserveCapacity.Schema)
        _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(CType(Me, Core.IModelObject), itemToClone._CalculatedFlowEnteringLTS.Schema)
        _CalculatedSatFlow = New DataTypes.FlowPcuNode(CType(Me, Core.IModelObject), itemToClone._CalculatedSatFlow.Schema)
        _ActualGreen = New DataTypes.DoubleField(CType(Me, Core.IModelObject), itemToClone._ActualGreen.Schema)
        _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(CType(Me, Core.IModelObject), itemToClone._MeanDelayPerPCU.Schema)
        _MeanMaxQueue = New DataTypes.ScalarNode(CType(Me, Core.IModelObject), itemToClone._MeanMaxQueue.Schema)
        _UtilisedStorage = New DataTypes.DoubleField(CType(Me, Core.IModelObject), itemToClone._UtilisedStorage.Schema)
        _WeightedCostOfDelay = New DataTypes.DoubleField(CType(Me, Core.IModelObject), itemToClone._WeightedCostOfDelay.Schema)
        _WeightedCostOfStops = New DataTypes.DoubleField(CType(Me, Core.IModelObject), itemToClone._WeightedCostOfStops.Schema)
        _PerformanceIndex = New DataTypes.DoubleField(CType(Me, Core.IModelObject), itemToClone._PerformanceIndex.Schema)
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            IsDisposed = m_isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Releases the twelve fields and the parent link only when disposing is True; with False just
    ''' the flag is set.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' This guard makes repeated calls harmless, because the fields are already Nothing after
        ' the first call and calling Dispose on them again would throw.
        If Not m_isDisposed Then
            If disposing Then
                ' After this block every property returns Nothing, and AddChild, WriteXml or
                ' WriteText on this object would raise NullReferenceException.
                _SignalledLoS.Dispose()
                _SignalledLoS = Nothing
                _DegreeOfSaturation.Dispose()
                _DegreeOfSaturation = Nothing
                _PracticalReserveCapacity.Dispose()
                _PracticalReserveCapacity = Nothing
                _CalculatedFlowEnteringLTS.Dispose()
                _CalculatedFlowEnteringLTS = Nothing
                _CalculatedSatFlow.Dispose()
                _CalculatedSatFlow = Nothing
                _ActualGreen.Dispose()
                _ActualGreen = Nothing
                _MeanDelayPerPCU.Dispose()
                _MeanDelayPerPCU = Nothing
                _MeanMaxQueue.Dispose()
                _MeanMaxQueue = Nothing
                _UtilisedStorage.Dispose()
                _UtilisedStorage = Nothing
                _WeightedCostOfDelay.Dispose()
                _WeightedCostOfDelay = Nothing
                _WeightedCostOfStops.Dispose()
                _WeightedCostOfStops = Nothing
                _PerformanceIndex.Dispose()
                _PerformanceIndex = Nothing
                ' The parent is only dropped, not disposed, since this object does not release it.
                m_parent = Nothing
            End If
        End If
        ' Set outside both checks so IsDisposed reports True even after a call with disposing
        ' False.
        m_isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Called after Dispose(True) so the runtime does not finalize an object whose fields are
        ' already released.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new summary attached to parentIn whose values equal this one's; this object is
    ''' left unchanged and stays with its old parent.
    ''' </summary>
    Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Throws InvalidCastException if parentIn is not a NormalResults.
        Dim typedParent As TransytResults.NormalResults = CType(parentIn, TransytResults.NormalResults)
        ' The clone constructor gives the new item this item's schemas but no values.
        Dim newItem As TransytResults.NormalVehicleSummary = New TransytResults.NormalVehicleSummary(typedParent, Me)
        ' Copies the values into the new item, which is what makes Merge a full copy instead of an
        ' empty shell.
        newItem.AddChild(Me)
        Merge = newItem
    End Function
    ''' <summary>
    ''' Despite its name, this adds nothing to a collection. It overwrites every field of this
    ''' summary with the values of itemToCopy, which must be a NormalVehicleSummary, or the cast throws
    ''' InvalidCastException.
    ''' </summary>
    Sub AddChild(itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim typedItemToCopy As TransytResults.NormalVehicleSummary = CType(itemToCopy, TransytResults.NormalVehicleSummary)
        ' Each field copies from its same-named counterpart, so both summaries must have all
        ' twelve fields present, that is, neither may be disposed.
        _SignalledLoS.CopyFrom(typedItemToCopy._SignalledLoS)
        _DegreeOfSaturation.CopyFrom(typedItemToCopy._DegreeOfSaturation)
        _PracticalReserveCapacity.CopyFrom(typedItemToCopy._PracticalReserveCapacity)
        _CalculatedFlowEnteringLTS.CopyFrom(typedItemToCopy._CalculatedFlowEnteringLTS)
        _CalculatedSatFlow.CopyFrom(typedItemToCopy._CalculatedSatFlow)
        _ActualGreen.CopyFrom(typedItemToCopy._ActualGreen)
        _MeanDelayPerPCU.CopyFrom(typedItemToCopy._MeanDelayPerPCU)
        _MeanMaxQueue.CopyFrom(typedItemToCopy._MeanMaxQueue)
        _UtilisedStorage.CopyFrom(typedItemToCopy._UtilisedStorage)
        _WeightedCostOfDelay.CopyFrom(typedItemToCopy._WeightedCostOfDelay)
        _WeightedCostOfStops.CopyFrom(typedItemToCopy._WeightedCostOfStops)
        _PerformanceIndex.CopyFrom(typedItemToCopy._PerformanceIndex)
    End Sub
    ''' <summary>
    ''' Loads values into this summary from the child elements of node, the reverse of WriteText;
    ''' each field is looked up by its element name, and a missing element leaves that field with
    ''' whatever value it already had.
    ''' </summary>
    Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
        Dim childNode As XmlNode
        ' A bare element name in SelectSingleNode is a relative XPath, so only a direct child of
        ' node matches and the first one wins when there are duplicates.
        childNode = node.SelectSingleNode("SignalledLoS")
        If Not childNode Is Nothing Then
            ' SignalledLoS is a MetaString and is read with ReadXml, while every other field uses
            ' LoadFromXml.
            _SignalledLoS.ReadXml(childNode)
        End If
        childNode = node.SelectSingleNode("DegreeOfSaturation")
        If Not childNode Is Nothing Then
            _DegreeOfSaturation.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("PracticalReserveCapacity")
        If Not childNode Is Nothing Then
            _PracticalReserveCapacity.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("CalculatedFlowEnteringLTS")
        If Not childNode Is Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("CalculatedSatFlow")
        If Not childNode Is Nothing Then
            _CalculatedSatFlow.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("ActualGreen")
        If Not childNode Is Nothing Then
            _ActualGreen.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("MeanDelayPerPCU")
        If Not childNode Is Nothing Then
            _MeanDelayPerPCU.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("MeanMaxQueue")
        If Not childNode Is Nothing Then
            _MeanMaxQueue.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("UtilisedStorage")
        If Not childNode Is Nothing Then
            _UtilisedStorage.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("WeightedCostOfDelay")
        If Not childNode Is Nothing Then
            _WeightedCostOfDelay.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("WeightedCostOfStops")
        If Not childNode Is Nothing Then
            _WeightedCostOfStops.LoadFromXml(childNode)
        End If
        childNode = node.SelectSingleNode("PerformanceIndex")
        If Not childNode Is Nothing Then
            _PerformanceIndex.LoadFromXml(childNode)
        End If
    End Sub

    ''' <summary>
    ''' Writes this summary as an XML fragment: an opening line, then each of the twelve fields in a
    ''' fixed order with no line breaks between them, then a closing line.
    ''' </summary>
    Sub WriteText(streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
        Dim xmlStr As String
        ' When the check returns False nothing at all is written, not even an empty VehicleSummary
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
            streamWriter.WriteLine("<VehicleSummary>")
            ' The MetaString supplies its text through GetXmlText, while the numeric and flow
            ' fields below use ToXmlValue.
            xmlStr = _SignalledLoS.GetXmlText()
            ' An empty value becomes a self-closing element, so the element is always present; for
            ' example an empty result writes <SignalledLoS/>, while a value "B" writes
            ' <SignalledLoS>B</SignalledLoS>.
            If xmlStr = "" Then
                streamWriter.Write("<SignalledLoS/>")
            Else
                streamWriter.Write("<SignalledLoS>" + xmlStr + "</SignalledLoS>")
            End If
            ' The text returned is placed between the tags as it stands, so a DegreeOfSaturation
            ' value of "0.85" yields <DegreeOfSaturation>0.85</DegreeOfSaturation>.
            xmlStr = _DegreeOfSaturation.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<DegreeOfSaturation/>")
            Else
                streamWriter.Write("<DegreeOfSaturation>" + xmlStr + "</DegreeOfSaturation>")
            End If
            xmlStr = _PracticalReserveCapacity.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<PracticalReserveCapacity/>")
            Else
                streamWriter.Write("<PracticalReserveCapacity>" + xmlStr + "</PracticalReserveCapacity>")
            End If
            xmlStr = _CalculatedFlowEnteringLTS.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<CalculatedFlowEnteringLTS/>")
            Else
                streamWriter.Write("<CalculatedFlowEnteringLTS>" + xmlStr + "</CalculatedFlowEnteringLTS>")
            End If
            xmlStr = _CalculatedSatFlow.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<CalculatedSatFlow/>")
            Else
                streamWriter.Write("<CalculatedSatFlow>" + xmlStr + "</CalculatedSatFlow>")
            End If
            xmlStr = _ActualGreen.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<ActualGreen/>")
            Else
                streamWriter.Write("<ActualGreen>" + xmlStr + "</ActualGreen>")
            End If
            xmlStr = _MeanDelayPerPCU.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<MeanDelayPerPCU/>")
            Else
                streamWriter.Write("<MeanDelayPerPCU>" + xmlStr + "</MeanDelayPerPCU>")
            End If
            xmlStr = _MeanMaxQueue.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" + xmlStr + "</MeanMaxQueue>")
            End If
            xmlStr = _UtilisedStorage.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<UtilisedStorage/>")
            Else
                streamWriter.Write("<UtilisedStorage>" + xmlStr + "</UtilisedStorage>")
            End If
            xmlStr = _WeightedCostOfDelay.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<WeightedCostOfDelay/>")
            Else
                streamWriter.Write("<WeightedCostOfDelay>" + xmlStr + "</WeightedCostOfDelay>")
            End If
            xmlStr = _WeightedCostOfStops.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<WeightedCostOfStops/>")
            Else
                streamWriter.Write("<WeightedCostOfStops>" + xmlStr + "</WeightedCostOfStops>")
            End If
            xmlStr = _PerformanceIndex.ToXmlValue()
            If xmlStr = "" Then
                streamWriter.Write("<PerformanceIndex/>")
            Else
                streamWriter.Write("<PerformanceIndex>" + xmlStr + "</PerformanceIndex>")
            End If
            ' WriteLine here ends the fragment with a line break, so the next writer output starts
            ' on a fresh line.
            streamWriter.WriteLine("</VehicleSummary>")
        End If
    End Sub
    ''' <summary>
    ''' One handler serves all twelve fields and forwards the child's own node and arguments
    ''' unchanged, so listeners on this summary see which field changed rather than this object.
    ''' </summary>
    Private Sub itemChangedHandler(item As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(item, e)
    End Sub
End Class
End Namespace
