' Holds one set of traffic flow and signal timing results as seventeen typed value fields owned by
' a SideResults parent, and moves those values between in-memory objects, XML nodes and a text
' stream. The constructors build every field against this object and a schema element, and may
' fill in defaults. Merge builds a sibling copy by pairing the cloning constructor, which only
' rebuilds empty fields with the same schemas, with AddChild, which then copies each value across.
' WriteXml loads values from child XML elements, WriteText writes them out as an element block,
' and any change in a field is raised again through DataChangedEvent.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Exposes seventeen result fields: nine FlowPcuNode, five DoubleField, two BoolDataItem and one
''' ScalarNode. The same element name string is used for each field in the constructor, WriteXml and
''' WriteText, so renaming or adding a field means changing all three places plus AddChild and
''' Dispose.
''' </summary>
Public Class FlowsAndSignalsModel
    Implements IDisposable, IModelObject, IResultsFlowsAndSignals
    ''' <summary>
    ''' Raised from DataPropertyChanged whenever any of the seventeen owned fields reports a change,
    ''' so listeners only need to subscribe here and not to each field.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#Region " Constructor Region "
    ''' <summary>
    ''' Shorthand for the main constructor with SetDefaults True, so every field starts with its
    ''' initialised value.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds each field with this object as owner and its element name. When SetDefaults is False,
    ''' the fields are left as their constructors made them, for callers that fill the values
    ''' themselves.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults, ByVal SetDefaults As Boolean)
        me_Parent = parentIn
        ' The schema is found by name under the parent's schema, so the parent must already have a
        ' schema with a "FlowsAndSignals" child before this runs.
        me_Schema = me_Parent.Schema.Children("FlowsAndSignals")

        ' Each assignment to a WithEvents field also hooks DataPropertyChanged to that field's
        ' DataChangedEvent. If default initialisation raises a change, it is passed on before any
        ' outside code can have subscribed.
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

        ' Each field is initialised one at a time through the shared utility. The order follows
        ' the declaration order and has no dependency between fields.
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
    ''' Used by Merge to build an empty twin under a new parent. Only schemas are taken from
    ''' itemToClone here and no values are copied, so the values still need a later AddChild call.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults, _
    ByVal itemToClone As FlowsAndSignalsModel)
        me_Parent = parentIn
        ' The schema comes from the source object instead of being looked up under the new parent,
        ' so the copy keeps exactly the same schema element even if the new parent's schema
        ' differs.
        me_Schema = itemToClone.Schema

        ' Each field reuses the schema element of the matching source field rather than a name
        ' lookup, so the clone's fields match the source's fields one for one.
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

#End Region

#Region " Disposal Methods "
    ''' <summary>
    ''' True after either Dispose path has run, including the non-explicit one that releases
    ''' nothing.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean _
    Implements IModelObject.IsDisposed
        Get
            Return me_IsDisposed
        End Get
    End Property

    Private me_IsDisposed As Boolean
    ''' <summary>
    ''' With Explicit True, each owned field is disposed and cleared and the parent link is dropped.
    ''' With Explicit False, only the flag is set. A second call does nothing because of the flag
    ''' check, so fields already cleared to Nothing are never dereferenced again.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal Explicit As Boolean)
        If Not me_IsDisposed Then
            If Explicit Then
                _CalculatedFlowEnteringLTS.Dispose()
                ' Setting a WithEvents field to Nothing also unhooks DataPropertyChanged from the
                ' old field, so a disposed field can no longer raise DataChangedEvent through this
                ' object.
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

                ' Clearing the parent link makes Parent and IHierarchyNode.Parent return Nothing
                ' from now on.
                me_Parent = Nothing
            End If
        End If
        ' The flag is set outside both checks, so IsDisposed becomes True even when nothing was
        ' released.
        me_IsDisposed = True
    End Sub

    ''' <summary>
    ''' Public dispose path: runs the explicit release and then tells the garbage collector that no
    ''' finalization is needed for this object.
    ''' </summary>
    Public Sub Dispose() _
    Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Returns a new object under parentIn that carries copies of this object's values. Building
    ''' the twin first and then calling AddChild(Me) means the copy gets its own field instances,
    ''' with values copied across rather than shared references.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) _
    As IModelObject Implements IModelObject.Merge
        ' Implicit narrowing conversion: a parentIn that is not a SideResults raises
        ' InvalidCastException before any copy is made.
        Dim parent As SideResults = parentIn
        Dim Clone As New FlowsAndSignalsModel(parent, Me)
        ' Fills the freshly built twin with this object's values.
        Clone.AddChild(Me)

        Return Clone
    End Function

    ''' <summary>
    ''' Copies every field value from another FlowsAndSignalsModel into this one by calling CopyFrom
    ''' field by field. Despite the interface name, no child is attached and nothing is added to a
    ''' collection. This object's own field instances, schema and parent are kept.
    ''' </summary>
    Public Sub AddChild(ByVal itemToReadFrom As IHierarchyNode) _
    Implements IHierarchyNode.AddChild
        ' itemToReadFrom must be a FlowsAndSignalsModel. Any other node type fails this conversion
        ' with InvalidCastException, and Nothing would fail at the first field access.
        Dim itemToClone As FlowsAndSignalsModel = itemToReadFrom
        _CalculatedFlowEnteringLTS.CopyFrom(itemToClone._CalculatedFlowEnteringLTS)
        _CalculatedFlowOutOfLTS.CopyFrom(itemToClone._CalculatedFlowOutOfLTS)
        _FlowDiscrepancy.CopyFrom(itemToClone._FlowDiscrepancy)
        _AdjustedFlowWarning.CopyFrom(itemToClone._AdjustedFlowWarning)
        _CalculatedSatFlow.CopyFrom(itemToClone._CalculatedSatFlow)
        _CalculatedCapacity.CopyFrom(itemToClone._CalculatedCapacity)
        _DegreeOfSaturation.CopyFrom(itemToClone._DegreeOfSaturation)
        _DOSThresholdExceeded.CopyFrom(itemToClone._DOSThresholdExceeded)
        _PracticalReserveCapacity.CopyFrom(itemToClone._PracticalReserveCapacity)
        _MeanModulusOfError.CopyFrom(itemToClone._MeanModulusOfError)
        _FlowOnRed.CopyFrom(itemToClone._FlowOnRed)
        _FlowDuringGreen.CopyFrom(itemToClone._FlowDuringGreen)
        _FlowDuringAfterGreen.CopyFrom(itemToClone._FlowDuringAfterGreen)
        _FlowDuringGapAccepting.CopyFrom(itemToClone._FlowDuringGapAccepting)
        _FlowDuringBeforeGreen.CopyFrom(itemToClone._FlowDuringBeforeGreen)
        _ActualGreen.CopyFrom(itemToClone._ActualGreen)
        _EffectiveGreen.CopyFrom(itemToClone._EffectiveGreen)
    End Sub
#End Region

#Region " Schema Methods "
    ''' <summary>
    ''' Set only in a constructor and never changed after, since the backing field is ReadOnly.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement _
    Implements IHierarchyNode.Schema
        Get
            Return me_Schema
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the owning SideResults. It is Nothing after an explicit Dispose.
    ''' </summary>
    Public ReadOnly Property Parent() As SideResults
        Get
            Return me_Parent
        End Get
    End Property

    ''' <summary>
    ''' Private explicit implementation, so callers using IHierarchyNode get the same parent widened
    ''' to IModelObject while class users see the typed Parent property.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject _
    Implements IHierarchyNode.Parent
        Get
            Return me_Parent
        End Get
    End Property

#End Region

#Region " Serialisation Methods "
    ''' <summary>
    ''' Reads values in from xmlNode: each field is loaded from the child element of the same name.
    ''' A missing child leaves that field's current value untouched, so a partial node updates only
    ''' the fields it contains. Element order in the XML does not matter, since each name is looked
    ''' up separately.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) _
    Implements IModelObject.WriteXml
        Dim itemNode As XmlNode

        ' SelectSingleNode with a bare name matches only a direct child element of xmlNode. If
        ' there are several, the first match is used.
        itemNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If Not itemNode Is Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("CalculatedFlowOutOfLTS")
        If Not itemNode Is Nothing Then
            _CalculatedFlowOutOfLTS.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("FlowDiscrepancy")
        If Not itemNode Is Nothing Then
            _FlowDiscrepancy.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("AdjustedFlowWarning")
        If Not itemNode Is Nothing Then
            ' BoolDataItem fields are loaded through ReadXml, while the other field types use
            ' LoadFromXml.
            _AdjustedFlowWarning.ReadXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
        If Not itemNode Is Nothing Then
            _CalculatedSatFlow.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("CalculatedCapacity")
        If Not itemNode Is Nothing Then
            _CalculatedCapacity.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
        If Not itemNode Is Nothing Then
            _DegreeOfSaturation.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("DOSThresholdExceeded")
        If Not itemNode Is Nothing Then
            _DOSThresholdExceeded.ReadXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
        If Not itemNode Is Nothing Then
            _PracticalReserveCapacity.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("MeanModulusOfError")
        If Not itemNode Is Nothing Then
            _MeanModulusOfError.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("FlowOnRed")
        If Not itemNode Is Nothing Then
            _FlowOnRed.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("FlowDuringGreen")
        If Not itemNode Is Nothing Then
            _FlowDuringGreen.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("FlowDuringAfterGreen")
        If Not itemNode Is Nothing Then
            _FlowDuringAfterGreen.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
        If Not itemNode Is Nothing Then
            _FlowDuringGapAccepting.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("FlowDuringBeforeGreen")
        If Not itemNode Is Nothing Then
            _FlowDuringBeforeGreen.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("ActualGreen")
        If Not itemNode Is Nothing Then
            _ActualGreen.LoadFromXml(itemNode)
        End If

        itemNode = xmlNode.SelectSingleNode("EffectiveGreen")
        If Not itemNode Is Nothing Then
            _EffectiveGreen.LoadFromXml(itemNode)
        End If

    End Sub

    ''' <summary>
    ''' Writes a &lt;FlowsAndSignals&gt; block holding one child element per field, in declaration
    ''' order, but only when the schema is permitted for this object. Otherwise nothing at all is
    ''' written, not even an empty element. Only the opening and closing tags end with a line break,
    ''' so the child elements sit together on one line.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) _
    Implements IModelObject.WriteText
        ' The permission check decides for the whole block, with no separate check for each field.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, me_Schema) Then
            streamWriter.WriteLine("<FlowsAndSignals>")

            Dim tempString As String
            tempString = _CalculatedFlowEnteringLTS.ToXmlValue()
            ' An empty value gives a self-closing element. For example, "" writes
            ' <CalculatedFlowEnteringLTS/>, while "12.5" writes
            ' <CalculatedFlowEnteringLTS>12.5</CalculatedFlowEnteringLTS>. The value text is
            ' joined in exactly as returned by ToXmlValue.
            If tempString = "" Then
                streamWriter.Write("<CalculatedFlowEnteringLTS/>")
            Else
                streamWriter.Write("<CalculatedFlowEnteringLTS>" & tempString & "</CalculatedFlowEnteringLTS>")
            End If

            tempString = _CalculatedFlowOutOfLTS.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<CalculatedFlowOutOfLTS/>")
            Else
                streamWriter.Write("<CalculatedFlowOutOfLTS>" & tempString & "</CalculatedFlowOutOfLTS>")
            End If

            tempString = _FlowDiscrepancy.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<FlowDiscrepancy/>")
            Else
                streamWriter.Write("<FlowDiscrepancy>" & tempString & "</FlowDiscrepancy>")
            End If

            ' BoolDataItem supplies its text through WriteXml(), whereas the other field types use
            ' ToXmlValue(). The empty-string rule is the same for both.
            tempString = _AdjustedFlowWarning.WriteXml()
            If tempString = "" Then
                streamWriter.Write("<AdjustedFlowWarning/>")
            Else
                streamWriter.Write("<AdjustedFlowWarning>" & tempString & "</AdjustedFlowWarning>")
            End If

            tempString = _CalculatedSatFlow.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<CalculatedSatFlow/>")
            Else
                streamWriter.Write("<CalculatedSatFlow>" & tempString & "</CalculatedSatFlow>")
            End If

            tempString = _CalculatedCapacity.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<CalculatedCapacity/>")
            Else
                streamWriter.Write("<CalculatedCapacity>" & tempString & "</CalculatedCapacity>")
            End If

            tempString = _DegreeOfSaturation.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<DegreeOfSaturation/>")
            Else
                streamWriter.Write("<DegreeOfSaturation>" & tempString & "</DegreeOfSaturation>")
            End If

            ' Same BoolDataItem pattern as AdjustedFlowWarning, including the self-closing element
            ' when WriteXml returns "".
            tempString = _DOSThresholdExceeded.WriteXml()
            If tempString = "" Then
                streamWriter.Write("<DOSThresholdExceeded/>")
            Else
                streamWriter.Write("<DOSThresholdExceeded>" & tempString & "</DOSThresholdExceeded>")
            End If

            tempString = _PracticalReserveCapacity.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<PracticalReserveCapacity/>")
            Else
                streamWriter.Write("<PracticalReserveCapacity>" & tempString & "</PracticalReserveCapacity>")
            End If

            tempString = _MeanModulusOfError.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<MeanModulusOfError/>")
            Else
                streamWriter.Write("<MeanModulusOfError>" & tempString & "</MeanModulusOfError>")
            End If

            ' FlowOnRed is the only ScalarNode, but it is written through the same ToXmlValue path
            ' as the flow fields.
            tempString = _FlowOnRed.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<FlowOnRed/>")
            Else
                streamWriter.Write("<FlowOnRed>" & tempString & "</FlowOnRed>")
            End If

            tempString = _FlowDuringGreen.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<FlowDuringGreen/>")
            Else
                streamWriter.Write("<FlowDuringGreen>" & tempString & "</FlowDuringGreen>")
            End If

            tempString = _FlowDuringAfterGreen.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<FlowDuringAfterGreen/>")
            Else
                streamWriter.Write("<FlowDuringAfterGreen>" & tempString & "</FlowDuringAfterGreen>")
            End If

            tempString = _FlowDuringGapAccepting.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<FlowDuringGapAccepting/>")
            Else
                streamWriter.Write("<FlowDuringGapAccepting>" & tempString & "</FlowDuringGapAccepting>")
            End If

            tempString = _FlowDuringBeforeGreen.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<FlowDuringBeforeGreen/>")
            Else
                streamWriter.Write("<FlowDuringBeforeGreen>" & tempString & "</FlowDuringBeforeGreen>")
            End If

            tempString = _ActualGreen.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<ActualGreen/>")
            Else
                streamWriter.Write("<ActualGreen>" & tempString & "</ActualGreen>")
            End If

            ' Last field written, so it appears just before the closing tag. A new field added
            ' after it would change the element order of the output.
            tempString = _EffectiveGreen.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<EffectiveGreen/>")
            Else
                streamWriter.Write("<EffectiveGreen>" & tempString & "</EffectiveGreen>")
            End If

            ' The closing tag is written only inside the permission check, so the opening and
            ' closing tags are always written together.
            streamWriter.WriteLine("</FlowsAndSignals>")
        End If
    End Sub
#End Region

#Region " Data Properties "
    ''' <summary>
    ''' One handler for all seventeen fields through the Handles clause. A field added later must be
    ''' listed here, or its changes will not reach DataChangedEvent.
    ''' </summary>
    Private Sub DataPropertyChanged(ByVal sender As IHierarchyNode, _
    ByVal invalidity As IDataChangeArgs) _
    Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _
    _FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _
    _CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _
    _DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _
    _PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _
    _FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _
    _FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _
    _FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _
    _EffectiveGreen.DataChangedEvent
        ' The original field is passed on as sender, not this object, so listeners can tell which
        ' result changed.
        RaiseEvent DataChangedEvent(sender, invalidity)
    End Sub

    ''' <summary>
    ''' Set by the constructors and cleared only by an explicit Dispose. It is not ReadOnly because
    ''' of that clearing.
    ''' </summary>
    Private me_Parent As SideResults
    ''' <summary>
    ''' ReadOnly, so it can be assigned only in the constructors: a name lookup in the main one, or
    ''' taken from the source in the cloning one.
    ''' </summary>
    Private ReadOnly me_Schema As SchemaElement

    ''' <summary>
    ''' Each public property returns the live field instance and has no setter. Callers change
    ''' values through the returned field, and the field then raises the change event that this
    ''' class passes on.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property
    ''' <summary>
    ''' WithEvents fields: assigning to them hooks DataPropertyChanged, and setting them to Nothing
    ''' in Dispose unhooks it.
    ''' </summary>
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowOutOfLTS() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
        Get
            Return _CalculatedFlowOutOfLTS
        End Get
    End Property
    Private WithEvents _CalculatedFlowOutOfLTS As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property FlowDiscrepancy() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDiscrepancy
        Get
            Return _FlowDiscrepancy
        End Get
    End Property
    Private WithEvents _FlowDiscrepancy As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property AdjustedFlowWarning() As BoolDataItem Implements IResultsFlowsAndSignals.AdjustedFlowWarning
        Get
            Return _AdjustedFlowWarning
        End Get
    End Property
    Private WithEvents _AdjustedFlowWarning As BoolDataItem

    <CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property
    Private WithEvents _CalculatedSatFlow As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property
    Private WithEvents _CalculatedCapacity As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsFlowsAndSignals.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property
    Private WithEvents _DegreeOfSaturation As DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property DOSThresholdExceeded() As BoolDataItem Implements IResultsFlowsAndSignals.DOSThresholdExceeded
        Get
            Return _DOSThresholdExceeded
        End Get
    End Property
    Private WithEvents _DOSThresholdExceeded As BoolDataItem

    <CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsFlowsAndSignals.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property
    Private WithEvents _PracticalReserveCapacity As DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property MeanModulusOfError() As DoubleField Implements IResultsFlowsAndSignals.MeanModulusOfError
        Get
            Return _MeanModulusOfError
        End Get
    End Property
    Private WithEvents _MeanModulusOfError As DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property FlowOnRed() As ScalarNode Implements IResultsFlowsAndSignals.FlowOnRed
        Get
            Return _FlowOnRed
        End Get
    End Property
    ''' <summary>
    ''' The only field of type ScalarNode. It is built, initialised, copied, loaded and written the
    ''' same way as the FlowPcuNode fields.
    ''' </summary>
    Private WithEvents _FlowOnRed As ScalarNode

    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringGreen() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGreen
        Get
            Return _FlowDuringGreen
        End Get
    End Property
    Private WithEvents _FlowDuringGreen As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringAfterGreen() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringAfterGreen
        Get
            Return _FlowDuringAfterGreen
        End Get
    End Property
    Private WithEvents _FlowDuringAfterGreen As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringGapAccepting() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property
    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringBeforeGreen() As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringBeforeGreen
        Get
            Return _FlowDuringBeforeGreen
        End Get
    End Property
    Private WithEvents _FlowDuringBeforeGreen As FlowPcuNode

    <CollectionItem(True, False)> Public ReadOnly Property ActualGreen() As DoubleField Implements IResultsFlowsAndSignals.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property
    Private WithEvents _ActualGreen As DoubleField

    ''' <summary>
    ''' Returns Nothing after an explicit Dispose, like every other field property, because Dispose
    ''' clears the backing fields.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property EffectiveGreen() As DoubleField Implements IResultsFlowsAndSignals.EffectiveGreen
        Get
            Return _EffectiveGreen
        End Get
    End Property
    ''' <summary>
    ''' Last of the seventeen backing fields. Each one is created in both constructors, released in
    ''' Dispose, copied in AddChild and listed in DataPropertyChanged.
    ''' </summary>
    Private WithEvents _EffectiveGreen As DoubleField

#End Region

End Class
End Namespace
