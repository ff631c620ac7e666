' Holds the give-way settings of one entry link: a fixed set of typed value nodes, a list of
' ConflictEntry children and one utility data item, all created and owned by this object. A change
' in any owned node bubbles up through OnChildDataChanged as this object's own DataChangedEvent.
' Copying takes two steps: Merge builds an empty shell with the cloning constructor, which reuses
' only schemas, and then AddChild copies every value and merges each conflict under the new owner.
' WriteXml loads state from an XML node, WriteText emits a GiveWayData element, and Dispose tears
' everything down, after which the object cannot be used.
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities


Namespace TransytResults
''' <summary>
''' Each value field below appears in the same sequence in both constructors, the defaults block,
''' Dispose, AddChild, WriteXml, WriteText and the Handles list of OnChildDataChanged. Adding or
''' removing a field means editing all of these places; otherwise the field will not be created,
''' copied, loaded, saved, released or reported.
''' </summary>
Public Class GiveWayEntry
    Implements IDisposable
    Implements IModelObject
    Implements IConflictHolder

#Region " IDisposable "

    ''' <summary>
    ''' Raised only by OnChildDataChanged, which passes the original child sender and arguments
    ''' through unchanged, so listeners can see which nested node changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by every constructor and cleared in Dispose. Merge and the cloning constructor let the
    ''' same data sit under a different entry link.
    ''' </summary>
    Private _parent As EntryLink
    Public ReadOnly Property Parent() As EntryLink
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface view of the same parent, typed as IModelObject for code that walks the
    ''' hierarchy generically.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Taken from the parent's "GiveWayData" schema child on normal construction, or shared with
    ''' the source item when cloning. WriteText also passes it to the permission check.
    ''' </summary>
    Private ReadOnly _schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

#End Region

#Region " Collections "

#Region " Data Properties "

    ''' <summary>
    ''' Declared WithEvents so its DataChangedEvent is wired to OnChildDataChanged; setting the
    ''' field to Nothing in Dispose also unhooks that handler. The same holds for every WithEvents
    ''' field below.
    ''' </summary>
    Private WithEvents _SameAsMajorLink As BoolDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property SameAsMajorLink() As BoolDataItem Implements IConflictHolder.SameAsMajorLink
        Get
            Return _SameAsMajorLink
        End Get
    End Property

    Private WithEvents _PercentageOpposed As IntNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property PercentageOpposed() As IntNode Implements IConflictHolder.PercentageOpposed
        Get
            Return _PercentageOpposed
        End Get
    End Property

    Private WithEvents _OpposedByConflict1Only As IntNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property OpposedByConflict1Only() As IntNode Implements IConflictHolder.OpposedByConflict1Only
        Get
            Return _OpposedByConflict1Only
        End Get
    End Property

    Private WithEvents _MaxFlowAtGiveWay As FlowPcuNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property MaxFlowAtGiveWay() As FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWay
        Get
            Return _MaxFlowAtGiveWay
        End Get
    End Property

    Private WithEvents _MaxFlowAtGiveWayUnopposed As FlowPcuNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property MaxFlowAtGiveWayUnopposed() As FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWayUnopposed
        Get
            Return _MaxFlowAtGiveWayUnopposed
        End Get
    End Property

    Private WithEvents _MaxCongestedCapacity As FlowPcuNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property MaxCongestedCapacity() As FlowPcuNode Implements IConflictHolder.MaxCongestedCapacity
        Get
            Return _MaxCongestedCapacity
        End Get
    End Property

    Private WithEvents _UseRR67 As BoolDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property UseRR67() As BoolDataItem Implements IConflictHolder.UseRR67
        Get
            Return _UseRR67
        End Get
    End Property

    Private WithEvents _NumberOfStorageSpaces As IntNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property NumberOfStorageSpaces() As IntNode Implements IConflictHolder.NumberOfStorageSpaces
        Get
            Return _NumberOfStorageSpaces
        End Get
    End Property

    Private WithEvents _RadiusOfTurn As DistanceNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property RadiusOfTurn() As DistanceNode Implements IConflictHolder.RadiusOfTurn
        Get
            Return _RadiusOfTurn
        End Get
    End Property

    Private WithEvents _VisibilityRestricted As BoolDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property VisibilityRestricted() As BoolDataItem Implements IConflictHolder.VisibilityRestricted
        Get
            Return _VisibilityRestricted
        End Get
    End Property

    Private WithEvents _VisibilityRestrictedBy As VisibilityRestrictedByType

    <CollectionItem(True, False)> _
    Public ReadOnly Property VisibilityRestrictedBy() As VisibilityRestrictedByType Implements IConflictHolder.VisibilityRestrictedBy
        Get
            Return _VisibilityRestrictedBy
        End Get
    End Property

    Private WithEvents _VisibilityRestrictedByLink As MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property VisibilityRestrictedByLink() As MetaString Implements IConflictHolder.VisibilityRestrictedByLink
        Get
            Return _VisibilityRestrictedByLink
        End Get
    End Property

    Private WithEvents _VisibilityRestrictedByTrafficStream As MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property VisibilityRestrictedByTrafficStream() As MetaString Implements IConflictHolder.VisibilityRestrictedByTrafficStream
        Get
            Return _VisibilityRestrictedByTrafficStream
        End Get
    End Property

    ''' <summary>
    ''' Child conflict records, named "Conflict" to match the repeated XML element that WriteXml
    ''' reads into it.
    ''' </summary>
    Private WithEvents _Conflicts As DataCollection(Of ConflictEntry)
    ''' <summary>
    ''' Exposes the same collection to IConflictHolder consumers as an enumerable of IConflict,
    ''' while Conflicts below gives typed, sortable access to ConflictEntry items.
    ''' </summary>
    Private ReadOnly Property IConflictHolder_Conflict() As ISchemaEnumerable(Of IConflict) Implements IConflictHolder.Conflict
        Get
            Return _Conflicts
        End Get
    End Property

    <CollectionItem(True, True)> _
    Public ReadOnly Property Conflicts() As ISortableList(Of ConflictEntry)
        Get
            Return _Conflicts
        End Get
    End Property

#End Region

#Region " Util Properties "

    ''' <summary>
    ''' Utility item kept beside the data fields. Unlike them, it is copied with AddChild rather
    ''' than CopyFrom, gets no default initialization, and is written via GetXmlText.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property


#End Region

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Convenience overload that always applies defaults, so a new entry starts with one conflict
    ''' and initialized field values.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLink)
        Me.New(parentIn, True)
    End Sub


    ''' <summary>
    ''' Creates every node by name under this object. When SetDefaults is False, the nodes are left
    ''' as constructed and the conflict list stays empty, which is what WriteXml relies on when it
    ''' builds entries from XML.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLink, ByVal SetDefaults As Boolean)

        ' The parent must be set before the schema lookup below, which reads its Schema.
        _parent = parentIn

        'Schema
        _schema = _parent.Schema.Children("GiveWayData")

        'Data Collections
        _SameAsMajorLink = New BoolDataItem(Me, "SameAsMajorLink")
        _PercentageOpposed = New IntNode(Me, "PercentageOpposed")
        _OpposedByConflict1Only = New IntNode(Me, "OpposedByConflict1Only")
        _MaxFlowAtGiveWay = New FlowPcuNode(Me, "MaxFlowAtGiveWay")
        _MaxFlowAtGiveWayUnopposed = New FlowPcuNode(Me, "MaxFlowAtGiveWayUnopposed")
        _MaxCongestedCapacity = New FlowPcuNode(Me, "MaxCongestedCapacity")
        _UseRR67 = New BoolDataItem(Me, "UseRR67")
        _NumberOfStorageSpaces = New IntNode(Me, "NumberOfStorageSpaces")
        _RadiusOfTurn = New DistanceNode(Me, "RadiusOfTurn")
        _VisibilityRestricted = New BoolDataItem(Me, "VisibilityRestricted")
        _VisibilityRestrictedBy = New VisibilityRestrictedByType(Me, "VisibilityRestrictedBy")
        _VisibilityRestrictedByLink = New MetaString(Me, "VisibilityRestrictedByLink")
        _VisibilityRestrictedByTrafficStream = New MetaString(Me, "VisibilityRestrictedByTrafficStream")
        _Conflicts = New DataCollection(Of ConflictEntry)(Me, "Conflict")


        'Util Collections
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")


        'Defaults
        If SetDefaults Then
            ' The default state holds exactly one conflict, itself built with defaults; for
            ' example, New(link) gives Conflicts.Count = 1.
            _Conflicts.Add(New ConflictEntry(Me, SetDefaults))
            ' Each value field is initialized separately after creation; the conflict collection
            ' and AnalysisSetDataGroup get no such call.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_SameAsMajorLink)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOpposed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_OpposedByConflict1Only)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxFlowAtGiveWay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxFlowAtGiveWayUnopposed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxCongestedCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseRR67)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfStorageSpaces)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RadiusOfTurn)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestricted)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedBy)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedByLink)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedByTrafficStream)
        End If

    End Sub


    ''' <summary>
    ''' Cloning constructor: it builds nodes with the source item's schemas but copies no values and
    ''' adds no conflicts. The result stays an empty shell until AddChild fills it, as Merge does.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLink, ByVal itemToClone As GiveWayEntry)

        ' The new parent can differ from itemToClone.Parent; nothing is read from the source's
        ' parent.
        _parent = parentIn

        'Schema
        _schema = itemToClone.Schema

        'Data Collections
        _SameAsMajorLink = New BoolDataItem(Me, itemToClone._SameAsMajorLink.Schema)
        _PercentageOpposed = New IntNode(Me, itemToClone._PercentageOpposed.Schema)
        _OpposedByConflict1Only = New IntNode(Me, itemToClone._OpposedByConflict1Only.Schema)
        _MaxFlowAtGiveWay = New FlowPcuNode(Me, itemToClone._MaxFlowAtGiveWay.Schema)
        _MaxFlowAtGiveWayUnopposed = New FlowPcuNode(Me, itemToClone._MaxFlowAtGiveWayUnopposed.Schema)
        _MaxCongestedCapacity = New FlowPcuNode(Me, itemToClone._MaxCongestedCapacity.Schema)
        _UseRR67 = New BoolDataItem(Me, itemToClone._UseRR67.Schema)
        _NumberOfStorageSpaces = New IntNode(Me, itemToClone._NumberOfStorageSpaces.Schema)
        _RadiusOfTurn = New DistanceNode(Me, itemToClone._RadiusOfTurn.Schema)
        _VisibilityRestricted = New BoolDataItem(Me, itemToClone._VisibilityRestricted.Schema)
        _VisibilityRestrictedBy = New VisibilityRestrictedByType(Me, itemToClone._VisibilityRestrictedBy.Schema)
        _VisibilityRestrictedByLink = New MetaString(Me, itemToClone._VisibilityRestrictedByLink.Schema)
        _VisibilityRestrictedByTrafficStream = New MetaString(Me, itemToClone._VisibilityRestrictedByTrafficStream.Schema)
        ' The collection starts empty here; its entries are added later by AddChild through
        ' ConflictEntry.Merge.
        _Conflicts = New DataCollection(Of ConflictEntry)(Me, itemToClone._Conflicts.Schema)


        'Util Collections
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)


    End Sub

#End Region

#Region " IDisposable Support "

#Region " Properties "

    ''' <summary>
    ''' Set at the end of Dispose(Boolean) whatever the disposing flag is.
    ''' </summary>
    Private _disposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property

#End Region

#Region " Methods "

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second call skips the teardown, so child nodes are not disposed twice and the fields
        ' already set to Nothing are not dereferenced.
        If Not Me._disposed Then
            ' Only the managed teardown path releases children; with disposing False the object is
            ' only marked as disposed.
            If disposing Then

                'Data 
                _SameAsMajorLink.Dispose() : _SameAsMajorLink = Nothing
                _PercentageOpposed.Dispose() : _PercentageOpposed = Nothing
                _OpposedByConflict1Only.Dispose() : _OpposedByConflict1Only = Nothing
                _MaxFlowAtGiveWay.Dispose() : _MaxFlowAtGiveWay = Nothing
                _MaxFlowAtGiveWayUnopposed.Dispose() : _MaxFlowAtGiveWayUnopposed = Nothing
                _MaxCongestedCapacity.Dispose() : _MaxCongestedCapacity = Nothing
                _UseRR67.Dispose() : _UseRR67 = Nothing
                _NumberOfStorageSpaces.Dispose() : _NumberOfStorageSpaces = Nothing
                _RadiusOfTurn.Dispose() : _RadiusOfTurn = Nothing
                _VisibilityRestricted.Dispose() : _VisibilityRestricted = Nothing
                _VisibilityRestrictedBy.Dispose() : _VisibilityRestrictedBy = Nothing
                _VisibilityRestrictedByLink.Dispose() : _VisibilityRestrictedByLink = Nothing
                _VisibilityRestrictedByTrafficStream.Dispose() : _VisibilityRestrictedByTrafficStream = Nothing

                ' Entries are disposed before the list is cleared, because Clear only empties the
                ' collection.
                For Each item As ConflictEntry In _Conflicts
                    item.Dispose()
                Next
                _Conflicts.Clear()
                _Conflicts = Nothing

                'Util 
                _AnalysisSetDataGroup.Dispose() : _AnalysisSetDataGroup = Nothing


                'Parents
                _parent = Nothing

            End If
        End If
        ' After a disposing call every field is Nothing, so AddChild, WriteXml or WriteText on a
        ' disposed entry fails with a NullReferenceException; check IsDisposed first.
        Me._disposed = True
    End Sub

    ''' <summary>
    ''' Public entry point: it runs the managed teardown and then tells the garbage collector not to
    ''' finalize this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns a full copy of this entry placed under parentIn and leaves the source unchanged.
    ''' parentIn must be an EntryLink, since it is converted to that type before use.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim _Parent As EntryLink = parentIn
        ' Step one builds an empty shell with matching schemas.
        Dim clone As New GiveWayEntry(_Parent, Me)
        ' Step two copies every value and merges each conflict into the shell, so the returned
        ' clone owns its own conflict entries.
        clone.AddChild(Me)
        Return clone
    End Function

    ''' <summary>
    ''' Copies state from itemIn into this entry, overwriting the current values. itemIn must be a
    ''' GiveWayEntry.
    ''' </summary>
    Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim item As GiveWayEntry = itemIn

        'Data
        _SameAsMajorLink.CopyFrom(item._SameAsMajorLink)
        ' Field values are copied through each node type's own CopyFrom, one field at a time.
        _PercentageOpposed.CopyFrom(item._PercentageOpposed)
        _OpposedByConflict1Only.CopyFrom(item._OpposedByConflict1Only)
        _MaxFlowAtGiveWay.CopyFrom(item._MaxFlowAtGiveWay)
        _MaxFlowAtGiveWayUnopposed.CopyFrom(item._MaxFlowAtGiveWayUnopposed)
        _MaxCongestedCapacity.CopyFrom(item._MaxCongestedCapacity)
        _UseRR67.CopyFrom(item._UseRR67)
        _NumberOfStorageSpaces.CopyFrom(item._NumberOfStorageSpaces)
        _RadiusOfTurn.CopyFrom(item._RadiusOfTurn)
        _VisibilityRestricted.CopyFrom(item._VisibilityRestricted)
        _VisibilityRestrictedBy.CopyFrom(item._VisibilityRestrictedBy)
        _VisibilityRestrictedByLink.CopyFrom(item._VisibilityRestrictedByLink)
        _VisibilityRestrictedByTrafficStream.CopyFrom(item._VisibilityRestrictedByTrafficStream)

        ' Existing conflicts are replaced, not combined: if this entry had one default conflict
        ' and item has three, the result has three, each a merged copy.
        _Conflicts.Clear()
        ' Each child is merged with Me as its new parent, so the copies belong to this entry
        ' rather than to item.
        For Each ChildItem As ConflictEntry In item._Conflicts
            _Conflicts.Add(ChildItem.Merge(Me))
        Next

        'Util
        _AnalysisSetDataGroup.AddChild(item._AnalysisSetDataGroup)

    End Sub

    ''' <summary>
    ''' Despite its name, this reads state from node into this entry. Each child element that is
    ''' found replaces that field's value, and a missing element leaves the field as it was.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml

        'Data Tags
        Dim xmlNodeStep As XmlNode

        xmlNodeStep = node.SelectSingleNode("SameAsMajorLink")
        ' Load calls depend on the node type: BoolDataItem and MetaString use ReadXml, while
        ' IntNode, FlowPcuNode, DistanceNode and VisibilityRestrictedByType use LoadFromXml. Keep
        ' that pairing when adding fields.
        If Not xmlNodeStep Is Nothing Then _SameAsMajorLink.ReadXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("PercentageOpposed")
        If Not xmlNodeStep Is Nothing Then _PercentageOpposed.LoadFromXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("OpposedByConflict1Only")
        If Not xmlNodeStep Is Nothing Then _OpposedByConflict1Only.LoadFromXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("MaxFlowAtGiveWay")
        If Not xmlNodeStep Is Nothing Then _MaxFlowAtGiveWay.LoadFromXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("MaxFlowAtGiveWayUnopposed")
        If Not xmlNodeStep Is Nothing Then _MaxFlowAtGiveWayUnopposed.LoadFromXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("MaxCongestedCapacity")
        If Not xmlNodeStep Is Nothing Then _MaxCongestedCapacity.LoadFromXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("UseRR67")
        If Not xmlNodeStep Is Nothing Then _UseRR67.ReadXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("NumberOfStorageSpaces")
        If Not xmlNodeStep Is Nothing Then _NumberOfStorageSpaces.LoadFromXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("RadiusOfTurn")
        If Not xmlNodeStep Is Nothing Then _RadiusOfTurn.LoadFromXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("VisibilityRestricted")
        If Not xmlNodeStep Is Nothing Then _VisibilityRestricted.ReadXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("VisibilityRestrictedBy")
        If Not xmlNodeStep Is Nothing Then _VisibilityRestrictedBy.LoadFromXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("VisibilityRestrictedByLink")
        If Not xmlNodeStep Is Nothing Then _VisibilityRestrictedByLink.ReadXml(xmlNodeStep)

        xmlNodeStep = node.SelectSingleNode("VisibilityRestrictedByTrafficStream")
        If Not xmlNodeStep Is Nothing Then _VisibilityRestrictedByTrafficStream.ReadXml(xmlNodeStep)

        ' The conflict list is always rebuilt from the XML, so constructor defaults do not
        ' survive. For example, an entry built with New(link) and loaded from a node with two
        ' Conflict elements ends up with exactly two conflicts; with none, it ends up with zero.
        _Conflicts.Clear()
        For Each xmlNodeItem As XmlNode In node.SelectNodes("Conflict")
            ' Built without defaults so that the XML alone decides its content.
            Dim NewItem As New ConflictEntry(Me, False)
            ' Filled from its own element before it is added to the list.
            NewItem.WriteXml(xmlNodeItem)
            _Conflicts.Add(NewItem)
        Next

        'Util tags
        xmlNodeStep = node.SelectSingleNode("AnalysisSetDataGroup")
        ' AnalysisSetDataGroup is loaded last, after the conflicts, matching its position in
        ' WriteText.
        If Not xmlNodeStep Is Nothing Then _AnalysisSetDataGroup.ReadXml(xmlNodeStep)

    End Sub

    ''' <summary>
    ''' Emits this entry as a GiveWayData element. The opening and closing tags end with a line
    ''' break, while the field tags between them are written with no breaks.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText

        ' When the schema is not permitted for this entry, nothing is written at all, not even the
        ' GiveWayData tags or the conflicts.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False Then Exit Sub

        'Data Tags
        Dim ValueString As String
        writer.WriteLine("<GiveWayData>")

        ' Each value becomes either an empty element or a wrapped one: an empty string gives
        ' "<SameAsMajorLink/>", and a value "v" gives "<SameAsMajorLink>v</SameAsMajorLink>". The
        ' same pattern repeats for every field below.
        ValueString = _SameAsMajorLink.WriteXml
        If ValueString = "" Then
            writer.Write("<SameAsMajorLink/>")
        Else
            writer.Write("<SameAsMajorLink>" & ValueString & "</SameAsMajorLink>")
        End If

        ' Save calls also vary by type: BoolDataItem uses WriteXml, IntNode uses SaveToXml,
        ' FlowPcuNode and DistanceNode use ToXmlValue, and MetaString and SimpleDataItem use
        ' GetXmlText.
        ValueString = _PercentageOpposed.SaveToXml
        If ValueString = "" Then
            writer.Write("<PercentageOpposed/>")
        Else
            writer.Write("<PercentageOpposed>" & ValueString & "</PercentageOpposed>")
        End If

        ValueString = _OpposedByConflict1Only.SaveToXml
        If ValueString = "" Then
            writer.Write("<OpposedByConflict1Only/>")
        Else
            writer.Write("<OpposedByConflict1Only>" & ValueString & "</OpposedByConflict1Only>")
        End If

        ValueString = _MaxFlowAtGiveWay.ToXmlValue
        If ValueString = "" Then
            writer.Write("<MaxFlowAtGiveWay/>")
        Else
            writer.Write("<MaxFlowAtGiveWay>" & ValueString & "</MaxFlowAtGiveWay>")
        End If

        ValueString = _MaxFlowAtGiveWayUnopposed.ToXmlValue
        If ValueString = "" Then
            writer.Write("<MaxFlowAtGiveWayUnopposed/>")
        Else
            writer.Write("<MaxFlowAtGiveWayUnopposed>" & ValueString & "</MaxFlowAtGiveWayUnopposed>")
        End If

        ValueString = _MaxCongestedCapacity.ToXmlValue
        If ValueString = "" Then
            writer.Write("<MaxCongestedCapacity/>")
        Else
            writer.Write("<MaxCongestedCapacity>" & ValueString & "</MaxCongestedCapacity>")
        End If

        ValueString = _UseRR67.WriteXml
        If ValueString = "" Then
            writer.Write("<UseRR67/>")
        Else
            writer.Write("<UseRR67>" & ValueString & "</UseRR67>")
        End If

        ValueString = _NumberOfStorageSpaces.SaveToXml
        If ValueString = "" Then
            writer.Write("<NumberOfStorageSpaces/>")
        Else
            writer.Write("<NumberOfStorageSpaces>" & ValueString & "</NumberOfStorageSpaces>")
        End If

        ValueString = _RadiusOfTurn.ToXmlValue
        If ValueString = "" Then
            writer.Write("<RadiusOfTurn/>")
        Else
            writer.Write("<RadiusOfTurn>" & ValueString & "</RadiusOfTurn>")
        End If

        ValueString = _VisibilityRestricted.WriteXml
        If ValueString = "" Then
            writer.Write("<VisibilityRestricted/>")
        Else
            writer.Write("<VisibilityRestricted>" & ValueString & "</VisibilityRestricted>")
        End If

        ' VisibilityRestrictedBy is serialized through its StringNodeBase type, so the SaveToXml
        ' member bound here is the one seen on that type.
        ValueString = CType(_VisibilityRestrictedBy, DataTypes.StringNodeBase).SaveToXml
        If ValueString = "" Then
            writer.Write("<VisibilityRestrictedBy/>")
        Else
            writer.Write("<VisibilityRestrictedBy>" & ValueString & "</VisibilityRestrictedBy>")
        End If

        ValueString = _VisibilityRestrictedByLink.GetXmlText
        If ValueString = "" Then
            writer.Write("<VisibilityRestrictedByLink/>")
        Else
            writer.Write("<VisibilityRestrictedByLink>" & ValueString & "</VisibilityRestrictedByLink>")
        End If

        ValueString = _VisibilityRestrictedByTrafficStream.GetXmlText
        If ValueString = "" Then
            writer.Write("<VisibilityRestrictedByTrafficStream/>")
        Else
            writer.Write("<VisibilityRestrictedByTrafficStream>" & ValueString & "</VisibilityRestrictedByTrafficStream>")
        End If

        ' Conflicts are written in list order, between the field tags and AnalysisSetDataGroup,
        ' and each entry writes its own markup.
        For Each item As ConflictEntry In _Conflicts
            item.WriteText(writer)
        Next

        'Util tags
        ValueString = _AnalysisSetDataGroup.GetXmlText
        If ValueString = "" Then
            writer.Write("<AnalysisSetDataGroup/>")
        Else
            writer.Write("<AnalysisSetDataGroup>" & ValueString & "</AnalysisSetDataGroup>")
        End If

        ' WriteLine ends the element, so the next item written to the same stream starts on a new
        ' line.
        writer.WriteLine("</GiveWayData>")

    End Sub

    ''' <summary>
    ''' One handler serves all owned nodes listed in Handles. A field left out of this list would
    ''' change without this entry raising DataChangedEvent.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _SameAsMajorLink.DataChangedEvent, _PercentageOpposed.DataChangedEvent, _OpposedByConflict1Only.DataChangedEvent, _MaxFlowAtGiveWay.DataChangedEvent, _MaxFlowAtGiveWayUnopposed.DataChangedEvent, _MaxCongestedCapacity.DataChangedEvent, _UseRR67.DataChangedEvent, _NumberOfStorageSpaces.DataChangedEvent, _RadiusOfTurn.DataChangedEvent, _VisibilityRestricted.DataChangedEvent, _VisibilityRestrictedBy.DataChangedEvent, _VisibilityRestrictedByLink.DataChangedEvent, _VisibilityRestrictedByTrafficStream.DataChangedEvent, _Conflicts.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        ' Forwards sender and e unchanged rather than substituting Me, so the source of the change
        ' is kept as it goes up the hierarchy.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

End Class

End Namespace
