' Holds the give-way settings of one feeder path segment as a set of typed data nodes plus a list
' of conflict records, and moves them between memory, XML and a text stream. A new instance is
' built under a FeederPathSegment whose schema supplies the "GiveWayData" child, and each field
' node is created with this object as its owner. The change events of those nodes are funnelled
' into this object's own DataChangedEvent. WriteXml loads state from an XmlNode, WriteText emits
' it as XML-style markup, and Merge builds a copy under another parent by pairing the cloning
' constructor with AddChild. After Dispose the field nodes and the parent reference are set to
' Nothing, so no member that touches them may be used afterwards.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities

Namespace TransytResults

    ''' <summary>
    ''' Each public data property returns the node object itself rather than its value, so callers
    ''' read and change values through the node. The IConflictHolder members expose these same node
    ''' instances through that interface.
    ''' </summary>
    Public Class FeederPathSegmentGiveWayData : Implements IDisposable, IModelObject, IConflictHolder

        ''' <summary>
        ''' Raised only from _SubDataChanged, whenever one of the owned field nodes or the conflict
        ''' collection reports a change; this class raises it for no change of its own.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly because Dispose clears it; every constructor sets it, and it becomes
        ''' Nothing only after disposal.
        ''' </summary>
        Private _Parent As FeederPathSegment
        ''' <summary>
        ''' Taken from the parent's schema in the defaulting constructor, or shared with the source
        ''' object in the cloning constructor; WriteText passes it to the permission check that
        ''' decides whether anything is written.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        Public ReadOnly Property Parent As FeederPathSegment
            Get
                Return _Parent
            End Get
        End Property
        ''' <summary>
        ''' Explicit interface implementation that returns the same object as Parent, typed as
        ''' IModelObject, so the hierarchy can walk upward without knowing FeederPathSegment.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so the Handles clause on _SubDataChanged follows whatever node is
        ''' assigned here; setting the field to Nothing in Dispose also detaches that handler. The
        ''' same pattern holds for every WithEvents field below.
        ''' </summary>
        Private WithEvents _SameAsMajorLink As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property SameAsMajorLink As BoolDataItem Implements IConflictHolder.SameAsMajorLink
            Get
                Return _SameAsMajorLink
            End Get
        End Property

        Private WithEvents _PercentageOpposed As IntNode
        <CollectionItem(True, False)>
        Public ReadOnly Property PercentageOpposed As IntNode Implements IConflictHolder.PercentageOpposed
            Get
                Return _PercentageOpposed
            End Get
        End Property

        Private WithEvents _OpposedByConflict1Only As IntNode
        <CollectionItem(True, False)>
        Public ReadOnly Property OpposedByConflict1Only As IntNode Implements IConflictHolder.OpposedByConflict1Only
            Get
                Return _OpposedByConflict1Only
            End Get
        End Property

        Private WithEvents _MaxFlowAtGiveWay As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaxFlowAtGiveWay As FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWay
            Get
                Return _MaxFlowAtGiveWay
            End Get
        End Property

        Private WithEvents _MaxFlowAtGiveWayUnopposed As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaxFlowAtGiveWayUnopposed As FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWayUnopposed
            Get
                Return _MaxFlowAtGiveWayUnopposed
            End Get
        End Property

        Private WithEvents _MaxCongestedCapacity As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaxCongestedCapacity As FlowPcuNode Implements IConflictHolder.MaxCongestedCapacity
            Get
                Return _MaxCongestedCapacity
            End Get
        End Property

        Private WithEvents _UseRR67 As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property UseRR67 As BoolDataItem Implements IConflictHolder.UseRR67
            Get
                Return _UseRR67
            End Get
        End Property

        Private WithEvents _NumberOfStorageSpaces As IntNode
        <CollectionItem(True, False)>
        Public ReadOnly Property NumberOfStorageSpaces As IntNode Implements IConflictHolder.NumberOfStorageSpaces
            Get
                Return _NumberOfStorageSpaces
            End Get
        End Property

        Private WithEvents _RadiusOfTurn As DistanceNode
        <CollectionItem(True, False)>
        Public ReadOnly Property RadiusOfTurn As DistanceNode Implements IConflictHolder.RadiusOfTurn
            Get
                Return _RadiusOfTurn
            End Get
        End Property

        Private WithEvents _VisibilityRestricted As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property VisibilityRestricted As BoolDataItem Implements IConflictHolder.VisibilityRestricted
            Get
                Return _VisibilityRestricted
            End Get
        End Property

        Private WithEvents _VisibilityRestrictedBy As VisibilityRestrictedByType
        <CollectionItem(True, False)>
        Public ReadOnly Property VisibilityRestrictedBy As VisibilityRestrictedByType Implements IConflictHolder.VisibilityRestrictedBy
            Get
                Return _VisibilityRestrictedBy
            End Get
        End Property

        Private WithEvents _VisibilityRestrictedByLink As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property VisibilityRestrictedByLink As Framework.DataModel.Types.MetaString Implements IConflictHolder.VisibilityRestrictedByLink
            Get
                Return _VisibilityRestrictedByLink
            End Get
        End Property

        Private WithEvents _VisibilityRestrictedByTrafficStream As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property VisibilityRestrictedByTrafficStream As Framework.DataModel.Types.MetaString Implements IConflictHolder.VisibilityRestrictedByTrafficStream
            Get
                Return _VisibilityRestrictedByTrafficStream
            End Get
        End Property

        ''' <summary>
        ''' The only collection field; it is reached through two properties that return this same
        ''' instance, one typed for the interface and one as a sortable list.
        ''' </summary>
        Private WithEvents _Conflicts As DataCollection(Of FeederPathSegmentGiveWayConflict)
        Private ReadOnly Property IConflictHolder_Conflict As ISchemaEnumerable(Of IConflict) Implements IConflictHolder.Conflict
            Get
                Return _Conflicts
            End Get
        End Property
        ''' <summary>
        ''' Differs from the attribute on the scalar properties only in its second argument being
        ''' True.
        ''' </summary>
        <CollectionItem(True, True)>
        Public ReadOnly Property Conflicts As ISortableList(Of FeederPathSegmentGiveWayConflict)
            Get
                Return _Conflicts
            End Get
        End Property

        ''' <summary>
        ''' The only data field that the defaulting constructor does not give an initial value.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property


        ''' <summary>
        ''' Shortcut for the defaulting path: the new object gets one default conflict and initial
        ''' field values.
        ''' </summary>
        Public Sub New(parentIn As FeederPathSegment)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' When SetDefaults is False the nodes exist but no initial values are applied and the
        ''' conflict list is empty. WriteXml relies on this to build conflicts that it then fills
        ''' from XML.
        ''' </summary>
        Public Sub New(parentIn As FeederPathSegment, SetDefaults As Boolean)

            _Parent = parentIn
            ' parentIn must not be Nothing, since its Schema is read here before any node is
            ' created.
            _Schema = _Parent.Schema.Children("GiveWayData")

            ' Each node receives this object as owner and the name of its schema child; these
            ' names match the element names used by WriteXml and WriteText.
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
            _VisibilityRestrictedByLink = New Framework.DataModel.Types.MetaString(Me, "VisibilityRestrictedByLink")
            _VisibilityRestrictedByTrafficStream = New Framework.DataModel.Types.MetaString(Me, "VisibilityRestrictedByTrafficStream")
            ' The collection starts empty in both construction paths; only the defaulting branch
            ' below adds an entry.
            _Conflicts = New DataCollection(Of FeederPathSegmentGiveWayConflict)(Me, "Conflict")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            If SetDefaults = True Then
                ' SetDefaults is always True inside this branch, so the added conflict is itself
                ' built on its defaulting path.
                _Conflicts.Add(New FeederPathSegmentGiveWayConflict(Me, SetDefaults))

                ' Each scalar node gets its initial value from the shared utility;
                ' _AnalysisSetDataGroup is left out of this list.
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
        ''' Copies structure but not values: every node is created with the schema of its
        ''' counterpart in itemToClone, the conflict list starts empty and no defaults are applied.
        ''' Merge supplies the values afterwards through AddChild, so an object made by this
        ''' constructor alone holds none of itemToClone's values.
        ''' </summary>
        Public Sub New(parentIn As FeederPathSegment, itemToClone As FeederPathSegmentGiveWayData)

            _Parent = parentIn
            ' The schema is reused from itemToClone rather than looked up on parentIn, so the
            ' clone keeps the source's schema even when parentIn differs from the source's parent.
            _Schema = itemToClone.Schema

            ' Node types repeat the field declarations; only the schema is taken from the source
            ' node, and none of its value is taken here.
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
            _VisibilityRestrictedByLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._VisibilityRestrictedByLink.Schema)
            _VisibilityRestrictedByTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._VisibilityRestrictedByTrafficStream.Schema)
            ' The collection gets the source collection's schema but none of its entries; AddChild
            ' adds them later through Merge.
            _Conflicts = New DataCollection(Of FeederPathSegmentGiveWayConflict)(Me, itemToClone._Conflicts.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

        End Sub


#Region "DISPOSABLE"

        ''' <summary>
        ''' Set to True at the end of Dispose(Boolean) whichever branch runs, so a second call finds
        ''' it True and does nothing.
        ''' </summary>
        Private _IsDisposed As Boolean = False
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Disposing True releases every owned node and the parent link; False skips all of that
        ''' and only marks the object disposed.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(Disposing As Boolean)
            ' Guards against repeated disposal, which would otherwise call Dispose on fields
            ' already set to Nothing.
            If _IsDisposed = False Then
                If Disposing = True Then

                    ' Each node is disposed before its field is cleared; once cleared, the
                    ' matching public property returns Nothing.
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

                    ' Conflicts are disposed one by one before Clear, because Clear empties the
                    ' list being enumerated and the loop needs the entries still present.
                    For Each ConflictLoop As FeederPathSegmentGiveWayConflict In _Conflicts
                        ConflictLoop.Dispose()
                    Next
                    ' After this the collection field is Nothing, so both Conflicts and the
                    ' IConflictHolder view return Nothing.
                    _Conflicts.Clear()
                    _Conflicts = Nothing

                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing

                    ' Breaks the upward reference, so Parent returns Nothing from here on.
                    _Parent = Nothing

                End If
            End If

            _IsDisposed = True
        End Sub

        ''' <summary>
        ''' Runs the full managed release and then tells the garbage collector that no finalizer run
        ''' is needed for this object.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' Produces a new object owned by Parent. The cloning constructor builds nodes with this
        ''' object's schemas, then AddChild(Me) copies this object's values and merges its conflicts
        ''' into the new object. The returned object has its own nodes and does not share them with
        ''' this instance.
        ''' </summary>
        Public Function Merge(Parent As IModelObject) As IModelObject Implements IModelObject.Merge

            ' A Parent that is not a FeederPathSegment fails this conversion with InvalidCastException.
            Dim ParentTyped As FeederPathSegment = Parent
            Dim CloneTyped As FeederPathSegmentGiveWayData = New FeederPathSegmentGiveWayData(ParentTyped, Me)

            ' Values arrive only through this call, because the constructor above copies schemas
            ' but no values.
            CloneTyped.AddChild(Me)

            Return CloneTyped

        End Function

        ''' <summary>
        ''' Despite its name, this overwrites this object's values with those of DataObjectIn, which
        ''' must be a FeederPathSegmentGiveWayData; any other type fails the conversion with InvalidCastException.
        ''' </summary>
        Public Sub AddChild(DataObjectIn As IHierarchyNode) Implements IHierarchyNode.AddChild

            Dim DataObjectTyped As FeederPathSegmentGiveWayData = DataObjectIn

            ' Each value node copies its counterpart's value. The nodes themselves are not
            ' replaced, so this object's existing event wiring to them is kept.
            _SameAsMajorLink.CopyFrom(DataObjectTyped._SameAsMajorLink)
            _PercentageOpposed.CopyFrom(DataObjectTyped._PercentageOpposed)
            _OpposedByConflict1Only.CopyFrom(DataObjectTyped._OpposedByConflict1Only)
            _MaxFlowAtGiveWay.CopyFrom(DataObjectTyped._MaxFlowAtGiveWay)
            _MaxFlowAtGiveWayUnopposed.CopyFrom(DataObjectTyped._MaxFlowAtGiveWayUnopposed)
            _MaxCongestedCapacity.CopyFrom(DataObjectTyped._MaxCongestedCapacity)
            _UseRR67.CopyFrom(DataObjectTyped._UseRR67)
            _NumberOfStorageSpaces.CopyFrom(DataObjectTyped._NumberOfStorageSpaces)
            _RadiusOfTurn.CopyFrom(DataObjectTyped._RadiusOfTurn)
            _VisibilityRestricted.CopyFrom(DataObjectTyped._VisibilityRestricted)
            _VisibilityRestrictedBy.CopyFrom(DataObjectTyped._VisibilityRestrictedBy)
            _VisibilityRestrictedByLink.CopyFrom(DataObjectTyped._VisibilityRestrictedByLink)
            _VisibilityRestrictedByTrafficStream.CopyFrom(DataObjectTyped._VisibilityRestrictedByTrafficStream)

            ' The conflict list is replaced, not appended to: existing entries are removed and
            ' each source conflict is merged in. For example, with 2 conflicts here and 3 in
            ' DataObjectIn, the list ends with 3 entries.
            _Conflicts.Clear()
            For Each ConflictLoop As FeederPathSegmentGiveWayConflict In DataObjectTyped._Conflicts
                ' Each source conflict's Merge is called with this object as the Parent argument,
                ' and its result, not the source conflict, is what is stored.
                _Conflicts.Add(ConflictLoop.Merge(Me))
            Next
            ' This group node is filled through its own AddChild, where all the other value nodes
            ' use CopyFrom.
            _AnalysisSetDataGroup.AddChild(DataObjectTyped._AnalysisSetDataGroup)

        End Sub

        ''' <summary>
        ''' Loads this object from XMLNodeIn rather than writing to it: each known child element is
        ''' looked up by name and handed to the matching node's reader. A missing element leaves the
        ''' current value as it was, so reading into a freshly defaulted object keeps the defaults
        ''' for absent fields.
        ''' </summary>
        Public Sub WriteXml(ByVal XMLNodeIn As XmlNode) Implements IModelObject.WriteXml

            Dim XMLNodeTemp As XmlNode

            ' SelectSingleNode with a bare name matches only direct child elements of that name,
            ' and the first match is used if there are several.
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("SameAsMajorLink") : If XMLNodeTemp Is Nothing = False Then _SameAsMajorLink.ReadXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("PercentageOpposed") : If XMLNodeTemp Is Nothing = False Then _PercentageOpposed.LoadFromXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("OpposedByConflict1Only") : If XMLNodeTemp Is Nothing = False Then _OpposedByConflict1Only.LoadFromXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("MaxFlowAtGiveWay") : If XMLNodeTemp Is Nothing = False Then _MaxFlowAtGiveWay.LoadFromXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("MaxFlowAtGiveWayUnopposed") : If XMLNodeTemp Is Nothing = False Then _MaxFlowAtGiveWayUnopposed.LoadFromXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("MaxCongestedCapacity") : If XMLNodeTemp Is Nothing = False Then _MaxCongestedCapacity.LoadFromXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("UseRR67") : If XMLNodeTemp Is Nothing = False Then _UseRR67.ReadXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("NumberOfStorageSpaces") : If XMLNodeTemp Is Nothing = False Then _NumberOfStorageSpaces.LoadFromXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("RadiusOfTurn") : If XMLNodeTemp Is Nothing = False Then _RadiusOfTurn.LoadFromXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("VisibilityRestricted") : If XMLNodeTemp Is Nothing = False Then _VisibilityRestricted.ReadXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("VisibilityRestrictedBy") : If XMLNodeTemp Is Nothing = False Then _VisibilityRestrictedBy.LoadFromXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("VisibilityRestrictedByLink") : If XMLNodeTemp Is Nothing = False Then _VisibilityRestrictedByLink.ReadXml(XMLNodeTemp)
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("VisibilityRestrictedByTrafficStream") : If XMLNodeTemp Is Nothing = False Then _VisibilityRestrictedByTrafficStream.ReadXml(XMLNodeTemp)

            ' Conflicts are always rebuilt from the XML: if XMLNodeIn has no Conflict children the
            ' list ends empty, even when the object was constructed with a default conflict.
            _Conflicts.Clear()
            For Each XMLNodeLoop As XmlNode In XMLNodeIn.SelectNodes("Conflict")
                ' Built with SetDefaults False, then filled from its element before being added,
                ' so the list holds only entries read from the XML.
                Dim ConflictLoop As FeederPathSegmentGiveWayConflict = New FeederPathSegmentGiveWayConflict(Me, False)
                ConflictLoop.WriteXml(XMLNodeLoop)
                _Conflicts.Add(ConflictLoop)
            Next
            ' Read last, after the conflicts, but lookup is by name, so the element's position in
            ' the XML does not matter.
            XMLNodeTemp = XMLNodeIn.SelectSingleNode("AnalysisSetDataGroup") : If XMLNodeTemp Is Nothing = False Then _AnalysisSetDataGroup.ReadXml(XMLNodeTemp)

        End Sub

        ''' <summary>
        ''' Writes this object as a GiveWayData element to StreamWriter. Only the opening and
        ''' closing tags end lines, and every field and conflict is written between them on one
        ''' line. The element order here is the order a reader of the text will see; WriteXml finds
        ''' elements by name and does not depend on it.
        ''' </summary>
        Public Sub WriteText(ByVal StreamWriter As IO.StreamWriter) Implements IModelObject.WriteText

            ' When the check fails nothing is written at all, including the conflicts and the
            ' group node.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = True Then

                StreamWriter.WriteLine("<GiveWayData>")

                'WRITES ALL VARIABLES

                Dim GiveWayData_SameAsMajorLinkString As String = _SameAsMajorLink.WriteXml()
                ' An empty serialized value becomes a self-closing tag; otherwise the string is
                ' wrapped in an opening and closing tag as it is. The same rule repeats for every
                ' field below.
                If GiveWayData_SameAsMajorLinkString = "" Then
                    StreamWriter.Write("<SameAsMajorLink/>")
                Else
                    StreamWriter.Write("<SameAsMajorLink>" & GiveWayData_SameAsMajorLinkString & "</SameAsMajorLink>")
                End If

                Dim GiveWayData_PercentageOpposedString As String = _PercentageOpposed.SaveToXml()
                ' For example, a value string of "50" gives
                ' "<PercentageOpposed>50</PercentageOpposed>", while "" gives
                ' "<PercentageOpposed/>".
                If GiveWayData_PercentageOpposedString = "" Then
                    StreamWriter.Write("<PercentageOpposed/>")
                Else
                    StreamWriter.Write("<PercentageOpposed>" & GiveWayData_PercentageOpposedString & "</PercentageOpposed>")
                End If

                Dim GiveWayData_OpposedByConflict1OnlyString As String = _OpposedByConflict1Only.SaveToXml()
                If GiveWayData_OpposedByConflict1OnlyString = "" Then
                    StreamWriter.Write("<OpposedByConflict1Only/>")
                Else
                    StreamWriter.Write("<OpposedByConflict1Only>" & GiveWayData_OpposedByConflict1OnlyString & "</OpposedByConflict1Only>")
                End If

                Dim GiveWayData_MaxFlowAtGiveWayString As String = _MaxFlowAtGiveWay.ToXmlValue()
                If GiveWayData_MaxFlowAtGiveWayString = "" Then
                    StreamWriter.Write("<MaxFlowAtGiveWay/>")
                Else
                    StreamWriter.Write("<MaxFlowAtGiveWay>" & GiveWayData_MaxFlowAtGiveWayString & "</MaxFlowAtGiveWay>")
                End If

                Dim GiveWayData_MaxFlowAtGiveWayUnopposedString As String = _MaxFlowAtGiveWayUnopposed.ToXmlValue()
                If GiveWayData_MaxFlowAtGiveWayUnopposedString = "" Then
                    StreamWriter.Write("<MaxFlowAtGiveWayUnopposed/>")
                Else
                    StreamWriter.Write("<MaxFlowAtGiveWayUnopposed>" & GiveWayData_MaxFlowAtGiveWayUnopposedString & "</MaxFlowAtGiveWayUnopposed>")
                End If

                Dim GiveWayData_MaxCongestedCapacityString As String = _MaxCongestedCapacity.ToXmlValue()
                If GiveWayData_MaxCongestedCapacityString = "" Then
                    StreamWriter.Write("<MaxCongestedCapacity/>")
                Else
                    StreamWriter.Write("<MaxCongestedCapacity>" & GiveWayData_MaxCongestedCapacityString & "</MaxCongestedCapacity>")
                End If

                Dim GiveWayData_UseRR67String As String = _UseRR67.WriteXml()
                If GiveWayData_UseRR67String = "" Then
                    StreamWriter.Write("<UseRR67/>")
                Else
                    StreamWriter.Write("<UseRR67>" & GiveWayData_UseRR67String & "</UseRR67>")
                End If

                Dim GiveWayData_NumberOfStorageSpacesString As String = _NumberOfStorageSpaces.SaveToXml()
                If GiveWayData_NumberOfStorageSpacesString = "" Then
                    StreamWriter.Write("<NumberOfStorageSpaces/>")
                Else
                    StreamWriter.Write("<NumberOfStorageSpaces>" & GiveWayData_NumberOfStorageSpacesString & "</NumberOfStorageSpaces>")
                End If

                Dim GiveWayData_RadiusOfTurnString As String = _RadiusOfTurn.ToXmlValue()
                If GiveWayData_RadiusOfTurnString = "" Then
                    StreamWriter.Write("<RadiusOfTurn/>")
                Else
                    StreamWriter.Write("<RadiusOfTurn>" & GiveWayData_RadiusOfTurnString & "</RadiusOfTurn>")
                End If

                Dim GiveWayData_VisibilityRestrictedString As String = _VisibilityRestricted.WriteXml()
                If GiveWayData_VisibilityRestrictedString = "" Then
                    StreamWriter.Write("<VisibilityRestricted/>")
                Else
                    StreamWriter.Write("<VisibilityRestricted>" & GiveWayData_VisibilityRestrictedString & "</VisibilityRestricted>")
                End If

                ' The only field here serialized through a cast, in this case to its
                ' DataTypes.StringNodeBase type.
                Dim GiveWayData_VisibilityRestrictedByString As String = CType(_VisibilityRestrictedBy, DataTypes.StringNodeBase).SaveToXml()
                If GiveWayData_VisibilityRestrictedByString = "" Then
                    StreamWriter.Write("<VisibilityRestrictedBy/>")
                Else
                    StreamWriter.Write("<VisibilityRestrictedBy>" & GiveWayData_VisibilityRestrictedByString & "</VisibilityRestrictedBy>")
                End If

                Dim GiveWayData_VisibilityRestrictedByLinkString As String = _VisibilityRestrictedByLink.GetXmlText()
                If GiveWayData_VisibilityRestrictedByLinkString = "" Then
                    StreamWriter.Write("<VisibilityRestrictedByLink/>")
                Else
                    StreamWriter.Write("<VisibilityRestrictedByLink>" & GiveWayData_VisibilityRestrictedByLinkString & "</VisibilityRestrictedByLink>")
                End If

                Dim GiveWayData_VisibilityRestrictedByTrafficStreamString As String = _VisibilityRestrictedByTrafficStream.GetXmlText()
                If GiveWayData_VisibilityRestrictedByTrafficStreamString = "" Then
                    StreamWriter.Write("<VisibilityRestrictedByTrafficStream/>")
                Else
                    StreamWriter.Write("<VisibilityRestrictedByTrafficStream>" & GiveWayData_VisibilityRestrictedByTrafficStreamString & "</VisibilityRestrictedByTrafficStream>")
                End If

                ' Each conflict writes its own markup after the scalar fields and before
                ' AnalysisSetDataGroup; with an empty list nothing appears between them.
                For Each ConflictLoop As FeederPathSegmentGiveWayConflict In _Conflicts
                    ConflictLoop.WriteText(StreamWriter)
                Next
                Dim GiveWayData_AnalysisSetDataGroupString As String = _AnalysisSetDataGroup.GetXmlText()
                If GiveWayData_AnalysisSetDataGroupString = "" Then
                    StreamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    StreamWriter.Write("<AnalysisSetDataGroup>" & GiveWayData_AnalysisSetDataGroupString & "</AnalysisSetDataGroup>")
                End If

                ' WriteLine ends the element's line, so each following write starts on a fresh
                ' line.
                StreamWriter.WriteLine("</GiveWayData>")

            End If

        End Sub

        ''' <summary>
        ''' A single handler for every WithEvents field, including the conflict collection, so any
        ''' change below this object surfaces through one event.
        ''' </summary>
        Private Sub _SubDataChanged(DataObject As IHierarchyNode, AttributeChanged As IDataChangeArgs) Handles _SameAsMajorLink.DataChangedEvent, _PercentageOpposed.DataChangedEvent, _OpposedByConflict1Only.DataChangedEvent, _MaxFlowAtGiveWay.DataChangedEvent, _MaxFlowAtGiveWayUnopposed.DataChangedEvent, _MaxCongestedCapacity.DataChangedEvent, _UseRR67.DataChangedEvent, _NumberOfStorageSpaces.DataChangedEvent, _RadiusOfTurn.DataChangedEvent, _VisibilityRestricted.DataChangedEvent, _VisibilityRestrictedBy.DataChangedEvent, _VisibilityRestrictedByLink.DataChangedEvent, _VisibilityRestrictedByTrafficStream.DataChangedEvent, _Conflicts.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent

            ' The original DataObject and arguments are passed on unchanged, so listeners see the
            ' node that actually changed, not this object.
            RaiseEvent DataChangedEvent(DataObject, AttributeChanged)

        End Sub

    End Class

End Namespace
