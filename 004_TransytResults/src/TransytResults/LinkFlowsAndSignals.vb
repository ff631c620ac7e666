' Holds the seventeen flow and signal result items of one link, each a child object tied to a
' named entry of the link's FlowsAndSignals schema, and keeps a reference back to the owning
' LinkResults. Construction takes one of two paths: build fresh items by element name and
' optionally initialise them, or build empty items that reuse another instance's schemas. Merge
' runs the second path and then AddChild to produce a value copy under a new parent. WriteXml
' loads values from an XML node, WriteText emits the matching XML text in the same element order,
' and any change in a child item is re-raised as this object's DataChangedEvent. Dispose releases
' every child item and the parent link.
Option Strict On
Option Explicit On

Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults


''' -------------------------------------------------------------------------------------------------
''' <summary>
''' Results relating to flows and signals.
''' </summary>
''' -------------------------------------------------------------------------------------------------
Public Class LinkFlowsAndSignals
    Implements IDisposable, IModelObject, IResultsFlowsAndSignals

    ''' <summary>Raised when one of the results changes.</summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Link results to which this link results instance belongs.</summary>
    ''' -------------------------------------------------------------------------------------------------
    Public ReadOnly Property Parent() As LinkResults
        Get
            ' Returns the same reference as the private interface Parent below; it stays set until
            ' Dispose clears it, after which both properties return Nothing.
            Return ParentLinkResults
        End Get
    End Property
    ''' <summary>
    ''' Private implementation of IHierarchyNode.Parent, so the hierarchy sees the owner typed as
    ''' IModelObject while callers of this class get the strongly typed Parent property instead.
    ''' </summary>
    Private ReadOnly Property timParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return ParentLinkResults
        End Get
    End Property

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Reference to link results schema.</summary>
    ''' -------------------------------------------------------------------------------------------------
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            ' Fixed at construction: either the parent's FlowsAndSignals child schema or the
            ' schema of the instance being cloned. WriteText checks this schema before writing
            ' anything.
            Return mell_schema
        End Get
    End Property
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Reference to link results schema.</summary>
    ''' -------------------------------------------------------------------------------------------------
    Private ReadOnly mell_schema As SchemaElement

    ''' <summary>Link results to which this link results instance belongs.</summary>
    Private ParentLinkResults As LinkResults
    ''' <summary>
    ''' Declared WithEvents so that ChildDataChanged is hooked up whenever a node is assigned here
    ''' and unhooked when Dispose assigns Nothing; the same holds for every result field below.
    ''' </summary>
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Calculated flow entering LTS.</summary>
    ''' <remarks>Sum of entering modules.</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
        Get
            ' Only returns the stored node; the summing described in the remarks is not done
            ' anywhere in this class, which just holds the value.
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property
    Private WithEvents _CalculatedFlowOutOfLTS As FlowPcuNode
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Calculated flow leaving LTS.</summary>
    ''' <remarks>Sum of exiting modules.</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property CalculatedFlowOutOfLTS() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
        Get
            Return _CalculatedFlowOutOfLTS
        End Get
    End Property
    ''' <summary>
    ''' Stored as a result in its own right: nothing here derives it from the entering and leaving
    ''' flows, it is only created, copied, loaded and written like them.
    ''' </summary>
    Private WithEvents _FlowDiscrepancy As FlowPcuNode
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Discrepancy between entering and exiting flows.</summary>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property FlowDiscrepancy() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDiscrepancy
        Get
            Return _FlowDiscrepancy
        End Get
    End Property
    ''' <summary>
    ''' One of the two BoolDataItem results; unlike the flow and double items it is loaded with
    ''' ReadXml and its text comes from WriteXml rather than LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _AdjustedFlowWarning As BoolDataItem
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Warning of flow adjusted on output from LTS model.
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property AdjustedFlowWarning() As BoolDataItem Implements IResultsFlowsAndSignals.AdjustedFlowWarning
        Get
            Return _AdjustedFlowWarning
        End Get
    End Property


    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    ''' <summary>
    ''' Calculated saturation flow.
    ''' </summary>
    ''' <remarks>Units: vehicles / second.</remarks>
    <CollectionItem(True, False)> _
        Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    Private WithEvents _CalculatedCapacity As FlowPcuNode
    '''<summary>Calculated capacity</summary>
    '''<remarks>Units: Vehicles / second.</remarks>
    <CollectionItem(True, False)> _
        Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property
    ''' <summary>
    ''' Each DoubleField result here and below follows the same LoadFromXml and ToXmlValue path as
    ''' the flow nodes, differing from them only in the item type created and disposed.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DoubleField
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Calculated degree of saturation.</summary>
    ''' <remarks>Units: percent.</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsFlowsAndSignals.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property
    ''' <summary>
    ''' The other BoolDataItem result, handled through ReadXml and WriteXml in the same way as
    ''' AdjustedFlowWarning.
    ''' </summary>
    Private WithEvents _DOSThresholdExceeded As BoolDataItem
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Warning of exceeding practical reserve capacity.
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property DOSThresholdExceeded() As BoolDataItem Implements IResultsFlowsAndSignals.DOSThresholdExceeded
        Get
            Return _DOSThresholdExceeded
        End Get
    End Property
    Private WithEvents _PracticalReserveCapacity As DoubleField
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Practical reserve capacity.</summary>
    ''' <remarks>Units: percent.</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsFlowsAndSignals.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property
    Private WithEvents _MeanModulusOfError As DoubleField
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Mean modulus of error of queue storage.</summary>
    ''' <remarks>Dimensionless.</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property MeanModulusOfError() As DoubleField Implements IResultsFlowsAndSignals.MeanModulusOfError
        Get
            Return _MeanModulusOfError
        End Get
    End Property
    ''' <summary>
    ''' The only ScalarNode among the results; the others are FlowPcuNode, DoubleField or
    ''' BoolDataItem. It is nevertheless loaded and written through the same LoadFromXml and
    ''' ToXmlValue calls as the flow nodes.
    ''' </summary>
    Private WithEvents _FlowOnRed As ScalarNode
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Flow entering LTS during all peds stages.</summary>
    ''' <remarks>(vehicles / second)</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property FlowOnRed() As ScalarNode Implements IResultsFlowsAndSignals.FlowOnRed
        Get
            Return _FlowOnRed
        End Get
    End Property
    ''' <summary>
    ''' The four FlowDuring items are independent FlowPcuNode results; this class stores them side
    ''' by side without relating them to each other or to the total entering flow.
    ''' </summary>
    Private WithEvents _FlowDuringGreen As FlowPcuNode
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Flow entering LTS during the first portion of green.</summary>
    ''' <remarks>(vehicles / second)</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property FlowDuringGreen() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGreen
        Get
            Return _FlowDuringGreen
        End Get
    End Property
    Private WithEvents _FlowDuringAfterGreen As FlowPcuNode
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Flow entering LTS during the after green portion.</summary>
    ''' <remarks>(vehicles / second)</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property FlowDuringAfterGreen() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringAfterGreen
        Get
            Return _FlowDuringAfterGreen
        End Get
    End Property
    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Flow entering LTS during the gap accepting portion.</summary>
    ''' <remarks>(vehicles / second)</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property FlowDuringGapAccepting() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property
    Private WithEvents _FlowDuringBeforeGreen As FlowPcuNode
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Flow entering LTS during the before green portion.</summary>
    ''' <remarks>(vehicles / second)</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property FlowDuringBeforeGreen() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringBeforeGreen
        Get
            Return _FlowDuringBeforeGreen
        End Get
    End Property
    ''' <summary>
    ''' ActualGreen and EffectiveGreen are the last items in every create, initialise, copy, load
    ''' and dispose sequence, and WriteText writes them last inside the outer element.
    ''' </summary>
    Private WithEvents _ActualGreen As DoubleField
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Actual green time, aggregated to ETG at the lane level if required.</summary>
    ''' <remarks>(seconds)</remarks>
    ''' -------------------------------------------------------------------------------------------------
    <CollectionItem(True, False)> _
        Public ReadOnly Property ActualGreen() As DoubleField Implements IResultsFlowsAndSignals.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property
    Private WithEvents _EffectiveGreen As DoubleField
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Effective green time, aggregated to ETG at the lane level if required.</summary>
    ''' <remarks>(seconds)</remarks>
    ''' -------------------------------------------------------------------------------------------------

    <CollectionItem(True, False)> _
    Public ReadOnly Property EffectiveGreen() As DoubleField Implements IResultsFlowsAndSignals.EffectiveGreen
        Get
            Return _EffectiveGreen
        End Get
    End Property


    ''' <summary>Creates the results for the given link results, setting defaults.</summary>
    Public Sub New( _
        ByVal parentIn As LinkResults)


        ' Delegates to the two-argument constructor with SetDefaults True, so every result starts
        ' from its initialised value rather than from whatever its own constructor leaves.
        Me.New(parentIn, True)

    End Sub


    ''' <summary>Creates the results for the given link results.</summary>
    Public Sub New( _
        ByVal parentIn As LinkResults, _
        ByVal SetDefaults As Boolean)

        ' Assigned first because the schema lookup on the next line reads the parent's schema
        ' through this field.
        ParentLinkResults = parentIn

        ' The parent must already expose a schema with a FlowsAndSignals child. Each item created
        ' below receives this object and its element name, the same names that WriteXml looks up
        ' and WriteText emits, so renaming one item means changing all three places together.
        mell_schema = ParentLinkResults.Schema.Children("FlowsAndSignals")


        ' -------------- setup new properties
        '
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")

        _CalculatedFlowOutOfLTS = New FlowPcuNode(Me, "CalculatedFlowOutOfLTS")

        _FlowDiscrepancy = New FlowPcuNode(Me, "FlowDiscrepancy")

        _AdjustedFlowWarning = New BoolDataItem(Me, "AdjustedFlowWarning")

        _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")

        _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")

        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")

        _DOSThresholdExceeded = New BoolDataItem(Me, "DOSThresholdExceeded")

        _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")

        _MeanModulusOfError = New DoubleField(Me, "MeanModulusOfError")

        _FlowOnRed = New ScalarNode(Me, "FlowOnRed")

        _FlowDuringGreen = New FlowPcuNode(Me, "FlowDuringGreen")

        _FlowDuringAfterGreen = New FlowPcuNode(Me, "FlowDuringAfterGreen")

        _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")

        _FlowDuringBeforeGreen = New FlowPcuNode(Me, "FlowDuringBeforeGreen")

        _ActualGreen = New DoubleField(Me, "ActualGreen")

        _EffectiveGreen = New DoubleField(Me, "EffectiveGreen")

        ' -------------- set defaults
        If SetDefaults Then


            ' Runs only when SetDefaults is True; with False the items keep the state their
            ' constructors gave them until values are loaded or copied into them.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowOutOfLTS)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDiscrepancy)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdjustedFlowWarning)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThresholdExceeded)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanModulusOfError)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowOnRed)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGreen)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringAfterGreen)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringBeforeGreen)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)


            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveGreen)


        End If

    End Sub

    ''' <summary>Creates the results for the given link results, sharing the schema of an existing instance.</summary>
    Public Sub New( _
        ByVal parentIn As LinkResults, _
        ByVal itemToClone As LinkFlowsAndSignals)


        ' Unlike the other constructor, this one never reads the parent's schema, so the new
        ' instance can sit under any LinkResults while keeping the source instance's schemas.
        ParentLinkResults = parentIn

        ' Only schemas are taken from itemToClone; no values are copied and no defaults are set
        ' here, so the items start in the state their constructors give them. Merge follows this
        ' constructor with AddChild to copy the values across.
        mell_schema = itemToClone.Schema


    ' -------------- assign new properties
    '
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)

        _CalculatedFlowOutOfLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)

        _FlowDiscrepancy = New FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)

        _AdjustedFlowWarning = New BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)

        _CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)

        _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)

        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)

        _DOSThresholdExceeded = New BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)

        _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)

        _MeanModulusOfError = New DoubleField(Me, itemToClone._MeanModulusOfError.Schema)

        _FlowOnRed = New ScalarNode(Me, itemToClone._FlowOnRed.Schema)

        _FlowDuringGreen = New FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)

        _FlowDuringAfterGreen = New FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)

        _FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)

        _FlowDuringBeforeGreen = New FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)

        _ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)

        _EffectiveGreen = New DoubleField(Me, itemToClone._EffectiveGreen.Schema)


    End Sub

    ''' <summary>
    ''' Set by Dispose(Boolean) and never reset; once True, further Dispose calls skip releasing the
    ''' children, so each child is disposed at most once through this class.
    ''' </summary>
    Private _isDisposed As Boolean


    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property


    ''' <summary>
    ''' Disposes every result item and drops the parent link, but only on the first call and only
    ''' when disposing is True. The flag is set afterwards either way, so a call with False marks
    ''' the instance disposed without releasing anything, and a later call with True then releases
    ''' nothing either.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

    If Not Me._isDisposed AndAlso disposing Then

    With Me

            ' Each item is disposed before its field is cleared; clearing a WithEvents field also
            ' detaches ChildDataChanged from that item, so no later change from it is forwarded.
            ' After this block any property getter returns Nothing.
            _CalculatedFlowEnteringLTS.Dispose()
            _CalculatedFlowEnteringLTS = Nothing

            _CalculatedFlowOutOfLTS.Dispose()
            _CalculatedFlowOutOfLTS = Nothing

            _FlowDiscrepancy.Dispose()
            _FlowDiscrepancy = Nothing

            _AdjustedFlowWarning.Dispose()
            _AdjustedFlowWarning = Nothing

            _CalculatedSatFlow.Dispose()
            _CalculatedSatFlow = Nothing

            _CalculatedCapacity.Dispose()
            _CalculatedCapacity = Nothing

            _DegreeOfSaturation.Dispose()
            _DegreeOfSaturation = Nothing

            _DOSThresholdExceeded.Dispose()
            _DOSThresholdExceeded = Nothing

            _PracticalReserveCapacity.Dispose()
            _PracticalReserveCapacity = Nothing

            _MeanModulusOfError.Dispose()
            _MeanModulusOfError = Nothing

            _FlowOnRed.Dispose()
            _FlowOnRed = Nothing

            _FlowDuringGreen.Dispose()
            _FlowDuringGreen = Nothing

            _FlowDuringAfterGreen.Dispose()
            _FlowDuringAfterGreen = Nothing

            _FlowDuringGapAccepting.Dispose()
            _FlowDuringGapAccepting = Nothing

            _FlowDuringBeforeGreen.Dispose()
            _FlowDuringBeforeGreen = Nothing

            _ActualGreen.Dispose()
            _ActualGreen = Nothing

            _EffectiveGreen.Dispose()
            _EffectiveGreen = Nothing

            ' Cleared last, after all children are released; from here Parent and the interface
            ' parent both return Nothing.
            ParentLinkResults = Nothing

    End With


    End If


        ' Placed outside the If so that the instance is marked disposed even when nothing was
        ' released, which also makes repeated calls harmless.
        Me._isDisposed = True

    End Sub

    ''' <summary>Destroy this instance, bypassing the garbage collector.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose


        ' -------------- bypass the finalize method
        Dispose(True)

        ' Called after Dispose(True) so that finalization is skipped for an instance whose
        ' children have already been released.
        System.GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Produces a new instance under newParent with the same schemas and copied values, while this
    ''' instance keeps its own parent. Example: merging the results of link A into the LinkResults
    ''' of link B yields a fresh object whose Parent is B and whose seventeen items hold A's values;
    ''' the caller gets that new object back and must attach it wherever it belongs.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge

        ' CType throws InvalidCastException if newParent is not a LinkResults, before any new item
        ' is created.
        Dim linkResults As LinkResults = CType(newParent, LinkResults)
        Dim newItem As New LinkFlowsAndSignals(linkResults, Me)
        ' Copies this instance's values into the empty clone; the clone constructor alone sets no
        ' values, so skipping this call would return an instance with matching schemas but no
        ' copied results.
        newItem.AddChild(Me)

        Return newItem

    End Function


    ''' <summary>
    ''' Despite its name, this copies values rather than attaching a child: each of the seventeen
    ''' items copies from the matching item of AssignFromIn. Both instances must be undisposed,
    ''' since every field on each side is dereferenced.
    ''' </summary>
    Public Sub AddChild(ByVal AssignFromIn As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' Fails with InvalidCastException if the node is not a LinkFlowsAndSignals, before any
        ' item has been copied.
        Dim assignFrom As LinkFlowsAndSignals = CType(AssignFromIn, LinkFlowsAndSignals)


        ' -------------- run through all properties and assign
        '
        _CalculatedFlowEnteringLTS.CopyFrom(assignFrom._CalculatedFlowEnteringLTS)

        _CalculatedFlowOutOfLTS.CopyFrom(assignFrom._CalculatedFlowOutOfLTS)

        _FlowDiscrepancy.CopyFrom(assignFrom._FlowDiscrepancy)

        _AdjustedFlowWarning.CopyFrom(assignFrom._AdjustedFlowWarning)

        _CalculatedSatFlow.CopyFrom(assignFrom._CalculatedSatFlow)

        _CalculatedCapacity.CopyFrom(assignFrom._CalculatedCapacity)

        _DegreeOfSaturation.CopyFrom(assignFrom._DegreeOfSaturation)

        _DOSThresholdExceeded.CopyFrom(assignFrom._DOSThresholdExceeded)

        _PracticalReserveCapacity.CopyFrom(assignFrom._PracticalReserveCapacity)

        _MeanModulusOfError.CopyFrom(assignFrom._MeanModulusOfError)

        _FlowOnRed.CopyFrom(assignFrom._FlowOnRed)

        _FlowDuringGreen.CopyFrom(assignFrom._FlowDuringGreen)

        _FlowDuringAfterGreen.CopyFrom(assignFrom._FlowDuringAfterGreen)

        _FlowDuringGapAccepting.CopyFrom(assignFrom._FlowDuringGapAccepting)

        _FlowDuringBeforeGreen.CopyFrom(assignFrom._FlowDuringBeforeGreen)

        _ActualGreen.CopyFrom(assignFrom._ActualGreen)

        ' The order matches the constructors and Dispose; a newly added result needs a line in
        ' each of these sequences, in WriteXml and in WriteText, and a Handles entry on
        ' ChildDataChanged.
        _EffectiveGreen.CopyFrom(assignFrom._EffectiveGreen)


    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Deserialise Xml data into this data instance.</summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

        ' Despite its name this method reads: each result is looked up as a direct child element
        ' of xmlNode by its name and loaded into the existing item, so the items must already
        ' exist.
        Dim childNode As XmlNode


        ' --------------  read properties
        '
        childNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        ' A missing element is skipped, so that item keeps its current value, whether default,
        ' copied or previously loaded. For example, a node containing only a DegreeOfSaturation
        ' element updates just that one result and leaves the other sixteen untouched.
        If childNode IsNot Nothing Then

            _CalculatedFlowEnteringLTS.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("CalculatedFlowOutOfLTS")
        If childNode IsNot Nothing Then

            _CalculatedFlowOutOfLTS.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("FlowDiscrepancy")
        If childNode IsNot Nothing Then

            _FlowDiscrepancy.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("AdjustedFlowWarning")
        If childNode IsNot Nothing Then

            ' Bool items are read through ReadXml, matching the WriteXml call that WriteText uses
            ' to produce their text.
            _AdjustedFlowWarning.ReadXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
        If childNode IsNot Nothing Then

            _CalculatedSatFlow.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("CalculatedCapacity")
        If childNode IsNot Nothing Then

            _CalculatedCapacity.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
        If childNode IsNot Nothing Then

            _DegreeOfSaturation.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("DOSThresholdExceeded")
        If childNode IsNot Nothing Then

            _DOSThresholdExceeded.ReadXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
        If childNode IsNot Nothing Then

            _PracticalReserveCapacity.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("MeanModulusOfError")
        If childNode IsNot Nothing Then

            _MeanModulusOfError.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("FlowOnRed")
        If childNode IsNot Nothing Then

            _FlowOnRed.LoadFromXml(childNode)

        End If


        childNode = xmlNode.SelectSingleNode("FlowDuringGreen")
        If childNode IsNot Nothing Then

            _FlowDuringGreen.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("FlowDuringAfterGreen")
        If childNode IsNot Nothing Then

            _FlowDuringAfterGreen.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
        If childNode IsNot Nothing Then

            _FlowDuringGapAccepting.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("FlowDuringBeforeGreen")
        If childNode IsNot Nothing Then

            _FlowDuringBeforeGreen.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("ActualGreen")
        If childNode IsNot Nothing Then

            _ActualGreen.LoadFromXml(childNode)

        End If

        childNode = xmlNode.SelectSingleNode("EffectiveGreen")
        If childNode IsNot Nothing Then

            _EffectiveGreen.LoadFromXml(childNode)

        End If

    End Sub


    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>Serialise this data instance to Xml.</summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

        ' Despite its name this writes XML text: an outer FlowsAndSignals element holding one
        ' child element per result, in the same order WriteXml reads them.
        Dim value As String


        ' --------------  conditionally write properties

    If PermittedTrafficChecker.IsSchemaPermitted(Me, mell_schema) Then


            ' Nothing at all is written when PermittedTrafficChecker rejects the schema, not even
            ' the outer element. The outer tags use WriteLine while each result uses Write, so all
            ' seventeen child elements end up on a single line between them.
            writer.WriteLine("<FlowsAndSignals>")


        ' ToXmlValue gives the item's text, which is inserted between the opening and closing tags
        ' exactly as returned.
        value = _CalculatedFlowEnteringLTS.ToXmlValue
        ' An empty value produces a self-closing element instead of an opening and closing pair,
        ' so every result element is still written even when it has no text.
        If value = "" Then

            writer.Write("<CalculatedFlowEnteringLTS/>")

        Else

            writer.Write("<CalculatedFlowEnteringLTS>" & value & "</CalculatedFlowEnteringLTS>")

        End If

        value = _CalculatedFlowOutOfLTS.ToXmlValue
        If value = "" Then

            writer.Write("<CalculatedFlowOutOfLTS/>")

        Else

            writer.Write("<CalculatedFlowOutOfLTS>" & value & "</CalculatedFlowOutOfLTS>")

        End If

        value = _FlowDiscrepancy.ToXmlValue
        If value = "" Then

            writer.Write("<FlowDiscrepancy/>")

        Else

            writer.Write("<FlowDiscrepancy>" & value & "</FlowDiscrepancy>")

        End If

        ' Bool items supply their text through WriteXml rather than ToXmlValue; the result then
        ' goes through the same empty check as the other items.
        value = _AdjustedFlowWarning.WriteXml
        If value = "" Then

            writer.Write("<AdjustedFlowWarning/>")

        Else

            writer.Write("<AdjustedFlowWarning>" & value & "</AdjustedFlowWarning>")

        End If

        value = _CalculatedSatFlow.ToXmlValue
        If value = "" Then

            writer.Write("<CalculatedSatFlow/>")

        Else

            writer.Write("<CalculatedSatFlow>" & value & "</CalculatedSatFlow>")

        End If

        value = _CalculatedCapacity.ToXmlValue
        If value = "" Then

            writer.Write("<CalculatedCapacity/>")

        Else

            writer.Write("<CalculatedCapacity>" & value & "</CalculatedCapacity>")

        End If

        value = _DegreeOfSaturation.ToXmlValue
        If value = "" Then

            writer.Write("<DegreeOfSaturation/>")

        Else

            writer.Write("<DegreeOfSaturation>" & value & "</DegreeOfSaturation>")

        End If

        value = _DOSThresholdExceeded.WriteXml
        If value = "" Then

            writer.Write("<DOSThresholdExceeded/>")

        Else

            writer.Write("<DOSThresholdExceeded>" & value & "</DOSThresholdExceeded>")

        End If

        value = _PracticalReserveCapacity.ToXmlValue
        If value = "" Then

            writer.Write("<PracticalReserveCapacity/>")

        Else

            writer.Write("<PracticalReserveCapacity>" & value & "</PracticalReserveCapacity>")

        End If

        value = _MeanModulusOfError.ToXmlValue
        If value = "" Then

            writer.Write("<MeanModulusOfError/>")

        Else

            writer.Write("<MeanModulusOfError>" & value & "</MeanModulusOfError>")

        End If

        ' The ScalarNode goes through ToXmlValue and the empty check just like the flow and double
        ' items.
        value = _FlowOnRed.ToXmlValue
        If value = "" Then

            writer.Write("<FlowOnRed/>")

        Else

            writer.Write("<FlowOnRed>" & value & "</FlowOnRed>")

        End If


        value = _FlowDuringGreen.ToXmlValue
        If value = "" Then

            writer.Write("<FlowDuringGreen/>")

        Else

            writer.Write("<FlowDuringGreen>" & value & "</FlowDuringGreen>")

        End If

        value = _FlowDuringAfterGreen.ToXmlValue
        If value = "" Then

            writer.Write("<FlowDuringAfterGreen/>")

        Else

            writer.Write("<FlowDuringAfterGreen>" & value & "</FlowDuringAfterGreen>")

        End If

        value = _FlowDuringGapAccepting.ToXmlValue
        If value = "" Then

            writer.Write("<FlowDuringGapAccepting/>")

        Else

            writer.Write("<FlowDuringGapAccepting>" & value & "</FlowDuringGapAccepting>")

        End If

        value = _FlowDuringBeforeGreen.ToXmlValue
        If value = "" Then

            writer.Write("<FlowDuringBeforeGreen/>")

        Else

            writer.Write("<FlowDuringBeforeGreen>" & value & "</FlowDuringBeforeGreen>")

        End If

        value = _ActualGreen.ToXmlValue
        If value = "" Then

            writer.Write("<ActualGreen/>")

        Else

            writer.Write("<ActualGreen>" & value & "</ActualGreen>")

        End If

        value = _EffectiveGreen.ToXmlValue
        If value = "" Then

            writer.Write("<EffectiveGreen/>")

        Else

            writer.Write("<EffectiveGreen>" & value & "</EffectiveGreen>")

        End If

            ' The outer element is closed only inside the permission check, so the output is
            ' either the whole element with all seventeen children or nothing.
            writer.WriteLine("</FlowsAndSignals>")


        End If


    End Sub

    ''' <summary>Passes on a change of any of the results.</summary>
    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _EffectiveGreen.DataChangedEvent

        ' Re-raised with the child as sender and the original arguments, so listeners on this
        ' object learn which result changed, not just that something in this group changed.
        RaiseEvent DataChangedEvent(sender, e)

    End Sub


End Class


End Namespace
