' Holds the eight data fields of one exit-link flare in the results model. It builds them against
' a schema taken from its parent collection and moves them to and from a Flare XML element. Each
' field is created with this flare passed in, and OnChildDataChanged re-raises every field's
' change event, so listeners on the flare hear about changes in any field. Copying takes two
' steps: the cloning constructor builds fresh fields that share the source's schemas, then
' AddChild copies the values across, and Merge runs both steps. Option Strict Off lets Merge and
' AddChild convert their interface-typed arguments to concrete types implicitly.
Option Strict Off
Option Explicit On

Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities

Namespace TransytResults
''' <summary>
''' One flare (short lane) of an exit link, owned by a ExitLinkFlares. Each field raises
''' DataChangedEvent, and the flare passes it on to its listeners.
''' </summary>
Public Class ExitLinkFlare
    Implements IModelObject, IHierarchyNode, Framework.DataModel.IHasIndex, IMembershipItem, IDisposable, IFlare

    ''' <summary>
    ''' Raised with the original sender and arguments whenever any of the eight fields reports a
    ''' change.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _parent As ExitLinkFlares
    Public ReadOnly Property Parent() As ExitLinkFlares
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Returns the same parent as Parent, typed as IModelObject for IHierarchyNode callers.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Set once, in a constructor: either looked up as the "Flare" child of the parent's schema, or
    ''' shared with the flare being cloned.
    ''' </summary>
    Private ReadOnly _schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' Nothing in this class reads or sets this flag, so it holds whatever the owning code last
    ''' assigned.
    ''' </summary>
    Private _isInCollection As Boolean = False
    Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return _isInCollection
        End Get
        Set(ByVal Value As Boolean)
            _isInCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged subscribe to each field. Assigning
    ''' a new object to one of these variables moves the subscription to it, and setting it to
    ''' Nothing in Dispose drops the subscription.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField
    Private WithEvents _Description As Framework.DataModel.Types.MetaString
    Private WithEvents _SaturationFlow As FlowPcuNode
    Private WithEvents _UseQueProb As BoolDataItem
    Private WithEvents _MaximumVehicles As ScalarNode
    Private WithEvents _PercentageOfTraffic As IntNode
    Private WithEvents _EffectiveStorage As ScalarNode
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

    <CollectionItem(True, False)> ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    <CollectionItem(True, False)> ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements IFlare.Description
        Get
            Return _Description
        End Get
    End Property

    <CollectionItem(True, False)> ReadOnly Property SaturationFlow() As FlowPcuNode Implements IFlare.SaturationFlow
        Get
            Return _SaturationFlow
        End Get
    End Property

    <CollectionItem(True, False)> ReadOnly Property UseQueProb() As BoolDataItem Implements IFlare.UseQueProb
        Get
            Return _UseQueProb
        End Get
    End Property

    <CollectionItem(True, False)> ReadOnly Property MaximumVehicles() As ScalarNode Implements IFlare.MaximumVehicles
        Get
            Return _MaximumVehicles
        End Get
    End Property

    <CollectionItem(True, False)> ReadOnly Property PercentageOfTraffic() As IntNode Implements IFlare.PercentageOfTraffic
        Get
            Return _PercentageOfTraffic
        End Get
    End Property

    <CollectionItem(True, False)> ReadOnly Property EffectiveStorage() As ScalarNode Implements IFlare.EffectiveStorage
        Get
            Return _EffectiveStorage
        End Get
    End Property

    <CollectionItem(True, False)> ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IFlare.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

    Public Sub New(ByVal parentIn As ExitLinkFlares)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As ExitLinkFlares, ByVal SetDefaults As Boolean)
        MyBase.New()

        _parent = parentIn
        ' The schema is read from the parent, so parentIn must not be Nothing in this constructor.
        _schema = _parent.Schema.Children.Item("Flare")

        _AttIndex = New ResultIntField(Me, "Index")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
        _UseQueProb = New BoolDataItem(Me, "UseQueProb")
        _MaximumVehicles = New ScalarNode(Me, "MaximumVehicles")
        _PercentageOfTraffic = New IntNode(Me, "PercentageOfTraffic")
        _EffectiveStorage = New ScalarNode(Me, "EffectiveStorage")
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

        ' With SetDefaults False the fields keep the state their constructors give them, ready to
        ' be filled from XML, as ExitLinkLanes does for its lanes. Only seven fields are
        ' initialized here, and AnalysisSetDataGroup is left as constructed in both cases.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseQueProb)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaximumVehicles)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOfTraffic)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveStorage)
        End If
    End Sub

    ''' <summary>
    ''' Builds new fields that reuse itemToClone's schema objects instead of looking names up in the
    ''' parent's schema, so parentIn is only stored here and never read. No values are copied;
    ''' AddChild does that afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkFlares, ByVal itemToClone As ExitLinkFlare)
        MyBase.New()

        _parent = parentIn
        _schema = itemToClone.Schema

        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
        _UseQueProb = New BoolDataItem(Me, itemToClone._UseQueProb.Schema)
        _MaximumVehicles = New ScalarNode(Me, itemToClone._MaximumVehicles.Schema)
        _PercentageOfTraffic = New IntNode(Me, itemToClone._PercentageOfTraffic.Schema)
        _EffectiveStorage = New ScalarNode(Me, itemToClone._EffectiveStorage.Schema)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub

    Private _isDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return (_isDisposed)
        End Get
    End Property

    ''' <summary>
    ''' Only the first call does any work, and later calls change nothing. Fields are disposed and
    ''' released only when disposing is True, but the object is marked disposed either way. After
    ''' disposal the field properties and Parent return Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not (_isDisposed) Then
            If (disposing) Then
                _AttIndex.Dispose()
                _AttIndex = Nothing
                _Description.Dispose()
                _Description = Nothing
                _SaturationFlow.Dispose()
                _SaturationFlow = Nothing
                _UseQueProb.Dispose()
                _UseQueProb = Nothing
                _MaximumVehicles.Dispose()
                _MaximumVehicles = Nothing
                _PercentageOfTraffic.Dispose()
                _PercentageOfTraffic = Nothing
                _EffectiveStorage.Dispose()
                _EffectiveStorage = Nothing
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing

                _parent = Nothing

            End If
        End If
        _isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime not to finalize this object, since cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' parentObject is converted implicitly to ExitLinkFlares, so any other type fails at runtime
    ''' with an invalid cast. The clone is built first and then filled from this flare.
    ''' </summary>
    Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parentCollection As ExitLinkFlares = parentObject
        Dim clone As ExitLinkFlare = New ExitLinkFlare(parentCollection, Me)
        ' The clone's AddChild is given Me as its source, so values flow from this flare into the
        ' clone. The clone is returned without being added to parentCollection, which is left to
        ' the caller.
        DirectCast(clone, IHierarchyNode).AddChild(Me)
        Return (clone)
    End Function


    ''' <summary>
    ''' source is converted to ExitLinkFlare and its values are copied into this flare field by field.
    ''' Description and AnalysisSetDataGroup go through AddChild, while the scalar fields use
    ''' CopyFrom.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' A source of another type fails this implicit conversion with InvalidCastException. A
        ' Nothing source passes the conversion but fails at the first field access below.
        Dim sourceFlare As ExitLinkFlare = source
        ' Fields are overwritten in place rather than replaced, so the change-event subscriptions
        ' made through WithEvents stay attached.
        _AttIndex.CopyFrom(sourceFlare._AttIndex)
        _Description.CopyFrom(sourceFlare._Description)
        _SaturationFlow.CopyFrom(sourceFlare._SaturationFlow)
        _UseQueProb.CopyFrom(sourceFlare._UseQueProb)
        _MaximumVehicles.CopyFrom(sourceFlare._MaximumVehicles)
        _PercentageOfTraffic.CopyFrom(sourceFlare._PercentageOfTraffic)
        _EffectiveStorage.CopyFrom(sourceFlare._EffectiveStorage)
        ' The group item is filled through its own AddChild, the hierarchical copy, rather than
        ' through CopyFrom.
        _AnalysisSetDataGroup.AddChild(sourceFlare._AnalysisSetDataGroup)
    End Sub

    ''' <summary>
    ''' Despite its name, this method reads: it loads each field from node, taking Index from an
    ''' attribute and every other field from a child element of the same name. A missing attribute
    ''' or element leaves that field's current value untouched. Each field uses its own type's read
    ''' method, either LoadFromXml or ReadXml.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements IModelObject.WriteXml

        ' The "@" in the XPath selects the Index attribute, which matches WriteText emitting Index
        ' as an attribute rather than an element.
        Dim indexNode As System.Xml.XmlNode = node.SelectSingleNode("@Index")
        If Not (indexNode Is Nothing) Then _AttIndex.LoadFromXml(indexNode)

        Dim descriptionNode As System.Xml.XmlNode = node.SelectSingleNode("Description")
        If Not (descriptionNode Is Nothing) Then _Description.ReadXml(descriptionNode)

        Dim saturationFlowNode As System.Xml.XmlNode = node.SelectSingleNode("SaturationFlow")
        If Not (saturationFlowNode Is Nothing) Then _SaturationFlow.LoadFromXml(saturationFlowNode)


        Dim useQueProbNode As System.Xml.XmlNode = node.SelectSingleNode("UseQueProb")
        If Not (useQueProbNode Is Nothing) Then _UseQueProb.ReadXml(useQueProbNode)

        Dim maximumVehiclesNode As System.Xml.XmlNode = node.SelectSingleNode("MaximumVehicles")
        If Not (maximumVehiclesNode Is Nothing) Then _MaximumVehicles.LoadFromXml(maximumVehiclesNode)

        Dim percentageOfTrafficNode As System.Xml.XmlNode = node.SelectSingleNode("PercentageOfTraffic")
        If Not (percentageOfTrafficNode Is Nothing) Then _PercentageOfTraffic.LoadFromXml(percentageOfTrafficNode)

        Dim effectiveStorageNode As System.Xml.XmlNode = node.SelectSingleNode("EffectiveStorage")
        If Not (effectiveStorageNode Is Nothing) Then _EffectiveStorage.LoadFromXml(effectiveStorageNode)

        Dim analysisSetDataGroupNode As System.Xml.XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
        ' Elements are found by name, so their order in the XML does not matter when reading.
        If Not (analysisSetDataGroupNode Is Nothing) Then _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)

    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' If the checker rejects this flare's schema, nothing is written at all, not even an empty
        ' Flare element.
        If (PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False) Then Exit Sub

        Dim xmlText As String

        writer.Write("<Flare")
        ' Chr(34) is the double-quote character, so if ToXmlValue returns 2 this line produces
        ' <Flare Index="2">.
        writer.Write(" Index=" & Chr(34) & _AttIndex.ToXmlValue() & Chr(34))
        writer.WriteLine(">")

        ' Every field below follows the same pattern. Empty text gives a self-closing tag, and any
        ' other text is wrapped in opening and closing tags exactly as returned. No line breaks
        ' are written between the field elements, so they all share one line ending with </Flare>.
        xmlText = _Description.GetXmlText()
        If (xmlText = "") Then
            writer.Write("<Description/>")
        Else
            writer.Write("<Description>" & xmlText & "</Description>")
        End If

        xmlText = _SaturationFlow.ToXmlValue()
        If (xmlText = "") Then
            writer.Write("<SaturationFlow/>")
        Else
            writer.Write("<SaturationFlow>" & xmlText & "</SaturationFlow>")
        End If

        xmlText = _UseQueProb.WriteXml()
        If (xmlText = "") Then
            writer.Write("<UseQueProb/>")
        Else
            writer.Write("<UseQueProb>" & xmlText & "</UseQueProb>")
        End If

        xmlText = _MaximumVehicles.ToXmlValue()
        If (xmlText = "") Then
            writer.Write("<MaximumVehicles/>")
        Else
            writer.Write("<MaximumVehicles>" & xmlText & "</MaximumVehicles>")
        End If

        xmlText = _PercentageOfTraffic.SaveToXml()
        If (xmlText = "") Then
            writer.Write("<PercentageOfTraffic/>")
        Else
            writer.Write("<PercentageOfTraffic>" & xmlText & "</PercentageOfTraffic>")
        End If

        xmlText = _EffectiveStorage.ToXmlValue()
        If (xmlText = "") Then
            writer.Write("<EffectiveStorage/>")
        Else
            writer.Write("<EffectiveStorage>" & xmlText & "</EffectiveStorage>")
        End If

        xmlText = _AnalysisSetDataGroup.GetXmlText()
        If (xmlText = "") Then
            writer.Write("<AnalysisSetDataGroup/>")
        Else
            writer.Write("<AnalysisSetDataGroup>" & xmlText & "</AnalysisSetDataGroup>")
        End If

        writer.WriteLine("</Flare>")
    End Sub

    ''' <summary>
    ''' A single handler serves all eight fields. Because sender is passed on unchanged, listeners
    ''' see the field that changed as the sender, not this flare.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _SaturationFlow.DataChangedEvent, _UseQueProb.DataChangedEvent, _MaximumVehicles.DataChangedEvent, _PercentageOfTraffic.DataChangedEvent, _EffectiveStorage.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
