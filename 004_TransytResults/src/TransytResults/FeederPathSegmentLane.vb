' Represents one lane within a lane group, holding its identity, geometry, flow and flag values as
' child data nodes, plus a Netcon child and an analysis-set data item. The constructors either
' build fresh children against the parent's "Lane" schema, optionally initializing their defaults,
' or build children that share another lane's schemas, which Merge then fills through AddChild.
' WriteXml loads values from matching XML child elements, WriteText emits them as Lane markup, and
' Dispose tears the children down. Each child's DataChangedEvent is re-raised from this lane, so
' listeners on the lane see changes made anywhere beneath it.
Imports System.IO
Imports System.Xml
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class FeederPathSegmentLane
    Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified, ILane


#Region "Attributes"
    ''' <summary>
    ''' Owning lane group. It supplies the schema in the default constructor and is cleared to
    ''' Nothing on Dispose.
    ''' </summary>
    Private parentValue As LaneGroup
    ''' <summary>
    ''' Schema node for this lane, fixed at construction. WriteText passes it to the permission
    ''' check.
    ''' </summary>
    Private ReadOnly schemaValue As SchemaElement
    ''' <summary>
    ''' Membership flag that is only stored and returned here. It stays False until something sets
    ''' IsInCollection.
    ''' </summary>
    Private inCollection As Boolean = False
    ''' <summary>
    ''' Set by Dispose(Boolean) and reported through IsDisposed.
    ''' </summary>
    Private disposedValue As Boolean
#End Region

#Region "Events"
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "Properties"
    Public ReadOnly Property Parent() As LaneGroup
        Get
            Return parentValue
        End Get
    End Property
    ''' <summary>
    ''' Explicit IHierarchyNode view of the same parent, so callers that only know IHierarchyNode
    ''' reach the same LaneGroup.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return parentValue
        End Get
    End Property
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return schemaValue
        End Get
    End Property
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return inCollection
        End Get
        Set(ByVal value As Boolean)
            inCollection = value
        End Set
    End Property
#End Region


#Region "Framework Variables"

    ''' <summary>
    ''' Declared WithEvents so OnChildDataChanged can handle its changes. The same holds for every
    ''' child field below, and assigning Nothing to these fields in Dispose removes those handlers.
    ''' </summary>
    Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
    <CollectionItem(True, False)> _
    Public ReadOnly Property UniqueID() As Framework.DataModel.Types.MetaUniqueID Implements IUniquelyIdentified.UniqueID
        Get
            Return _ID
        End Get
    End Property
    Private WithEvents _Name As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> _
    Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements INamedItem.Name, ILane.Name
        Get
            Return _Name
        End Get
    End Property
    Private WithEvents _Description As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> _
    Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements ILane.Description
        Get
            Return _Description
        End Get
    End Property

#End Region


#Region "Attributes"

    Private WithEvents _Gradient As IntNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property Gradient() As IntNode Implements ILane.Gradient
        Get
            Return _Gradient
        End Get
    End Property
    Private WithEvents _Width As DistanceNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property Width() As DistanceNode Implements ILane.Width
        Get
            Return _Width
        End Get
    End Property
    Private WithEvents _ProportionThatTurn As IntNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property ProportionThatTurn() As IntNode Implements ILane.ProportionThatTurn
        Get
            Return _ProportionThatTurn
        End Get
    End Property
    Private WithEvents _TurningRadius As DistanceNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property TurningRadius() As DistanceNode Implements ILane.TurningRadius
        Get
            Return _TurningRadius
        End Get
    End Property
    Private WithEvents _NearsideLane As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property NearsideLane() As BoolDataItem Implements ILane.NearsideLane
        Get
            Return _NearsideLane
        End Get
    End Property
    Private WithEvents _SaturationFlow As FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property SaturationFlow() As FlowPcuNode Implements ILane.SaturationFlow
        Get
            Return _SaturationFlow
        End Get
    End Property

#End Region


#Region "Child Netcon Collection"

    Private WithEvents _Netcon As FeederPathSegmentLaneNetcon
    ''' <summary>
    ''' Exposes Netcon through ILane as IMovementSettings. The public Netcon property returns the
    ''' same object with its concrete type.
    ''' </summary>
    Private ReadOnly Property ILane_Netcon() As IMovementSettings Implements ILane.Netcon
        Get
            Return _Netcon
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property Netcon() As FeederPathSegmentLaneNetcon
        Get
            Return _Netcon
        End Get
    End Property

#End Region


#Region "Child AnalysisSetDataGroup Collection"

    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements ILane.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

#End Region


#Region "Constructors"

    ''' <summary>
    ''' Convenience constructor that always applies defaults.
    ''' </summary>
    Public Sub New(ByVal parentIn As LaneGroup)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As LaneGroup, ByVal SetDefaults As Boolean)
        parentValue = parentIn
        ' Requires the parent's schema to contain a "Lane" child. The child nodes below are
        ' created from this lane and a name only, not from a schema object.
        schemaValue = parentValue.Schema.Children("Lane")
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _Gradient = New IntNode(Me, "Gradient")
        _Width = New DistanceNode(Me, "Width")
        _ProportionThatTurn = New IntNode(Me, "ProportionThatTurn")
        _TurningRadius = New DistanceNode(Me, "TurningRadius")
        _NearsideLane = New BoolDataItem(Me, "NearsideLane")
        _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
        ' FeederPathSegmentLaneNetcon is given SetDefaults itself, so it applies or skips its own defaults and needs
        ' no InitializeFieldValue call below.
        _Netcon = New FeederPathSegmentLaneNetcon(Me, SetDefaults)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
        ' With SetDefaults False, the nine scalar nodes are constructed but InitializeFieldValue
        ' is never called on them. AnalysisSetDataGroup is not initialized in either case.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Gradient)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Width)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionThatTurn)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TurningRadius)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NearsideLane)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
        End If
    End Sub

    ''' <summary>
    ''' Builds a lane under parentIn whose children reuse the schema objects of itemToClone's
    ''' children. No CopyFrom is called here; Merge follows this constructor with AddChild to take
    ''' the values.
    ''' </summary>
    Public Sub New(ByVal parentIn As LaneGroup, ByVal itemToClone As FeederPathSegmentLane)
        parentValue = parentIn
        ' Takes the schema from the source rather than looking it up from parentIn, so the
        ' source's schema carries over to the new parent.
        schemaValue = itemToClone.Schema
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _Gradient = New IntNode(Me, itemToClone._Gradient.Schema)
        _Width = New DistanceNode(Me, itemToClone._Width.Schema)
        _ProportionThatTurn = New IntNode(Me, itemToClone._ProportionThatTurn.Schema)
        _TurningRadius = New DistanceNode(Me, itemToClone._TurningRadius.Schema)
        _NearsideLane = New BoolDataItem(Me, itemToClone._NearsideLane.Schema)
        _SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
        ' FeederPathSegmentLaneNetcon is passed the source Netcon itself, not just its schema.
        _Netcon = New FeederPathSegmentLaneNetcon(Me, itemToClone._Netcon)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub

#End Region


#Region "IDisposable"

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Guarded so that a second call does nothing. disposedValue is set even when disposing is
        ' False, in which case the children are left untouched.
        If Not disposedValue Then
            If disposing Then
                ' Disposes each child in declaration order and sets each field to Nothing. Because
                ' these are WithEvents fields, that assignment also detaches OnChildDataChanged
                ' from the old objects.
                _ID.Dispose()
                _ID = Nothing
                _Name.Dispose()
                _Name = Nothing
                _Description.Dispose()
                _Description = Nothing
                _Gradient.Dispose()
                _Gradient = Nothing
                _Width.Dispose()
                _Width = Nothing
                _ProportionThatTurn.Dispose()
                _ProportionThatTurn = Nothing
                _TurningRadius.Dispose()
                _TurningRadius = Nothing
                _NearsideLane.Dispose()
                _NearsideLane = Nothing
                _SaturationFlow.Dispose()
                _SaturationFlow = Nothing
                _Netcon.Dispose()
                _Netcon = Nothing
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing
                ' After disposal, Parent returns Nothing.
                parentValue = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' The child objects are already released, so finalization of this instance is suppressed.
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Produces a copy of this lane attached to newParent. The clone constructor builds children
    ''' with matching schemas, and then copy.AddChild(Me) pulls this lane's values into them.
    ''' newParent must be a LaneGroup, or DirectCast throws InvalidCastException. This lane is not
    ''' modified and keeps its old parent.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parentGroup As LaneGroup = DirectCast(newParent, LaneGroup)
        Dim copy As FeederPathSegmentLane = New FeederPathSegmentLane(parentGroup, Me)
        copy.AddChild(Me)
        Return copy
    End Function

    ''' <summary>
    ''' source must be a FeederPathSegmentLane or DirectCast throws. Identity and text children and the child groups
    ''' merge through AddChild, while numeric and flag nodes take the source's values through
    ''' CopyFrom.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim other As FeederPathSegmentLane = DirectCast(source, FeederPathSegmentLane)
        ' In the code, every scalar node, including ID, Name and Description, takes its value
        ' through CopyFrom. Only Netcon and AnalysisSetDataGroup go through AddChild.
        _ID.CopyFrom(other._ID)
        _Name.CopyFrom(other._Name)
        _Description.CopyFrom(other._Description)
        _Gradient.CopyFrom(other._Gradient)
        _Width.CopyFrom(other._Width)
        _ProportionThatTurn.CopyFrom(other._ProportionThatTurn)
        _TurningRadius.CopyFrom(other._TurningRadius)
        _NearsideLane.CopyFrom(other._NearsideLane)
        _SaturationFlow.CopyFrom(other._SaturationFlow)
        _Netcon.AddChild(other._Netcon)
        _AnalysisSetDataGroup.AddChild(other._AnalysisSetDataGroup)
    End Sub

    ''' <summary>
    ''' Loads this lane from node rather than writing to it. Each field reads from the child element
    ''' that has its exact name, using the loader that matches its node type: ReadXml for the Meta,
    ''' flag and analysis items, and LoadFromXml for the numeric nodes. A missing element is
    ''' skipped, and that field keeps its current value.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
        ' SelectSingleNode with a bare name looks only at direct children of node. If the same
        ' name appears twice, only the first element is read.
        Dim idNode As XmlNode = node.SelectSingleNode("ID")
        If idNode IsNot Nothing Then
            _ID.ReadXml(idNode)
        End If
        Dim nameNode As XmlNode = node.SelectSingleNode("Name")
        If nameNode IsNot Nothing Then
            _Name.ReadXml(nameNode)
        End If
        Dim descriptionNode As XmlNode = node.SelectSingleNode("Description")
        If descriptionNode IsNot Nothing Then
            _Description.ReadXml(descriptionNode)
        End If
        Dim gradientNode As XmlNode = node.SelectSingleNode("Gradient")
        If gradientNode IsNot Nothing Then
            _Gradient.LoadFromXml(gradientNode)
        End If
        Dim widthNode As XmlNode = node.SelectSingleNode("Width")
        If widthNode IsNot Nothing Then
            _Width.LoadFromXml(widthNode)
        End If
        Dim proportionNode As XmlNode = node.SelectSingleNode("ProportionThatTurn")
        If proportionNode IsNot Nothing Then
            _ProportionThatTurn.LoadFromXml(proportionNode)
        End If
        Dim radiusNode As XmlNode = node.SelectSingleNode("TurningRadius")
        If radiusNode IsNot Nothing Then
            _TurningRadius.LoadFromXml(radiusNode)
        End If
        Dim nearsideNode As XmlNode = node.SelectSingleNode("NearsideLane")
        If nearsideNode IsNot Nothing Then
            _NearsideLane.ReadXml(nearsideNode)
        End If
        Dim flowNode As XmlNode = node.SelectSingleNode("SaturationFlow")
        If flowNode IsNot Nothing Then
            _SaturationFlow.LoadFromXml(flowNode)
        End If
        ' The Netcon element is handed whole to the Netcon child's own WriteXml.
        Dim netconNode As XmlNode = node.SelectSingleNode("Netcon")
        If netconNode IsNot Nothing Then
            _Netcon.WriteXml(netconNode)
        End If
        Dim analysisNode As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
        If analysisNode IsNot Nothing Then
            _AnalysisSetDataGroup.ReadXml(analysisNode)
        End If
    End Sub

    ''' <summary>
    ''' Emits this lane as Lane markup, but only when PermittedTrafficChecker allows this lane's
    ''' schema. Otherwise nothing at all is written. Elements appear in a fixed order, and Netcon's
    ''' output is written between SaturationFlow and AnalysisSetDataGroup.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaValue) Then
            ' The opening tag uses WriteLine, while the children use Write. As a result, all child
            ' elements and the closing tag share one line after <Lane>.
            writer.WriteLine("<Lane>")
            ' Each value comes from the serializer of its node type: GetXmlText, SaveToXml,
            ' ToXmlValue or WriteXml. An empty result becomes a self-closing tag. For example,
            ' Name text "" gives <Name/>, and "L1" gives <Name>L1</Name>.
            Dim text As String = _ID.GetXmlText()
            If text = "" Then
                writer.Write("<ID/>")
            Else
                writer.Write("<ID>" & text & "</ID>")
            End If
            text = _Name.GetXmlText()
            If text = "" Then
                writer.Write("<Name/>")
            Else
                writer.Write("<Name>" & text & "</Name>")
            End If
            text = _Description.GetXmlText()
            If text = "" Then
                writer.Write("<Description/>")
            Else
                writer.Write("<Description>" & text & "</Description>")
            End If
            text = _Gradient.SaveToXml()
            If text = "" Then
                writer.Write("<Gradient/>")
            Else
                writer.Write("<Gradient>" & text & "</Gradient>")
            End If
            text = _Width.ToXmlValue()
            If text = "" Then
                writer.Write("<Width/>")
            Else
                writer.Write("<Width>" & text & "</Width>")
            End If
            text = _ProportionThatTurn.SaveToXml()
            If text = "" Then
                writer.Write("<ProportionThatTurn/>")
            Else
                writer.Write("<ProportionThatTurn>" & text & "</ProportionThatTurn>")
            End If
            text = _TurningRadius.ToXmlValue()
            If text = "" Then
                writer.Write("<TurningRadius/>")
            Else
                writer.Write("<TurningRadius>" & text & "</TurningRadius>")
            End If
            text = _NearsideLane.WriteXml()
            If text = "" Then
                writer.Write("<NearsideLane/>")
            Else
                writer.Write("<NearsideLane>" & text & "</NearsideLane>")
            End If
            text = _SaturationFlow.ToXmlValue()
            If text = "" Then
                writer.Write("<SaturationFlow/>")
            Else
                writer.Write("<SaturationFlow>" & text & "</SaturationFlow>")
            End If
            ' Netcon writes its own markup here, and this method adds no wrapper around it.
            _Netcon.WriteText(writer)
            text = _AnalysisSetDataGroup.GetXmlText()
            If text = "" Then
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" & text & "</AnalysisSetDataGroup>")
            End If
            writer.WriteLine("</Lane>")
        End If
    End Sub

    ''' <summary>
    ''' Forwards every child's change with the original sender and arguments, so handlers on the
    ''' lane can tell which child changed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _Gradient.DataChangedEvent, _Width.DataChangedEvent, _ProportionThatTurn.DataChangedEvent, _TurningRadius.DataChangedEvent, _NearsideLane.DataChangedEvent, _SaturationFlow.DataChangedEvent, _Netcon.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

End Class
End Namespace
