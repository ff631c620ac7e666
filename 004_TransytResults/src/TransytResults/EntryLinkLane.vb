' Represents one lane as a node in a hierarchical data model: it owns a fixed set of child data
' items (ID, name, description, gradient, width, turning values, nearside flag, saturation flow, a
' Netcon settings object and an analysis-set group) and exposes them through the ILane contract.
' Its constructors either build fresh children, optionally giving them default values, or build
' children that share the schemas of an existing lane. Merge copies a lane under a new parent by
' running the cloning constructor and then AddChild, which moves the values across. WriteXml loads
' the children from an XML node, WriteText writes them back out as a <Lane> element, and every
' child's change event is re-raised upward through the lane's own DataChangedEvent.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities


Namespace TransytResults
''' <summary>
''' Each ILane member maps directly onto one of the child items held below, so ILane callers and
''' direct callers read and change the same objects.
''' </summary>
Public Class EntryLinkLane
    Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified, ILane

#Region " Object-specific events "
    '   object specific events
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region " Declarations of variables and schema object "

#Region " Object-specific declarations "
    '   object specific declarations
    '   object specific declarations - private variables
    Private m_Parent As LaneList

    '   object specific declarations - schema object
    Private ReadOnly schemaObject As SchemaElement

#End Region

#End Region

#Region " General object properties "

#Region " Parent "
    ''' <summary>
    ''' Typed view of the owning lane list; the private hierarchyParent below returns the same
    ''' reference as IModelObject, and both return Nothing after Dispose(True).
    ''' </summary>
    Public ReadOnly Property Parent() As LaneList
        Get
            Return m_Parent
        End Get
    End Property
    Private ReadOnly Property hierarchyParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

#End Region

#Region " Schema "
    ''' <summary>
    ''' Set once in a constructor, either from the parent schema's "Lane" child or from the lane
    ''' being cloned, and shared by reference in the cloning case.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaObject
        End Get
    End Property
#End Region

#Region " InCollection (true/false) "
    ''' <summary>
    ''' Only stored here; this class never reads the flag, so its meaning comes from whoever sets it
    ''' through IMembershipItem.
    ''' </summary>
    Private m_IsInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return m_IsInCollection
        End Get
        Set(ByVal Value As Boolean)
            m_IsInCollection = Value
        End Set
    End Property
#End Region

#End Region

#Region " Fixed items "

#Region " ID "
    ''' <summary>
    ''' Declared WithEvents, like every child field below, so that BubbleEvent can list its
    ''' DataChangedEvent in its Handles clause.
    ''' </summary>
    Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
    <CollectionItem(True, False)> Public ReadOnly Property UniqueID() As Framework.DataModel.Types.MetaUniqueID Implements IUniquelyIdentified.UniqueID
        Get
            Return Me._ID
        End Get
    End Property


#End Region

#Region " Name "
    Private WithEvents _Name As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements INamedItem.Name, ILane.Name
        Get
            Return Me._Name
        End Get
    End Property


#End Region

#Region " Description "
    Private WithEvents _Description As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements ILane.Description
        Get
            Return Me._Description
        End Get
    End Property


#End Region

#Region " Gradient "
    Private WithEvents _Gradient As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property Gradient() As IntNode Implements ILane.Gradient
        Get
            Return Me._Gradient
        End Get
    End Property


#End Region

#Region " Width "
    Private WithEvents _Width As DistanceNode
    <CollectionItem(True, False)> Public ReadOnly Property Width() As DistanceNode Implements ILane.Width
        Get
            Return Me._Width
        End Get
    End Property


#End Region

#Region " ProportionThatTurn "
    Private WithEvents _ProportionThatTurn As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property ProportionThatTurn() As IntNode Implements ILane.ProportionThatTurn
        Get
            Return Me._ProportionThatTurn
        End Get
    End Property


#End Region

#Region " TurningRadius "
    Private WithEvents _TurningRadius As DistanceNode
    <CollectionItem(True, False)> Public ReadOnly Property TurningRadius() As DistanceNode Implements ILane.TurningRadius
        Get
            Return Me._TurningRadius
        End Get
    End Property


#End Region

#Region " NearsideLane "
    Private WithEvents _NearsideLane As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property NearsideLane() As BoolDataItem Implements ILane.NearsideLane
        Get
            Return Me._NearsideLane
        End Get
    End Property


#End Region

#Region " SaturationFlow "
    Private WithEvents _SaturationFlow As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property SaturationFlow() As FlowPcuNode Implements ILane.SaturationFlow
        Get
            Return Me._SaturationFlow
        End Get
    End Property


#End Region

#Region " Netcon "
    Private WithEvents _Netcon As EntryLinkLaneNetcon
    ''' <summary>
    ''' Exposes the EntryLinkLaneNetcon instance through ILane as IMovementSettings; this is the same object
    ''' returned by the public Netcon property.
    ''' </summary>
    Private ReadOnly Property laneNetcon() As IMovementSettings Implements ILane.Netcon
        Get
            Return Me._Netcon
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the same object that laneNetcon exposes as IMovementSettings.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property Netcon() As EntryLinkLaneNetcon
        Get
            Return Me._Netcon
        End Get
    End Property

#End Region

#Region " AnalysisSetDataGroup "
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    <CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements ILane.AnalysisSetDataGroup
        Get
            Return Me._AnalysisSetDataGroup
        End Get
    End Property


#End Region

#End Region

#Region " Constructor(s) "
    ''' <summary>
    ''' Builds a lane whose value items receive their defaults.
    ''' </summary>
    Public Sub New(ByVal parentIn As LaneList)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must be non-null and its schema must have a "Lane" child; m_Parent is assigned
    ''' first because the schema lookup reads it. Each child item is created with this lane as its
    ''' owner plus its element name.
    ''' </summary>
    Public Sub New(ByVal parentIn As LaneList, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        schemaObject = m_Parent.Schema.Children.Item("Lane")

        '  initialise the fixed items
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _Gradient = New IntNode(Me, "Gradient")
        _Width = New DistanceNode(Me, "Width")
        _ProportionThatTurn = New IntNode(Me, "ProportionThatTurn")
        _TurningRadius = New DistanceNode(Me, "TurningRadius")
        _NearsideLane = New BoolDataItem(Me, "NearsideLane")
        _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
        ' EntryLinkLaneNetcon receives SetDefaults itself, which is why it is absent from the defaults block
        ' below.
        _Netcon = New EntryLinkLaneNetcon(Me, SetDefaults)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")


        ' When SetDefaults is False, InitializeFieldValue is skipped for the nine value items.
        ' AnalysisSetDataGroup receives no InitializeFieldValue call in either case, and Netcon
        ' handles SetDefaults through its own constructor.
        If SetDefaults Then
            '  set defaults for fixed data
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
    ''' Copies structure only: every child is built from the schema of the matching child in
    ''' itemToClone, but no values are copied, so a lane made this way still needs AddChild to carry
    ''' over data, as Merge does.
    ''' </summary>
    Public Sub New(ByVal parentIn As LaneList, ByVal itemToClone As EntryLinkLane)
        m_Parent = parentIn
        schemaObject = itemToClone.Schema

        '  initialise the fixed items
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _Gradient = New IntNode(Me, itemToClone._Gradient.Schema)
        _Width = New DistanceNode(Me, itemToClone._Width.Schema)
        _ProportionThatTurn = New IntNode(Me, itemToClone._ProportionThatTurn.Schema)
        _TurningRadius = New DistanceNode(Me, itemToClone._TurningRadius.Schema)
        _NearsideLane = New BoolDataItem(Me, itemToClone._NearsideLane.Schema)
        _SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
        ' EntryLinkLaneNetcon is handed the source Netcon rather than its schema, so it sets up its own
        ' sub-items from that object.
        _Netcon = New EntryLinkLaneNetcon(Me, itemToClone._Netcon)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

    End Sub

#End Region

#Region " IDisposable "

    ''' <summary>
    ''' Becomes True after the first Dispose call of either kind, and later calls then skip the
    ''' release block.
    ''' </summary>
    Private bIsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me.bIsDisposed
        End Get
    End Property
    ''' <summary>
    ''' With disposing True, each child is disposed and its field set to Nothing, then the parent
    ''' link is cleared. With disposing False, only the flag changes. Property getters then return
    ''' Nothing, so callers should check IsDisposed first.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.bIsDisposed Then
            If disposing Then
                Me._ID.Dispose()
                Me._ID = Nothing
                Me._Name.Dispose()
                Me._Name = Nothing
                Me._Description.Dispose()
                Me._Description = Nothing
                Me._Gradient.Dispose()
                Me._Gradient = Nothing
                Me._Width.Dispose()
                Me._Width = Nothing
                Me._ProportionThatTurn.Dispose()
                Me._ProportionThatTurn = Nothing
                Me._TurningRadius.Dispose()
                Me._TurningRadius = Nothing
                Me._NearsideLane.Dispose()
                Me._NearsideLane = Nothing
                Me._SaturationFlow.Dispose()
                Me._SaturationFlow = Nothing
                Me._Netcon.Dispose()
                Me._Netcon = Nothing
                Me._AnalysisSetDataGroup.Dispose()
                Me._AnalysisSetDataGroup = Nothing
                ' Drops the reference to the owning list so the disposed lane no longer points
                ' back into the hierarchy.
                Me.m_Parent = Nothing

            End If

        End If
        Me.bIsDisposed = True
    End Sub

    ''' <summary>
    ''' Runs the full release path and then follows the standard pattern of suppressing
    ''' finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Copy function "

    ''' <summary>
    ''' newParent must be a LaneList or the CType throws InvalidCastException. The copy is made in
    ''' two steps, schemas through the cloning constructor and then values through AddChild. The new
    ''' lane only holds a reference to newParent; this method does not add it to that list's items.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParentCasted As LaneList
        newParentCasted = CType(newParent, LaneList)
        Dim newObject As New EntryLinkLane(newParentCasted, Me)

        newObject.AddChild(Me)
        Return newObject

    End Function

#End Region

#Region " CopyFrom "
    ''' <summary>
    ''' item must be a EntryLinkLane, or the CType throws InvalidCastException. Meta and grouping items
    ''' merge through AddChild, while the numeric, distance, flow and boolean nodes take their
    ''' values through CopyFrom.
    ''' </summary>
    Public Sub AddChild(ByVal item As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemTyped As EntryLinkLane
        itemTyped = CType(item, EntryLinkLane)

        ' The unique ID is copied along with the other values, so a merged lane carries the same
        ' ID as its source.
        Me._ID.CopyFrom(itemTyped._ID)
        Me._Name.CopyFrom(itemTyped._Name)
        Me._Description.CopyFrom(itemTyped._Description)
        Me._Gradient.CopyFrom(itemTyped._Gradient)
        Me._Width.CopyFrom(itemTyped._Width)
        Me._ProportionThatTurn.CopyFrom(itemTyped._ProportionThatTurn)
        Me._TurningRadius.CopyFrom(itemTyped._TurningRadius)
        Me._NearsideLane.CopyFrom(itemTyped._NearsideLane)
        Me._SaturationFlow.CopyFrom(itemTyped._SaturationFlow)
        ' Netcon and AnalysisSetDataGroup are groupings, so they merge their own sub-items through
        ' AddChild instead of taking a single value.
        Me._Netcon.AddChild(itemTyped._Netcon)
        Me._AnalysisSetDataGroup.AddChild(itemTyped._AnalysisSetDataGroup)

    End Sub
#End Region

#Region "  WriteDataAsXML "
    ''' <summary>
    ''' Despite the name, this method reads: for each child, it looks up the matching element under
    ''' xmlNode by name and loads that child from it. An absent element leaves the child's current
    ''' value unchanged, so a partial node updates only the fields it contains. Meta, boolean and
    ''' group items use ReadXml, while the integer, distance and flow nodes use LoadFromXml.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim xmlNodeChild As XmlNode

        xmlNodeChild = xmlNode.SelectSingleNode("ID")
        If Not xmlNodeChild Is Nothing Then
            Me._ID.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Name")
        If Not xmlNodeChild Is Nothing Then
            Me._Name.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Description")
        If Not xmlNodeChild Is Nothing Then
            Me._Description.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Gradient")
        If Not xmlNodeChild Is Nothing Then
            Me._Gradient.LoadFromXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Width")
        If Not xmlNodeChild Is Nothing Then
            Me._Width.LoadFromXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("ProportionThatTurn")
        If Not xmlNodeChild Is Nothing Then
            Me._ProportionThatTurn.LoadFromXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("TurningRadius")
        If Not xmlNodeChild Is Nothing Then
            Me._TurningRadius.LoadFromXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("NearsideLane")
        If Not xmlNodeChild Is Nothing Then
            Me._NearsideLane.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("SaturationFlow")
        If Not xmlNodeChild Is Nothing Then
            Me._SaturationFlow.LoadFromXml(xmlNodeChild)
        End If

        ' The whole Netcon element is passed on so that EntryLinkLaneNetcon can load its own
        ' sub-items from it.
        xmlNodeChild = xmlNode.SelectSingleNode("Netcon")
        If Not xmlNodeChild Is Nothing Then
            Me._Netcon.WriteXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If Not xmlNodeChild Is Nothing Then
            Me._AnalysisSetDataGroup.ReadXml(xmlNodeChild)
        End If

    End Sub

    ''' <summary>
    ''' Writes nothing at all, not even an empty &lt;Lane/&gt;, when PermittedTrafficChecker rejects
    ''' this lane's schema. The children are written in the same order that WriteXml reads them.
    ''' Each child's text becomes either an empty tag or a wrapped value: a Name text of "" gives
    ''' &lt;Name/&gt;, and "A1" gives &lt;Name&gt;A1&lt;/Name&gt;. Only the opening and closing tags
    ''' use WriteLine, so all child elements sit on one line between them.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.schemaObject) Then
            streamWriter.WriteLine("<Lane>")
            Dim temp As String

            temp = Me._ID.GetXmlText
            If temp = "" Then
                streamWriter.Write("<ID/>")
            Else
                streamWriter.Write("<ID>" & temp & "</ID>")
            End If

            temp = Me._Name.GetXmlText
            If temp = "" Then
                streamWriter.Write("<Name/>")
            Else
                streamWriter.Write("<Name>" & temp & "</Name>")
            End If

            temp = Me._Description.GetXmlText
            If temp = "" Then
                streamWriter.Write("<Description/>")
            Else
                streamWriter.Write("<Description>" & temp & "</Description>")
            End If

            ' Each child type supplies its own text conversion: SaveToXml for integer nodes,
            ' ToXmlValue for distance and flow nodes, GetXmlText for meta and group items, and
            ' WriteXml for the boolean item. An empty result from any of them produces a
            ' self-closing tag.
            temp = Me._Gradient.SaveToXml
            If temp = "" Then
                streamWriter.Write("<Gradient/>")
            Else
                streamWriter.Write("<Gradient>" & temp & "</Gradient>")
            End If

            temp = Me._Width.ToXmlValue
            If temp = "" Then
                streamWriter.Write("<Width/>")
            Else
                streamWriter.Write("<Width>" & temp & "</Width>")
            End If

            temp = Me._ProportionThatTurn.SaveToXml
            If temp = "" Then
                streamWriter.Write("<ProportionThatTurn/>")
            Else
                streamWriter.Write("<ProportionThatTurn>" & temp & "</ProportionThatTurn>")
            End If

            temp = Me._TurningRadius.ToXmlValue
            If temp = "" Then
                streamWriter.Write("<TurningRadius/>")
            Else
                streamWriter.Write("<TurningRadius>" & temp & "</TurningRadius>")
            End If

            temp = Me._NearsideLane.WriteXml
            If temp = "" Then
                streamWriter.Write("<NearsideLane/>")
            Else
                streamWriter.Write("<NearsideLane>" & temp & "</NearsideLane>")
            End If

            temp = Me._SaturationFlow.ToXmlValue
            If temp = "" Then
                streamWriter.Write("<SaturationFlow/>")
            Else
                streamWriter.Write("<SaturationFlow>" & temp & "</SaturationFlow>")
            End If

            ' Netcon writes its own markup straight to the stream instead of returning text, so
            ' the empty-tag wrapping used for the other children does not apply to it.
            Me._Netcon.WriteText(streamWriter)

            temp = Me._AnalysisSetDataGroup.GetXmlText
            If temp = "" Then
                streamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter.Write("<AnalysisSetDataGroup>" & temp & "</AnalysisSetDataGroup>")
            End If

            streamWriter.WriteLine("</Lane>")

        End If

    End Sub
#End Region

#Region " Bubbleup and bubbledown events "

    ''' <summary>
    ''' One handler covers all eleven children. It passes the original item and args upward
    ''' unchanged, so listeners above the lane see which child changed rather than the lane itself.
    ''' </summary>
    Private Sub BubbleEvent(ByVal item As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _Gradient.DataChangedEvent, _Width.DataChangedEvent, _ProportionThatTurn.DataChangedEvent, _TurningRadius.DataChangedEvent, _NearsideLane.DataChangedEvent, _SaturationFlow.DataChangedEvent, _Netcon.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(item, args)

    End Sub

#End Region

End Class
End Namespace
