' Holds one give-way conflict entry under a LinkGiveWayData parent as a fixed set of typed field
' nodes, each built against a child of the "Conflict" schema, and re-raises every field's change
' event as this object's own DataChangedEvent. There are three constructors. Two build fields by
' schema name, optionally applying defaults. The third builds empty fields that share another
' instance's schemas, and Merge pairs it with AddChild to produce a filled copy under a new
' parent. WriteXml loads field values from an XML node, and WriteText emits them as a <Conflict>
' element only when PermittedTrafficChecker allows this schema. GetControllingObject uses
' ControllingType to choose which identifier field locates the controlling link or traffic stream.
Imports Framework.DataModel.Types
Imports System.Xml
Imports Utilities.DataModelUtilities
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
    Public Class LinkGiveWayDataConflict
        Implements IDisposable, IModelObject, Framework.DataModel.IHasIndex, IMembershipItem, IConflict
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#Region " Class Member Declarations "
        ''' <summary>
        ''' Owning give-way record; also the start of the four-step Parent chain used by
        ''' GetControllingObject, and cleared on dispose.
        ''' </summary>
        Private _ParentNode As LinkGiveWayData
        ''' <summary>
        ''' Schema for this conflict, taken from the parent's "Conflict" child or shared with a
        ''' cloned source; WriteText also passes it to the permission check.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
        ''' <summary>
        ''' Plain flag exposed through IMembershipItem; nothing in this class reads or changes it
        ''' besides the property.
        ''' </summary>
        Private _IsInCollection As Boolean = False
        ''' <summary>
        ''' Index value, serialised as the Index attribute of &lt;Conflict&gt; rather than as a
        ''' child element; like every WithEvents field below, its DataChangedEvent is routed to
        ''' DataChanged.
        ''' </summary>
        Private WithEvents _AttIndex As ResultIntField
        Private WithEvents _Description As MetaString
        Private WithEvents _ControllingType As ControllingTypeNode
        ''' <summary>
        ''' ControllingLink, ControllingTrafficStream and ControllingFromTrafficStream hold the
        ''' identifiers that GetControllingObject looks up, one per controlling kind.
        ''' </summary>
        Private WithEvents _ControllingLink As MetaString
        Private WithEvents _ControllingTrafficStream As MetaString
        Private WithEvents _ControllingFromTrafficStream As MetaString
        Private WithEvents _ControllingToTrafficStream As MetaString
        Private WithEvents _PercentageOpposing As IntNode
        Private WithEvents _SlopeCoefficient As DoubleField
        Private WithEvents _UpstreamSignalsVisible As BoolDataItem
        Private WithEvents _ConflictShift As IntNode
        Private WithEvents _ConflictDuration As IntNode
        ''' <summary>
        ''' Unlike the other fields, this group is filled through AddChild and ReadXml, and the
        ''' defaulting constructor does not initialise it.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
#End Region
        Public ReadOnly Property Parent() As LinkGiveWayData
            Get
                Return _ParentNode
            End Get
        End Property
        ''' <summary>
        ''' Private explicit implementation so the hierarchy sees the same parent typed as
        ''' IModelObject, while callers of this class use the strongly typed Parent.
        ''' </summary>
        Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _ParentNode
            End Get
        End Property
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return _IsInCollection
            End Get
            Set(ByVal value As Boolean)
                _IsInCollection = value
            End Set
        End Property
#Region " Add / Remove Members "

        ''' <summary>
        ''' Read-only accessors below hand out the field objects themselves, so callers change
        ''' values on those objects and the change arrives back here as a DataChangedEvent.
        ''' </summary>
        <CollectionItem(True, False)> Public ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property Description() As MetaString Implements IConflict.Description
            Get
                Return _Description
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ControllingType() As ControllingTypeNode Implements IConflict.ControllingType
            Get
                Return _ControllingType
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ControllingLink() As MetaString Implements IConflict.ControllingLink
            Get
                Return _ControllingLink
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ControllingTrafficStream() As MetaString Implements IConflict.ControllingTrafficStream
            Get
                Return _ControllingTrafficStream
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ControllingFromTrafficStream() As MetaString Implements IConflict.ControllingFromTrafficStream
            Get
                Return _ControllingFromTrafficStream
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ControllingToTrafficStream() As MetaString Implements IConflict.ControllingToTrafficStream
            Get
                Return _ControllingToTrafficStream
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property PercentageOpposing() As IntNode Implements IConflict.PercentageOpposing
            Get
                Return _PercentageOpposing
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property SlopeCoefficient() As DoubleField Implements IConflict.SlopeCoefficient
            Get
                Return _SlopeCoefficient
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property UpstreamSignalsVisible() As BoolDataItem Implements IConflict.UpstreamSignalsVisible
            Get
                Return _UpstreamSignalsVisible
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ConflictShift() As IntNode Implements IConflict.ConflictShift
            Get
                Return _ConflictShift
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ConflictDuration() As IntNode Implements IConflict.ConflictDuration
            Get
                Return _ConflictDuration
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IConflict.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property
#End Region
#Region " Initialization / Disposal / Cloning "
        ''' <summary>
        ''' Convenience overload that always applies the schema defaults.
        ''' </summary>
        Public Sub New(parentIn As LinkGiveWayData)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' The parent's schema must have a "Conflict" child, because every field below resolves its
        ''' own schema by name beneath this object.
        ''' </summary>
        Public Sub New(parentIn As LinkGiveWayData, ByVal SetDefaults As Boolean)
            _ParentNode = parentIn
            _Schema = _ParentNode.Schema.Children("Conflict")
            _AttIndex = New ResultIntField(Me, "Index")
            _Description = New MetaString(Me, "Description")
            _ControllingType = New ControllingTypeNode(Me, "ControllingType")
            _ControllingLink = New MetaString(Me, "ControllingLink")
            _ControllingTrafficStream = New MetaString(Me, "ControllingTrafficStream")
            _ControllingFromTrafficStream = New MetaString(Me, "ControllingFromTrafficStream")
            _ControllingToTrafficStream = New MetaString(Me, "ControllingToTrafficStream")
            _PercentageOpposing = New IntNode(Me, "PercentageOpposing")
            _SlopeCoefficient = New DoubleField(Me, "SlopeCoefficient")
            _UpstreamSignalsVisible = New BoolDataItem(Me, "UpstreamSignalsVisible")
            _ConflictShift = New IntNode(Me, "ConflictShift")
            _ConflictDuration = New IntNode(Me, "ConflictDuration")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            ' With SetDefaults False, fields keep whatever state their constructors give, which
            ' suits callers that will load values straight after, e.g. through WriteXml.
            If SetDefaults Then
                ' Each field except AnalysisSetDataGroup gets its schema default here.
                UtilDataModel.InitializeFieldValue(_AttIndex)
                UtilDataModel.InitializeFieldValue(_Description)
                UtilDataModel.InitializeFieldValue(_ControllingType)
                UtilDataModel.InitializeFieldValue(_ControllingLink)
                UtilDataModel.InitializeFieldValue(_ControllingTrafficStream)
                UtilDataModel.InitializeFieldValue(_ControllingFromTrafficStream)
                UtilDataModel.InitializeFieldValue(_ControllingToTrafficStream)
                UtilDataModel.InitializeFieldValue(_PercentageOpposing)
                UtilDataModel.InitializeFieldValue(_SlopeCoefficient)
                UtilDataModel.InitializeFieldValue(_UpstreamSignalsVisible)
                UtilDataModel.InitializeFieldValue(_ConflictShift)
                UtilDataModel.InitializeFieldValue(_ConflictDuration)
            End If
        End Sub
        ''' <summary>
        ''' Clone constructor: each field is created from the source field's schema object rather
        ''' than a name, so no schema lookup happens and the parent may differ from the source's
        ''' parent; no values are copied here, which is why Merge follows it with AddChild.
        ''' </summary>
        Public Sub New(parentIn As LinkGiveWayData, itemToClone As LinkGiveWayDataConflict)
            _ParentNode = parentIn
            _Schema = itemToClone.Schema
            _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
            _Description = New MetaString(Me, itemToClone._Description.Schema)
            _ControllingType = New ControllingTypeNode(Me, itemToClone._ControllingType.Schema)
            _ControllingLink = New MetaString(Me, itemToClone._ControllingLink.Schema)
            _ControllingTrafficStream = New MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
            _ControllingFromTrafficStream = New MetaString(Me, itemToClone._ControllingFromTrafficStream.Schema)
            _ControllingToTrafficStream = New MetaString(Me, itemToClone._ControllingToTrafficStream.Schema)
            _PercentageOpposing = New IntNode(Me, itemToClone._PercentageOpposing.Schema)
            _SlopeCoefficient = New DoubleField(Me, itemToClone._SlopeCoefficient.Schema)
            _UpstreamSignalsVisible = New BoolDataItem(Me, itemToClone._UpstreamSignalsVisible.Schema)
            _ConflictShift = New IntNode(Me, itemToClone._ConflictShift.Schema)
            _ConflictDuration = New IntNode(Me, itemToClone._ConflictDuration.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub
        ''' <summary>
        ''' Set by Dispose(Boolean) and guards against disposing the fields twice.
        ''' </summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Disposes each owned field and drops the references, so after disposal the property
        ''' accessors return Nothing. The flag is set even when disposing is False, and a repeated
        ''' call skips the block.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _Description.Dispose()
                    _Description = Nothing
                    _ControllingType.Dispose()
                    _ControllingType = Nothing
                    _ControllingLink.Dispose()
                    _ControllingLink = Nothing
                    _ControllingTrafficStream.Dispose()
                    _ControllingTrafficStream = Nothing
                    _ControllingFromTrafficStream.Dispose()
                    _ControllingFromTrafficStream = Nothing
                    _ControllingToTrafficStream.Dispose()
                    _ControllingToTrafficStream = Nothing
                    _PercentageOpposing.Dispose()
                    _PercentageOpposing = Nothing
                    _SlopeCoefficient.Dispose()
                    _SlopeCoefficient = Nothing
                    _UpstreamSignalsVisible.Dispose()
                    _UpstreamSignalsVisible = Nothing
                    _ConflictShift.Dispose()
                    _ConflictShift = Nothing
                    _ConflictDuration.Dispose()
                    _ConflictDuration = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _ParentNode = Nothing
                End If
            End If
            _IsDisposed = True
        End Sub
        ''' <summary>
        ''' Public entry point: runs the full disposal path and then tells the runtime not to
        ''' finalise this instance.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        ''' <summary>
        ''' Produces a new conflict under newParent with this instance's values; this instance is
        ''' left as it is. newParent must be a LinkGiveWayData, otherwise the CType throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' The clone constructor copies only schemas, so the next line is needed to bring the
            ' values across.
            Dim x As New LinkGiveWayDataConflict(CType(newParent, LinkGiveWayData), Me)
            x.AddChild(Me)
            Return x
        End Function
#End Region
#Region " CopyFrom / Serialization Member "
        ''' <summary>
        ''' Despite the interface name, this copies values field by field from another conflict into
        ''' this one's existing fields; the argument must be a LinkGiveWayDataConflict or the cast
        ''' throws.
        ''' </summary>
        Public Sub AddChild(copyFromNode As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim x As LinkGiveWayDataConflict = CType(copyFromNode, LinkGiveWayDataConflict)
            _AttIndex.CopyFrom(x._AttIndex)
            _Description.CopyFrom(x._Description)
            _ControllingType.CopyFrom(x._ControllingType)
            _ControllingLink.CopyFrom(x._ControllingLink)
            _ControllingTrafficStream.CopyFrom(x._ControllingTrafficStream)
            _ControllingFromTrafficStream.CopyFrom(x._ControllingFromTrafficStream)
            _ControllingToTrafficStream.CopyFrom(x._ControllingToTrafficStream)
            _PercentageOpposing.CopyFrom(x._PercentageOpposing)
            _SlopeCoefficient.CopyFrom(x._SlopeCoefficient)
            _UpstreamSignalsVisible.CopyFrom(x._UpstreamSignalsVisible)
            _ConflictShift.CopyFrom(x._ConflictShift)
            _ConflictDuration.CopyFrom(x._ConflictDuration)
            ' The group is merged through its own AddChild rather than CopyFrom, matching its
            ' different node type.
            _AnalysisSetDataGroup.AddChild(x._AnalysisSetDataGroup)
        End Sub
        Public Sub WriteXml(getNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Dim tempNode As XmlNode
            tempNode = getNode.SelectSingleNode("@Index")
            If Not tempNode Is Nothing Then
                _AttIndex.LoadFromXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("Description")
            If Not tempNode Is Nothing Then
                _Description.ReadXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("ControllingType")
            If Not tempNode Is Nothing Then
                _ControllingType.LoadFromXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("ControllingLink")
            If Not tempNode Is Nothing Then
                _ControllingLink.ReadXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("ControllingTrafficStream")
            If Not tempNode Is Nothing Then
                _ControllingTrafficStream.ReadXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("ControllingFromTrafficStream")
            If Not tempNode Is Nothing Then
                _ControllingFromTrafficStream.ReadXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("ControllingToTrafficStream")
            If Not tempNode Is Nothing Then
                _ControllingToTrafficStream.ReadXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("PercentageOpposing")
            If Not tempNode Is Nothing Then
                _PercentageOpposing.LoadFromXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("SlopeCoefficient")
            If Not tempNode Is Nothing Then
                _SlopeCoefficient.LoadFromXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("UpstreamSignalsVisible")
            If Not tempNode Is Nothing Then
                _UpstreamSignalsVisible.ReadXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("ConflictShift")
            If Not tempNode Is Nothing Then
                _ConflictShift.LoadFromXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("ConflictDuration")
            If Not tempNode Is Nothing Then
                _ConflictDuration.LoadFromXml(tempNode)
            End If
            tempNode = getNode.SelectSingleNode("AnalysisSetDataGroup")
            If Not tempNode Is Nothing Then
                _AnalysisSetDataGroup.ReadXml(tempNode)
            End If
        End Sub
        ''' <summary>
        ''' Writes this conflict as text XML in a fixed order: the opening tag with the Index
        ''' attribute, then one child element per field, then the closing tag. If the permission
        ''' check rejects the schema, nothing at all is written.
        ''' </summary>
        Public Sub WriteText(writer As System.IO.StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                Dim value As System.String
                ' Begin Node: Conflict
                writer.Write("<Conflict")
                ' Chr(34) is the double-quote character, so an index of 3 produces <Conflict
                ' Index="3".
                writer.Write(" Index=" & Chr(34) & _AttIndex.ToXmlValue() & Chr(34))
                ' Only the opening tag and the closing tag end with a newline; the child elements
                ' in between are written one after another on a single line.
                writer.WriteLine(">")
                ' Begin Node: Description
                value = _Description.GetXmlText()
                ' An empty text value becomes a self-closing element, e.g. <Description/>, rather
                ' than an empty start and end tag pair; every field below follows the same rule.
                If value = "" Then
                    writer.Write("<Description/>")
                Else
                    writer.Write("<Description>" & value & "</Description>")
                End If
                ' End Node: Description
                ' Begin Node: ControllingType
                value = CType(_ControllingType, DataTypes.StringNodeBase).SaveToXml()
                If value = "" Then
                    writer.Write("<ControllingType/>")
                Else
                    writer.Write("<ControllingType>" & value & "</ControllingType>")
                End If
                ' End Node: ControllingType
                ' Begin Node: ControllingLink
                value = _ControllingLink.GetXmlText()
                If value = "" Then
                    writer.Write("<ControllingLink/>")
                Else
                    writer.Write("<ControllingLink>" & value & "</ControllingLink>")
                End If
                ' End Node: ControllingLink
                ' Begin Node: ControllingTrafficStream
                value = _ControllingTrafficStream.GetXmlText()
                If value = "" Then
                    writer.Write("<ControllingTrafficStream/>")
                Else
                    writer.Write("<ControllingTrafficStream>" & value & "</ControllingTrafficStream>")
                End If
                ' End Node: ControllingTrafficStream
                ' Begin Node: ControllingFromTrafficStream
                value = _ControllingFromTrafficStream.GetXmlText()
                If value = "" Then
                    writer.Write("<ControllingFromTrafficStream/>")
                Else
                    writer.Write("<ControllingFromTrafficStream>" & value & "</ControllingFromTrafficStream>")
                End If
                ' End Node: ControllingFromTrafficStream
                ' Begin Node: ControllingToTrafficStream
                value = _ControllingToTrafficStream.GetXmlText()
                If value = "" Then
                    writer.Write("<ControllingToTrafficStream/>")
                Else
                    writer.Write("<ControllingToTrafficStream>" & value & "</ControllingToTrafficStream>")
                End If
                ' End Node: ControllingToTrafficStream
                ' Begin Node: PercentageOpposing
                value = _PercentageOpposing.SaveToXml()
                If value = "" Then
                    writer.Write("<PercentageOpposing/>")
                Else
                    writer.Write("<PercentageOpposing>" & value & "</PercentageOpposing>")
                End If
                ' End Node: PercentageOpposing
                ' Begin Node: SlopeCoefficient
                value = _SlopeCoefficient.ToXmlValue()
                If value = "" Then
                    writer.Write("<SlopeCoefficient/>")
                Else
                    writer.Write("<SlopeCoefficient>" & value & "</SlopeCoefficient>")
                End If
                ' End Node: SlopeCoefficient
                ' Begin Node: UpstreamSignalsVisible
                value = _UpstreamSignalsVisible.WriteXml()
                If value = "" Then
                    writer.Write("<UpstreamSignalsVisible/>")
                Else
                    writer.Write("<UpstreamSignalsVisible>" & value & "</UpstreamSignalsVisible>")
                End If
                ' End Node: UpstreamSignalsVisible
                ' Begin Node: ConflictShift
                value = _ConflictShift.SaveToXml()
                If value = "" Then
                    writer.Write("<ConflictShift/>")
                Else
                    writer.Write("<ConflictShift>" & value & "</ConflictShift>")
                End If
                ' End Node: ConflictShift
                ' Begin Node: ConflictDuration
                value = _ConflictDuration.SaveToXml()
                If value = "" Then
                    writer.Write("<ConflictDuration/>")
                Else
                    writer.Write("<ConflictDuration>" & value & "</ConflictDuration>")
                End If
                ' End Node: ConflictDuration
                ' Begin Node: AnalysisSetDataGroup
                value = _AnalysisSetDataGroup.GetXmlText()
                If value = "" Then
                    writer.Write("<AnalysisSetDataGroup/>")
                Else
                    writer.Write("<AnalysisSetDataGroup>" & value & "</AnalysisSetDataGroup>")
                End If
                ' End Node: AnalysisSetDataGroup
                writer.WriteLine("</Conflict>")
            End If
        End Sub
        ''' <summary>
        ''' One handler serves all thirteen fields. It passes the original sender and arguments on
        ''' unchanged, so listeners on this conflict can tell which field changed.
        ''' </summary>
        Private Sub DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _ControllingTrafficStream.DataChangedEvent, _ControllingFromTrafficStream.DataChangedEvent, _ControllingToTrafficStream.DataChangedEvent, _PercentageOpposing.DataChangedEvent, _SlopeCoefficient.DataChangedEvent, _UpstreamSignalsVisible.DataChangedEvent, _ConflictShift.DataChangedEvent, _ConflictDuration.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

#Region " User defined "

        ''' <summary>
        ''' Returns the object that controls this conflict, looked up on the object four Parent
        ''' steps up from here, with the search chosen by ControllingType. Link and LinkShare both
        ''' return the MajorLinkObj of the link named by ControllingLink. TrafficStream and
        ''' TrafficStreamMovement return a traffic stream, so callers get an Object and must check
        ''' its type.
        ''' </summary>
        Public Function GetControllingObject() As Object
            Select Case Me.ControllingType.Value
                Case ControllingTypeNode.ControllingKind.Link, ControllingTypeNode.ControllingKind.LinkShare
                    Return Parent.Parent.Parent.Parent.FindLink(Me.ControllingLink.Value).MajorLinkObj
                Case ControllingTypeNode.ControllingKind.TrafficStream
                    ' The stored text is turned into an ArmTrafficStreamId before the lookup.
                    Return Parent.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(Me.ControllingTrafficStream.Value))
                Case ControllingTypeNode.ControllingKind.TrafficStreamMovement
                    ' For a movement only the From stream identifies the result;
                    ' ControllingToTrafficStream plays no part in this lookup.
                    Return Parent.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(Me.ControllingFromTrafficStream.Value))
                ' Any other ControllingType value, including kinds added later, throws, so a new
                ' kind needs its own case here.
                Case Else
                    Throw New NotImplementedException("Unknown Control Item")
            End Select
        End Function
#End Region
    End Class
End Namespace
