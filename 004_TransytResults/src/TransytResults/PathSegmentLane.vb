' Holds one lane of a path segment as a set of typed value nodes under a PathSegmentLanes parent:
' identity, name, description, geometry, turning data, nearside flag, saturation flow, a Netcon
' settings object and an analysis-set data group. A lane is built either with fresh nodes from the
' parent's "Lane" schema, optionally defaulted, or with empty nodes that share another lane's
' schemas. Merge pairs that second form with AddChild to produce a valued copy under a new parent.
' WriteXml loads values from matching child elements of an XML node, and WriteText streams the
' lane back out as a <Lane> element when its schema is permitted.
Imports System.Xml
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports System.IO
Imports DataTypes

Namespace TransytResults
Public Class PathSegmentLane
  Implements Core.IModelObject, Core.IMembershipItem, Core.INamedItem, Core.IUniquelyIdentified, ILane
  Implements IDisposable

  ''' <summary>
  ''' Raised whenever any owned node reports a change. OnDataChanged forwards the original source
  ''' and arguments unchanged, so listeners can tell which child changed.
  ''' </summary>
  Public Event DataChangedEvent(ByVal source As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Implements Core.IHierarchyNode.DataChangedEvent

  Private m_parent As PathSegmentLanes

  Public ReadOnly Property Parent() As PathSegmentLanes
    Get
      Return m_parent
    End Get
  End Property

  Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return Parent
    End Get
  End Property

  Private ReadOnly m_schema As SchemaModel.SchemaElement
  Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Get
      Return m_schema
    End Get
  End Property

  ''' <summary>
  ''' Starts False, and nothing in this class changes it except the IsInCollection setter.
  ''' </summary>
  Private m_inCollection As Boolean = False

  Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
    Get
      Return m_inCollection
    End Get
    Set(ByVal Value As Boolean)
      m_inCollection = Value
    End Set
  End Property


  ''' <summary>
  ''' Each node field is declared WithEvents so OnDataChanged's Handles clause subscribes to it.
  ''' Assigning an instance in a constructor wires the handler, and setting the field to Nothing in
  ''' Dispose unhooks it.
  ''' </summary>
  Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property UniqueID() As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
    Get
      Return Me._ID
    End Get
  End Property

  Private WithEvents _Name As Framework.DataModel.Types.MetaString

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name, ILane.Name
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

  Private WithEvents _Gradient As IntNode

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Gradient() As IntNode Implements ILane.Gradient
    Get
      Return Me._Gradient
    End Get
  End Property

  Private WithEvents _Width As DistanceNode

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Width() As DistanceNode Implements ILane.Width
    Get
      Return Me._Width
    End Get
  End Property

  Private WithEvents _ProportionThatTurn As IntNode

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property ProportionThatTurn() As IntNode Implements ILane.ProportionThatTurn
    Get
      Return Me._ProportionThatTurn
    End Get
  End Property

  Private WithEvents _TurningRadius As DistanceNode

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property TurningRadius() As DistanceNode Implements ILane.TurningRadius
    Get
      Return Me._TurningRadius
    End Get
  End Property

  Private WithEvents _NearsideLane As BoolDataItem

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property NearsideLane() As BoolDataItem Implements ILane.NearsideLane
    Get
      Return Me._NearsideLane
    End Get
  End Property

  Private WithEvents _SaturationFlow As FlowPcuNode

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property SaturationFlow() As FlowPcuNode Implements ILane.SaturationFlow
    Get
      Return Me._SaturationFlow
    End Get
  End Property

  Private WithEvents _Netcon As PathSegmentLaneNetcon

  ''' <summary>
  ''' Gives ILane the same PathSegmentLaneNetcon instance, seen as IMovementSettings.
  ''' </summary>
  Private ReadOnly Property ILane_Netcon() As IMovementSettings Implements ILane.Netcon
    Get
      Return Me._Netcon
    End Get
  End Property

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Netcon() As PathSegmentLaneNetcon
    Get
      Return Me._Netcon
    End Get
  End Property

  Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements ILane.AnalysisSetDataGroup
    Get
      Return Me._AnalysisSetDataGroup
    End Get
  End Property

  Public Sub New(ByVal parentIn As PathSegmentLanes)
    Me.New(parentIn, True)
  End Sub

  ''' <summary>
  ''' With SetDefaults True, InitializeFieldValue runs on the nine fields from ID to SaturationFlow,
  ''' and True is also passed on to Netcon. False, as PathSegmentLanes.WriteXml uses, leaves the
  ''' values for the XML load to fill.
  ''' </summary>
  Public Sub New(ByVal parentIn As PathSegmentLanes, ByVal SetDefaults As Boolean)

    Me.m_parent = parentIn
    ' parentIn must not be Nothing, because its schema is read here. The lane's schema is that
    ' schema's "Lane" child, and each node below is created by name under this lane.
    Me.m_schema = m_parent.Schema.Children("Lane")

    _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
    _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
    _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
    _Gradient = New IntNode(Me, "Gradient")
    _Width = New DistanceNode(Me, "Width")
    _ProportionThatTurn = New IntNode(Me, "ProportionThatTurn")
    _TurningRadius = New DistanceNode(Me, "TurningRadius")
    _NearsideLane = New BoolDataItem(Me, "NearsideLane")
    _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
    ' PathSegmentLaneNetcon takes SetDefaults directly and applies its own defaults, so it is not listed in the
    ' InitializeFieldValue block.
    _Netcon = New PathSegmentLaneNetcon(Me, SetDefaults)
    _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

    ' AnalysisSetDataGroup gets no InitializeFieldValue call in this block, and Netcon has already
    ' applied its own defaults in its constructor.
    If SetDefaults Then

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ID)

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Name)

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Description)

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Gradient)

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Width)

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ProportionThatTurn)

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TurningRadius)

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NearsideLane)

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SaturationFlow)

    End If

  End Sub

  ''' <summary>
  ''' Every node is created against the matching node schema of itemToClone, but no values are
  ''' copied here. Merge calls AddChild afterwards to fill them. Netcon uses its own cloning
  ''' constructor instead of a schema.
  ''' </summary>
  Public Sub New(ByVal parentIn As PathSegmentLanes, ByVal itemToClone As PathSegmentLane)
    Me.m_parent = parentIn
    Me.m_schema = itemToClone.Schema
    _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
    _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
    _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
    _Gradient = New IntNode(Me, itemToClone._Gradient.Schema)
    _Width = New DistanceNode(Me, itemToClone._Width.Schema)
    _ProportionThatTurn = New IntNode(Me, itemToClone._ProportionThatTurn.Schema)
    _TurningRadius = New DistanceNode(Me, itemToClone._TurningRadius.Schema)
    _NearsideLane = New BoolDataItem(Me, itemToClone._NearsideLane.Schema)
    _SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
    _Netcon = New PathSegmentLaneNetcon(Me, itemToClone._Netcon)
    _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
  End Sub

  Private m_isDisposed As Boolean

  ''' <summary>
  ''' Releases owned nodes through Dispose(True) and suppresses finalization. A second call releases
  ''' nothing, because m_isDisposed is already True.
  ''' </summary>
  Public Overloads Sub Dispose() Implements Core.IModelObject.Dispose
    Dispose(True)
    System.GC.SuppressFinalize(Me)
  End Sub

  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return m_isDisposed
    End Get

  End Property

  ''' <summary>
  ''' With isDisposing True, each owned node is disposed and its field cleared, and the parent link
  ''' is dropped. m_isDisposed becomes True on every call, including isDisposing False, where
  ''' nothing is released.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal isDisposing As Boolean)
    If m_isDisposed = False Then

      If isDisposing Then

        '  Dispose of any 'owned' objects here.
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

        m_parent = Nothing

      End If

    End If

    m_isDisposed = True
  End Sub


  ''' <summary>
  ''' Copies this lane under parentOb. The constructor builds empty nodes with matching schemas,
  ''' then AddChild(Me) fills their values from this lane. parentOb is converted to PathSegmentLanes
  ''' for the constructor call.
  ''' </summary>
  Public Function Merge(ByVal parentOb As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim ob As New PathSegmentLane(parentOb, Me)
    ob.AddChild(Me)
    Return ob
  End Function

  ''' <summary>
  ''' itemToCloneIn is converted to PathSegmentLane, so any other node type fails at this line. Identity,
  ''' text, Netcon and AnalysisSetDataGroup are copied through AddChild, while the numeric,
  ''' distance, flow and bool nodes use CopyFrom.
  ''' </summary>
  Public Sub AddChild(ByVal itemToCloneIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    Dim itemToClone As PathSegmentLane = itemToCloneIn
    _ID.CopyFrom(itemToClone._ID)
    _Name.CopyFrom(itemToClone._Name)
    _Description.CopyFrom(itemToClone._Description)
    _Gradient.CopyFrom(itemToClone._Gradient)
    _Width.CopyFrom(itemToClone._Width)
    _ProportionThatTurn.CopyFrom(itemToClone._ProportionThatTurn)
    _TurningRadius.CopyFrom(itemToClone._TurningRadius)
    _NearsideLane.CopyFrom(itemToClone._NearsideLane)
    _SaturationFlow.CopyFrom(itemToClone._SaturationFlow)
    _Netcon.AddChild(itemToClone._Netcon)
    _AnalysisSetDataGroup.AddChild(itemToClone._AnalysisSetDataGroup)
  End Sub

  ''' <summary>
  ''' Reads into this lane from node rather than writing out to it. Each field looks for the direct
  ''' child element with its own name, and when that element is missing the field keeps its current
  ''' value. Netcon recurses through its own WriteXml.
  ''' </summary>
  Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml

    ' SelectSingleNode returns the first matching child, so any later duplicate element with the
    ' same name is ignored.
    Dim pThis0 As XmlNode = node.SelectSingleNode("ID")
    If Not pThis0 Is Nothing Then _
      Me._ID.ReadXml(pThis0)

    Dim pThis1 As XmlNode = node.SelectSingleNode("Name")
    If Not pThis1 Is Nothing Then _
      Me._Name.ReadXml(pThis1)

    Dim pThis2 As XmlNode = node.SelectSingleNode("Description")
    If Not pThis2 Is Nothing Then _
      Me._Description.ReadXml(pThis2)

    Dim pThis3 As XmlNode = node.SelectSingleNode("Gradient")
    If Not pThis3 Is Nothing Then _
      Me._Gradient.LoadFromXml(pThis3)

    Dim pThis4 As XmlNode = node.SelectSingleNode("Width")
    If Not pThis4 Is Nothing Then _
      Me._Width.LoadFromXml(pThis4)

    Dim pThis5 As XmlNode = node.SelectSingleNode("ProportionThatTurn")
    If Not pThis5 Is Nothing Then _
      Me._ProportionThatTurn.LoadFromXml(pThis5)

    Dim pThis6 As XmlNode = node.SelectSingleNode("TurningRadius")
    If Not pThis6 Is Nothing Then _
      Me._TurningRadius.LoadFromXml(pThis6)

    Dim pThis7 As XmlNode = node.SelectSingleNode("NearsideLane")
    If Not pThis7 Is Nothing Then _
      Me._NearsideLane.ReadXml(pThis7)

    Dim pThis8 As XmlNode = node.SelectSingleNode("SaturationFlow")
    If Not pThis8 Is Nothing Then _
      Me._SaturationFlow.LoadFromXml(pThis8)

    Dim pThis9 As XmlNode = node.SelectSingleNode("Netcon")
    If Not pThis9 Is Nothing Then _
      Me._Netcon.WriteXml(pThis9)

    Dim pThis10 As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
    If Not pThis10 Is Nothing Then _
      Me._AnalysisSetDataGroup.ReadXml(pThis10)

  End Sub

  ''' <summary>
  ''' Writes the lane only when PermittedTrafficChecker accepts this lane's schema; otherwise
  ''' nothing is written, not even an empty element. Fields appear in the same fixed order as the
  ''' constructor creates them.
  ''' </summary>
  Public Sub WriteText(ByVal s As StreamWriter) Implements Core.IModelObject.WriteText

    If PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
      ' The opening and closing tags end with line breaks, but the field elements written directly
      ' here use Write, so no line breaks separate them.
      s.WriteLine("<Lane>")

      Dim t0 As String = Me._ID.GetXmlText()
      ' An empty value becomes a self-closing tag. A blank Name writes <Name/>, while a Name of
      ' Lane 1 writes <Name>Lane 1</Name>.
      If t0 = "" Then
        s.Write("<ID/>")
      Else
        s.Write("<ID>" & t0 & "</ID>")
      End If

      Dim t1 As String = Me._Name.GetXmlText()
      If t1 = "" Then
        s.Write("<Name/>")
      Else
        s.Write("<Name>" & t1 & "</Name>")
      End If

      Dim t2 As String = Me._Description.GetXmlText()
      If t2 = "" Then
        s.Write("<Description/>")
      Else
        s.Write("<Description>" & t2 & "</Description>")
      End If

      ' Each node type has its own text getter: SaveToXml for IntNode, ToXmlValue for DistanceNode
      ' and FlowPcuNode, and WriteXml for BoolDataItem.
      Dim t3 As String = Me._Gradient.SaveToXml()
      If t3 = "" Then
        s.Write("<Gradient/>")
      Else
        s.Write("<Gradient>" & t3 & "</Gradient>")
      End If

      Dim t4 As String = Me._Width.ToXmlValue()
      If t4 = "" Then
        s.Write("<Width/>")
      Else
        s.Write("<Width>" & t4 & "</Width>")
      End If

      Dim t5 As String = Me._ProportionThatTurn.SaveToXml()
      If t5 = "" Then
        s.Write("<ProportionThatTurn/>")
      Else
        s.Write("<ProportionThatTurn>" & t5 & "</ProportionThatTurn>")
      End If

      Dim t6 As String = Me._TurningRadius.ToXmlValue()
      If t6 = "" Then
        s.Write("<TurningRadius/>")
      Else
        s.Write("<TurningRadius>" & t6 & "</TurningRadius>")
      End If

      Dim t7 As String = Me._NearsideLane.WriteXml()
      If t7 = "" Then
        s.Write("<NearsideLane/>")
      Else
        s.Write("<NearsideLane>" & t7 & "</NearsideLane>")
      End If

      Dim t8 As String = Me._SaturationFlow.ToXmlValue()
      If t8 = "" Then
        s.Write("<SaturationFlow/>")
      Else
        s.Write("<SaturationFlow>" & t8 & "</SaturationFlow>")
      End If

      ' Netcon produces its own element text through its WriteText, with no empty-value check
      ' here.
      Me._Netcon.WriteText(s)

      Dim t10 As String = Me._AnalysisSetDataGroup.GetXmlText()
      If t10 = "" Then
        s.Write("<AnalysisSetDataGroup/>")
      Else
        s.Write("<AnalysisSetDataGroup>" & t10 & "</AnalysisSetDataGroup>")
      End If

      s.WriteLine("</Lane>")
    End If

  End Sub

  ''' <summary>
  ''' One handler serves all eleven owned nodes. The source passed up is the child node, not this
  ''' lane.
  ''' </summary>
  Private Sub OnDataChanged(ByVal source As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _Gradient.DataChangedEvent, _Width.DataChangedEvent, _ProportionThatTurn.DataChangedEvent, _TurningRadius.DataChangedEvent, _NearsideLane.DataChangedEvent, _SaturationFlow.DataChangedEvent, _Netcon.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
    RaiseEvent DataChangedEvent(source, e)
  End Sub

End Class
End Namespace
