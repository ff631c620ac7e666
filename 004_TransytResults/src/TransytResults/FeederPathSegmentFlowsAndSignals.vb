' Holds seventeen result values as typed child fields under a ResultsNode parent, and moves them
' between those fields and XML. The two-argument constructor builds each field from a name after
' finding its own schema under the parent. The clone constructor instead reuses another instance's
' schemas, and Merge pairs it with AddChild to give a value copy under a new parent. WriteXml
' fills the fields from child elements of a node, WriteText writes them out as text, and every
' field's change event is passed on through this object's own DataChangedEvent. Dispose releases
' each field and the parent link, after which the object must not be used.
Imports TRANSYTDataModel.TRANSYTData, System.Xml, System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' The seventeen fields appear in the same order in the constructors, Dispose, AddChild, WriteXml,
''' WriteText and the Handles list of DoDataChanged. Adding or removing a field means editing every
''' one of those places, or that field will be skipped when copying, loading, writing, releasing or
''' raising change events.
''' </summary>
Public Class FeederPathSegmentFlowsAndSignals
    Implements IDisposable, IModelObject, IResultsFlowsAndSignals



    ''' <summary>
    ''' Raised only from DoDataChanged, which relays a child field's change with that field as
    ''' Sender, so a listener here can tell which value changed without subscribing to each field.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Auto-property whose backing field _Parent is written only by the constructors and cleared in
    ''' Dispose, so it returns Nothing once the object is disposed.
    ''' </summary>
    Public ReadOnly Property Parent As ResultsNode
    ''' <summary>
    ''' Explicit interface member that hands out the same _Parent as Parent, typed as IModelObject
    ''' for callers that only know the interface.
    ''' </summary>
    Private ReadOnly Property IResultsFlowsAndSignals_Parent() As IModelObject Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on DoDataChanged can attach to it. Assigning the
    ''' field, as Dispose does when it sets it to Nothing, detaches the handler from the old object.
    ''' </summary>
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property

    Private WithEvents _CalculatedFlowOutOfLTS As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowOutOfLTS As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
        Get
            Return _CalculatedFlowOutOfLTS
        End Get
    End Property

    Private WithEvents _FlowDiscrepancy As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDiscrepancy As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDiscrepancy
        Get
            Return _FlowDiscrepancy
        End Get
    End Property

    ''' <summary>
    ''' Unlike the FlowPcuNode and DoubleField members, the BoolDataItem fields are written with
    ''' WriteXml() and read with ReadXml instead of ToXmlValue and LoadFromXml.
    ''' </summary>
    Private WithEvents _AdjustedFlowWarning As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property AdjustedFlowWarning As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.AdjustedFlowWarning
        Get
            Return _AdjustedFlowWarning
        End Get
    End Property

    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    Private WithEvents _CalculatedCapacity As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedCapacity As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property

    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _DOSThresholdExceeded As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property DOSThresholdExceeded As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.DOSThresholdExceeded
        Get
            Return _DOSThresholdExceeded
        End Get
    End Property

    Private WithEvents _PracticalReserveCapacity As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property

    Private WithEvents _MeanModulusOfError As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property MeanModulusOfError As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.MeanModulusOfError
        Get
            Return _MeanModulusOfError
        End Get
    End Property

    ''' <summary>
    ''' The only ScalarNode field; the other flow values are FlowPcuNode, but it is written and
    ''' loaded through the same ToXmlValue and LoadFromXml calls.
    ''' </summary>
    Private WithEvents _FlowOnRed As ScalarNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowOnRed As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowOnRed
        Get
            Return _FlowOnRed
        End Get
    End Property

    Private WithEvents _FlowDuringGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringGreen As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringGreen
        Get
            Return _FlowDuringGreen
        End Get
    End Property

    Private WithEvents _FlowDuringAfterGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringAfterGreen As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringAfterGreen
        Get
            Return _FlowDuringAfterGreen
        End Get
    End Property

    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property

    Private WithEvents _FlowDuringBeforeGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringBeforeGreen As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringBeforeGreen
        Get
            Return _FlowDuringBeforeGreen
        End Get
    End Property

    Private WithEvents _ActualGreen As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property

    Private WithEvents _EffectiveGreen As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property EffectiveGreen As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.EffectiveGreen
        Get
            Return _EffectiveGreen
        End Get
    End Property

    ''' <summary>
    ''' Same as passing SetDefaults True, so InitializeFieldValue runs on every field.
    ''' </summary>
    Public Sub New(parentIn As ResultsNode)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' Builds all seventeen fields fresh; SetDefaults decides whether each is then given its
    ''' initial value.
    ''' </summary>
    Public Sub New(parentIn As ResultsNode, SetDefaults As Boolean)

        ' Parent has to be assigned first because the next line reads Parent.Schema. A Nothing
        ' parentIn therefore fails with NullReferenceException on that line.
        Parent = parentIn
        Me.Schema = Parent.Schema.Children("FlowsAndSignals")

        ' Each string passed here is the same element name WriteXml looks up and WriteText writes
        ' for that field, so a rename has to be made in all three places.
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

        ' With SetDefaults False no InitializeFieldValue call is made, and the fields keep
        ' whatever state their constructors leave.
        If SetDefaults Then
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
    ''' <summary>
    ''' Copies structure but not values. Each new field is built from the matching field's schema in
    ''' itemToClone rather than from a name, and no defaults are applied. Values arrive only if
    ''' AddChild is called afterwards, as Merge does.
    ''' </summary>
    Public Sub New(parentIn As ResultsNode, itemToClone As FeederPathSegmentFlowsAndSignals)

        Parent = parentIn

        ' parentIn is not consulted for a schema here, so this constructor works even when
        ' parentIn's schema would not have a "FlowsAndSignals" child.
        Me.Schema = itemToClone.Schema

        Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        Me._CalculatedFlowOutOfLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
        Me._FlowDiscrepancy = New FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)
        Me._AdjustedFlowWarning = New BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)
        Me._CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        Me._CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        Me._DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        Me._DOSThresholdExceeded = New BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)
        Me._PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        Me._MeanModulusOfError = New DoubleField(Me, itemToClone._MeanModulusOfError.Schema)
        Me._FlowOnRed = New ScalarNode(Me, itemToClone._FlowOnRed.Schema)
        Me._FlowDuringGreen = New FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)
        Me._FlowDuringAfterGreen = New FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)
        Me._FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        Me._FlowDuringBeforeGreen = New FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)
        Me._ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
        Me._EffectiveGreen = New DoubleField(Me, itemToClone._EffectiveGreen.Schema)

    End Sub

    ''' <summary>
    ''' Auto-property set through its backing field _IsDisposed at the end of Dispose(disposing).
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed

    ''' <summary>
    ''' Standard dispose pattern: disposing True releases the child fields and the parent link.
    ''' False only marks the object disposed.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' Makes repeated calls no-ops, so no field is disposed twice. Without it, a second call
        ' would call Dispose on fields already set to Nothing.
        If Not IsDisposed Then
            If disposing Then

                ' Each field is disposed and then set to Nothing. After this, AddChild, WriteXml
                ' and WriteText would dereference Nothing, so nothing may call them on a disposed
                ' instance.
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

                ' Clears the backing field shared by Parent and IResultsFlowsAndSignals_Parent, so
                ' both return Nothing from here on.
                _Parent = Nothing

            End If
        End If
        ' Set whether or not disposing was True. A Dispose(False) call therefore blocks any later
        ' Dispose(True) from releasing the fields.
        Me._IsDisposed = True
    End Sub
    ''' <summary>
    ''' Public entry that always releases the managed fields by passing True.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this instance, since cleanup has already
        ' been done.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new instance under parentIn holding copies of this instance's values; Me itself is
    ''' left unchanged.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' CType throws InvalidCastException when parentIn is an IModelObject that is not a
        ' ResultsNode.
        Dim newParent = CType(parentIn, ResultsNode)
        ' The clone constructor gives result fields with the same schemas as Me but no values yet.
        Dim result = New FeederPathSegmentFlowsAndSignals(newParent, Me)
        ' Copies each value from Me into result field by field. If Me's DegreeOfSaturation holds
        ' 0.85, result's DegreeOfSaturation holds 0.85 as well, while remaining a separate field
        ' object under the new parent.
        result.AddChild(Me)
        Return result
    End Function
    ''' <summary>
    ''' Replaces all seventeen field values of Me with those in Other. Each field is overwritten,
    ''' not combined. Other must be a FeederPathSegmentFlowsAndSignals, or the CType throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(Other As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim i = CType(Other, FeederPathSegmentFlowsAndSignals)

        ' Each copy pairs fields of the same type and name, so a field added to only one side of
        ' this list keeps its old value.
        Me._CalculatedFlowEnteringLTS.CopyFrom(i._CalculatedFlowEnteringLTS)
        Me._CalculatedFlowOutOfLTS.CopyFrom(i._CalculatedFlowOutOfLTS)
        Me._FlowDiscrepancy.CopyFrom(i._FlowDiscrepancy)
        Me._AdjustedFlowWarning.CopyFrom(i._AdjustedFlowWarning)
        Me._CalculatedSatFlow.CopyFrom(i._CalculatedSatFlow)
        Me._CalculatedCapacity.CopyFrom(i._CalculatedCapacity)
        Me._DegreeOfSaturation.CopyFrom(i._DegreeOfSaturation)
        Me._DOSThresholdExceeded.CopyFrom(i._DOSThresholdExceeded)
        Me._PracticalReserveCapacity.CopyFrom(i._PracticalReserveCapacity)
        Me._MeanModulusOfError.CopyFrom(i._MeanModulusOfError)
        Me._FlowOnRed.CopyFrom(i._FlowOnRed)
        Me._FlowDuringGreen.CopyFrom(i._FlowDuringGreen)
        Me._FlowDuringAfterGreen.CopyFrom(i._FlowDuringAfterGreen)
        Me._FlowDuringGapAccepting.CopyFrom(i._FlowDuringGapAccepting)
        Me._FlowDuringBeforeGreen.CopyFrom(i._FlowDuringBeforeGreen)
        Me._ActualGreen.CopyFrom(i._ActualGreen)
        Me._EffectiveGreen.CopyFrom(i._EffectiveGreen)

    End Sub

    ''' <summary>
    ''' Despite its name this reads XML: it loads the fields from child elements of xmlNode and
    ''' writes nothing out.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml

        Dim currentNode As XmlNode

        ' A plain name given to SelectSingleNode is an XPath step relative to xmlNode, so it
        ' matches the first direct child element with that name. When the element is absent the
        ' result is Nothing and the field keeps its current value. A node holding only <FlowOnRed>
        ' therefore changes just _FlowOnRed and leaves the other sixteen fields as they were.
        currentNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If currentNode IsNot Nothing Then _CalculatedFlowEnteringLTS.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("CalculatedFlowOutOfLTS")
        If currentNode IsNot Nothing Then _CalculatedFlowOutOfLTS.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("FlowDiscrepancy")
        If currentNode IsNot Nothing Then _FlowDiscrepancy.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("AdjustedFlowWarning")
        ' Boolean fields load through ReadXml, matching the WriteXml() call WriteText uses for
        ' them.
        If currentNode IsNot Nothing Then _AdjustedFlowWarning.ReadXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
        If currentNode IsNot Nothing Then _CalculatedSatFlow.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("CalculatedCapacity")
        If currentNode IsNot Nothing Then _CalculatedCapacity.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
        If currentNode IsNot Nothing Then _DegreeOfSaturation.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("DOSThresholdExceeded")
        ' Same ReadXml path as AdjustedFlowWarning, the other BoolDataItem field.
        If currentNode IsNot Nothing Then _DOSThresholdExceeded.ReadXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
        If currentNode IsNot Nothing Then _PracticalReserveCapacity.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("MeanModulusOfError")
        If currentNode IsNot Nothing Then _MeanModulusOfError.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("FlowOnRed")
        If currentNode IsNot Nothing Then _FlowOnRed.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("FlowDuringGreen")
        If currentNode IsNot Nothing Then _FlowDuringGreen.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("FlowDuringAfterGreen")
        If currentNode IsNot Nothing Then _FlowDuringAfterGreen.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
        If currentNode IsNot Nothing Then _FlowDuringGapAccepting.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("FlowDuringBeforeGreen")
        If currentNode IsNot Nothing Then _FlowDuringBeforeGreen.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("ActualGreen")
        If currentNode IsNot Nothing Then _ActualGreen.LoadFromXml(currentNode)
        currentNode = xmlNode.SelectSingleNode("EffectiveGreen")
        If currentNode IsNot Nothing Then _EffectiveGreen.LoadFromXml(currentNode)

    End Sub
    ''' <summary>
    ''' Set only in the constructors: looked up under the parent, or taken from the item being
    ''' cloned.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
    ''' <summary>
    ''' Writes the fields as a FlowsAndSignals element, building each child element by string
    ''' concatenation rather than through an XML writer.
    ''' </summary>
    Public Sub WriteText(xmlWriter As StreamWriter) Implements IModelObject.WriteText
        ' If the schema is not permitted, nothing at all is written, not even an empty
        ' FlowsAndSignals element.
        If (PermittedTrafficChecker.IsSchemaPermitted(Me, Schema)) Then
            ' The opening tag ends with a newline. The seventeen child elements that follow are
            ' written with Write, so they all land on one line, which the closing WriteLine ends.
            xmlWriter.WriteLine("<FlowsAndSignals>")

            ' s is reused for every field. An empty value gives a self-closing tag, so a value of
            ' 120 writes <CalculatedFlowEnteringLTS>120</CalculatedFlowEnteringLTS>, and an empty
            ' one writes <CalculatedFlowEnteringLTS/>.
            Dim s = _CalculatedFlowEnteringLTS.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<CalculatedFlowEnteringLTS/>")
            Else
                xmlWriter.Write("<CalculatedFlowEnteringLTS>" + s + "</CalculatedFlowEnteringLTS>")
            End If

            s = _CalculatedFlowOutOfLTS.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<CalculatedFlowOutOfLTS/>")
            Else
                xmlWriter.Write("<CalculatedFlowOutOfLTS>" + s + "</CalculatedFlowOutOfLTS>")
            End If

            s = _FlowDiscrepancy.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<FlowDiscrepancy/>")
            Else
                xmlWriter.Write("<FlowDiscrepancy>" + s + "</FlowDiscrepancy>")
            End If

            ' BoolDataItem gives its text through WriteXml() rather than ToXmlValue; the empty
            ' check and tag wrapping are the same as for the other fields.
            s = _AdjustedFlowWarning.WriteXml()
            If s = "" Then
                xmlWriter.Write("<AdjustedFlowWarning/>")
            Else
                xmlWriter.Write("<AdjustedFlowWarning>" + s + "</AdjustedFlowWarning>")
            End If

            s = _CalculatedSatFlow.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<CalculatedSatFlow/>")
            Else
                xmlWriter.Write("<CalculatedSatFlow>" + s + "</CalculatedSatFlow>")
            End If

            s = _CalculatedCapacity.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<CalculatedCapacity/>")
            Else
                xmlWriter.Write("<CalculatedCapacity>" + s + "</CalculatedCapacity>")
            End If

            s = _DegreeOfSaturation.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<DegreeOfSaturation/>")
            Else
                xmlWriter.Write("<DegreeOfSaturation>" + s + "</DegreeOfSaturation>")
            End If

            ' Second boolean field, serialised through WriteXml() like AdjustedFlowWarning.
            s = _DOSThresholdExceeded.WriteXml()
            If s = "" Then
                xmlWriter.Write("<DOSThresholdExceeded/>")
            Else
                xmlWriter.Write("<DOSThresholdExceeded>" + s + "</DOSThresholdExceeded>")
            End If

            s = _PracticalReserveCapacity.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<PracticalReserveCapacity/>")
            Else
                xmlWriter.Write("<PracticalReserveCapacity>" + s + "</PracticalReserveCapacity>")
            End If

            s = _MeanModulusOfError.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<MeanModulusOfError/>")
            Else
                xmlWriter.Write("<MeanModulusOfError>" + s + "</MeanModulusOfError>")
            End If

            ' FlowOnRed's ScalarNode value uses the same ToXmlValue path as the FlowPcuNode
            ' fields.
            s = _FlowOnRed.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<FlowOnRed/>")
            Else
                xmlWriter.Write("<FlowOnRed>" + s + "</FlowOnRed>")
            End If

            s = _FlowDuringGreen.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<FlowDuringGreen/>")
            Else
                xmlWriter.Write("<FlowDuringGreen>" + s + "</FlowDuringGreen>")
            End If

            s = _FlowDuringAfterGreen.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<FlowDuringAfterGreen/>")
            Else
                xmlWriter.Write("<FlowDuringAfterGreen>" + s + "</FlowDuringAfterGreen>")
            End If

            s = _FlowDuringGapAccepting.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<FlowDuringGapAccepting/>")
            Else
                xmlWriter.Write("<FlowDuringGapAccepting>" + s + "</FlowDuringGapAccepting>")
            End If

            s = _FlowDuringBeforeGreen.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<FlowDuringBeforeGreen/>")
            Else
                xmlWriter.Write("<FlowDuringBeforeGreen>" + s + "</FlowDuringBeforeGreen>")
            End If

            s = _ActualGreen.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<ActualGreen/>")
            Else
                xmlWriter.Write("<ActualGreen>" + s + "</ActualGreen>")
            End If

            s = _EffectiveGreen.ToXmlValue()
            If s = "" Then
                xmlWriter.Write("<EffectiveGreen/>")
            Else
                xmlWriter.Write("<EffectiveGreen>" + s + "</EffectiveGreen>")
            End If

            ' Closes the element and ends the line that holds all the child elements.
            xmlWriter.WriteLine("</FlowsAndSignals>")
        End If
    End Sub

    ''' <summary>
    ''' The Handles clause subscribes this one method to the change event of every field; it stays
    ''' attached only while each WithEvents field still refers to the same object.
    ''' </summary>
    Private Sub DoDataChanged(ByVal Sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _EffectiveGreen.DataChangedEvent
        ' Passes the child's own Sender and arguments upward unchanged rather than substituting
        ' Me, so listeners receive the field that changed.
        RaiseEvent DataChangedEvent(Sender, e)
    End Sub

End Class
End Namespace
