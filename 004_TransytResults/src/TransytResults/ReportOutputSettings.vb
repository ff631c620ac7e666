' Holds nineteen on/off report output flags for a report section, each a BoolDataItem owned by
' this object, and passes every flag's change event upward through DataChangedEvent. A set is
' built either from the parent's "ReportOutput" schema element, with or without default values, or
' as a copy that reuses another set's schema objects. Merge pairs that copy constructor with
' AddChild to produce a value copy under a new parent. WriteXml loads flag values from the child
' elements of an XML node, and WriteText writes them out as a ReportOutput element when the
' permission check allows it. Dispose releases every flag and the parent link, after which the
' flag properties return Nothing.
Imports System.IO
Imports System.Xml

Namespace TransytResults
Public Class ReportOutputSettings
    Implements IDisposable, Core.IModelObject

    ''' <summary>
    ''' The owning section. The defaults constructor reads its schema, and Dispose clears the field
    ''' to Nothing, after which both Parent and the interface Parent return Nothing.
    ''' </summary>
    Private parentValue As ReportSectionSettings
    ''' <summary>
    ''' Set once, in a constructor, to either the parent's "ReportOutput" child schema or the cloned
    ''' set's schema. WriteText passes it to the permission check.
    ''' </summary>
    Private ReadOnly schemaValue As SchemaModel.SchemaElement
    ''' <summary>
    ''' Declared WithEvents, so assigning an item in a constructor hooks OnItemDataChanged to its
    ''' DataChangedEvent, and setting the field to Nothing in Dispose unhooks it. The same holds for
    ''' the eighteen flag fields below.
    ''' </summary>
    Private WithEvents _ShowPedestrianCrossingResults As DataTypes.BoolDataItem
    Private WithEvents _LTSResultSummary As DataTypes.BoolDataItem
    Private WithEvents _LTSFlowsAndSignals As DataTypes.BoolDataItem
    Private WithEvents _LTSStopsAndDelay As DataTypes.BoolDataItem
    Private WithEvents _LTSQueuesAndBlocking As DataTypes.BoolDataItem
    Private WithEvents _OutputFuelConsumption As DataTypes.BoolDataItem
    Private WithEvents _LTSJourneyTimes As DataTypes.BoolDataItem
    Private WithEvents _LTSFlare As DataTypes.BoolDataItem
    Private WithEvents _IndividualAdvanced As DataTypes.BoolDataItem
    Private WithEvents _NetworkResultSummary As DataTypes.BoolDataItem
    Private WithEvents _NetworkFlowsAndSignals As DataTypes.BoolDataItem
    Private WithEvents _NetworkStopsAndDelay As DataTypes.BoolDataItem
    Private WithEvents _NetworkQueueAndBlocking As DataTypes.BoolDataItem
    Private WithEvents _NetworkFuelConsumption As DataTypes.BoolDataItem
    Private WithEvents _NetworkJourneyTimes As DataTypes.BoolDataItem
    Private WithEvents _NetworkAdvanced As DataTypes.BoolDataItem
    Private WithEvents _PointToPointJourneyTimes As DataTypes.BoolDataItem
    Private WithEvents _FinalPredictionTable As DataTypes.BoolDataItem
    Private WithEvents _CFPGraphs As DataTypes.BoolDataItem
    ''' <summary>
    ''' Becomes True on the first call to Dispose(Boolean), whether or not disposing is True. From
    ''' then on the release work is skipped.
    ''' </summary>
    Private disposedValue As Boolean

    'Implementation of IHierarchyNode
    #Region "IHierarchyNode Members"

    ''' <summary>
    ''' A typed view of the owner. ParentNode returns the same field through the interface, typed as
    ''' IModelObject.
    ''' </summary>
    Public ReadOnly Property Parent() As ReportSectionSettings
        Get
            Return parentValue
        End Get
    End Property

    ' IHierarchyNode Overrides
    Private ReadOnly Property ParentNode() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            ' Kept private and named ParentNode so it can implement IHierarchyNode.Parent
            ' alongside the public, more specific Parent property. Both return the same object.
            Return parentValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the schema chosen at construction. The backing field is ReadOnly, so the value never
    ''' changes afterward, not even after Dispose.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return schemaValue
        End Get
    End Property

    ''' <summary>
    ''' Raised only by OnItemDataChanged, once for each change event reported by any of the nineteen
    ''' flags.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ' This event is fired when data is changed in this object or any sub-objects
    Private Sub OnItemDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ShowPedestrianCrossingResults.DataChangedEvent,
            _LTSResultSummary.DataChangedEvent,
            _LTSFlowsAndSignals.DataChangedEvent,
            _LTSStopsAndDelay.DataChangedEvent,
            _LTSQueuesAndBlocking.DataChangedEvent,
            _OutputFuelConsumption.DataChangedEvent,
            _LTSJourneyTimes.DataChangedEvent,
            _LTSFlare.DataChangedEvent,
            _IndividualAdvanced.DataChangedEvent,
            _NetworkResultSummary.DataChangedEvent,
            _NetworkFlowsAndSignals.DataChangedEvent,
            _NetworkStopsAndDelay.DataChangedEvent,
            _NetworkQueueAndBlocking.DataChangedEvent,
            _NetworkFuelConsumption.DataChangedEvent,
            _NetworkJourneyTimes.DataChangedEvent,
            _NetworkAdvanced.DataChangedEvent,
            _PointToPointJourneyTimes.DataChangedEvent,
            _FinalPredictionTable.DataChangedEvent,
            _CFPGraphs.DataChangedEvent
        ' Passes the original sender and arguments through unchanged. A listener therefore sees
        ' the BoolDataItem that changed as the sender, not this settings object.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

    ''' <summary>
    ''' Every flag property carries the same CollectionItem attribute and simply returns its backing
    ''' field. That field is Nothing once the set is disposed.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ShowPedestrianCrossingResults() As DataTypes.BoolDataItem
        Get
            Return _ShowPedestrianCrossingResults
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LTSResultSummary() As DataTypes.BoolDataItem
        Get
            Return _LTSResultSummary
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LTSFlowsAndSignals() As DataTypes.BoolDataItem
        Get
            Return _LTSFlowsAndSignals
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LTSStopsAndDelay() As DataTypes.BoolDataItem
        Get
            Return _LTSStopsAndDelay
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LTSQueuesAndBlocking() As DataTypes.BoolDataItem
        Get
            Return _LTSQueuesAndBlocking
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property OutputFuelConsumption() As DataTypes.BoolDataItem
        Get
            Return _OutputFuelConsumption
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LTSJourneyTimes() As DataTypes.BoolDataItem
        Get
            Return _LTSJourneyTimes
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LTSFlare() As DataTypes.BoolDataItem
        Get
            Return _LTSFlare
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IndividualAdvanced() As DataTypes.BoolDataItem
        Get
            Return _IndividualAdvanced
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NetworkResultSummary() As DataTypes.BoolDataItem
        Get
            Return _NetworkResultSummary
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NetworkFlowsAndSignals() As DataTypes.BoolDataItem
        Get
            Return _NetworkFlowsAndSignals
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NetworkStopsAndDelay() As DataTypes.BoolDataItem
        Get
            Return _NetworkStopsAndDelay
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NetworkQueueAndBlocking() As DataTypes.BoolDataItem
        Get
            Return _NetworkQueueAndBlocking
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NetworkFuelConsumption() As DataTypes.BoolDataItem
        Get
            Return _NetworkFuelConsumption
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NetworkJourneyTimes() As DataTypes.BoolDataItem
        Get
            Return _NetworkJourneyTimes
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NetworkAdvanced() As DataTypes.BoolDataItem
        Get
            Return _NetworkAdvanced
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PointToPointJourneyTimes() As DataTypes.BoolDataItem
        Get
            Return _PointToPointJourneyTimes
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FinalPredictionTable() As DataTypes.BoolDataItem
        Get
            Return _FinalPredictionTable
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CFPGraphs() As DataTypes.BoolDataItem
        Get
            Return _CFPGraphs
        End Get
    End Property

    ''' <summary>
    ''' Always applies defaults. It is equivalent to New(parentIn, True).
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSectionSettings)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds a fresh set. parentIn must not be Nothing, because its Schema is read straight away
    ''' and a NullReferenceException would follow.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSectionSettings, ByVal SetDefaults As Boolean)
        parentValue = parentIn
        ' Looks up the child schema element under the fixed key "ReportOutput". This is the same
        ' name WriteText uses for the outer element.
        schemaValue = parentValue.Schema.Children("ReportOutput")
        ' Each flag is created with this object as owner and with its element name. The names
        ' match the element names WriteXml looks for and WriteText emits.
        _ShowPedestrianCrossingResults = New DataTypes.BoolDataItem(Me, "ShowPedestrianCrossingResults")
        _LTSResultSummary = New DataTypes.BoolDataItem(Me, "LTSResultSummary")
        _LTSFlowsAndSignals = New DataTypes.BoolDataItem(Me, "LTSFlowsAndSignals")
        _LTSStopsAndDelay = New DataTypes.BoolDataItem(Me, "LTSStopsAndDelay")
        _LTSQueuesAndBlocking = New DataTypes.BoolDataItem(Me, "LTSQueuesAndBlocking")
        _OutputFuelConsumption = New DataTypes.BoolDataItem(Me, "OutputFuelConsumption")
        _LTSJourneyTimes = New DataTypes.BoolDataItem(Me, "LTSJourneyTimes")
        _LTSFlare = New DataTypes.BoolDataItem(Me, "LTSFlare")
        _IndividualAdvanced = New DataTypes.BoolDataItem(Me, "IndividualAdvanced")
        _NetworkResultSummary = New DataTypes.BoolDataItem(Me, "NetworkResultSummary")
        _NetworkFlowsAndSignals = New DataTypes.BoolDataItem(Me, "NetworkFlowsAndSignals")
        _NetworkStopsAndDelay = New DataTypes.BoolDataItem(Me, "NetworkStopsAndDelay")
        _NetworkQueueAndBlocking = New DataTypes.BoolDataItem(Me, "NetworkQueueAndBlocking")
        _NetworkFuelConsumption = New DataTypes.BoolDataItem(Me, "NetworkFuelConsumption")
        _NetworkJourneyTimes = New DataTypes.BoolDataItem(Me, "NetworkJourneyTimes")
        _NetworkAdvanced = New DataTypes.BoolDataItem(Me, "NetworkAdvanced")
        _PointToPointJourneyTimes = New DataTypes.BoolDataItem(Me, "PointToPointJourneyTimes")
        _FinalPredictionTable = New DataTypes.BoolDataItem(Me, "FinalPredictionTable")
        _CFPGraphs = New DataTypes.BoolDataItem(Me, "CFPGraphs")
        ' With SetDefaults False, no initialization helper runs and the flags keep the state the
        ' BoolDataItem constructor gives them. A caller can then fill them, for example through
        ' WriteXml or AddChild.
        If SetDefaults Then
            ' Each flag is initialized by its own call, in field declaration order.
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedestrianCrossingResults)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSResultSummary)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSFlowsAndSignals)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSStopsAndDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSQueuesAndBlocking)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_OutputFuelConsumption)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSJourneyTimes)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSFlare)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IndividualAdvanced)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkResultSummary)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkFlowsAndSignals)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkStopsAndDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkQueueAndBlocking)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkFuelConsumption)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkJourneyTimes)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkAdvanced)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PointToPointJourneyTimes)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FinalPredictionTable)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CFPGraphs)
        End If
    End Sub

    ''' <summary>
    ''' Copy constructor. It takes the schema of itemToClone and of each of its flags, but no
    ''' values, and applies no defaults. itemToClone must not be Nothing or disposed, since its flag
    ''' fields are read here and are Nothing after Dispose.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSectionSettings, ByVal itemToClone As ReportOutputSettings)
        parentValue = parentIn
        ' parentIn's schema is not consulted. The copy therefore shares the source's schema
        ' element even if the new parent's schema differs.
        schemaValue = itemToClone.Schema
        ' Uses the overload that takes a schema element instead of a name, so each new flag shares
        ' the source flag's schema object.
        _ShowPedestrianCrossingResults = New DataTypes.BoolDataItem(Me, itemToClone._ShowPedestrianCrossingResults.Schema)
        _LTSResultSummary = New DataTypes.BoolDataItem(Me, itemToClone._LTSResultSummary.Schema)
        _LTSFlowsAndSignals = New DataTypes.BoolDataItem(Me, itemToClone._LTSFlowsAndSignals.Schema)
        _LTSStopsAndDelay = New DataTypes.BoolDataItem(Me, itemToClone._LTSStopsAndDelay.Schema)
        _LTSQueuesAndBlocking = New DataTypes.BoolDataItem(Me, itemToClone._LTSQueuesAndBlocking.Schema)
        _OutputFuelConsumption = New DataTypes.BoolDataItem(Me, itemToClone._OutputFuelConsumption.Schema)
        _LTSJourneyTimes = New DataTypes.BoolDataItem(Me, itemToClone._LTSJourneyTimes.Schema)
        _LTSFlare = New DataTypes.BoolDataItem(Me, itemToClone._LTSFlare.Schema)
        _IndividualAdvanced = New DataTypes.BoolDataItem(Me, itemToClone._IndividualAdvanced.Schema)
        _NetworkResultSummary = New DataTypes.BoolDataItem(Me, itemToClone._NetworkResultSummary.Schema)
        _NetworkFlowsAndSignals = New DataTypes.BoolDataItem(Me, itemToClone._NetworkFlowsAndSignals.Schema)
        _NetworkStopsAndDelay = New DataTypes.BoolDataItem(Me, itemToClone._NetworkStopsAndDelay.Schema)
        _NetworkQueueAndBlocking = New DataTypes.BoolDataItem(Me, itemToClone._NetworkQueueAndBlocking.Schema)
        _NetworkFuelConsumption = New DataTypes.BoolDataItem(Me, itemToClone._NetworkFuelConsumption.Schema)
        _NetworkJourneyTimes = New DataTypes.BoolDataItem(Me, itemToClone._NetworkJourneyTimes.Schema)
        _NetworkAdvanced = New DataTypes.BoolDataItem(Me, itemToClone._NetworkAdvanced.Schema)
        _PointToPointJourneyTimes = New DataTypes.BoolDataItem(Me, itemToClone._PointToPointJourneyTimes.Schema)
        _FinalPredictionTable = New DataTypes.BoolDataItem(Me, itemToClone._FinalPredictionTable.Schema)
        _CFPGraphs = New DataTypes.BoolDataItem(Me, itemToClone._CFPGraphs.Schema)
    End Sub

    ''' <summary>
    ''' True after any call to Dispose. Callers can check it before reading the flag properties,
    ''' which return Nothing once disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' The flag items and the parent link are released only when disposing is True. A call with
    ''' False merely marks the set disposed, and later calls then do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Each flag is disposed and then set to Nothing. Clearing the WithEvents field
                ' also detaches OnItemDataChanged, so no further flag changes reach this object's
                ' DataChangedEvent listeners.
                _ShowPedestrianCrossingResults.Dispose()
                _ShowPedestrianCrossingResults = Nothing
                _LTSResultSummary.Dispose()
                _LTSResultSummary = Nothing
                _LTSFlowsAndSignals.Dispose()
                _LTSFlowsAndSignals = Nothing
                _LTSStopsAndDelay.Dispose()
                _LTSStopsAndDelay = Nothing
                _LTSQueuesAndBlocking.Dispose()
                _LTSQueuesAndBlocking = Nothing
                _OutputFuelConsumption.Dispose()
                _OutputFuelConsumption = Nothing
                _LTSJourneyTimes.Dispose()
                _LTSJourneyTimes = Nothing
                _LTSFlare.Dispose()
                _LTSFlare = Nothing
                _IndividualAdvanced.Dispose()
                _IndividualAdvanced = Nothing
                _NetworkResultSummary.Dispose()
                _NetworkResultSummary = Nothing
                _NetworkFlowsAndSignals.Dispose()
                _NetworkFlowsAndSignals = Nothing
                _NetworkStopsAndDelay.Dispose()
                _NetworkStopsAndDelay = Nothing
                _NetworkQueueAndBlocking.Dispose()
                _NetworkQueueAndBlocking = Nothing
                _NetworkFuelConsumption.Dispose()
                _NetworkFuelConsumption = Nothing
                _NetworkJourneyTimes.Dispose()
                _NetworkJourneyTimes = Nothing
                _NetworkAdvanced.Dispose()
                _NetworkAdvanced = Nothing
                _PointToPointJourneyTimes.Dispose()
                _PointToPointJourneyTimes = Nothing
                _FinalPredictionTable.Dispose()
                _FinalPredictionTable = Nothing
                _CFPGraphs.Dispose()
                _CFPGraphs = Nothing
                ' Clearing the parent link makes Parent return Nothing. schemaValue is ReadOnly
                ' and stays set.
                parentValue = Nothing
            End If
        End If
        ' Set outside both checks, so a repeated call finds it True and skips the release
        ' entirely.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Releases the flags and parent first, then tells the garbage collector not to run a
        ' finalizer for this object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new set owned by parentObject that holds this set's values. parentObject must be a
    ''' ReportSectionSettings, or CType throws InvalidCastException. The new set is built with the copy
    ''' constructor, and AddChild(Me) then copies every value into it. This set itself is left
    ''' unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentObject As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Nothing passes CType as Nothing. The copy is then built with no parent, because the copy
        ' constructor never reads parentIn.
        Dim parentSections As ReportSectionSettings = CType(parentObject, ReportSectionSettings)
        ' At this point the copy has Me's schema elements but not yet its values.
        Dim copy As New ReportOutputSettings(parentSections, Me)
        copy.AddChild(Me)
        ' A new instance that nothing in this set references. The caller owns it and disposes it
        ' separately from this set.
        Return copy
    End Function

    ''' <summary>
    ''' Overwrites each of this set's flag values with the matching flag of node. No child is added
    ''' and the set's structure does not change.
    ''' </summary>
    Public Sub AddChild(ByVal node As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' node must be a ReportOutputSettings, or CType throws InvalidCastException. Nothing
        ' passes the cast but fails with NullReferenceException on the first field read, and so
        ' does a disposed source whose fields are Nothing. The private fields of source can be
        ' read because it is the same class.
        Dim source As ReportOutputSettings = CType(node, ReportOutputSettings)
        ' Flags are copied in declaration order. If one CopyFrom throws, the flags before it
        ' already hold the new values and those after keep their old ones.
        _ShowPedestrianCrossingResults.CopyFrom(source._ShowPedestrianCrossingResults)
        _LTSResultSummary.CopyFrom(source._LTSResultSummary)
        _LTSFlowsAndSignals.CopyFrom(source._LTSFlowsAndSignals)
        _LTSStopsAndDelay.CopyFrom(source._LTSStopsAndDelay)
        _LTSQueuesAndBlocking.CopyFrom(source._LTSQueuesAndBlocking)
        _OutputFuelConsumption.CopyFrom(source._OutputFuelConsumption)
        _LTSJourneyTimes.CopyFrom(source._LTSJourneyTimes)
        _LTSFlare.CopyFrom(source._LTSFlare)
        _IndividualAdvanced.CopyFrom(source._IndividualAdvanced)
        _NetworkResultSummary.CopyFrom(source._NetworkResultSummary)
        _NetworkFlowsAndSignals.CopyFrom(source._NetworkFlowsAndSignals)
        _NetworkStopsAndDelay.CopyFrom(source._NetworkStopsAndDelay)
        _NetworkQueueAndBlocking.CopyFrom(source._NetworkQueueAndBlocking)
        _NetworkFuelConsumption.CopyFrom(source._NetworkFuelConsumption)
        _NetworkJourneyTimes.CopyFrom(source._NetworkJourneyTimes)
        _NetworkAdvanced.CopyFrom(source._NetworkAdvanced)
        _PointToPointJourneyTimes.CopyFrom(source._PointToPointJourneyTimes)
        _FinalPredictionTable.CopyFrom(source._FinalPredictionTable)
        _CFPGraphs.CopyFrom(source._CFPGraphs)
    End Sub

    ''' <summary>
    ''' Despite the name, this reads: it fills this set's flags from the direct child elements of
    ''' node, using ReadXml on each flag. Element lookup is by flag name, and SelectSingleNode
    ''' returns only the first matching child.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
        ' node must not be Nothing, or this first SelectSingleNode throws NullReferenceException.
        ' A bare name selects among direct children only, and XPath name matching is
        ' case-sensitive.
        Dim pedestrianNode As XmlNode = node.SelectSingleNode("ShowPedestrianCrossingResults")
        ' A missing element leaves that flag unchanged. For example, a node holding only a
        ' CFPGraphs child alters just _CFPGraphs, and the other eighteen flags keep their
        ' constructor or default values.
        If pedestrianNode IsNot Nothing Then
            _ShowPedestrianCrossingResults.ReadXml(pedestrianNode)
        End If
        Dim ltsSummaryNode As XmlNode = node.SelectSingleNode("LTSResultSummary")
        If ltsSummaryNode IsNot Nothing Then
            _LTSResultSummary.ReadXml(ltsSummaryNode)
        End If
        Dim ltsFlowsNode As XmlNode = node.SelectSingleNode("LTSFlowsAndSignals")
        If ltsFlowsNode IsNot Nothing Then
            _LTSFlowsAndSignals.ReadXml(ltsFlowsNode)
        End If
        Dim ltsStopsNode As XmlNode = node.SelectSingleNode("LTSStopsAndDelay")
        If ltsStopsNode IsNot Nothing Then
            _LTSStopsAndDelay.ReadXml(ltsStopsNode)
        End If
        Dim ltsQueuesNode As XmlNode = node.SelectSingleNode("LTSQueuesAndBlocking")
        If ltsQueuesNode IsNot Nothing Then
            _LTSQueuesAndBlocking.ReadXml(ltsQueuesNode)
        End If
        Dim fuelNode As XmlNode = node.SelectSingleNode("OutputFuelConsumption")
        If fuelNode IsNot Nothing Then
            _OutputFuelConsumption.ReadXml(fuelNode)
        End If
        Dim ltsJourneyNode As XmlNode = node.SelectSingleNode("LTSJourneyTimes")
        If ltsJourneyNode IsNot Nothing Then
            _LTSJourneyTimes.ReadXml(ltsJourneyNode)
        End If
        Dim ltsFlareNode As XmlNode = node.SelectSingleNode("LTSFlare")
        If ltsFlareNode IsNot Nothing Then
            _LTSFlare.ReadXml(ltsFlareNode)
        End If
        Dim individualAdvancedNode As XmlNode = node.SelectSingleNode("IndividualAdvanced")
        If individualAdvancedNode IsNot Nothing Then
            _IndividualAdvanced.ReadXml(individualAdvancedNode)
        End If
        Dim networkSummaryNode As XmlNode = node.SelectSingleNode("NetworkResultSummary")
        If networkSummaryNode IsNot Nothing Then
            _NetworkResultSummary.ReadXml(networkSummaryNode)
        End If
        Dim networkFlowsNode As XmlNode = node.SelectSingleNode("NetworkFlowsAndSignals")
        If networkFlowsNode IsNot Nothing Then
            _NetworkFlowsAndSignals.ReadXml(networkFlowsNode)
        End If
        Dim networkStopsNode As XmlNode = node.SelectSingleNode("NetworkStopsAndDelay")
        If networkStopsNode IsNot Nothing Then
            _NetworkStopsAndDelay.ReadXml(networkStopsNode)
        End If
        Dim networkQueueNode As XmlNode = node.SelectSingleNode("NetworkQueueAndBlocking")
        If networkQueueNode IsNot Nothing Then
            _NetworkQueueAndBlocking.ReadXml(networkQueueNode)
        End If
        Dim networkFuelNode As XmlNode = node.SelectSingleNode("NetworkFuelConsumption")
        If networkFuelNode IsNot Nothing Then
            _NetworkFuelConsumption.ReadXml(networkFuelNode)
        End If
        Dim networkJourneyNode As XmlNode = node.SelectSingleNode("NetworkJourneyTimes")
        If networkJourneyNode IsNot Nothing Then
            _NetworkJourneyTimes.ReadXml(networkJourneyNode)
        End If
        Dim networkAdvancedNode As XmlNode = node.SelectSingleNode("NetworkAdvanced")
        If networkAdvancedNode IsNot Nothing Then
            _NetworkAdvanced.ReadXml(networkAdvancedNode)
        End If
        Dim pointToPointNode As XmlNode = node.SelectSingleNode("PointToPointJourneyTimes")
        If pointToPointNode IsNot Nothing Then
            _PointToPointJourneyTimes.ReadXml(pointToPointNode)
        End If
        Dim predictionTableNode As XmlNode = node.SelectSingleNode("FinalPredictionTable")
        If predictionTableNode IsNot Nothing Then
            _FinalPredictionTable.ReadXml(predictionTableNode)
        End If
        Dim cfpGraphsNode As XmlNode = node.SelectSingleNode("CFPGraphs")
        If cfpGraphsNode IsNot Nothing Then
            ' The last flag read. Extra, unrecognized children of node are ignored, since only
            ' these nineteen names are looked up.
            _CFPGraphs.ReadXml(cfpGraphsNode)
        End If
    End Sub

    ''' <summary>
    ''' Emits the set only if PermittedTrafficChecker.IsSchemaPermitted accepts this object and its
    ''' schema. Otherwise nothing at all is written, not even an empty ReportOutput element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaValue) Then
            ' The opening tag ends with a line break, but each flag element is written with Write.
            ' All nineteen flag elements therefore land on one line, followed by the closing tag
            ' and its own line break.
            writer.WriteLine("<ReportOutput>")
            ' The flag supplies only its inner text, and the element tags are added here. The
            ' single variable text is reused for every flag in turn.
            Dim text As String = _ShowPedestrianCrossingResults.WriteXml()
            ' In Visual Basic, = treats Nothing as equal to "", so a flag returning either gives a
            ' self-closing element such as <ShowPedestrianCrossingResults/>. Any other result R is
            ' wrapped as <ShowPedestrianCrossingResults>R</ShowPedestrianCrossingResults>.
            If text = "" Then
                writer.Write("<ShowPedestrianCrossingResults/>")
            Else
                writer.Write("<ShowPedestrianCrossingResults>" & text & "</ShowPedestrianCrossingResults>")
            End If
            ' Every following block repeats this empty-or-wrapped choice in field declaration
            ' order. The element names are the ones WriteXml looks up, so a ReportOutput element
            ' written here carries a child for each flag WriteXml reads.
            text = _LTSResultSummary.WriteXml()
            If text = "" Then
                writer.Write("<LTSResultSummary/>")
            Else
                writer.Write("<LTSResultSummary>" & text & "</LTSResultSummary>")
            End If
            text = _LTSFlowsAndSignals.WriteXml()
            If text = "" Then
                writer.Write("<LTSFlowsAndSignals/>")
            Else
                writer.Write("<LTSFlowsAndSignals>" & text & "</LTSFlowsAndSignals>")
            End If
            text = _LTSStopsAndDelay.WriteXml()
            If text = "" Then
                writer.Write("<LTSStopsAndDelay/>")
            Else
                writer.Write("<LTSStopsAndDelay>" & text & "</LTSStopsAndDelay>")
            End If
            text = _LTSQueuesAndBlocking.WriteXml()
            If text = "" Then
                writer.Write("<LTSQueuesAndBlocking/>")
            Else
                writer.Write("<LTSQueuesAndBlocking>" & text & "</LTSQueuesAndBlocking>")
            End If
            text = _OutputFuelConsumption.WriteXml()
            If text = "" Then
                writer.Write("<OutputFuelConsumption/>")
            Else
                writer.Write("<OutputFuelConsumption>" & text & "</OutputFuelConsumption>")
            End If
            text = _LTSJourneyTimes.WriteXml()
            If text = "" Then
                writer.Write("<LTSJourneyTimes/>")
            Else
                writer.Write("<LTSJourneyTimes>" & text & "</LTSJourneyTimes>")
            End If
            text = _LTSFlare.WriteXml()
            If text = "" Then
                writer.Write("<LTSFlare/>")
            Else
                writer.Write("<LTSFlare>" & text & "</LTSFlare>")
            End If
            text = _IndividualAdvanced.WriteXml()
            If text = "" Then
                writer.Write("<IndividualAdvanced/>")
            Else
                writer.Write("<IndividualAdvanced>" & text & "</IndividualAdvanced>")
            End If
            text = _NetworkResultSummary.WriteXml()
            If text = "" Then
                writer.Write("<NetworkResultSummary/>")
            Else
                writer.Write("<NetworkResultSummary>" & text & "</NetworkResultSummary>")
            End If
            text = _NetworkFlowsAndSignals.WriteXml()
            If text = "" Then
                writer.Write("<NetworkFlowsAndSignals/>")
            Else
                writer.Write("<NetworkFlowsAndSignals>" & text & "</NetworkFlowsAndSignals>")
            End If
            text = _NetworkStopsAndDelay.WriteXml()
            If text = "" Then
                writer.Write("<NetworkStopsAndDelay/>")
            Else
                writer.Write("<NetworkStopsAndDelay>" & text & "</NetworkStopsAndDelay>")
            End If
            text = _NetworkQueueAndBlocking.WriteXml()
            If text = "" Then
                writer.Write("<NetworkQueueAndBlocking/>")
            Else
                writer.Write("<NetworkQueueAndBlocking>" & text & "</NetworkQueueAndBlocking>")
            End If
            text = _NetworkFuelConsumption.WriteXml()
            If text = "" Then
                writer.Write("<NetworkFuelConsumption/>")
            Else
                writer.Write("<NetworkFuelConsumption>" & text & "</NetworkFuelConsumption>")
            End If
            text = _NetworkJourneyTimes.WriteXml()
            If text = "" Then
                writer.Write("<NetworkJourneyTimes/>")
            Else
                writer.Write("<NetworkJourneyTimes>" & text & "</NetworkJourneyTimes>")
            End If
            text = _NetworkAdvanced.WriteXml()
            If text = "" Then
                writer.Write("<NetworkAdvanced/>")
            Else
                writer.Write("<NetworkAdvanced>" & text & "</NetworkAdvanced>")
            End If
            text = _PointToPointJourneyTimes.WriteXml()
            If text = "" Then
                writer.Write("<PointToPointJourneyTimes/>")
            Else
                writer.Write("<PointToPointJourneyTimes>" & text & "</PointToPointJourneyTimes>")
            End If
            text = _FinalPredictionTable.WriteXml()
            If text = "" Then
                writer.Write("<FinalPredictionTable/>")
            Else
                writer.Write("<FinalPredictionTable>" & text & "</FinalPredictionTable>")
            End If
            ' The final flag. Its element is the last child written before the closing tag.
            text = _CFPGraphs.WriteXml()
            If text = "" Then
                writer.Write("<CFPGraphs/>")
            Else
                writer.Write("<CFPGraphs>" & text & "</CFPGraphs>")
            End If
            ' Written inside the permission check, so a closing tag appears exactly when the
            ' opening tag did.
            writer.WriteLine("</ReportOutput>")
        End If
    End Sub

End Class
End Namespace
