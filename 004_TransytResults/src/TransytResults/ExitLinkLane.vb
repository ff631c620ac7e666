' Holds one exit-link lane as a node in a schema-driven model tree, owning eleven child data items
' that it creates, copies, loads, saves, disposes and listens to. The first two constructors build
' fresh children named after their XML elements, optionally seeded with defaults. The clone
' constructor builds empty children that reuse another lane's schemas, and Merge follows it with
' AddChild so the copy gets both structure and values. Loading reads named child elements from an
' XML node, saving writes the same element names to a stream in the same order, and every child
' change is re-raised through this lane's DataChangedEvent.
Namespace TransytResults
Public Class ExitLinkLane
    Implements System.IDisposable
    Implements Core.IModelObject
    Implements Core.IMembershipItem
    Implements Core.INamedItem
    Implements Core.IUniquelyIdentified
    Implements ILane

    ''' <summary>
    ''' Raised only by OnChildDataChanged, so listeners receive the child item that changed rather
    ''' than this lane.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As ExitLinkLanes
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Returns the same field as Parent, typed as IModelObject for the hierarchy interface; both
    ''' return Nothing once Dispose has run.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Assigned by every constructor and cleared by Dispose.
    ''' </summary>
    Private _Parent As ExitLinkLanes
    ''' <summary>
    ''' Fixed at construction; the clone constructor takes the source lane's instance, so a lane
    ''' built by Merge holds the same schema object as its source.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Starts False and changes only through the setter; nothing in this class sets it.
    ''' </summary>
    Private _IsInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
        Get
            Return _IsInCollection
        End Get
        Set(ByVal value As Boolean)
            _IsInCollection = value
        End Set
    End Property

#Region " SimpleData Property "

    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged subscribe to each child, and
    ''' assigning Nothing in Dispose unhooks that handler again.
    ''' </summary>
    Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UniqueID() As Framework.DataModel.Types.MetaUniqueID Implements ILane.UniqueID
        Get
            Return _ID
        End Get
    End Property

    Private WithEvents _Name As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements ILane.Name, Core.INamedItem.Name
        Get
            Return _Name
        End Get
    End Property

    Private WithEvents _Description As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements ILane.Description
        Get
            Return _Description
        End Get
    End Property

    Private WithEvents _Gradient As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Gradient() As DataTypes.IntNode Implements ILane.Gradient
        Get
            Return _Gradient
        End Get
    End Property

    Private WithEvents _Width As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Width() As DataTypes.DistanceNode Implements ILane.Width
        Get
            Return _Width
        End Get
    End Property

    Private WithEvents _ProportionThatTurn As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ProportionThatTurn() As DataTypes.IntNode Implements ILane.ProportionThatTurn
        Get
            Return _ProportionThatTurn
        End Get
    End Property

    Private WithEvents _TurningRadius As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TurningRadius() As DataTypes.DistanceNode Implements ILane.TurningRadius
        Get
            Return _TurningRadius
        End Get
    End Property

    Private WithEvents _NearsideLane As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property NearsideLane() As DataTypes.BoolDataItem Implements ILane.NearsideLane
        Get
            Return _NearsideLane
        End Get
    End Property

    Private WithEvents _SaturationFlow As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property SaturationFlow() As DataTypes.FlowPcuNode Implements ILane.SaturationFlow
        Get
            Return _SaturationFlow
        End Get
    End Property

    ''' <summary>
    ''' Unlike the simple values, Netcon is a nested model object with its own AddChild, WriteXml,
    ''' WriteText and Dispose, to which this lane delegates.
    ''' </summary>
    Private WithEvents _Netcon As ExitLinkLaneNetcon
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Netcon() As ExitLinkLaneNetcon
        Get
            Return _Netcon
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same Netcon instance as IMovementSettings for the ILane interface.
    ''' </summary>
    Private ReadOnly Property ILane_Netcon() As IMovementSettings Implements ILane.Netcon
        Get
            Return _Netcon
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements ILane.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

#End Region

#Region "  Construction "

    ''' <summary>
    ''' Shortcut that always requests default values.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkLanes)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As ExitLinkLanes, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' Requires a non-null parent whose schema has a "Lane" child; a Nothing parentIn raises
        ' NullReferenceException here before any child is created.
        _Schema = _Parent.Schema.Children.Item("Lane")

#Region " SimpleData Construction "

        ' Each child receives this lane as its owner plus the element name used later by WriteXml
        ' and WriteText.
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _Gradient = New DataTypes.IntNode(Me, "Gradient")
        _Width = New DataTypes.DistanceNode(Me, "Width")
        _ProportionThatTurn = New DataTypes.IntNode(Me, "ProportionThatTurn")
        _TurningRadius = New DataTypes.DistanceNode(Me, "TurningRadius")
        _NearsideLane = New DataTypes.BoolDataItem(Me, "NearsideLane")
        _SaturationFlow = New DataTypes.FlowPcuNode(Me, "SaturationFlow")
        ' Netcon receives SetDefaults directly instead of going through InitializeFieldValue below.
        _Netcon = New ExitLinkLaneNetcon(Me, SetDefaults)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

#End Region

        ' Seeds nine of the children; AnalysisSetDataGroup keeps whatever state its constructor
        ' gives it.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Gradient)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Width)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionThatTurn)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TurningRadius)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NearsideLane)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)

        End If
    End Sub

    ''' <summary>
    ''' Copies structure only: each new child reuses the schema of the matching child in
    ''' itemToClone, but no values are copied, which is why Merge calls AddChild straight
    ''' afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkLanes, ByVal itemToClone As ExitLinkLane)
        _Parent = parentIn
        _Schema = itemToClone.Schema

#Region " SimpleData Construction "

        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _Gradient = New DataTypes.IntNode(Me, itemToClone._Gradient.Schema)
        _Width = New DataTypes.DistanceNode(Me, itemToClone._Width.Schema)
        _ProportionThatTurn = New DataTypes.IntNode(Me, itemToClone._ProportionThatTurn.Schema)
        _TurningRadius = New DataTypes.DistanceNode(Me, itemToClone._TurningRadius.Schema)
        _NearsideLane = New DataTypes.BoolDataItem(Me, itemToClone._NearsideLane.Schema)
        _SaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
        ' Netcon receives the whole source Netcon rather than just its schema.
        _Netcon = New ExitLinkLaneNetcon(Me, itemToClone._Netcon)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

#End Region

    End Sub

#End Region

#Region "Disposing"

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    Private _IsDisposed As Boolean

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes a second Dispose call a no-op.
        If _IsDisposed = False Then
            ' When disposing is False the children are left alone, but the lane is still marked
            ' disposed below.
            If disposing = True Then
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
                ' Only the reference is dropped; the parent collection itself is not disposed.
                Me._Parent = Nothing
                '  Note. '_Schema' is SHARED. DO NOT dispose it.
            End If
        End If
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this object.
        System.GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Methods"

#Region " Copy "

    ''' <summary>
    ''' Builds a copy of this lane under the given parent: the clone constructor supplies matching
    ''' empty children, then AddChild fills them from this lane. The copy is not added to the
    ''' parent's items here.
    ''' </summary>
    Public Function Merge(ByVal parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Implicit narrowing conversion: a parent that is not an ExitLinkLanes throws
        ' InvalidCastException before anything is built.
        Dim ParentTyped As ExitLinkLanes = parent
        Dim ret As New ExitLinkLane(ParentTyped, Me)
        ret.AddChild(Me)
        Return ret
    End Function

    ''' <summary>
    ''' source must be a ExitLinkLane. Each child is merged from the matching child of source.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' A source of any other type throws InvalidCastException here, before any field has been
        ' overwritten.
        Dim sourceTyped As ExitLinkLane = source
        Me._ID.CopyFrom(sourceTyped._ID)
        Me._Name.CopyFrom(sourceTyped._Name)
        Me._Description.CopyFrom(sourceTyped._Description)
        Me._Gradient.CopyFrom(sourceTyped._Gradient)
        Me._Width.CopyFrom(sourceTyped._Width)
        Me._ProportionThatTurn.CopyFrom(sourceTyped._ProportionThatTurn)
        Me._TurningRadius.CopyFrom(sourceTyped._TurningRadius)
        Me._NearsideLane.CopyFrom(sourceTyped._NearsideLane)
        Me._SaturationFlow.CopyFrom(sourceTyped._SaturationFlow)
        ' The two composite children merge recursively through AddChild, while the nine simple
        ' values use CopyFrom.
        Me._Netcon.AddChild(sourceTyped._Netcon)
        Me._AnalysisSetDataGroup.AddChild(sourceTyped._AnalysisSetDataGroup)
    End Sub

#End Region

#Region " Load "

    ''' <summary>
    ''' Loads this lane from xmlSource. Each child element is looked up by name directly beneath the
    ''' node, and a missing element leaves that field's current value untouched, so partial XML only
    ''' overlays existing data.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlSource As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

#Region " SimpleData LoadFrom "

        Dim xmlID As System.Xml.XmlNode = xmlSource.SelectSingleNode("ID")
        If Not xmlID Is Nothing Then
            ' The loader differs by data type: the Meta types, BoolDataItem and SimpleDataItem use
            ' ReadXml, while the numeric nodes use LoadFromXml.
            Me._ID.ReadXml(xmlID)
        End If
        Dim xmlName As System.Xml.XmlNode = xmlSource.SelectSingleNode("Name")
        If Not xmlName Is Nothing Then
            Me._Name.ReadXml(xmlName)
        End If
        Dim xmlDescription As System.Xml.XmlNode = xmlSource.SelectSingleNode("Description")
        If Not xmlDescription Is Nothing Then
            Me._Description.ReadXml(xmlDescription)
        End If
        Dim xmlGradient As System.Xml.XmlNode = xmlSource.SelectSingleNode("Gradient")
        If Not xmlGradient Is Nothing Then
            Me._Gradient.LoadFromXml(xmlGradient)
        End If
        Dim xmlWidth As System.Xml.XmlNode = xmlSource.SelectSingleNode("Width")
        If Not xmlWidth Is Nothing Then
            Me._Width.LoadFromXml(xmlWidth)
        End If
        Dim xmlProportionThatTurn As System.Xml.XmlNode = xmlSource.SelectSingleNode("ProportionThatTurn")
        If Not xmlProportionThatTurn Is Nothing Then
            Me._ProportionThatTurn.LoadFromXml(xmlProportionThatTurn)
        End If
        Dim xmlTurningRadius As System.Xml.XmlNode = xmlSource.SelectSingleNode("TurningRadius")
        If Not xmlTurningRadius Is Nothing Then
            Me._TurningRadius.LoadFromXml(xmlTurningRadius)
        End If
        Dim xmlNearsideLane As System.Xml.XmlNode = xmlSource.SelectSingleNode("NearsideLane")
        If Not xmlNearsideLane Is Nothing Then
            Me._NearsideLane.ReadXml(xmlNearsideLane)
        End If
        Dim xmlSaturationFlow As System.Xml.XmlNode = xmlSource.SelectSingleNode("SaturationFlow")
        If Not xmlSaturationFlow Is Nothing Then
            Me._SaturationFlow.LoadFromXml(xmlSaturationFlow)
        End If
        Dim xmlNetcon As System.Xml.XmlNode = xmlSource.SelectSingleNode("Netcon")
        If Not xmlNetcon Is Nothing Then
            ' Netcon is handed its own element and loads its contents itself.
            Me._Netcon.WriteXml(xmlNetcon)
        End If
        Dim xmlAnalysisSetDataGroup As System.Xml.XmlNode = xmlSource.SelectSingleNode("AnalysisSetDataGroup")
        If Not xmlAnalysisSetDataGroup Is Nothing Then
            Me._AnalysisSetDataGroup.ReadXml(xmlAnalysisSetDataGroup)
        End If

#End Region

    End Sub

#End Region

#Region " Save "

    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the schema is not permitted, nothing at all is written, so the whole Lane element
        ' is missing from the output.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = False Then Return
        ' Only the opening and closing Lane tags end with a line break; every child element is
        ' written inline between them.
        streamWriter.WriteLine("<Lane>")

#Region " SimpleData SaveTo "

        Dim strID As String = Me._ID.GetXmlText()
        ' Empty text produces a self-closing tag. For example, a Name with text "North" is written
        ' as <Name>North</Name>, while an empty one becomes <Name/>.
        If strID = "" Then
            streamWriter.Write("<ID/>")
        Else
            streamWriter.Write("<ID>" & strID & "</ID>")
        End If

        Dim strName As String = Me._Name.GetXmlText()
        If strName = "" Then
            streamWriter.Write("<Name/>")
        Else
            streamWriter.Write("<Name>" & strName & "</Name>")
        End If

        Dim strDescription As String = Me._Description.GetXmlText()
        If strDescription = "" Then
            streamWriter.Write("<Description/>")
        Else
            streamWriter.Write("<Description>" & strDescription & "</Description>")
        End If

        ' Each serializer's string is placed between the tags as returned; the method used varies
        ' by type (SaveToXml for IntNode, ToXmlValue for distance and flow nodes, WriteXml for
        ' BoolDataItem).
        Dim strGradient As String = Me._Gradient.SaveToXml()
        If strGradient = "" Then
            streamWriter.Write("<Gradient/>")
        Else
            streamWriter.Write("<Gradient>" & strGradient & "</Gradient>")
        End If

        Dim strWidth As String = Me._Width.ToXmlValue()
        If strWidth = "" Then
            streamWriter.Write("<Width/>")
        Else
            streamWriter.Write("<Width>" & strWidth & "</Width>")
        End If

        Dim strProportionThatTurn As String = Me._ProportionThatTurn.SaveToXml()
        If strProportionThatTurn = "" Then
            streamWriter.Write("<ProportionThatTurn/>")
        Else
            streamWriter.Write("<ProportionThatTurn>" & strProportionThatTurn & "</ProportionThatTurn>")
        End If

        Dim strTurningRadius As String = Me._TurningRadius.ToXmlValue()
        If strTurningRadius = "" Then
            streamWriter.Write("<TurningRadius/>")
        Else
            streamWriter.Write("<TurningRadius>" & strTurningRadius & "</TurningRadius>")
        End If

        Dim strNearsideLane As String = Me._NearsideLane.WriteXml()
        If strNearsideLane = "" Then
            streamWriter.Write("<NearsideLane/>")
        Else
            streamWriter.Write("<NearsideLane>" & strNearsideLane & "</NearsideLane>")
        End If

        Dim strSaturationFlow As String = Me._SaturationFlow.ToXmlValue()
        If strSaturationFlow = "" Then
            streamWriter.Write("<SaturationFlow/>")
        Else
            streamWriter.Write("<SaturationFlow>" & strSaturationFlow & "</SaturationFlow>")
        End If

        ' Netcon writes its own complete element, tags included, between SaturationFlow and
        ' AnalysisSetDataGroup, matching the order WriteXml reads in.
        Me._Netcon.WriteText(streamWriter)

        Dim strAnalysisSetDataGroup As String = Me._AnalysisSetDataGroup.GetXmlText()
        If strAnalysisSetDataGroup = "" Then
            streamWriter.Write("<AnalysisSetDataGroup/>")
        Else
            streamWriter.Write("<AnalysisSetDataGroup>" & strAnalysisSetDataGroup & "</AnalysisSetDataGroup>")
        End If

#End Region

        streamWriter.WriteLine("</Lane>")
    End Sub

#End Region

#End Region

#Region "Events"

    ''' <summary>
    ''' Forwards every child's change unchanged, passing on the original item and arguments so the
    ''' event can bubble up through the hierarchy.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal item As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _Gradient.DataChangedEvent, _Width.DataChangedEvent, _ProportionThatTurn.DataChangedEvent, _TurningRadius.DataChangedEvent, _NearsideLane.DataChangedEvent, _SaturationFlow.DataChangedEvent, _Netcon.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(item, e)
    End Sub

#End Region

End Class
End Namespace
