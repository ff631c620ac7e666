' Keeps the give-way settings of one path segment as a node in a schema-driven data tree. It owns
' thirteen scalar child nodes, a list of conflict items and an analysis-set group, all created
' with this object as their owner. Each child's DataChangedEvent is re-raised unchanged through
' this object's own event, so listeners higher up see edits made anywhere below. Merge copies the
' object to a new parent in two steps: it builds empty children that share this object's schemas,
' then fills them through AddChild. WriteXml loads values from an XML element, WriteText writes a
' GiveWayData element to a stream when the schema is permitted, and Dispose tears every child
' down.
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities

Namespace TransytResults
    ''' <summary>
    ''' The IConflictHolder members return the same child instances held in the fields, so code
    ''' working through the interface reads and changes this object's own data.
    ''' </summary>
    Public Class PathSegmentGiveWayData
        Implements IDisposable, IModelObject, IConflictHolder

        ''' <summary>
        ''' Raised with the original sender and arguments whenever any child node or the conflict
        ''' list reports a change; see OnChildDataChanged.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly because Dispose sets it to Nothing, which drops the link to the owning
        ''' segment.
        ''' </summary>
        Private _parent As PathSegmentsPathSegment
        ''' <summary>
        ''' Assigned once per constructor: looked up under the parent's schema in the normal
        ''' constructors, or taken from the source object in the clone constructor.
        ''' </summary>
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Every WithEvents field below is listed in the Handles clause of OnChildDataChanged;
        ''' assigning Nothing to one, as Dispose does, detaches that handler from the old child.
        ''' </summary>
        Private WithEvents _SameAsMajorLink As BoolDataItem
        Private WithEvents _PercentageOpposed As IntNode
        Private WithEvents _OpposedByConflict1Only As IntNode
        Private WithEvents _MaxFlowAtGiveWay As FlowPcuNode
        Private WithEvents _MaxFlowAtGiveWayUnopposed As FlowPcuNode
        Private WithEvents _MaxCongestedCapacity As FlowPcuNode
        Private WithEvents _UseRR67 As BoolDataItem
        Private WithEvents _NumberOfStorageSpaces As IntNode
        Private WithEvents _RadiusOfTurn As DistanceNode
        Private WithEvents _VisibilityRestricted As BoolDataItem
        Private WithEvents _VisibilityRestrictedBy As VisibilityRestrictedByType
        Private WithEvents _VisibilityRestrictedByLink As MetaString
        Private WithEvents _VisibilityRestrictedByTrafficStream As MetaString
        ''' <summary>
        ''' The name "Conflict" given to this collection in the constructor is also the element name
        ''' that WriteXml selects, so the two must stay in step.
        ''' </summary>
        Private WithEvents _Conflicts As DataCollection(Of ConflictItem)
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        ''' <summary>
        ''' Set on every call to Dispose(disposing), whatever disposing is; it keeps the child
        ''' teardown from running a second time.
        ''' </summary>
        Private _isDisposed As Boolean

        ''' <summary>
        ''' Typed access to the owner; returns Nothing once the object has been disposed.
        ''' </summary>
        Public ReadOnly Property Parent As PathSegmentsPathSegment
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Same reference as Parent, exposed through the hierarchy interface as a plain
        ''' IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the <see cref="Schema"/> element for this Class.
        ''' </summary>

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' Every scalar property returns the live child node, not a copy of its value, and returns
        ''' Nothing after Dispose.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property SameAsMajorLink As BoolDataItem Implements IConflictHolder.SameAsMajorLink
            Get
                Return _SameAsMajorLink
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property PercentageOpposed As IntNode Implements IConflictHolder.PercentageOpposed
            Get
                Return _PercentageOpposed
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property OpposedByConflict1Only As IntNode Implements IConflictHolder.OpposedByConflict1Only
            Get
                Return _OpposedByConflict1Only
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property MaxFlowAtGiveWay As FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWay
            Get
                Return _MaxFlowAtGiveWay
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property MaxFlowAtGiveWayUnopposed As FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWayUnopposed
            Get
                Return _MaxFlowAtGiveWayUnopposed
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property MaxCongestedCapacity As FlowPcuNode Implements IConflictHolder.MaxCongestedCapacity
            Get
                Return _MaxCongestedCapacity
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property UseRR67 As BoolDataItem Implements IConflictHolder.UseRR67
            Get
                Return _UseRR67
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property NumberOfStorageSpaces As IntNode Implements IConflictHolder.NumberOfStorageSpaces
            Get
                Return _NumberOfStorageSpaces
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property RadiusOfTurn As DistanceNode Implements IConflictHolder.RadiusOfTurn
            Get
                Return _RadiusOfTurn
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property VisibilityRestricted As BoolDataItem Implements IConflictHolder.VisibilityRestricted
            Get
                Return _VisibilityRestricted
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property VisibilityRestrictedBy As VisibilityRestrictedByType Implements IConflictHolder.VisibilityRestrictedBy
            Get
                Return _VisibilityRestrictedBy
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property VisibilityRestrictedByLink As MetaString Implements IConflictHolder.VisibilityRestrictedByLink
            Get
                Return _VisibilityRestrictedByLink
            End Get
        End Property


        <CollectionItem(True, False)>
        Public ReadOnly Property VisibilityRestrictedByTrafficStream As MetaString Implements IConflictHolder.VisibilityRestrictedByTrafficStream
            Get
                Return _VisibilityRestrictedByTrafficStream
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same collection instance as Conflicts, seen through the conflict-holder
        ''' interface as an enumerable of IConflict.
        ''' </summary>
        Private ReadOnly Property IConflictHolder_Conflict As ISchemaEnumerable(Of IConflict) Implements IConflictHolder.Conflict
            Get
                Return _Conflicts
            End Get
        End Property

        ''' <summary>
        ''' The only property here marked CollectionItem(True, True); all the others use (True,
        ''' False).
        ''' </summary>
        <CollectionItem(True, True)>
        Public ReadOnly Property Conflicts As ISortableList(Of ConflictItem)
            Get
                Return _Conflicts
            End Get
        End Property

        ''' <summary>
        ''' Not part of IConflictHolder, so code that only holds the interface cannot reach this
        ''' group.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Convenience overload that always applies defaults, so the result starts with one
        ''' conflict and initialised scalar values.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentsPathSegment)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, because its Schema is read straight away to find the
        ''' GiveWayData element.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentsPathSegment, SetDefaults As Boolean)
            MyBase.New()
            _parent = parentIn

            _schema = _parent.Schema.Children("GiveWayData")
            ' Each child is created with Me as owner and a name string; these names match the
            ' element names used in WriteXml and WriteText.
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
            _Conflicts = New DataCollection(Of ConflictItem)(Me, "Conflict")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            ' With defaults on, the object starts with exactly one conflict. With defaults off,
            ' the list starts empty. The conflict list and AnalysisSetDataGroup are not passed to
            ' InitializeFieldValue.
            If SetDefaults Then
                ' The conflict is built with the same SetDefaults flag, which is True on this
                ' path.
                _Conflicts.Add(New ConflictItem(Me, SetDefaults))
                ' The thirteen scalar children are initialised one by one, in the order the fields
                ' are declared.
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
        ''' Clone-style constructor used by Merge. Each child is built from the schema of the
        ''' matching child of itemToClone, so no values are passed, no defaults are applied and the
        ''' conflict list starts empty. The values arrive afterwards through AddChild.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentsPathSegment, itemToClone As PathSegmentGiveWayData)
            MyBase.New()
            ' The new parent may differ from itemToClone's parent; only schemas are taken from the
            ' source here.
            _parent = parentIn

            ' Shared by reference with itemToClone, so both objects point to the same schema
            ' element.
            _schema = itemToClone.Schema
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
            ' Created empty; AddChild later fills it with conflicts re-parented to this object.
            _Conflicts = New DataCollection(Of ConflictItem)(Me, itemToClone._Conflicts.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

        ''' <summary>
        ''' True after any Dispose call, including Dispose(False), which marks the object without
        ''' touching its children.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' With disposing True, each child is disposed and its field cleared, which also unhooks
        ''' its WithEvents handler; with False, only the flag is set.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' A second call skips all teardown, so children are not disposed twice and the fields
            ' that are already Nothing are not dereferenced.
            If Not _isDisposed Then
                If disposing Then
                    _SameAsMajorLink.Dispose()
                    _SameAsMajorLink = Nothing
                    _PercentageOpposed.Dispose()
                    _PercentageOpposed = Nothing
                    _OpposedByConflict1Only.Dispose()
                    _OpposedByConflict1Only = Nothing
                    _MaxFlowAtGiveWay.Dispose()
                    _MaxFlowAtGiveWay = Nothing
                    _MaxFlowAtGiveWayUnopposed.Dispose()
                    _MaxFlowAtGiveWayUnopposed = Nothing
                    _MaxCongestedCapacity.Dispose()
                    _MaxCongestedCapacity = Nothing
                    _UseRR67.Dispose()
                    _UseRR67 = Nothing
                    _NumberOfStorageSpaces.Dispose()
                    _NumberOfStorageSpaces = Nothing
                    _RadiusOfTurn.Dispose()
                    _RadiusOfTurn = Nothing
                    _VisibilityRestricted.Dispose()
                    _VisibilityRestricted = Nothing
                    _VisibilityRestrictedBy.Dispose()
                    _VisibilityRestrictedBy = Nothing
                    _VisibilityRestrictedByLink.Dispose()
                    _VisibilityRestrictedByLink = Nothing
                    _VisibilityRestrictedByTrafficStream.Dispose()
                    _VisibilityRestrictedByTrafficStream = Nothing
                    ' Items are disposed while they are still in the list; the list is emptied and
                    ' released afterwards.
                    For Each current As ConflictItem In _Conflicts
                        current.Dispose()
                    Next
                    _Conflicts.Clear()
                    _Conflicts = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    ' The parent link is cleared last, after all children; the parent itself is
                    ' left untouched.
                    _parent = Nothing
                End If
            End If
            ' Set outside both checks, so a call with disposing False still marks the object
            ' disposed.
            _isDisposed = True
        End Sub

        ''' <summary>
        ''' Public entry for callers; runs the full teardown and then tells the garbage collector
        ''' that no finalisation is needed for this instance.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Produces a separate copy attached to newParent; this object is left unchanged and still
        ''' belongs to its own parent.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' Throws InvalidCastException if newParent is not a PathSegmentsPathSegment.
            Dim parentIn As PathSegmentsPathSegment = DirectCast(newParent, PathSegmentsPathSegment)
            ' The clone constructor supplies empty children with matching schemas, and AddChild
            ' then copies the values into them, so these two steps must run in this order.
            Dim result As New PathSegmentGiveWayData(parentIn, Me)
            result.AddChild(Me)
            Return result
        End Function

        ''' <summary>
        ''' Copies every value from source, which must be a PathSegmentGiveWayData, or DirectCast throws
        ''' InvalidCastException. Scalar fields are copied in place. Conflicts are rebuilt so the
        ''' copies belong to this object rather than to source.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim itemToClone As PathSegmentGiveWayData = DirectCast(source, PathSegmentGiveWayData)
            ' CopyFrom writes into this object's existing child nodes, so those children must
            ' already exist, as they do after any constructor.
            _SameAsMajorLink.CopyFrom(itemToClone._SameAsMajorLink)
            _PercentageOpposed.CopyFrom(itemToClone._PercentageOpposed)
            _OpposedByConflict1Only.CopyFrom(itemToClone._OpposedByConflict1Only)
            _MaxFlowAtGiveWay.CopyFrom(itemToClone._MaxFlowAtGiveWay)
            _MaxFlowAtGiveWayUnopposed.CopyFrom(itemToClone._MaxFlowAtGiveWayUnopposed)
            _MaxCongestedCapacity.CopyFrom(itemToClone._MaxCongestedCapacity)
            _UseRR67.CopyFrom(itemToClone._UseRR67)
            _NumberOfStorageSpaces.CopyFrom(itemToClone._NumberOfStorageSpaces)
            _RadiusOfTurn.CopyFrom(itemToClone._RadiusOfTurn)
            _VisibilityRestricted.CopyFrom(itemToClone._VisibilityRestricted)
            _VisibilityRestrictedBy.CopyFrom(itemToClone._VisibilityRestrictedBy)
            _VisibilityRestrictedByLink.CopyFrom(itemToClone._VisibilityRestrictedByLink)
            _VisibilityRestrictedByTrafficStream.CopyFrom(itemToClone._VisibilityRestrictedByTrafficStream)
            ' Clearing first makes the result mirror the source: if this object holds the one
            ' default conflict and the source holds two, it ends with two, not three.
            _Conflicts.Clear()
            For Each current As ConflictItem In itemToClone._Conflicts
                ' Merge(Me) makes each copy with this object as its parent; the result is cast
                ' back to ConflictItem, and the cast throws if Merge returns any other type.
                _Conflicts.Add(DirectCast(current.Merge(Me), ConflictItem))
            Next
            ' The analysis-set group is copied through its own AddChild rather than through
            ' CopyFrom.
            _AnalysisSetDataGroup.AddChild(itemToClone._AnalysisSetDataGroup)
        End Sub


        ''' <summary>
        ''' Reads values from node into this object's children; node is expected to be the
        ''' GiveWayData element, with direct child elements named as in the constructor.
        ''' </summary>
        Public Sub WriteXml(node As System.Xml.XmlNode) Implements IModelObject.WriteXml
            ' Each scalar is loaded only if its element exists; a missing element leaves that
            ' child's current value as it was, so defaults or earlier values survive partial XML.
            Dim sameAsMajorLinkNode As System.Xml.XmlNode = node.SelectSingleNode("SameAsMajorLink")
            If sameAsMajorLinkNode IsNot Nothing Then
                ' BoolDataItem and MetaString values load through ReadXml, while the integer,
                ' flow, distance and enumerated nodes load through LoadFromXml.
                _SameAsMajorLink.ReadXml(sameAsMajorLinkNode)
            End If
            Dim percentageOpposedNode As System.Xml.XmlNode = node.SelectSingleNode("PercentageOpposed")
            If percentageOpposedNode IsNot Nothing Then
                _PercentageOpposed.LoadFromXml(percentageOpposedNode)
            End If
            Dim opposedByConflict1OnlyNode As System.Xml.XmlNode = node.SelectSingleNode("OpposedByConflict1Only")
            If opposedByConflict1OnlyNode IsNot Nothing Then
                _OpposedByConflict1Only.LoadFromXml(opposedByConflict1OnlyNode)
            End If
            Dim maxFlowAtGiveWayNode As System.Xml.XmlNode = node.SelectSingleNode("MaxFlowAtGiveWay")
            If maxFlowAtGiveWayNode IsNot Nothing Then
                _MaxFlowAtGiveWay.LoadFromXml(maxFlowAtGiveWayNode)
            End If
            Dim maxFlowAtGiveWayUnopposedNode As System.Xml.XmlNode = node.SelectSingleNode("MaxFlowAtGiveWayUnopposed")
            If maxFlowAtGiveWayUnopposedNode IsNot Nothing Then
                _MaxFlowAtGiveWayUnopposed.LoadFromXml(maxFlowAtGiveWayUnopposedNode)
            End If
            Dim maxCongestedCapacityNode As System.Xml.XmlNode = node.SelectSingleNode("MaxCongestedCapacity")
            If maxCongestedCapacityNode IsNot Nothing Then
                _MaxCongestedCapacity.LoadFromXml(maxCongestedCapacityNode)
            End If
            Dim useRR67Node As System.Xml.XmlNode = node.SelectSingleNode("UseRR67")
            If useRR67Node IsNot Nothing Then
                _UseRR67.ReadXml(useRR67Node)
            End If
            Dim numberOfStorageSpacesNode As System.Xml.XmlNode = node.SelectSingleNode("NumberOfStorageSpaces")
            If numberOfStorageSpacesNode IsNot Nothing Then
                _NumberOfStorageSpaces.LoadFromXml(numberOfStorageSpacesNode)
            End If
            Dim radiusOfTurnNode As System.Xml.XmlNode = node.SelectSingleNode("RadiusOfTurn")
            If radiusOfTurnNode IsNot Nothing Then
                _RadiusOfTurn.LoadFromXml(radiusOfTurnNode)
            End If
            Dim visibilityRestrictedNode As System.Xml.XmlNode = node.SelectSingleNode("VisibilityRestricted")
            If visibilityRestrictedNode IsNot Nothing Then
                _VisibilityRestricted.ReadXml(visibilityRestrictedNode)
            End If
            Dim visibilityRestrictedByNode As System.Xml.XmlNode = node.SelectSingleNode("VisibilityRestrictedBy")
            If visibilityRestrictedByNode IsNot Nothing Then
                _VisibilityRestrictedBy.LoadFromXml(visibilityRestrictedByNode)
            End If
            Dim visibilityRestrictedByLinkNode As System.Xml.XmlNode = node.SelectSingleNode("VisibilityRestrictedByLink")
            If visibilityRestrictedByLinkNode IsNot Nothing Then
                _VisibilityRestrictedByLink.ReadXml(visibilityRestrictedByLinkNode)
            End If
            Dim visibilityRestrictedByTrafficStreamNode As System.Xml.XmlNode = node.SelectSingleNode("VisibilityRestrictedByTrafficStream")
            If visibilityRestrictedByTrafficStreamNode IsNot Nothing Then
                _VisibilityRestrictedByTrafficStream.ReadXml(visibilityRestrictedByTrafficStreamNode)
            End If
            ' Unlike the scalars, the conflict list is always rebuilt: a node with no Conflict
            ' children leaves it empty, even if it held the default conflict before.
            _Conflicts.Clear()
            ' SelectNodes returns matching child elements in document order, so two Conflict
            ' elements become two items in that same order.
            For Each conflictNode As System.Xml.XmlNode In node.SelectNodes("Conflict")
                ' Built with SetDefaults False, so the constructor does not add default content
                ' before conflictNode fills the item.
                Dim conflict As New ConflictItem(Me, False)
                conflict.WriteXml(conflictNode)
                _Conflicts.Add(conflict)
            Next
            ' Loaded last, after the conflicts, like the other optional elements: only when
            ' present.
            Dim analysisSetDataGroupNode As System.Xml.XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If analysisSetDataGroupNode IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes this object as a GiveWayData element only when PermittedTrafficChecker allows its
        ''' schema; otherwise nothing is written, including the conflicts.
        ''' </summary>
        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                ' The opening and closing tags end with a line break, while the child elements
                ' between them are written with Write and so share one line.
                writer.WriteLine("<GiveWayData>")
                Dim text As String = _SameAsMajorLink.WriteXml()
                ' An empty string from a child's serializer becomes a self-closing element such as
                ' <SameAsMajorLink/>; any other text is placed unchanged between an opening and a
                ' closing tag.
                If text = "" Then
                    writer.Write("<SameAsMajorLink/>")
                Else
                    writer.Write("<SameAsMajorLink>" & text & "</SameAsMajorLink>")
                End If
                ' Each node type has its own serializer name: SaveToXml for IntNode, ToXmlValue
                ' for FlowPcuNode and DistanceNode, WriteXml for BoolDataItem, and GetXmlText for
                ' MetaString and SimpleDataItem.
                text = _PercentageOpposed.SaveToXml()
                If text = "" Then
                    writer.Write("<PercentageOpposed/>")
                Else
                    writer.Write("<PercentageOpposed>" & text & "</PercentageOpposed>")
                End If
                text = _OpposedByConflict1Only.SaveToXml()
                If text = "" Then
                    writer.Write("<OpposedByConflict1Only/>")
                Else
                    writer.Write("<OpposedByConflict1Only>" & text & "</OpposedByConflict1Only>")
                End If
                text = _MaxFlowAtGiveWay.ToXmlValue()
                If text = "" Then
                    writer.Write("<MaxFlowAtGiveWay/>")
                Else
                    writer.Write("<MaxFlowAtGiveWay>" & text & "</MaxFlowAtGiveWay>")
                End If
                text = _MaxFlowAtGiveWayUnopposed.ToXmlValue()
                If text = "" Then
                    writer.Write("<MaxFlowAtGiveWayUnopposed/>")
                Else
                    writer.Write("<MaxFlowAtGiveWayUnopposed>" & text & "</MaxFlowAtGiveWayUnopposed>")
                End If
                text = _MaxCongestedCapacity.ToXmlValue()
                If text = "" Then
                    writer.Write("<MaxCongestedCapacity/>")
                Else
                    writer.Write("<MaxCongestedCapacity>" & text & "</MaxCongestedCapacity>")
                End If
                text = _UseRR67.WriteXml()
                If text = "" Then
                    writer.Write("<UseRR67/>")
                Else
                    writer.Write("<UseRR67>" & text & "</UseRR67>")
                End If
                text = _NumberOfStorageSpaces.SaveToXml()
                If text = "" Then
                    writer.Write("<NumberOfStorageSpaces/>")
                Else
                    writer.Write("<NumberOfStorageSpaces>" & text & "</NumberOfStorageSpaces>")
                End If
                text = _RadiusOfTurn.ToXmlValue()
                If text = "" Then
                    writer.Write("<RadiusOfTurn/>")
                Else
                    writer.Write("<RadiusOfTurn>" & text & "</RadiusOfTurn>")
                End If
                text = _VisibilityRestricted.WriteXml()
                If text = "" Then
                    writer.Write("<VisibilityRestricted/>")
                Else
                    writer.Write("<VisibilityRestricted>" & text & "</VisibilityRestricted>")
                End If
                ' The cast makes the call go through the StringNodeBase view of this node.
                text = CType(_VisibilityRestrictedBy, DataTypes.StringNodeBase).SaveToXml()
                If text = "" Then
                    writer.Write("<VisibilityRestrictedBy/>")
                Else
                    writer.Write("<VisibilityRestrictedBy>" & text & "</VisibilityRestrictedBy>")
                End If
                text = _VisibilityRestrictedByLink.GetXmlText()
                If text = "" Then
                    writer.Write("<VisibilityRestrictedByLink/>")
                Else
                    writer.Write("<VisibilityRestrictedByLink>" & text & "</VisibilityRestrictedByLink>")
                End If
                text = _VisibilityRestrictedByTrafficStream.GetXmlText()
                If text = "" Then
                    writer.Write("<VisibilityRestrictedByTrafficStream/>")
                Else
                    writer.Write("<VisibilityRestrictedByTrafficStream>" & text & "</VisibilityRestrictedByTrafficStream>")
                End If
                ' Each conflict writes its own element after the visibility fields and before
                ' AnalysisSetDataGroup, so the output order follows the order of these steps.
                For Each current As ConflictItem In _Conflicts
                    current.WriteText(writer)
                Next
                text = _AnalysisSetDataGroup.GetXmlText()
                If text = "" Then
                    writer.Write("<AnalysisSetDataGroup/>")
                Else
                    writer.Write("<AnalysisSetDataGroup>" & text & "</AnalysisSetDataGroup>")
                End If
                ' The writer is neither flushed nor closed here; the caller owns it.
                writer.WriteLine("</GiveWayData>")
            End If
        End Sub

        ''' <summary>
        ''' One handler serves every WithEvents child. It adds nothing of its own and re-raises the
        ''' event with the original sender, so subscribers can tell which child changed.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _SameAsMajorLink.DataChangedEvent, _PercentageOpposed.DataChangedEvent, _OpposedByConflict1Only.DataChangedEvent, _MaxFlowAtGiveWay.DataChangedEvent, _MaxFlowAtGiveWayUnopposed.DataChangedEvent, _MaxCongestedCapacity.DataChangedEvent, _UseRR67.DataChangedEvent, _NumberOfStorageSpaces.DataChangedEvent, _RadiusOfTurn.DataChangedEvent, _VisibilityRestricted.DataChangedEvent, _VisibilityRestrictedBy.DataChangedEvent, _VisibilityRestrictedByLink.DataChangedEvent, _VisibilityRestrictedByTrafficStream.DataChangedEvent, _Conflicts.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
