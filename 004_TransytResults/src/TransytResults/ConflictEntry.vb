' Holds one conflict result as a node in a hierarchical data model, owned by a GiveWayEntry and
' described by the "Conflict" child of the parent's schema. Thirteen typed field objects carry its
' values. Each is created with this entry as its owner and declared WithEvents, so their change
' events come out as one DataChangedEvent on the entry. Values come in through WriteXml, which
' reads from an XmlNode, or through Merge and AddChild, which copy from another entry. They go out
' through WriteText as a Conflict element on a stream, and Dispose releases every field and the
' parent link.
Option Strict On

Namespace TransytResults
#Region " Class Def "

    ''' ===========================================================================
    ''' <summary>
    ''' Conflict
    ''' </summary>
    Public Class ConflictEntry
        Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, IConflict

#Region " Private Vars "

        ''' <summary>
        ''' Owning entry, set by every constructor and cleared by Dispose, so Parent returns Nothing
        ''' once the entry is disposed.
        ''' </summary>
        Private _parent As GiveWayEntry
        ''' <summary>
        ''' Schema element for this entry. The default constructors look it up by name under the
        ''' parent's schema, while the clone constructor shares the cloned item's element. WriteText
        ''' passes it to the permission check.
        ''' </summary>
        Private ReadOnly _schema_class As SchemaModel.SchemaElement
        ''' <summary>
        ''' Plain flag behind IsInCollection; the class only stores it for the collection that sets
        ''' it.
        ''' </summary>
        Private _isInCollection As Boolean = False
        Private WithEvents _AttIndex As DataTypes.ResultIntField
        ''' <summary>
        ''' All field variables are declared WithEvents, so assigning a new instance or Nothing
        ''' rewires or detaches the shared passthrough handler for that field.
        ''' </summary>
        Private WithEvents _Description As Framework.DataModel.Types.MetaString
        Private WithEvents _ControllingType As ControllingTypeNode
        Private WithEvents _ControllingLink As Framework.DataModel.Types.MetaString
        Private WithEvents _ControllingTrafficStream As Framework.DataModel.Types.MetaString
        Private WithEvents _ControllingFromTrafficStream As Framework.DataModel.Types.MetaString
        Private WithEvents _ControllingToTrafficStream As Framework.DataModel.Types.MetaString
        Private WithEvents _PercentageOpposing As DataTypes.IntNode
        Private WithEvents _SlopeCoefficient As DataTypes.DoubleField
        Private WithEvents _UpstreamSignalsVisible As DataTypes.BoolDataItem
        Private WithEvents _ConflictShift As DataTypes.IntNode
        Private WithEvents _ConflictDuration As DataTypes.IntNode
        ''' <summary>
        ''' Unlike the other fields, this one is combined with AddChild instead of CopyFrom when
        ''' entries are merged.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Creates a new instance of the <see cref="ConflictEntry"></see> class.
        ''' </summary>
        ''' <param name="parentIn">The Parent object.</param>
        Public Sub New(parentIn As GiveWayEntry)
            ' Chains to the two-argument constructor with SetDefaults True, so a plain new entry
            ' starts with initialized values.
            Me.New(parentIn, True)
        End Sub ' New

        ''' <summary>
        ''' Creates a new instance of the <see cref="ConflictEntry"></see> class.
        ''' </summary>
        ''' <param name="parentIn">The Parent object.</param>
        ''' <param name="SetDefaults">Whether the default values are applied.</param>
        Public Sub New(parentIn As GiveWayEntry, SetDefaults As Boolean)
            ' The parent must be stored before the schema lookup on the next line, since that
            ' lookup goes through _parent.Schema.
            _parent = parentIn
            _schema_class = _parent.Schema.Children("Conflict")
            ' Each field is created with this entry as owner and its own name; these names match
            ' the element and attribute names used by WriteXml and WriteText.
            Me._AttIndex = New DataTypes.ResultIntField(Me, "Index")
            Me._Description = New Framework.DataModel.Types.MetaString(Me, "Description")
            Me._ControllingType = New ControllingTypeNode(Me, "ControllingType")
            Me._ControllingLink = New Framework.DataModel.Types.MetaString(Me, "ControllingLink")
            Me._ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingTrafficStream")
            Me._ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingFromTrafficStream")
            Me._ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingToTrafficStream")
            Me._PercentageOpposing = New DataTypes.IntNode(Me, "PercentageOpposing")
            Me._SlopeCoefficient = New DataTypes.DoubleField(Me, "SlopeCoefficient")
            Me._UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, "UpstreamSignalsVisible")
            Me._ConflictShift = New DataTypes.IntNode(Me, "ConflictShift")
            Me._ConflictDuration = New DataTypes.IntNode(Me, "ConflictDuration")
            Me._AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
            ' With SetDefaults False the fields stay as their constructors left them, and their
            ' values come only from a later WriteXml or AddChild call.
            If SetDefaults Then
                ' Twelve of the thirteen fields are initialized here; _AnalysisSetDataGroup is not
                ' passed to InitializeFieldValue.
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttIndex)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Description)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingLink)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingTrafficStream)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingFromTrafficStream)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingToTrafficStream)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PercentageOpposing)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SlopeCoefficient)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UpstreamSignalsVisible)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ConflictShift)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ConflictDuration)
            End If
        End Sub ' New


        ''' <summary>
        ''' Creates a clone of the <see cref="ConflictEntry"></see> class.
        ''' </summary>
        ''' <param name="parentIn">The Parent object.</param>
        ''' <param name="itemToClone">The item to be cloned.</param>
        Public Sub New(parentIn As GiveWayEntry, itemToClone As ConflictEntry)
            ' Builds an empty twin of itemToClone: the schema objects are shared with it, but no
            ' values are copied, which is why Merge calls AddChild right after this constructor.
            _parent = parentIn
            ' The schema comes from the item itself rather than from a lookup under parentIn, so
            ' the new entry keeps the same schema element as the one it was made from.
            _schema_class = itemToClone.Schema
            ' Each field is built from the matching field's Schema instead of from a name, and no
            ' defaults are applied on this path.
            Me._AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
            Me._Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
            Me._ControllingType = New ControllingTypeNode(Me, itemToClone._ControllingType.Schema)
            Me._ControllingLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingLink.Schema)
            Me._ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
            Me._ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingFromTrafficStream.Schema)
            Me._ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingToTrafficStream.Schema)
            Me._PercentageOpposing = New DataTypes.IntNode(Me, itemToClone._PercentageOpposing.Schema)
            Me._SlopeCoefficient = New DataTypes.DoubleField(Me, itemToClone._SlopeCoefficient.Schema)
            Me._UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, itemToClone._UpstreamSignalsVisible.Schema)
            Me._ConflictShift = New DataTypes.IntNode(Me, itemToClone._ConflictShift.Schema)
            Me._ConflictDuration = New DataTypes.IntNode(Me, itemToClone._ConflictDuration.Schema)
            Me._AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub ' New

#Region " IDisposable Support (VS 2005 Version) "

        ''' <summary>
        ''' Reports the flag set at the end of Dispose(Boolean).
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _internal_is_disposed
            End Get
        End Property
        Private _internal_is_disposed As Boolean
        ''' <summary>
        ''' Standard disposal pattern: the guard makes repeat calls do nothing, and the fields are
        ''' released only when disposing is True.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            If Not (_internal_is_disposed) Then
                If disposing Then

                    ' Each field is disposed and then set to Nothing. Because the fields are
                    ' WithEvents, the Nothing assignment also removes the handler, so a disposed
                    ' field can no longer raise DataChangedEvent through this entry.
                    Me._AttIndex.Dispose()
                    Me._AttIndex = Nothing
                    Me._Description.Dispose()
                    Me._Description = Nothing
                    Me._ControllingType.Dispose()
                    Me._ControllingType = Nothing
                    Me._ControllingLink.Dispose()
                    Me._ControllingLink = Nothing
                    Me._ControllingTrafficStream.Dispose()
                    Me._ControllingTrafficStream = Nothing
                    Me._ControllingFromTrafficStream.Dispose()
                    Me._ControllingFromTrafficStream = Nothing
                    Me._ControllingToTrafficStream.Dispose()
                    Me._ControllingToTrafficStream = Nothing
                    Me._PercentageOpposing.Dispose()
                    Me._PercentageOpposing = Nothing
                    Me._SlopeCoefficient.Dispose()
                    Me._SlopeCoefficient = Nothing
                    Me._UpstreamSignalsVisible.Dispose()
                    Me._UpstreamSignalsVisible = Nothing
                    Me._ConflictShift.Dispose()
                    Me._ConflictShift = Nothing
                    Me._ConflictDuration.Dispose()
                    Me._ConflictDuration = Nothing
                    Me._AnalysisSetDataGroup.Dispose()
                    Me._AnalysisSetDataGroup = Nothing

                    ' parent cleanup
                    Me._parent = Nothing

                End If
            End If
            ' Set outside the disposing branch, so a call with disposing False still marks the
            ' entry disposed without releasing any field.
            _internal_is_disposed = True
        End Sub

        ''' <summary>
        ''' Public entry point; SuppressFinalize tells the runtime not to run a finalizer for this
        ''' object because cleanup has already been done.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#End Region ' Constructor

#Region " Public Methods "

        ''' <summary>
        ''' Returns a new entry placed under parentIn and holding copies of this entry's values;
        ''' this entry stays attached to its own parent.
        ''' </summary>
        Public Function Merge(
                parentIn As Core.IModelObject) _
                As Core.IModelObject _
                Implements Core.IModelObject.Merge

            ' parentIn must be a GiveWayEntry, or DirectCast throws InvalidCastException. The
            ' clone constructor shares the schemas, and the AddChild call on the next line then
            ' fills in the values from Me.
            Dim result As New ConflictEntry(DirectCast(parentIn, GiveWayEntry), Me)
            result.AddChild(Me)
            Return result

        End Function ' Merge

        ''' <summary>
        ''' Pulls every value from another entry into this one; the argument must be a
        ''' ConflictEntry, or DirectCast throws.
        ''' </summary>
        Public Sub AddChild(
                objectToStealFrom As Core.IHierarchyNode) _
                Implements Core.IHierarchyNode.AddChild

            Dim itemToStealFrom As ConflictEntry = DirectCast(objectToStealFrom, ConflictEntry)

            ' The twelve value fields go through CopyFrom one by one, in the same order in which
            ' the constructor creates them.
            Me._AttIndex.CopyFrom(itemToStealFrom._AttIndex)
            Me._Description.CopyFrom(itemToStealFrom._Description)
            Me._ControllingType.CopyFrom(itemToStealFrom._ControllingType)
            Me._ControllingLink.CopyFrom(itemToStealFrom._ControllingLink)
            Me._ControllingTrafficStream.CopyFrom(itemToStealFrom._ControllingTrafficStream)
            Me._ControllingFromTrafficStream.CopyFrom(itemToStealFrom._ControllingFromTrafficStream)
            Me._ControllingToTrafficStream.CopyFrom(itemToStealFrom._ControllingToTrafficStream)
            Me._PercentageOpposing.CopyFrom(itemToStealFrom._PercentageOpposing)
            Me._SlopeCoefficient.CopyFrom(itemToStealFrom._SlopeCoefficient)
            Me._UpstreamSignalsVisible.CopyFrom(itemToStealFrom._UpstreamSignalsVisible)
            Me._ConflictShift.CopyFrom(itemToStealFrom._ConflictShift)
            Me._ConflictDuration.CopyFrom(itemToStealFrom._ConflictDuration)
            ' The data group is combined through its own AddChild rather than CopyFrom, so
            ' SimpleDataItem decides how its contents are merged.
            Me._AnalysisSetDataGroup.AddChild(itemToStealFrom._AnalysisSetDataGroup)

        End Sub ' AddChild

        ''' <summary>
        ''' Loads this entry's values from node: each value is looked up by name and handed to its
        ''' field. A missing attribute or element leaves that field unchanged, so a partial node
        ''' only overwrites the values it contains.
        ''' </summary>
        Public Sub WriteXml(
                node As System.Xml.XmlNode) _
                 Implements Core.IModelObject.WriteXml

            Dim subNode As System.Xml.XmlNode
            ' Index comes from an attribute, matching how WriteText writes it, and every other
            ' value comes from a child element. For example, a node <Conflict
            ' Index="3"><ConflictShift>5</ConflictShift></Conflict> passes data only to Index and
            ' ConflictShift.
            subNode = node.SelectSingleNode("@Index")
            If Not subNode Is Nothing Then Me._AttIndex.LoadFromXml(subNode)
            subNode = node.SelectSingleNode("Description")
            ' The loader differs by field type: ReadXml for the string, boolean and data-group
            ' fields, and LoadFromXml for the integer, double and controlling-type fields. Each
            ' loader receives the matched node itself.
            If Not subNode Is Nothing Then Me._Description.ReadXml(subNode)
            subNode = node.SelectSingleNode("ControllingType")
            If Not subNode Is Nothing Then Me._ControllingType.LoadFromXml(subNode)
            subNode = node.SelectSingleNode("ControllingLink")
            If Not subNode Is Nothing Then Me._ControllingLink.ReadXml(subNode)
            subNode = node.SelectSingleNode("ControllingTrafficStream")
            If Not subNode Is Nothing Then Me._ControllingTrafficStream.ReadXml(subNode)
            subNode = node.SelectSingleNode("ControllingFromTrafficStream")
            If Not subNode Is Nothing Then Me._ControllingFromTrafficStream.ReadXml(subNode)
            subNode = node.SelectSingleNode("ControllingToTrafficStream")
            If Not subNode Is Nothing Then Me._ControllingToTrafficStream.ReadXml(subNode)
            subNode = node.SelectSingleNode("PercentageOpposing")
            If Not subNode Is Nothing Then Me._PercentageOpposing.LoadFromXml(subNode)
            subNode = node.SelectSingleNode("SlopeCoefficient")
            If Not subNode Is Nothing Then Me._SlopeCoefficient.LoadFromXml(subNode)
            subNode = node.SelectSingleNode("UpstreamSignalsVisible")
            If Not subNode Is Nothing Then Me._UpstreamSignalsVisible.ReadXml(subNode)
            subNode = node.SelectSingleNode("ConflictShift")
            If Not subNode Is Nothing Then Me._ConflictShift.LoadFromXml(subNode)
            subNode = node.SelectSingleNode("ConflictDuration")
            If Not subNode Is Nothing Then Me._ConflictDuration.LoadFromXml(subNode)
            subNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If Not subNode Is Nothing Then Me._AnalysisSetDataGroup.ReadXml(subNode)

        End Sub ' WriteXml

        ''' <summary>
        ''' Serializes the entry as one Conflict element on the stream, or writes nothing at all
        ''' when the permission check rejects this entry's schema.
        ''' </summary>
        Public Sub WriteText(
                xmlStreamWriter As System.IO.StreamWriter) _
                Implements Core.IModelObject.WriteText

            ' Returning here drops the whole element, Index included, so nothing of this entry
            ' appears in the output.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._schema_class) = False Then Return

            xmlStreamWriter.Write("<Conflict")


            ' Index is always written as an attribute, whatever the other values hold, with the
            ' surrounding quotes written as separate strings.
            xmlStreamWriter.Write(" Index=""")
            xmlStreamWriter.Write(Me._AttIndex.ToXmlValue())
            xmlStreamWriter.Write("""")

            ' WriteLine adds a line break after the opening tag. The child elements then follow on
            ' one line with no separators, and the closing tag ends with another line break.
            xmlStreamWriter.WriteLine(">")

            Dim data As String

            ' Every child follows one rule: an empty string from the field becomes a self-closing
            ' tag, and any other text goes between opening and closing tags as returned. For
            ' example, "" gives <Description/> and "North" gives <Description>North</Description>.
            data = Me._Description.GetXmlText()
            If data = "" Then
                xmlStreamWriter.Write("<Description/>")
            Else
                xmlStreamWriter.Write("<Description>" & data & "</Description>")
            End If
            ' The text method varies by field type (GetXmlText, SaveToXml, ToXmlValue or
            ' WriteXml), but each returns the text to embed. The element order here matches the
            ' read order in WriteXml, though reading finds nodes by name, so order does not matter
            ' there.
            data = Me._ControllingType.SaveToXml()
            If data = "" Then
                xmlStreamWriter.Write("<ControllingType/>")
            Else
                xmlStreamWriter.Write("<ControllingType>" & data & "</ControllingType>")
            End If
            data = Me._ControllingLink.GetXmlText()
            If data = "" Then
                xmlStreamWriter.Write("<ControllingLink/>")
            Else
                xmlStreamWriter.Write("<ControllingLink>" & data & "</ControllingLink>")
            End If
            data = Me._ControllingTrafficStream.GetXmlText()
            If data = "" Then
                xmlStreamWriter.Write("<ControllingTrafficStream/>")
            Else
                xmlStreamWriter.Write("<ControllingTrafficStream>" & data & "</ControllingTrafficStream>")
            End If
            data = Me._ControllingFromTrafficStream.GetXmlText()
            If data = "" Then
                xmlStreamWriter.Write("<ControllingFromTrafficStream/>")
            Else
                xmlStreamWriter.Write("<ControllingFromTrafficStream>" & data & "</ControllingFromTrafficStream>")
            End If
            data = Me._ControllingToTrafficStream.GetXmlText()
            If data = "" Then
                xmlStreamWriter.Write("<ControllingToTrafficStream/>")
            Else
                xmlStreamWriter.Write("<ControllingToTrafficStream>" & data & "</ControllingToTrafficStream>")
            End If
            data = Me._PercentageOpposing.SaveToXml()
            If data = "" Then
                xmlStreamWriter.Write("<PercentageOpposing/>")
            Else
                xmlStreamWriter.Write("<PercentageOpposing>" & data & "</PercentageOpposing>")
            End If
            data = Me._SlopeCoefficient.ToXmlValue()
            If data = "" Then
                xmlStreamWriter.Write("<SlopeCoefficient/>")
            Else
                xmlStreamWriter.Write("<SlopeCoefficient>" & data & "</SlopeCoefficient>")
            End If
            ' For the boolean field, the call named WriteXml returns a string here rather than
            ' writing to a node.
            data = Me._UpstreamSignalsVisible.WriteXml()
            If data = "" Then
                xmlStreamWriter.Write("<UpstreamSignalsVisible/>")
            Else
                xmlStreamWriter.Write("<UpstreamSignalsVisible>" & data & "</UpstreamSignalsVisible>")
            End If
            data = Me._ConflictShift.SaveToXml()
            If data = "" Then
                xmlStreamWriter.Write("<ConflictShift/>")
            Else
                xmlStreamWriter.Write("<ConflictShift>" & data & "</ConflictShift>")
            End If
            data = Me._ConflictDuration.SaveToXml()
            If data = "" Then
                xmlStreamWriter.Write("<ConflictDuration/>")
            Else
                xmlStreamWriter.Write("<ConflictDuration>" & data & "</ConflictDuration>")
            End If
            data = Me._AnalysisSetDataGroup.GetXmlText()
            If data = "" Then
                xmlStreamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                xmlStreamWriter.Write("<AnalysisSetDataGroup>" & data & "</AnalysisSetDataGroup>")
            End If

            ' Every path past the permission check writes both the opening and the closing tag, so
            ' the two are always paired.
            xmlStreamWriter.WriteLine("</Conflict>")

        End Sub

#End Region ' Public Methods

#Region " Public Events "

        ''' <summary>
        ''' Single event for the whole entry; listeners receive changes from any of the thirteen
        ''' fields through it.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Forwards each field's change event unchanged: EventSourceIn stays the field that
        ''' changed, not this entry, so listeners can tell which value moved.
        ''' </summary>
        Private Sub _frp_internalDataChangedEventPassthrough(
                EventSourceIn As Core.IHierarchyNode,
                eventArgsIn As Core.IDataChangeArgs) _
                Handles _AttIndex.DataChangedEvent,
                    _Description.DataChangedEvent,
                    _ControllingType.DataChangedEvent,
                    _ControllingLink.DataChangedEvent,
                    _ControllingTrafficStream.DataChangedEvent,
                    _ControllingFromTrafficStream.DataChangedEvent,
                    _ControllingToTrafficStream.DataChangedEvent,
                    _PercentageOpposing.DataChangedEvent,
                    _SlopeCoefficient.DataChangedEvent,
                    _UpstreamSignalsVisible.DataChangedEvent,
                    _ConflictShift.DataChangedEvent,
                    _ConflictDuration.DataChangedEvent,
                    _AnalysisSetDataGroup.DataChangedEvent

            RaiseEvent DataChangedEvent(EventSourceIn, eventArgsIn)

        End Sub

#End Region ' Public Events

#Region " Settings Properties "

        ''' <summary>
        ''' Gets the parent of the Conflict object.
        ''' </summary>
        Public ReadOnly Property Parent() As GiveWayEntry
            Get
                ' Returns Nothing after Dispose, since disposal clears _parent.
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Same object as Parent, exposed through the IHierarchyNode interface under the wider
        ''' IModelObject type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Gets the schema of the Conflict object.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
            Get
                ' Either looked up under the parent schema or shared with a cloned entry,
                ' depending on which constructor built the entry.
                Return _schema_class
            End Get
        End Property

        ''' <summary>
        ''' Gets/sets whether the Conflict object is held in a collection.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return _isInCollection
            End Get
            Set(value As Boolean)
                ' Only stores the value; setting it raises no event and changes nothing else.
                _isInCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                ' Returns the field object itself, not its value. Callers change the value through
                ' that object, and the change reaches listeners through DataChangedEvent. Like
                ' every field property here, it returns Nothing after Dispose.
                Return _AttIndex
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements IConflict.Description
            Get
                ' Same field-object pattern as Index, but written and read as a child element
                ' rather than an attribute.
                Return _Description
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingType() As ControllingTypeNode Implements IConflict.ControllingType
            Get
                ' The only field of type ControllingTypeNode; it loads with LoadFromXml and saves
                ' with SaveToXml.
                Return _ControllingType
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingLink() As Framework.DataModel.Types.MetaString Implements IConflict.ControllingLink
            Get
                Return _ControllingLink
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingTrafficStream() As Framework.DataModel.Types.MetaString Implements IConflict.ControllingTrafficStream
            Get
                Return _ControllingTrafficStream
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingFromTrafficStream() As Framework.DataModel.Types.MetaString Implements IConflict.ControllingFromTrafficStream
            Get
                Return _ControllingFromTrafficStream
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingToTrafficStream() As Framework.DataModel.Types.MetaString Implements IConflict.ControllingToTrafficStream
            Get
                Return _ControllingToTrafficStream
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PercentageOpposing() As DataTypes.IntNode Implements IConflict.PercentageOpposing
            Get
                ' An IntNode, like ConflictShift and ConflictDuration; all three use the same
                ' LoadFromXml and SaveToXml pair.
                Return _PercentageOpposing
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SlopeCoefficient() As DataTypes.DoubleField Implements IConflict.SlopeCoefficient
            Get
                ' The only floating-point field; its text for WriteText comes from ToXmlValue.
                Return _SlopeCoefficient
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UpstreamSignalsVisible() As DataTypes.BoolDataItem Implements IConflict.UpstreamSignalsVisible
            Get
                ' Boolean field, read with ReadXml and written through its string-returning
                ' WriteXml.
                Return _UpstreamSignalsVisible
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ConflictShift() As DataTypes.IntNode Implements IConflict.ConflictShift
            Get
                Return _ConflictShift
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ConflictDuration() As DataTypes.IntNode Implements IConflict.ConflictDuration
            Get
                Return _ConflictDuration
            End Get
        End Property

        ''' <summary>
        ''' Gets a member of the Conflict object.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements IConflict.AnalysisSetDataGroup
            Get
                ' Its element is the last one written by WriteText and the last one read by
                ' WriteXml.
                Return _AnalysisSetDataGroup
            End Get
        End Property

#End Region ' Settings Properties

    End Class ' Conflict

#End Region ' Class Def

End Namespace ' TransytResults
