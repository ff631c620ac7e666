' Holds the seventeen flow and signal result values of one entry link, each as its own data-type
' node owned by this object and described by the "FlowsAndSignals" schema element of the parent
' EntryLinkResults. The constructors create every node, and the main one can also fill in schema
' defaults. Merge builds a new instance through the cloning constructor and then copies the values
' across with AddChild. WriteXml loads values from matching child elements of an XML node, and
' WriteText writes them out as a FlowsAndSignals element when the permission check allows it.
' Every node's change event is relayed upward through Child_DataChanged, and Dispose releases the
' nodes and the parent link.
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
''' <summary>
''' Every member handles the seventeen values by name, one at a time, with no shared loop. Adding a
''' value means editing the field list, the accessors, both constructors, the defaults block,
''' Dispose, AddChild, WriteXml, WriteText and the Handles clause.
''' </summary>
Public Class EntryLinkFlowsAndSignals
    Implements IDisposable
    Implements Core.IModelObject
    Implements IResultsFlowsAndSignals

#Region " Base Class Code "
    ''' <summary>
    ''' Raised whenever any of the seventeen nodes raises its own change event, with that node's
    ''' sender and arguments passed through unchanged (see Child_DataChanged).
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set once by a constructor and cleared by Dispose; this class only reads it and never
    ''' notifies the parent directly.
    ''' </summary>
    Private parentPrivate As EntryLinkResults

    Public ReadOnly Property Parent() As EntryLinkResults
        Get
            Return parentPrivate
        End Get
    End Property

    ''' <summary>
    ''' Gives the same parent through the IHierarchyNode interface, typed as Core.IModelObject, so
    ''' generic tree code can walk upward without knowing EntryLinkResults.
    ''' </summary>
    Private ReadOnly Property IParent_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentPrivate
        End Get
    End Property

    ''' <summary>
    ''' Set only in the constructors. The normal path looks it up as the parent's "FlowsAndSignals"
    ''' child; the cloning path reuses the very same SchemaElement object as the source. WriteText
    ''' passes it to the permission check.
    ''' </summary>
    Private ReadOnly _SchemaPrivate As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _SchemaPrivate
        End Get
    End Property

    ''' <summary>
    ''' One node per result value: nine FlowPcuNode, two BoolDataItem, five DoubleField and one
    ''' ScalarNode. WithEvents ties each one to Child_DataChanged, and assigning Nothing in Dispose
    ''' detaches that handler again.
    ''' </summary>
    Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode
    Private WithEvents _CalculatedFlowOutOfLTS As DataTypes.FlowPcuNode
    Private WithEvents _FlowDiscrepancy As DataTypes.FlowPcuNode
    ''' <summary>
    ''' The two BoolDataItem nodes load through ReadXml and save through WriteXml. All other node
    ''' types use LoadFromXml and ToXmlValue instead.
    ''' </summary>
    Private WithEvents _AdjustedFlowWarning As DataTypes.BoolDataItem
    Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode
    Private WithEvents _CalculatedCapacity As DataTypes.FlowPcuNode
    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
    Private WithEvents _DOSThresholdExceeded As DataTypes.BoolDataItem
    Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField
    Private WithEvents _MeanModulusOfError As DataTypes.DoubleField
    ''' <summary>
    ''' FlowOnRed is the only ScalarNode; it still uses the LoadFromXml and ToXmlValue path, like
    ''' the flow and double fields.
    ''' </summary>
    Private WithEvents _FlowOnRed As DataTypes.ScalarNode
    Private WithEvents _FlowDuringGreen As DataTypes.FlowPcuNode
    Private WithEvents _FlowDuringAfterGreen As DataTypes.FlowPcuNode
    Private WithEvents _FlowDuringGapAccepting As DataTypes.FlowPcuNode
    Private WithEvents _FlowDuringBeforeGreen As DataTypes.FlowPcuNode
    Private WithEvents _ActualGreen As DataTypes.DoubleField
    Private WithEvents _EffectiveGreen As DataTypes.DoubleField

    ''' <summary>
    ''' Each accessor returns the live node, not a snapshot of its value, so a change made through
    ''' it alters this object, and any change event the node raises reaches DataChangedEvent. After
    ''' Dispose, every accessor returns Nothing.
    ''' </summary>
    <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowOutOfLTS() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
        Get
            Return _CalculatedFlowOutOfLTS
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property FlowDiscrepancy() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDiscrepancy
        Get
            Return _FlowDiscrepancy
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property AdjustedFlowWarning() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.AdjustedFlowWarning
        Get
            Return _AdjustedFlowWarning
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedCapacity() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property DOSThresholdExceeded() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.DOSThresholdExceeded
        Get
            Return _DOSThresholdExceeded
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property MeanModulusOfError() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.MeanModulusOfError
        Get
            Return _MeanModulusOfError
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property FlowOnRed() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowOnRed
        Get
            Return _FlowOnRed
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringGreen() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringGreen
        Get
            Return _FlowDuringGreen
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringAfterGreen() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringAfterGreen
        Get
            Return _FlowDuringAfterGreen
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringGapAccepting() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringBeforeGreen() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringBeforeGreen
        Get
            Return _FlowDuringBeforeGreen
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property EffectiveGreen() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.EffectiveGreen
        Get
            Return _EffectiveGreen
        End Get
    End Property
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Same as passing SetDefaults = True, so every node starts with its schema default.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is dereferenced before any node is created.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkResults, _
                   ByVal SetDefaults As Boolean)
        parentPrivate = parentIn

        ' The key "FlowsAndSignals" matches the wrapper element that WriteText writes, and this
        ' element is what WriteText hands to the permission check.
        _SchemaPrivate = parentPrivate.Schema.Children("FlowsAndSignals")

        ' Each node gets this object as owner and a name string identical to the XML element name
        ' that WriteXml selects and WriteText writes for it. Renaming a value therefore means
        ' changing all three strings together.
        _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        _CalculatedFlowOutOfLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowOutOfLTS")
        _FlowDiscrepancy = New DataTypes.FlowPcuNode(Me, "FlowDiscrepancy")
        _AdjustedFlowWarning = New DataTypes.BoolDataItem(Me, "AdjustedFlowWarning")
        _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
        _CalculatedCapacity = New DataTypes.FlowPcuNode(Me, "CalculatedCapacity")
        _DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
        _DOSThresholdExceeded = New DataTypes.BoolDataItem(Me, "DOSThresholdExceeded")
        _PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")
        _MeanModulusOfError = New DataTypes.DoubleField(Me, "MeanModulusOfError")
        _FlowOnRed = New DataTypes.ScalarNode(Me, "FlowOnRed")
        _FlowDuringGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringGreen")
        _FlowDuringAfterGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringAfterGreen")
        _FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, "FlowDuringGapAccepting")
        _FlowDuringBeforeGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringBeforeGreen")
        _ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
        _EffectiveGreen = New DataTypes.DoubleField(Me, "EffectiveGreen")

        ' With SetDefaults False, the nodes keep whatever state their own constructors gave them.
        ' The one-argument constructor never takes that path.
        If SetDefaults Then
            '    give properties the schema default values
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowOutOfLTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDiscrepancy)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdjustedFlowWarning)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThresholdExceeded)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanModulusOfError)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowOnRed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringAfterGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringBeforeGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveGreen)

        End If
    End Sub

    ''' <summary>
    ''' Cloning constructor used by Merge. It builds fresh nodes from the source's per-node schemas
    ''' instead of looking them up by name, and it neither copies values nor applies defaults; Merge
    ''' fills the values afterwards through AddChild. itemToClone must be neither Nothing nor
    ''' disposed, because its node fields are read, while parentIn is only stored here.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkResults, _
                   ByVal itemToClone As EntryLinkFlowsAndSignals)
        parentPrivate = parentIn
        _SchemaPrivate = itemToClone.Schema

        _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        _CalculatedFlowOutOfLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
        _FlowDiscrepancy = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)
        _AdjustedFlowWarning = New DataTypes.BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)
        _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        _CalculatedCapacity = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        _DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _DOSThresholdExceeded = New DataTypes.BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)
        _PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        _MeanModulusOfError = New DataTypes.DoubleField(Me, itemToClone._MeanModulusOfError.Schema)
        _FlowOnRed = New DataTypes.ScalarNode(Me, itemToClone._FlowOnRed.Schema)
        _FlowDuringGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)
        _FlowDuringAfterGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)
        _FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        _FlowDuringBeforeGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)
        _ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
        _EffectiveGreen = New DataTypes.DoubleField(Me, itemToClone._EffectiveGreen.Schema)

    End Sub

#End Region

#Region " IDisposable Support "

    ''' <summary>
    ''' Set by every call of Dispose(Boolean), even when disposing is False, and never reset.
    ''' </summary>
    Private _IsDisposedPrivate As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposedPrivate
        End Get
    End Property

    ''' <summary>
    ''' The flag makes repeat calls do nothing, so only a first call with disposing True releases
    ''' the nodes. If the first call has disposing False, the object is marked disposed without
    ''' releasing its nodes, and later calls then skip them as well.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposedPrivate Then
            If disposing Then
                ' Each node is disposed and then set to Nothing. Because the field is WithEvents,
                ' that assignment also removes Child_DataChanged from the node, so no later events
                ' from it are forwarded.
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

                ' Clearing the parent makes Parent and IParent_Parent return Nothing from now on.
                parentPrivate = Nothing

            End If
        End If
        _IsDisposedPrivate = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Clone, Copy and Serialise "

    ''' <summary>
    ''' Builds a copy of this object under parentIn. parentIn must be a EntryLinkResults, otherwise
    ''' DirectCast throws InvalidCastException.
    ''' </summary>
    Public Overloads Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' The new item gets its own node objects, so later edits to either copy do not reach the
        ' other. Nothing here registers the new item with parentIn; placing it in the parent's
        ' structure is left to the caller.
        Dim newItem As EntryLinkFlowsAndSignals = New EntryLinkFlowsAndSignals(DirectCast(parentIn, EntryLinkResults), Me)
        ' AddChild runs on the new item with Me as the source, so values flow from this object
        ' into the copy.
        newItem.AddChild(Me)
        Return newItem
    End Function

    ''' <summary>
    ''' Overwrites every value here with the one from sourceIn. sourceIn must be a
    ''' EntryLinkFlowsAndSignals, otherwise DirectCast throws InvalidCastException.
    ''' </summary>
    Public Overloads Sub AddChild(ByVal sourceIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Neither this object nor the source may be disposed, or their node fields are Nothing and
        ' the CopyFrom calls fail. The copy runs in field order, so if one CopyFrom throws, the
        ' earlier values have already been replaced and the later ones keep their old state.
        Dim source As EntryLinkFlowsAndSignals = DirectCast(sourceIn, EntryLinkFlowsAndSignals)

        ' Any change events the nodes raise while copying are forwarded one at a time through
        ' Child_DataChanged.
        _CalculatedFlowEnteringLTS.CopyFrom(source._CalculatedFlowEnteringLTS)
        _CalculatedFlowOutOfLTS.CopyFrom(source._CalculatedFlowOutOfLTS)
        _FlowDiscrepancy.CopyFrom(source._FlowDiscrepancy)
        _AdjustedFlowWarning.CopyFrom(source._AdjustedFlowWarning)
        _CalculatedSatFlow.CopyFrom(source._CalculatedSatFlow)
        _CalculatedCapacity.CopyFrom(source._CalculatedCapacity)
        _DegreeOfSaturation.CopyFrom(source._DegreeOfSaturation)
        _DOSThresholdExceeded.CopyFrom(source._DOSThresholdExceeded)
        _PracticalReserveCapacity.CopyFrom(source._PracticalReserveCapacity)
        _MeanModulusOfError.CopyFrom(source._MeanModulusOfError)
        _FlowOnRed.CopyFrom(source._FlowOnRed)
        _FlowDuringGreen.CopyFrom(source._FlowDuringGreen)
        _FlowDuringAfterGreen.CopyFrom(source._FlowDuringAfterGreen)
        _FlowDuringGapAccepting.CopyFrom(source._FlowDuringGapAccepting)
        _FlowDuringBeforeGreen.CopyFrom(source._FlowDuringBeforeGreen)
        _ActualGreen.CopyFrom(source._ActualGreen)
        _EffectiveGreen.CopyFrom(source._EffectiveGreen)

    End Sub

    ''' <summary>
    ''' Despite its name, this method reads. For each value it selects the matching child element of
    ''' xmlIn and loads that node from it. A missing element leaves the current value untouched, so
    ''' a partial node keeps defaults or earlier values, and element order does not matter. For
    ''' example, a node holding only an ActualGreen element changes ActualGreen and nothing else.
    ''' </summary>
    Public Overloads Sub WriteXml(ByVal xmlIn As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        Dim xmlTemp As System.Xml.XmlNode

        ' SelectSingleNode with a bare name is a relative XPath over direct children that returns
        ' the first match. A value nested deeper or spelled with different case is not found, and
        ' a duplicate element after the first is ignored.
        xmlTemp = xmlIn.SelectSingleNode("CalculatedFlowEnteringLTS")
        If Not xmlTemp Is Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("CalculatedFlowOutOfLTS")
        If Not xmlTemp Is Nothing Then
            _CalculatedFlowOutOfLTS.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("FlowDiscrepancy")
        If Not xmlTemp Is Nothing Then
            _FlowDiscrepancy.LoadFromXml(xmlTemp)
        End If

        ' The two BoolDataItem values go through ReadXml rather than LoadFromXml, matching their
        ' WriteXml call in WriteText.
        xmlTemp = xmlIn.SelectSingleNode("AdjustedFlowWarning")
        If Not xmlTemp Is Nothing Then
            _AdjustedFlowWarning.ReadXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("CalculatedSatFlow")
        If Not xmlTemp Is Nothing Then
            _CalculatedSatFlow.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("CalculatedCapacity")
        If Not xmlTemp Is Nothing Then
            _CalculatedCapacity.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("DegreeOfSaturation")
        If Not xmlTemp Is Nothing Then
            _DegreeOfSaturation.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("DOSThresholdExceeded")
        If Not xmlTemp Is Nothing Then
            _DOSThresholdExceeded.ReadXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("PracticalReserveCapacity")
        If Not xmlTemp Is Nothing Then
            _PracticalReserveCapacity.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("MeanModulusOfError")
        If Not xmlTemp Is Nothing Then
            _MeanModulusOfError.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("FlowOnRed")
        If Not xmlTemp Is Nothing Then
            _FlowOnRed.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("FlowDuringGreen")
        If Not xmlTemp Is Nothing Then
            _FlowDuringGreen.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("FlowDuringAfterGreen")
        If Not xmlTemp Is Nothing Then
            _FlowDuringAfterGreen.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("FlowDuringGapAccepting")
        If Not xmlTemp Is Nothing Then
            _FlowDuringGapAccepting.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("FlowDuringBeforeGreen")
        If Not xmlTemp Is Nothing Then
            _FlowDuringBeforeGreen.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("ActualGreen")
        If Not xmlTemp Is Nothing Then
            _ActualGreen.LoadFromXml(xmlTemp)
        End If

        xmlTemp = xmlIn.SelectSingleNode("EffectiveGreen")
        If Not xmlTemp Is Nothing Then
            _EffectiveGreen.LoadFromXml(xmlTemp)
        End If

    End Sub

    Public Overloads Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the permission check fails, nothing at all is written, not even an empty
        ' FlowsAndSignals element. Reading the output back through WriteXml therefore finds no
        ' elements and keeps the existing values.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _SchemaPrivate) Then
            Exit Sub
        End If

        ' The opening and closing tags end with a line break, but the child elements are written
        ' with Write, so all seventeen children sit on a single line between them.
        streamWriterIn.WriteLine("<FlowsAndSignals>")

        Dim strData As String


        ' An empty value string produces a self-closing element; otherwise the string is placed
        ' between the tags verbatim. For example, "1800" gives
        ' <CalculatedFlowEnteringLTS>1800</CalculatedFlowEnteringLTS>, and "" gives
        ' <CalculatedFlowEnteringLTS/>.
        strData = _CalculatedFlowEnteringLTS.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<CalculatedFlowEnteringLTS/>")
        Else
            streamWriterIn.Write("<CalculatedFlowEnteringLTS>" & strData & "</CalculatedFlowEnteringLTS>")
        End If

        strData = _CalculatedFlowOutOfLTS.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<CalculatedFlowOutOfLTS/>")
        Else
            streamWriterIn.Write("<CalculatedFlowOutOfLTS>" & strData & "</CalculatedFlowOutOfLTS>")
        End If

        strData = _FlowDiscrepancy.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<FlowDiscrepancy/>")
        Else
            streamWriterIn.Write("<FlowDiscrepancy>" & strData & "</FlowDiscrepancy>")
        End If

        ' BoolDataItem output comes from its own WriteXml, the counterpart of the ReadXml call
        ' used when loading.
        strData = _AdjustedFlowWarning.WriteXml()
        If strData = "" Then
            streamWriterIn.Write("<AdjustedFlowWarning/>")
        Else
            streamWriterIn.Write("<AdjustedFlowWarning>" & strData & "</AdjustedFlowWarning>")
        End If

        strData = _CalculatedSatFlow.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<CalculatedSatFlow/>")
        Else
            streamWriterIn.Write("<CalculatedSatFlow>" & strData & "</CalculatedSatFlow>")
        End If

        strData = _CalculatedCapacity.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<CalculatedCapacity/>")
        Else
            streamWriterIn.Write("<CalculatedCapacity>" & strData & "</CalculatedCapacity>")
        End If

        strData = _DegreeOfSaturation.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<DegreeOfSaturation/>")
        Else
            streamWriterIn.Write("<DegreeOfSaturation>" & strData & "</DegreeOfSaturation>")
        End If

        strData = _DOSThresholdExceeded.WriteXml()
        If strData = "" Then
            streamWriterIn.Write("<DOSThresholdExceeded/>")
        Else
            streamWriterIn.Write("<DOSThresholdExceeded>" & strData & "</DOSThresholdExceeded>")
        End If

        strData = _PracticalReserveCapacity.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<PracticalReserveCapacity/>")
        Else
            streamWriterIn.Write("<PracticalReserveCapacity>" & strData & "</PracticalReserveCapacity>")
        End If

        strData = _MeanModulusOfError.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<MeanModulusOfError/>")
        Else
            streamWriterIn.Write("<MeanModulusOfError>" & strData & "</MeanModulusOfError>")
        End If

        strData = _FlowOnRed.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<FlowOnRed/>")
        Else
            streamWriterIn.Write("<FlowOnRed>" & strData & "</FlowOnRed>")
        End If

        strData = _FlowDuringGreen.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<FlowDuringGreen/>")
        Else
            streamWriterIn.Write("<FlowDuringGreen>" & strData & "</FlowDuringGreen>")
        End If

        strData = _FlowDuringAfterGreen.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<FlowDuringAfterGreen/>")
        Else
            streamWriterIn.Write("<FlowDuringAfterGreen>" & strData & "</FlowDuringAfterGreen>")
        End If

        strData = _FlowDuringGapAccepting.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<FlowDuringGapAccepting/>")
        Else
            streamWriterIn.Write("<FlowDuringGapAccepting>" & strData & "</FlowDuringGapAccepting>")
        End If

        strData = _FlowDuringBeforeGreen.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<FlowDuringBeforeGreen/>")
        Else
            streamWriterIn.Write("<FlowDuringBeforeGreen>" & strData & "</FlowDuringBeforeGreen>")
        End If

        strData = _ActualGreen.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<ActualGreen/>")
        Else
            streamWriterIn.Write("<ActualGreen>" & strData & "</ActualGreen>")
        End If

        strData = _EffectiveGreen.ToXmlValue()
        If strData = "" Then
            streamWriterIn.Write("<EffectiveGreen/>")
        Else
            streamWriterIn.Write("<EffectiveGreen>" & strData & "</EffectiveGreen>")
        End If

        ' Element names and order here follow the field list. Because WriteXml selects each value
        ' by name, reordering these writes would not change how this class loads them.
        streamWriterIn.WriteLine("</FlowsAndSignals>")
    End Sub

#End Region

    ''' <summary>
    ''' One handler serves all seventeen nodes and passes sender and args on unchanged, so listeners
    ''' on this object see the originating child node as the sender, not this object. A node added
    ''' later is relayed only if it is also listed in the Handles clause.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) _
        Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _
                _FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _
                _CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _
                _DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _
                _PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _
                _FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _
                _FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _
                _FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _
                _EffectiveGreen.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class
End Namespace
