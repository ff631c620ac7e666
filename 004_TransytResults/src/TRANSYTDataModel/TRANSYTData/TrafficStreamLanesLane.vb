' Represents one lane of a traffic stream as a node in a schema-driven data model. The lane owns
' fifteen typed child items, covering identity, geometry, turning and saturation-flow settings, a
' Netcon and an analysis-set group, and each child takes this lane as its owner. A lane is either
' built fresh from its parent collection's "Lane" schema, optionally with defaults, or built as an
' empty shell that reuses another lane's schemas. Merge pairs that shell constructor with AddChild
' to produce a full copy under a new parent. WriteXml pulls child values out of matching XML
' elements, WriteText emits a Lane element when its schema is permitted, and every child's change
' event is re-raised as the lane's own.
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports TransytResults
Imports SchemaModel
Imports Utilities
Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' Every interface member is backed by the fields below; apart from the child items, the lane's
    ''' only state is its parent, its schema, a membership flag and a disposed flag.
    ''' </summary>
    Public Class TrafficStreamLanesLane
        Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified

        ''' <summary>
        ''' Raised only from _Data_DataChangedEvent when a child item changes; changes to the lane's
        ''' own flags or parent raise nothing.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set once by a constructor and cleared by Dispose; the main constructor's schema lookup
        ''' depends on it being assigned first.
        ''' </summary>
        Private _Parent As LaneCollection
        Public ReadOnly Property Parent() As LaneCollection
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Private explicit implementation, so the typed Parent property stays the public one while
        ''' hierarchy code sees the same collection as an IModelObject.
        ''' </summary>
        Private ReadOnly Property ParentItem() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Taken from the parent schema's "Lane" child, or from the source lane when cloning;
        ''' WriteText passes it to the permission check.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Kept for the IMembershipItem contract: it starts at False, and this class only stores it
        ''' and never reads it itself.
        ''' </summary>
        Private _IsInCollection As Boolean = False
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return _IsInCollection
            End Get
            Set(value As Boolean)
                _IsInCollection = value
            End Set
        End Property
        ''' <summary>
        ''' Like every child field, this is declared WithEvents, so assigning an item hooks it to
        ''' _Data_DataChangedEvent and setting the field to Nothing in Dispose unhooks it.
        ''' </summary>
        Private WithEvents _ID As MetaUniqueID

        ''' <summary>
        ''' Public like the other items' IDs, so the data model's reflection finds it as the lane's key.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property UniqueID() As MetaUniqueID Implements IUniquelyIdentified.UniqueID
            Get
                Return _ID
            End Get
        End Property

        Private WithEvents _Name As MetaString

        <CollectionItem(True, False)> _
        Public ReadOnly Property Name() As MetaString Implements INamedItem.Name
            Get
                Return _Name
            End Get
        End Property

        Private WithEvents _Description As MetaString

        <CollectionItem(True, False)> _
        Public ReadOnly Property Description() As MetaString
            Get
                Return _Description
            End Get
        End Property


        Private WithEvents _UseRR67 As BoolDataItem

        <CollectionItem(True, False)> _
        Public ReadOnly Property UseRR67() As BoolDataItem
            Get
                Return _UseRR67
            End Get
        End Property

        Private WithEvents _SurfaceCondition As SurfaceConditionType

        <CollectionItem(True, False)> _
        Public ReadOnly Property SurfaceCondition() As SurfaceConditionType
            Get
                Return _SurfaceCondition
            End Get
        End Property


        Private WithEvents _SiteQualityFactor As SiteQualityFactorSetting

        <CollectionItem(True, False)> _
        Public ReadOnly Property SiteQualityFactor() As SiteQualityFactorSetting
            Get
                Return _SiteQualityFactor
            End Get
        End Property


        Private WithEvents _Gradient As IntNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property Gradient() As IntNode
            Get
                Return _Gradient
            End Get
        End Property

        Private WithEvents _Width As DistanceNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property Width() As DistanceNode
            Get
                Return _Width
            End Get
        End Property

        Private WithEvents _UseConnectorTurningRadius As BoolDataItem

        <CollectionItem(True, False)> _
        Public ReadOnly Property UseConnectorTurningRadius() As BoolDataItem
            Get
                Return _UseConnectorTurningRadius
            End Get
        End Property

        Private WithEvents _ProportionThatTurn As IntNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property ProportionThatTurn() As IntNode
            Get
                Return _ProportionThatTurn
            End Get
        End Property

        Private WithEvents _TurningRadius As DistanceNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property TurningRadius() As DistanceNode
            Get
                Return _TurningRadius
            End Get
        End Property

        Private WithEvents _NearsideLane As BoolDataItem

        <CollectionItem(True, False)> _
        Public ReadOnly Property NearsideLane() As BoolDataItem
            Get
                Return _NearsideLane
            End Get
        End Property


        Private WithEvents _SaturationFlow As FlowPcuNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property SaturationFlow() As FlowPcuNode
            Get
                Return _SaturationFlow
            End Get
        End Property

        Private WithEvents _Netcon As MetaNetcon

        <CollectionItem(True, False)> _
        Public ReadOnly Property Netcon() As MetaNetcon
            Get
                Return _Netcon
            End Get
        End Property

        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

        <CollectionItem(True, False)> _
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property


        ''' <summary>
        ''' Convenience overload that always applies defaults.
        ''' </summary>
        Public Sub New(parentIn As LaneCollection)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Builds a new lane under parentIn, which must not be Nothing because its schema is read
        ''' straight away.
        ''' </summary>
        Public Sub New(parentIn As LaneCollection, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' _Parent is assigned on the line above because this lookup reads it; swapping the two
            ' lines would dereference Nothing.
            _Schema = _Parent.Schema.Children("Lane")

            ' Each child gets this lane as owner and a name that matches the tag WriteXml looks up
            ' and WriteText emits for it.
            _ID = New MetaUniqueID(Me, "ID")
            _Name = New MetaString(Me, "Name")
            _Description = New MetaString(Me, "Description")
            _UseRR67 = New BoolDataItem(Me, "UseRR67")
            _SurfaceCondition = New SurfaceConditionType(Me, "SurfaceCondition")
            _SiteQualityFactor = New SiteQualityFactorSetting(Me, "SiteQualityFactor")
            _Gradient = New IntNode(Me, "Gradient")
            _Width = New DistanceNode(Me, "Width")
            _UseConnectorTurningRadius = New BoolDataItem(Me, "UseConnectorTurningRadius")
            _ProportionThatTurn = New IntNode(Me, "ProportionThatTurn")
            _TurningRadius = New DistanceNode(Me, "TurningRadius")
            _NearsideLane = New BoolDataItem(Me, "NearsideLane")
            _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
            ' The Netcon takes the SetDefaults flag itself instead of a name, so it handles its
            ' own defaults and is left out of the block below.
            _Netcon = New MetaNetcon(Me, SetDefaults)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' When SetDefaults is False, the thirteen simple fields stay as constructed; _Netcon
            ' and _AnalysisSetDataGroup are not initialised here in either case.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseRR67)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SurfaceCondition)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SiteQualityFactor)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Gradient)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Width)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseConnectorTurningRadius)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionThatTurn)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TurningRadius)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_NearsideLane)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
            End If
        End Sub

        ''' <summary>
        ''' Shell constructor used by Merge: it recreates every child against the source's schema
        ''' elements but copies no values, so AddChild must run afterwards to fill them in.
        ''' </summary>
        Public Sub New(parentIn As LaneCollection, itemToClone As TrafficStreamLanesLane)
            _Parent = parentIn
            _Schema = itemToClone.Schema

            _ID = New MetaUniqueID(Me, itemToClone._ID.Schema)
            _Name = New MetaString(Me, itemToClone._Name.Schema)
            _Description = New MetaString(Me, itemToClone._Description.Schema)
            _UseRR67 = New BoolDataItem(Me, itemToClone._UseRR67.Schema)
            _SurfaceCondition = New SurfaceConditionType(Me, itemToClone._SurfaceCondition.Schema)
            _SiteQualityFactor = New SiteQualityFactorSetting(Me, itemToClone._SiteQualityFactor.Schema)
            _Gradient = New IntNode(Me, itemToClone._Gradient.Schema)
            _Width = New DistanceNode(Me, itemToClone._Width.Schema)
            _UseConnectorTurningRadius = New BoolDataItem(Me, itemToClone._UseConnectorTurningRadius.Schema)
            _ProportionThatTurn = New IntNode(Me, itemToClone._ProportionThatTurn.Schema)
            _TurningRadius = New DistanceNode(Me, itemToClone._TurningRadius.Schema)
            _NearsideLane = New BoolDataItem(Me, itemToClone._NearsideLane.Schema)
            _SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
            ' Unlike the other children, the Netcon is built from the source Netcon object itself
            ' rather than from its schema.
            _Netcon = New MetaNetcon(Me, itemToClone._Netcon)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

#Region "IDisposable Support"
        Private _Disposed As Boolean

        ''' <summary>
        ''' Becomes True after any Dispose call, including Dispose(False), which releases no
        ''' children.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _Disposed
            End Get
        End Property
        ''' <summary>
        ''' Disposes and releases every child in declaration order, then drops the parent link. The
        ''' _Disposed guard makes a second call do nothing to the children. The flag is set even
        ''' when disposing is False. After disposal every typed property returns Nothing, so the
        ''' lane must not be used again.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _Disposed Then
                If (disposing) Then
                    _ID.Dispose()
                    _ID = Nothing
                    _Name.Dispose()
                    _Name = Nothing
                    _Description.Dispose()
                    _Description = Nothing
                    _UseRR67.Dispose()
                    _UseRR67 = Nothing
                    _SurfaceCondition.Dispose()
                    _SurfaceCondition = Nothing
                    _SiteQualityFactor.Dispose()
                    _SiteQualityFactor = Nothing
                    _Gradient.Dispose()
                    _Gradient = Nothing
                    _Width.Dispose()
                    _Width = Nothing
                    _UseConnectorTurningRadius.Dispose()
                    _UseConnectorTurningRadius = Nothing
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
                    _Parent = Nothing
                End If
            End If
            _Disposed = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Makes an independent copy of this lane under parentIn. Example: merging lane L into
        ''' collection C builds a shell whose children use L's schemas, then AddChild(L) copies L's
        ''' values into it. L is left unchanged, and this method returns the copy without adding it
        ''' to C itself.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' DirectCast throws InvalidCastException if parentIn is not a LaneCollection.
            Dim parentList As LaneCollection = DirectCast(parentIn, LaneCollection)
            Dim newItem As New TrafficStreamLanesLane(parentList, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Copies values from another lane into this lane's existing children; objectToCopy must be
        ''' a TrafficStreamLanesLane or the DirectCast throws. Simple fields use CopyFrom, while the
        ''' Netcon and the analysis-set group use their own AddChild, so their copying rules live in
        ''' those types.
        ''' </summary>
        Public Sub AddChild(objectToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim old As TrafficStreamLanesLane = DirectCast(objectToCopy, TrafficStreamLanesLane)

            ' The ID is copied too, so a merged lane carries the same unique ID as its source.
            _ID.CopyFrom(old._ID)
            _Name.CopyFrom(old._Name)
            _Description.CopyFrom(old._Description)
            _UseRR67.CopyFrom(old._UseRR67)
            _SurfaceCondition.CopyFrom(old._SurfaceCondition)
            _SiteQualityFactor.CopyFrom(old._SiteQualityFactor)
            _Gradient.CopyFrom(old._Gradient)
            _Width.CopyFrom(old._Width)
            _UseConnectorTurningRadius.CopyFrom(old._UseConnectorTurningRadius)
            _ProportionThatTurn.CopyFrom(old._ProportionThatTurn)
            _TurningRadius.CopyFrom(old._TurningRadius)
            _NearsideLane.CopyFrom(old._NearsideLane)
            _SaturationFlow.CopyFrom(old._SaturationFlow)
            _Netcon.AddChild(old._Netcon)
            _AnalysisSetDataGroup.AddChild(old._AnalysisSetDataGroup)

        End Sub

        ''' <summary>
        ''' Loads this lane's values from the child elements of the given node, so the node passed
        ''' in must be the Lane element itself. Each child is found by its tag name with
        ''' SelectSingleNode. Example: for a Lane element holding only a Name child, only _Name is
        ''' read and every other field keeps its current value.
        ''' </summary>
        Public Sub WriteXml(ByVal ownerDocument As XmlNode) Implements IModelObject.WriteXml
            Dim currentNode As XmlNode

            ' Read current node; if missing do nothing
            currentNode = ownerDocument.SelectSingleNode("ID")
            ' The read call varies by field type: MetaUniqueID, MetaString, BoolDataItem and
            ' SimpleDataItem use ReadXml, while SurfaceConditionType, SiteQualityFactorSetting,
            ' IntNode, DistanceNode and FlowPcuNode use LoadFromXml.
            If Not currentNode Is Nothing Then _ID.ReadXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("Name")
            If Not currentNode Is Nothing Then _Name.ReadXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("Description")
            If Not currentNode Is Nothing Then _Description.ReadXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("UseRR67")
            If Not currentNode Is Nothing Then _UseRR67.ReadXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("SurfaceCondition")
            If Not currentNode Is Nothing Then _SurfaceCondition.LoadFromXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("SiteQualityFactor")
            If Not currentNode Is Nothing Then _SiteQualityFactor.LoadFromXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("Gradient")
            If Not currentNode Is Nothing Then _Gradient.LoadFromXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("Width")
            If Not currentNode Is Nothing Then _Width.LoadFromXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("UseConnectorTurningRadius")
            If Not currentNode Is Nothing Then _UseConnectorTurningRadius.ReadXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("ProportionThatTurn")
            If Not currentNode Is Nothing Then _ProportionThatTurn.LoadFromXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("TurningRadius")
            If Not currentNode Is Nothing Then _TurningRadius.LoadFromXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("NearsideLane")
            If Not currentNode Is Nothing Then _NearsideLane.ReadXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("SaturationFlow")
            If Not currentNode Is Nothing Then _SaturationFlow.LoadFromXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("Netcon")
            ' The Netcon receives its own element through its WriteXml, the same entry point this
            ' lane exposes for its own element.
            If Not currentNode Is Nothing Then _Netcon.WriteXml(currentNode)
            currentNode = ownerDocument.SelectSingleNode("AnalysisSetDataGroup")
            If Not currentNode Is Nothing Then _AnalysisSetDataGroup.ReadXml(currentNode)

        End Sub

        ''' <summary>
        ''' Emits the lane as an XML fragment only when PermittedTrafficChecker allows this lane's
        ''' schema; otherwise nothing at all is written. The opening and closing Lane tags go on
        ''' their own lines, and the child elements are written between them, in declaration order,
        ''' with no line breaks.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.WriteLine("<Lane>")

                ' An empty value becomes a self-closing tag. If _Name.GetXmlText returns "" the
                ' output is <Name/>, and if it returns North the output is <Name>North</Name>.
                ' Text is concatenated exactly as returned, so any escaping is left to each item's
                ' own method.
                Dim temp As String = _ID.GetXmlText
                If temp = "" Then
                    streamWriter.Write("<ID/>")
                Else
                    streamWriter.Write("<ID>" & temp & "</ID>")
                End If

                temp = _Name.GetXmlText
                If temp = "" Then
                    streamWriter.Write("<Name/>")
                Else
                    streamWriter.Write("<Name>" & temp & "</Name>")
                End If

                temp = _Description.GetXmlText
                If temp = "" Then
                    streamWriter.Write("<Description/>")
                Else
                    streamWriter.Write("<Description>" & temp & "</Description>")
                End If

                ' The text getter varies by type: WriteXml on BoolDataItem, SaveToXml on
                ' SurfaceConditionType, SiteQualityFactorSetting and IntNode, and ToXmlValue on
                ' DistanceNode and FlowPcuNode.
                temp = _UseRR67.WriteXml
                If temp = "" Then
                    streamWriter.Write("<UseRR67/>")
                Else
                    streamWriter.Write("<UseRR67>" & temp & "</UseRR67>")
                End If

                temp = _SurfaceCondition.SaveToXml
                If temp = "" Then
                    streamWriter.Write("<SurfaceCondition/>")
                Else
                    streamWriter.Write("<SurfaceCondition>" & temp & "</SurfaceCondition>")
                End If

                temp = _SiteQualityFactor.SaveToXml
                If temp = "" Then
                    streamWriter.Write("<SiteQualityFactor/>")
                Else
                    streamWriter.Write("<SiteQualityFactor>" & temp & "</SiteQualityFactor>")
                End If

                temp = _Gradient.SaveToXml
                If temp = "" Then
                    streamWriter.Write("<Gradient/>")
                Else
                    streamWriter.Write("<Gradient>" & temp & "</Gradient>")
                End If

                temp = _Width.ToXmlValue
                If temp = "" Then
                    streamWriter.Write("<Width/>")
                Else
                    streamWriter.Write("<Width>" & temp & "</Width>")
                End If

                temp = _UseConnectorTurningRadius.WriteXml
                If temp = "" Then
                    streamWriter.Write("<UseConnectorTurningRadius/>")
                Else
                    streamWriter.Write("<UseConnectorTurningRadius>" & temp & "</UseConnectorTurningRadius>")
                End If

                temp = _ProportionThatTurn.SaveToXml
                If temp = "" Then
                    streamWriter.Write("<ProportionThatTurn/>")
                Else
                    streamWriter.Write("<ProportionThatTurn>" & temp & "</ProportionThatTurn>")
                End If

                temp = _TurningRadius.ToXmlValue
                If temp = "" Then
                    streamWriter.Write("<TurningRadius/>")
                Else
                    streamWriter.Write("<TurningRadius>" & temp & "</TurningRadius>")
                End If

                temp = _NearsideLane.WriteXml
                If temp = "" Then
                    streamWriter.Write("<NearsideLane/>")
                Else
                    streamWriter.Write("<NearsideLane>" & temp & "</NearsideLane>")
                End If

                temp = _SaturationFlow.ToXmlValue
                If temp = "" Then
                    streamWriter.Write("<SaturationFlow/>")
                Else
                    streamWriter.Write("<SaturationFlow>" & temp & "</SaturationFlow>")
                End If

                ' The Netcon writes its own output straight to the stream, so whatever it writes
                ' sits between SaturationFlow and AnalysisSetDataGroup.
                _Netcon.WriteText(streamWriter)

                temp = _AnalysisSetDataGroup.GetXmlText
                If temp = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & temp & "</AnalysisSetDataGroup>")
                End If

                streamWriter.WriteLine("</Lane>")
            End If
        End Sub
#Region "Event handlers"

        ''' <summary>
        ''' A single handler serves all fifteen children. It re-raises each change with the child as
        ''' subject and the original arguments, so listeners on the lane can tell which item
        ''' changed.
        ''' </summary>
        Private Sub _Data_DataChangedEvent(ByVal subject As IHierarchyNode, ByVal property1 As IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _UseRR67.DataChangedEvent, _SurfaceCondition.DataChangedEvent, _SiteQualityFactor.DataChangedEvent, _Gradient.DataChangedEvent, _Width.DataChangedEvent, _UseConnectorTurningRadius.DataChangedEvent, _ProportionThatTurn.DataChangedEvent, _TurningRadius.DataChangedEvent, _NearsideLane.DataChangedEvent, _SaturationFlow.DataChangedEvent, _Netcon.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(subject, property1)
        End Sub
#End Region
    End Class
End Namespace
