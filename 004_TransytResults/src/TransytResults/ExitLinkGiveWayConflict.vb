' Represents one conflict record in a give-way result as a node in the model hierarchy, holding
' thirteen typed data members such as the controlling link, traffic streams, opposing percentage,
' slope coefficient and conflict timing. Each member is created with this object as its owner, and
' every member's change event is re-raised as this object's own DataChangedEvent. Values arrive in
' one of three ways: from defaults set in the constructor, from an XML node read by WriteXml, or
' by copying from another instance through Merge and AddChild. WriteText writes the members back
' out as a Conflict element, but only when the permission check on the schema passes. Dispose
' releases every member and drops the parent link.
Namespace TransytResults
    ''' <summary>
    ''' Implementing IConflict lets callers read the conflict values without knowing this concrete
    ''' type, and IHasIndex exposes the Index member through a shared interface.
    ''' </summary>
    Public Class ExitLinkGiveWayConflict
        Implements System.IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, IConflict

        ''' <summary>
        ''' Raised only by OnMemberDataChanged when a member reports a change; changing this class's
        ''' own state, such as IsInCollection, never raises it.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set once in each constructor and cleared to Nothing by Dispose, so Parent returns
        ''' Nothing after disposal.
        ''' </summary>
        Private _parent As GiveWayRecord
        Public ReadOnly Property Parent() As GiveWayRecord
            Get
                Return _parent
            End Get
        End Property
        ''' <summary>
        ''' Satisfies IHierarchyNode.Parent with the same object as Parent but typed as
        ''' IModelObject; it is private so code holding this class sees the GiveWayRecord type
        ''' instead.
        ''' </summary>
        Private ReadOnly Property Implements_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Fixed at construction: looked up from the parent's schema in the defaulting constructor,
        ''' or shared with the source item in the cloning constructor. WriteText passes it to the
        ''' permission check.
        ''' </summary>
        Private ReadOnly _schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' Only stored here; nothing else in this class reads or changes it, and setting it raises
        ''' no change event.
        ''' </summary>
        Private _isInCollection As Boolean = False
        Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return _isInCollection
            End Get
            Set(value As Boolean)
                _isInCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Each member field is declared WithEvents so the Handles clause on OnMemberDataChanged
        ''' attaches to it when it is assigned and detaches when it is set to Nothing in Dispose.
        ''' </summary>
        Private WithEvents _AttIndex As DataTypes.ResultIntField
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        Private WithEvents _Description As Framework.DataModel.Types.MetaString
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property Description As Framework.DataModel.Types.MetaString Implements IConflict.Description
            Get
                Return _Description
            End Get
        End Property

        Private WithEvents _ControllingType As ControllingTypeNode
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ControllingType As ControllingTypeNode Implements IConflict.ControllingType
            Get
                Return _ControllingType
            End Get
        End Property

        Private WithEvents _ControllingLink As Framework.DataModel.Types.MetaString
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ControllingLink As Framework.DataModel.Types.MetaString Implements IConflict.ControllingLink
            Get
                Return _ControllingLink
            End Get
        End Property

        Private WithEvents _ControllingTrafficStream As Framework.DataModel.Types.MetaString
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ControllingTrafficStream As Framework.DataModel.Types.MetaString Implements IConflict.ControllingTrafficStream
            Get
                Return _ControllingTrafficStream
            End Get
        End Property

        Private WithEvents _ControllingFromTrafficStream As Framework.DataModel.Types.MetaString
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ControllingFromTrafficStream As Framework.DataModel.Types.MetaString Implements IConflict.ControllingFromTrafficStream
            Get
                Return _ControllingFromTrafficStream
            End Get
        End Property

        Private WithEvents _ControllingToTrafficStream As Framework.DataModel.Types.MetaString
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ControllingToTrafficStream As Framework.DataModel.Types.MetaString Implements IConflict.ControllingToTrafficStream
            Get
                Return _ControllingToTrafficStream
            End Get
        End Property

        Private WithEvents _PercentageOpposing As DataTypes.IntNode
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property PercentageOpposing As DataTypes.IntNode Implements IConflict.PercentageOpposing
            Get
                Return _PercentageOpposing
            End Get
        End Property

        Private WithEvents _SlopeCoefficient As DataTypes.DoubleField
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property SlopeCoefficient As DataTypes.DoubleField Implements IConflict.SlopeCoefficient
            Get
                Return _SlopeCoefficient
            End Get
        End Property

        Private WithEvents _UpstreamSignalsVisible As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property UpstreamSignalsVisible As DataTypes.BoolDataItem Implements IConflict.UpstreamSignalsVisible
            Get
                Return _UpstreamSignalsVisible
            End Get
        End Property

        Private WithEvents _ConflictShift As DataTypes.IntNode
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ConflictShift As DataTypes.IntNode Implements IConflict.ConflictShift
            Get
                Return _ConflictShift
            End Get
        End Property

        Private WithEvents _ConflictDuration As DataTypes.IntNode
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property ConflictDuration As DataTypes.IntNode Implements IConflict.ConflictDuration
            Get
                Return _ConflictDuration
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other members, this one receives no default in the constructor and is
        ''' transferred by AddChild rather than CopyFrom.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
        <Core.CollectionItemAttribute(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements IConflict.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Shorthand for the defaulting constructor with SetDefaults True, so the new conflict
        ''' starts with initialised values.
        ''' </summary>
        Public Sub New(parentIn As GiveWayRecord)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, because its Schema is read straight away to find the child
        ''' schema named Conflict.
        ''' </summary>
        Public Sub New(parentIn As GiveWayRecord, ByVal SetDefaults As Boolean)

            _parent = parentIn

            ' The schema is assigned before any member is built, so it is already in place when
            ' each member receives this object as its owner.
            _schema = _parent.Schema.Children("Conflict")

            _AttIndex = New DataTypes.ResultIntField(Me, "Index")
            _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
            _ControllingType = New ControllingTypeNode(Me, "ControllingType")
            _ControllingLink = New Framework.DataModel.Types.MetaString(Me, "ControllingLink")
            _ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingTrafficStream")
            _ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingFromTrafficStream")
            _ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingToTrafficStream")
            _PercentageOpposing = New DataTypes.IntNode(Me, "PercentageOpposing")
            _SlopeCoefficient = New DataTypes.DoubleField(Me, "SlopeCoefficient")
            _UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, "UpstreamSignalsVisible")
            _ConflictShift = New DataTypes.IntNode(Me, "ConflictShift")
            _ConflictDuration = New DataTypes.IntNode(Me, "ConflictDuration")
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' When SetDefaults is False, the members exist but none is initialised, so their
            ' values stay as their own constructors left them.
            If Not (SetDefaults) Then
                Exit Sub
            End If

            ' This triggers a default set.

            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingType)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingLink)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingTrafficStream)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingFromTrafficStream)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingToTrafficStream)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOpposing)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SlopeCoefficient)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UpstreamSignalsVisible)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConflictShift)
            ' ConflictDuration is the last member given a default; AnalysisSetDataGroup is left as
            ' constructed.
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConflictDuration)

        End Sub

        ''' <summary>
        ''' Cloning constructor used by Merge. It builds new members that share each schema of
        ''' itemToClone but copies no values, so the new object holds only what the member
        ''' constructors give until AddChild fills it.
        ''' </summary>
        Public Sub New(parentIn As GiveWayRecord, itemToClone As ExitLinkGiveWayConflict)

            _parent = parentIn

            ' Taking the schema from the source rather than from parentIn means parentIn's schema
            ' is never consulted here, so the clone keeps the source's schema even under a
            ' different parent.
            _schema = itemToClone.Schema

            _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
            _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
            _ControllingType = New ControllingTypeNode(Me, itemToClone._ControllingType.Schema)
            _ControllingLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingLink.Schema)
            _ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
            _ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingFromTrafficStream.Schema)
            _ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingToTrafficStream.Schema)
            _PercentageOpposing = New DataTypes.IntNode(Me, itemToClone._PercentageOpposing.Schema)
            _SlopeCoefficient = New DataTypes.DoubleField(Me, itemToClone._SlopeCoefficient.Schema)
            _UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, itemToClone._UpstreamSignalsVisible.Schema)
            _ConflictShift = New DataTypes.IntNode(Me, itemToClone._ConflictShift.Schema)
            _ConflictDuration = New DataTypes.IntNode(Me, itemToClone._ConflictDuration.Schema)
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

        End Sub

        ''' <summary>
        ''' Guards Dispose, so a second call returns at once instead of calling Dispose on members
        ''' that are already set to Nothing.
        ''' </summary>
        Private _disposed As Boolean

        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' disposing is True when called from the public Dispose; when it is False, only the flag
        ''' is set and no member is touched.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)

            If _disposed Then
                Return
            End If

            ' Each member is disposed and then cleared. Clearing a WithEvents field also unhooks
            ' OnMemberDataChanged from it, so later changes in a member no longer reach this
            ' object's listeners.
            If disposing Then

                ' Dispose of managed resources.
                _AttIndex.Dispose() : _AttIndex = Nothing
                _Description.Dispose() : _Description = Nothing
                _ControllingType.Dispose() : _ControllingType = Nothing
                _ControllingLink.Dispose() : _ControllingLink = Nothing
                _ControllingTrafficStream.Dispose() : _ControllingTrafficStream = Nothing
                _ControllingFromTrafficStream.Dispose() : _ControllingFromTrafficStream = Nothing
                _ControllingToTrafficStream.Dispose() : _ControllingToTrafficStream = Nothing
                _PercentageOpposing.Dispose() : _PercentageOpposing = Nothing
                _SlopeCoefficient.Dispose() : _SlopeCoefficient = Nothing
                _UpstreamSignalsVisible.Dispose() : _UpstreamSignalsVisible = Nothing
                _ConflictShift.Dispose() : _ConflictShift = Nothing
                _ConflictDuration.Dispose() : _ConflictDuration = Nothing
                _AnalysisSetDataGroup.Dispose() : _AnalysisSetDataGroup = Nothing

                ' Dropping the parent reference makes both Parent and the IHierarchyNode Parent
                ' return Nothing after disposal.
                _parent = Nothing

            End If

            ' Set even when disposing is False, so IsDisposed reports True after either path.
            _disposed = True

        End Sub

        ' Code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements System.IDisposable.Dispose

            ' Do not change this code. Put clean-up code in Dispose(ByVal Disposing As Boolean) above.
            Dispose(True)
            ' Tells the runtime not to run a finalizer for this object, since Dispose(True) has
            ' already done the clean-up.
            GC.SuppressFinalize(Me)

        End Sub

        ''' <summary>
        ''' Produces a copy of this conflict under a new parent, which must be a GiveWayRecord or
        ''' DirectCast throws InvalidCastException. The copy is built with the cloning constructor,
        ''' so it shares this item's schemas, and then AddChild(Me) transfers this item's member
        ''' values into it. This item is neither changed nor disposed. Example: merging a conflict
        ''' whose ConflictShift is 5 under record R returns a new conflict whose Parent is R and
        ''' whose ConflictShift is also 5.
        ''' </summary>
        Public Function Merge(Parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

            Dim ParentConverted = DirectCast(Parent, GiveWayRecord)
            Dim newObj As ExitLinkGiveWayConflict = New ExitLinkGiveWayConflict(ParentConverted, Me)
            ' Order matters here: the cloning constructor must first create the members before
            ' AddChild can call CopyFrom on them.
            newObj.AddChild(Me)

            Return newObj

        End Function

        ''' <summary>
        ''' Overwrites every value in this item with the values from source, despite the name.
        ''' Source must be a ExitLinkGiveWayConflict, or the cast throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            ' Each target member copies from the same-named member of source. This object must not
            ' be disposed, because disposal sets the target members to Nothing and the calls below
            ' are made on them.
            Dim copyFrom As ExitLinkGiveWayConflict = DirectCast(source, ExitLinkGiveWayConflict)

            _AttIndex.CopyFrom(copyFrom._AttIndex)
            _Description.CopyFrom(copyFrom._Description)
            _ControllingType.CopyFrom(copyFrom._ControllingType)
            _ControllingLink.CopyFrom(copyFrom._ControllingLink)
            _ControllingTrafficStream.CopyFrom(copyFrom._ControllingTrafficStream)
            _ControllingFromTrafficStream.CopyFrom(copyFrom._ControllingFromTrafficStream)
            _ControllingToTrafficStream.CopyFrom(copyFrom._ControllingToTrafficStream)
            _PercentageOpposing.CopyFrom(copyFrom._PercentageOpposing)
            _SlopeCoefficient.CopyFrom(copyFrom._SlopeCoefficient)
            _UpstreamSignalsVisible.CopyFrom(copyFrom._UpstreamSignalsVisible)
            _ConflictShift.CopyFrom(copyFrom._ConflictShift)
            _ConflictDuration.CopyFrom(copyFrom._ConflictDuration)
            ' AnalysisSetDataGroup is the one member passed to its own AddChild instead of
            ' CopyFrom.
            _AnalysisSetDataGroup.AddChild(copyFrom._AnalysisSetDataGroup)

        End Sub

        ''' <summary>
        ''' Despite its name, this reads values from node into the members. The Index attribute and
        ''' one child element per member are looked up by XPath, and any that are missing leave the
        ''' matching member's current value unchanged. Example: a node with Index="3" and only a
        ''' ConflictShift child updates just Index and ConflictShift.
        ''' </summary>
        Public Sub WriteXml(node As Xml.XmlNode) Implements Core.IModelObject.WriteXml

            Dim childNode As Xml.XmlNode

            ' The @ prefix selects an attribute rather than a child element, which matches
            ' WriteText writing Index as an attribute of Conflict.
            childNode = node.SelectSingleNode("@Index")
            If (Not (childNode Is Nothing)) Then
                _AttIndex.LoadFromXml(childNode)
            End If
            ' The read call depends on the member's type: MetaString, BoolDataItem and
            ' SimpleDataItem members use ReadXml, while the integer, double and
            ' ControllingTypeNode members use LoadFromXml.
            childNode = node.SelectSingleNode("Description")
            If (Not (childNode Is Nothing)) Then
                _Description.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("ControllingType")
            If (Not (childNode Is Nothing)) Then
                _ControllingType.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("ControllingLink")
            If (Not (childNode Is Nothing)) Then
                _ControllingLink.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("ControllingTrafficStream")
            If (Not (childNode Is Nothing)) Then
                _ControllingTrafficStream.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("ControllingFromTrafficStream")
            If (Not (childNode Is Nothing)) Then
                _ControllingFromTrafficStream.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("ControllingToTrafficStream")
            If (Not (childNode Is Nothing)) Then
                _ControllingToTrafficStream.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("PercentageOpposing")
            If (Not (childNode Is Nothing)) Then
                _PercentageOpposing.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("SlopeCoefficient")
            If (Not (childNode Is Nothing)) Then
                _SlopeCoefficient.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("UpstreamSignalsVisible")
            If (Not (childNode Is Nothing)) Then
                _UpstreamSignalsVisible.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("ConflictShift")
            If (Not (childNode Is Nothing)) Then
                _ConflictShift.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("ConflictDuration")
            If (Not (childNode Is Nothing)) Then
                _ConflictDuration.LoadFromXml(childNode)
            End If
            ' The element names looked up here must match those WriteText writes, or a saved
            ' conflict would not be read back into the same members.
            childNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If (Not (childNode Is Nothing)) Then
                _AnalysisSetDataGroup.ReadXml(childNode)
            End If

        End Sub

        ''' <summary>
        ''' Writes this conflict as a Conflict XML element to writer, or writes nothing at all when
        ''' PermittedTrafficChecker rejects this object and its schema. Index is written as an
        ''' attribute, then each other member as a child element in a fixed order, covering the same
        ''' set that WriteXml reads.
        ''' </summary>
        Public Sub WriteText(writer As IO.StreamWriter) Implements Core.IModelObject.WriteText

            Dim text As String

            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then

                writer.Write("<Conflict")
                ' -- Attributes
                writer.Write(" Index=""")
                ' The attribute value is written as ToXmlValue returns it, between the doubled
                ' quotes that a VB string literal uses for one quote character, giving for example
                ' Index="3".
                writer.Write(_AttIndex.ToXmlValue())
                writer.Write("""")
                ' Only the opening tag and the closing tag end with a line break; all child
                ' elements are written on one line between them.
                writer.WriteLine(">")
                ' -- Sub-nodes
                text = _Description.GetXmlText()
                ' An empty text produces a self-closing element, so the element is still present
                ' when the member has no value. For example, Description text "" gives
                ' <Description/>, while "North" gives <Description>North</Description>.
                If (text = "") Then
                    writer.Write("<Description/>")
                Else
                    writer.Write("<Description>" & text & "</Description>")
                End If
                ' Each member type supplies its text through its own method (SaveToXml,
                ' GetXmlText, ToXmlValue or WriteXml), and the same empty-text rule applies to
                ' each.
                text = _ControllingType.SaveToXml()
                If (text = "") Then
                    writer.Write("<ControllingType/>")
                Else
                    writer.Write("<ControllingType>" & text & "</ControllingType>")
                End If
                text = _ControllingLink.GetXmlText()
                If (text = "") Then
                    writer.Write("<ControllingLink/>")
                Else
                    writer.Write("<ControllingLink>" & text & "</ControllingLink>")
                End If
                text = _ControllingTrafficStream.GetXmlText()
                If (text = "") Then
                    writer.Write("<ControllingTrafficStream/>")
                Else
                    writer.Write("<ControllingTrafficStream>" & text & "</ControllingTrafficStream>")
                End If
                text = _ControllingFromTrafficStream.GetXmlText()
                If (text = "") Then
                    writer.Write("<ControllingFromTrafficStream/>")
                Else
                    writer.Write("<ControllingFromTrafficStream>" & text & "</ControllingFromTrafficStream>")
                End If
                text = _ControllingToTrafficStream.GetXmlText()
                If (text = "") Then
                    writer.Write("<ControllingToTrafficStream/>")
                Else
                    writer.Write("<ControllingToTrafficStream>" & text & "</ControllingToTrafficStream>")
                End If
                text = _PercentageOpposing.SaveToXml()
                If (text = "") Then
                    writer.Write("<PercentageOpposing/>")
                Else
                    writer.Write("<PercentageOpposing>" & text & "</PercentageOpposing>")
                End If
                text = _SlopeCoefficient.ToXmlValue()
                If (text = "") Then
                    writer.Write("<SlopeCoefficient/>")
                Else
                    writer.Write("<SlopeCoefficient>" & text & "</SlopeCoefficient>")
                End If
                ' On BoolDataItem, WriteXml returns the text to write, unlike this class's own
                ' WriteXml, which reads.
                text = _UpstreamSignalsVisible.WriteXml()
                If (text = "") Then
                    writer.Write("<UpstreamSignalsVisible/>")
                Else
                    writer.Write("<UpstreamSignalsVisible>" & text & "</UpstreamSignalsVisible>")
                End If
                text = _ConflictShift.SaveToXml()
                If (text = "") Then
                    writer.Write("<ConflictShift/>")
                Else
                    writer.Write("<ConflictShift>" & text & "</ConflictShift>")
                End If
                text = _ConflictDuration.SaveToXml()
                If (text = "") Then
                    writer.Write("<ConflictDuration/>")
                Else
                    writer.Write("<ConflictDuration>" & text & "</ConflictDuration>")
                End If
                text = _AnalysisSetDataGroup.GetXmlText()
                If (text = "") Then
                    writer.Write("<AnalysisSetDataGroup/>")
                Else
                    writer.Write("<AnalysisSetDataGroup>" & text & "</AnalysisSetDataGroup>")
                End If
                ' The closing tag is written only inside the permission check, just like the
                ' opening tag, so a rejected conflict leaves no partial element.
                writer.WriteLine("</Conflict>")

            End If

        End Sub

        ''' <summary>
        ''' Forwards a change from any member unchanged and keeps the member as sender, so listeners
        ''' on this conflict can tell which value changed.
        ''' </summary>
        Private Sub OnMemberDataChanged(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _ControllingTrafficStream.DataChangedEvent, _ControllingFromTrafficStream.DataChangedEvent, _ControllingToTrafficStream.DataChangedEvent, _PercentageOpposing.DataChangedEvent, _SlopeCoefficient.DataChangedEvent, _UpstreamSignalsVisible.DataChangedEvent, _ConflictShift.DataChangedEvent, _ConflictDuration.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent

            RaiseEvent DataChangedEvent(sender, e)

        End Sub

    End Class

End Namespace
