' Holds one assignment path under an AssignmentMatrixPaths parent: an ID, description, from and to
' locations, a CSV list of path items, four flow sets, a time-segmented list of flows-and-results
' entries and a result-set field. Construction binds every field to this node and its schema,
' either filled with defaults or left empty for loading. Merge pairs the clone constructor with
' AddChild to copy a path under a new parent. WriteXml loads values from an XML node and WriteText
' emits the same element names as text. Change events from every child are re-raised through this
' object's DataChangedEvent, and Dispose tears the children down.
Imports Framework.DataModel.Types

Imports TRANSYTDataModel.Utilities
Imports Core
Imports TransytResults
Imports SchemaModel
Imports DataTypes
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
Public Class AssignmentMatrixPathsPath
    Implements IDisposable

    Implements IModelObject, IMembershipItem, IUniquelyIdentified, IAssignmentPath

#Region "Collection member functions"

    ''' <summary>
    ''' Builds the copy in two steps: the clone constructor creates empty fields sharing this item's
    ''' schemas, then AddChild fills them from Me. The ID is copied too, so the copy carries the
    ''' same unique ID as the source. The cast throws if parentIn is not an AssignmentMatrixPaths.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        Dim newParent As AssignmentMatrixPaths = CType(parentIn, AssignmentMatrixPaths)
        Dim newItem As New AssignmentMatrixPathsPath(newParent, Me)
        newItem.AddChild(Me)
        Return newItem

    End Function

    ''' <summary>
    ''' Overwrites this path's contents with those of another path of the same type; the CType cast
    ''' throws for any other node type.
    ''' </summary>
    Public Sub AddChild(ByVal objectToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim itemToCopy As AssignmentMatrixPathsPath = CType(objectToCopyFrom, AssignmentMatrixPathsPath)

        ' Plain fields copy their values, while the flow sets and the result set below recurse
        ' through their own AddChild.
        _ID.CopyFrom(itemToCopy._ID)
        _Description.CopyFrom(itemToCopy._Description)
        _FromLocation.CopyFrom(itemToCopy._FromLocation)
        _ToLocation.CopyFrom(itemToCopy._ToLocation)
        _PathItems.CopyFrom(itemToCopy._PathItems)

        _NormalFlows.AddChild(itemToCopy._NormalFlows)

        _BusFlows.AddChild(itemToCopy._BusFlows)

        _TramFlows.AddChild(itemToCopy._TramFlows)

        _PedestrianFlows.AddChild(itemToCopy._PedestrianFlows)

        ' The old entries are dropped rather than matched by position, so after the loop the count
        ' equals the source's count, and each entry is merged so that its parent is this path
        ' rather than the source.
        _FlowsAndResultss.Clear()
        For Each item In itemToCopy._FlowsAndResultss
            _FlowsAndResultss.Add(CType(item.Merge(Me), AssignmentMatrixPathsPathFlowsAndResults))
        Next

        _ResultSetDataGroup.AddChild(itemToCopy._ResultSetDataGroup)

    End Sub

#End Region

#Region "Public Fields XML"

    ''' <summary>
    ''' Despite its name this loads state from xmlNode: each named child element, when present, is
    ''' read into the matching field, and a missing element leaves that field's current value
    ''' untouched.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml

        Dim node As Xml.XmlNode

        ' Load individual fields
        node = xmlNode.SelectSingleNode("ID")
        If node IsNot Nothing Then _ID.ReadXml(node)

        node = xmlNode.SelectSingleNode("Description")
        If node IsNot Nothing Then _Description.ReadXml(node)

        node = xmlNode.SelectSingleNode("FromLocation")
        If node IsNot Nothing Then _FromLocation.ReadXml(node)

        node = xmlNode.SelectSingleNode("ToLocation")
        If node IsNot Nothing Then _ToLocation.ReadXml(node)

        node = xmlNode.SelectSingleNode("PathItems")
        If node IsNot Nothing Then _PathItems.ReadXml(node)

        ' The flow sets are handed their element through their own WriteXml, the same loading
        ' entry point this class exposes.
        node = xmlNode.SelectSingleNode("NormalFlows")
        If node IsNot Nothing Then _NormalFlows.WriteXml(node)

        node = xmlNode.SelectSingleNode("BusFlows")
        If node IsNot Nothing Then _BusFlows.WriteXml(node)

        node = xmlNode.SelectSingleNode("TramFlows")
        If node IsNot Nothing Then _TramFlows.WriteXml(node)

        node = xmlNode.SelectSingleNode("PedestrianFlows")
        If node IsNot Nothing Then _PedestrianFlows.WriteXml(node)

        ' Create new collection and load their members (array)
        _FlowsAndResultss.Clear()
        ' Entries are rebuilt in document order, so their order in the XML decides their order in
        ' the time-segment list; zero matching elements leaves the list empty.
        For Each itemNode As Xml.XmlNode In xmlNode.SelectNodes("FlowsAndResults")

            ' SetDefaults is False so each entry starts empty and takes its values only from the
            ' XML.
            Dim newItem As New AssignmentMatrixPathsPathFlowsAndResults(Me, False)
            newItem.WriteXml(itemNode)
            _FlowsAndResultss.Add(newItem)

        Next

        node = xmlNode.SelectSingleNode("ResultSetDataGroup")
        If node IsNot Nothing Then _ResultSetDataGroup.ReadXml(node)

    End Sub

    ''' <summary>
    ''' Emits this path as an XML element only when PermittedTrafficChecker accepts its schema;
    ''' otherwise nothing is written, not even the enclosing tags.
    ''' </summary>
    Public Sub WriteText(ByVal StreamWriter As IO.StreamWriter) Implements IModelObject.WriteText

        If Not PermittedTrafficChecker.IsSchemaPermitted _
          (Me, _schema) _
        Then
            Exit Sub
        End If

        Dim s As String

        StreamWriter.WriteLine("<Path>")

        ' Serialise individual fields
        ' Fields
        s = _ID.GetXmlText()
        ' An empty value is written as a self-closing tag, so an empty Description becomes
        ' "<Description/>" rather than an open and close pair.
        If s = "" Then
            StreamWriter.Write("<ID/>")
        Else
            StreamWriter.Write("<ID>" & s & "</ID>")
        End If

        s = _Description.GetXmlText()
        If s = "" Then
            StreamWriter.Write("<Description/>")
        Else
            StreamWriter.Write("<Description>" & s & "</Description>")
        End If

        s = _FromLocation.GetXmlText()
        If s = "" Then
            StreamWriter.Write("<FromLocation/>")
        Else
            StreamWriter.Write("<FromLocation>" & s & "</FromLocation>")
        End If

        s = _ToLocation.GetXmlText()
        If s = "" Then
            StreamWriter.Write("<ToLocation/>")
        Else
            StreamWriter.Write("<ToLocation>" & s & "</ToLocation>")
        End If

        ' PathItems is a CSV field and is serialised through WriteXml instead of GetXmlText, but
        ' the empty-value rule is the same.
        s = _PathItems.WriteXml()
        If s = "" Then
            StreamWriter.Write("<PathItems/>")
        Else
            StreamWriter.Write("<PathItems>" & s & "</PathItems>")
        End If

        ' Subclasses
        _NormalFlows.WriteText(StreamWriter)
        _BusFlows.WriteText(StreamWriter)
        _TramFlows.WriteText(StreamWriter)
        _PedestrianFlows.WriteText(StreamWriter)

        ' Each entry writes its own element, giving one repeated FlowsAndResults element per time
        ' segment, which matches what the loading loop in WriteXml selects.
        For Each item In _FlowsAndResultss
            item.WriteText(StreamWriter)
        Next

        ' Serialise individual fields
        ' Fields
        s = _ResultSetDataGroup.GetXmlText()
        If s = "" Then
            StreamWriter.Write("<ResultSetDataGroup/>")
        Else
            StreamWriter.Write("<ResultSetDataGroup>" & s & "</ResultSetDataGroup>")
        End If

        ' WriteLine is used only for the opening and closing tags; the fields between them are
        ' written without line breaks.
        StreamWriter.WriteLine("</Path>")

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised for changes in any child field or collection, passing through the original source and
    ''' arguments (see DataChangedEventRaiser).
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region "Member declarations"

    ' Parent
    Public ReadOnly Property Parent() As AssignmentMatrixPaths
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent through the hierarchy interface, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject _
      Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property
    Private _parent As AssignmentMatrixPaths

    ' Schema
    Public ReadOnly Property Schema() As SchemaElement _
      Implements IModelObject.Schema
        Get
            Return _schema
        End Get
    End Property
    ''' <summary>
    ''' Set once in a constructor, either from the parent's "Path" schema child or from the item
    ''' being cloned.
    ''' </summary>
    Private ReadOnly _schema As SchemaElement

    ' IsInCollection
    Public Property IsInCollection() As Boolean _
      Implements IMembershipItem.IsInCollection
        Get
            Return _isInCollection
        End Get
        Set(value As Boolean)
            _isInCollection = value
        End Set
    End Property
    ''' <summary>
    ''' Written only through the IsInCollection property; this class never reads or sets it itself.
    ''' </summary>
    Private _isInCollection As Boolean = False

    ' Fields
    Private WithEvents _ID As MetaUniqueID
    <CollectionItem(True, False)>
    Public ReadOnly Property UniqueID() As MetaUniqueID Implements IUniquelyIdentified.UniqueID
        Get
            Return _ID
        End Get
    End Property

    Private WithEvents _Description As MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property Description() As MetaString
        Get
            Return _Description
        End Get
    End Property

    Private WithEvents _FromLocation As MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property FromLocation() As MetaString Implements IAssignmentPath.FromLocation
        Get
            Return _FromLocation
        End Get
    End Property

    Private WithEvents _ToLocation As MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property ToLocation() As MetaString Implements IAssignmentPath.ToLocation
        Get
            Return _ToLocation
        End Get
    End Property

    Private WithEvents _PathItems As MetaCSV
    <CollectionItem(True, False)>
    Public ReadOnly Property PathItems() As MetaCSV Implements IAssignmentPath.PathItems
        Get
            Return _PathItems
        End Get
    End Property

    ''' <summary>
    ''' Each flow set has a public property with its concrete type and a private interface property
    ''' returning it as IOdpathFlows for IAssignmentPath.
    ''' </summary>
    Private WithEvents _NormalFlows As NormalFlowSet
    Private ReadOnly Property IAssignmentPath_NormalFlows() As IOdpathFlows Implements IAssignmentPath.NormalFlows
        Get
            Return _NormalFlows
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property NormalFlows() As NormalFlowSet
        Get
            Return _NormalFlows
        End Get
    End Property

    Private WithEvents _BusFlows As BusFlows
    Private ReadOnly Property IAssignmentPath_BusFlows() As IOdpathFlows Implements IAssignmentPath.BusFlows
        Get
            Return _BusFlows
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property BusFlows() As BusFlows
        Get
            Return _BusFlows
        End Get
    End Property

    Private WithEvents _TramFlows As TramFlows
    Private ReadOnly Property IAssignmentPath_TramFlows() As IOdpathFlows Implements IAssignmentPath.TramFlows
        Get
            Return _TramFlows
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property TramFlows() As TramFlows
        Get
            Return _TramFlows
        End Get
    End Property

    Private WithEvents _PedestrianFlows As PedestrianFlows
    Private ReadOnly Property IAssignmentPath_PedestrianFlows() As IOdpathFlows Implements IAssignmentPath.PedestrianFlows
        Get
            Return _PedestrianFlows
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property PedestrianFlows() As PedestrianFlows
        Get
            Return _PedestrianFlows
        End Get
    End Property

    Private WithEvents _FlowsAndResultss As TimeSegmentCollection(Of AssignmentMatrixPathsPathFlowsAndResults)
    Private ReadOnly Property IAssignmentPath_FlowsAndResults() As ISchemaEnumerable(Of IFlowAndResult) Implements IAssignmentPath.FlowsAndResults
        Get
            Return _FlowsAndResultss
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other members, this collection is marked with True as the second CollectionItem
    ''' argument.
    ''' </summary>
    <CollectionItem(True, True)>
    Public ReadOnly Property FlowsAndResultss() As ITimeSegmentList(Of AssignmentMatrixPathsPathFlowsAndResults)
        Get
            Return _FlowsAndResultss
        End Get
    End Property

    Private WithEvents _ResultSetDataGroup As ResultSetField
    <CollectionItem(True, False)>
    Public ReadOnly Property ResultSetDataGroup() As ResultSetField
        Get
            Return _ResultSetDataGroup
        End Get
    End Property

#End Region

#Region "New and Destroy"

    Public Sub New(ByVal parentIn As AssignmentMatrixPaths)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' When SetDefaults is False, the flows-and-results list is left empty and the scalar fields
    ''' are not initialised, which suits callers that fill the object afterwards, such as the
    ''' loading loop in WriteXml.
    ''' </summary>
    Public Sub New(ByVal parentIn As AssignmentMatrixPaths, ByVal SetDefaults As Boolean)

        _parent = parentIn
        ' The schema is looked up through the parent, so parentIn must already have its schema
        ' set.
        _schema = _parent.Schema.Children("Path")

        _ID = New MetaUniqueID(Me, "ID")
        _Description = New MetaString(Me, "Description")
        _FromLocation = New MetaString(Me, "FromLocation")
        _ToLocation = New MetaString(Me, "ToLocation")
        _PathItems = New MetaCSV(Me, "PathItems")
        _NormalFlows = New NormalFlowSet(Me, SetDefaults)
        _BusFlows = New BusFlows(Me, SetDefaults)
        _TramFlows = New TramFlows(Me, SetDefaults)
        _PedestrianFlows = New PedestrianFlows(Me, SetDefaults)
        _FlowsAndResultss = New TimeSegmentCollection(Of AssignmentMatrixPathsPathFlowsAndResults)(Me, "FlowsAndResults")
        _ResultSetDataGroup = New ResultSetField(Me, "ResultSetDataGroup")

        ' With defaults, the path starts with exactly one flows-and-results entry, and the five
        ' scalar fields are initialised; the flow sets receive the flag through their own
        ' constructors.
        If SetDefaults Then
            _FlowsAndResultss.Add(New AssignmentMatrixPathsPathFlowsAndResults(Me, SetDefaults))
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FromLocation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ToLocation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathItems)
        End If

    End Sub

    ''' <summary>
    ''' Creates fields that reuse the schemas of itemToClone but copies no scalar values and adds no
    ''' flows-and-results entries; Merge relies on AddChild to fill them.
    ''' </summary>
    Public Sub New(ByVal parentIn As AssignmentMatrixPaths, ByVal itemToClone As AssignmentMatrixPathsPath)

        _parent = parentIn
        _schema = itemToClone.Schema

        _ID = New MetaUniqueID(Me, itemToClone._ID.Schema)
        _Description = New MetaString(Me, itemToClone._Description.Schema)
        _FromLocation = New MetaString(Me, itemToClone._FromLocation.Schema)
        _ToLocation = New MetaString(Me, itemToClone._ToLocation.Schema)
        _PathItems = New MetaCSV(Me, itemToClone._PathItems.Schema)
        _NormalFlows = New NormalFlowSet(Me, itemToClone._NormalFlows)
        _BusFlows = New BusFlows(Me, itemToClone._BusFlows)
        _TramFlows = New TramFlows(Me, itemToClone._TramFlows)
        _PedestrianFlows = New PedestrianFlows(Me, itemToClone._PedestrianFlows)
        _FlowsAndResultss = New TimeSegmentCollection(Of AssignmentMatrixPathsPathFlowsAndResults)(Me, itemToClone._FlowsAndResultss.Schema)
        _ResultSetDataGroup = New ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)

    End Sub

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property
    Private _isDisposed As Boolean

    ''' <summary>
    ''' The guard makes a second call do nothing. Because the fields are WithEvents, setting them to
    ''' Nothing also detaches DataChangedEventRaiser from each child.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        If Not _isDisposed Then
            If disposing Then
                _ID.Dispose()
                _ID = Nothing
                _Description.Dispose()
                _Description = Nothing
                _FromLocation.Dispose()
                _FromLocation = Nothing
                _ToLocation.Dispose()
                _ToLocation = Nothing
                _PathItems.Dispose()
                _PathItems = Nothing
                _NormalFlows.Dispose()
                _NormalFlows = Nothing
                _BusFlows.Dispose()
                _BusFlows = Nothing
                _TramFlows.Dispose()
                _TramFlows = Nothing
                _PedestrianFlows.Dispose()
                _PedestrianFlows = Nothing
                ' The collection's entries are disposed one by one before the list is cleared,
                ' since clearing alone would only drop the references.
                For Each item In _FlowsAndResultss
                    item.Dispose()
                Next
                _FlowsAndResultss.Clear()
                _FlowsAndResultss = Nothing
                _ResultSetDataGroup.Dispose()
                _ResultSetDataGroup = Nothing

                _parent = Nothing
            End If
        End If
        ' The flag is set even when disposing is False, so a later call with True skips releasing
        ' the children.
        _isDisposed = True

    End Sub

    ''' <summary>
    ''' Releases the children through Dispose(True) and then tells the garbage collector not to run
    ''' a finalizer for this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region

#Region "Raise Events"

    ''' <summary>
    ''' A single handler for every child's change event, so a change anywhere below this path is
    ''' reported upward with the child that raised it as source.
    ''' </summary>
    Private Sub DataChangedEventRaiser( _
      ByVal source As IHierarchyNode, _
      ByVal e As IDataChangeArgs _
    ) Handles _ID.DataChangedEvent, _
              _Description.DataChangedEvent, _
              _FromLocation.DataChangedEvent, _
              _ToLocation.DataChangedEvent, _
              _PathItems.DataChangedEvent, _
              _NormalFlows.DataChangedEvent, _
              _BusFlows.DataChangedEvent, _
              _TramFlows.DataChangedEvent, _
              _PedestrianFlows.DataChangedEvent, _
              _FlowsAndResultss.DataChangedEvent, _
              _ResultSetDataGroup.DataChangedEvent

        RaiseEvent DataChangedEvent(source, e)

    End Sub

#End Region

    ''' <summary>
    ''' Maps a vehicle type to its flow set, where Kind0 gives NormalFlows, Kind1 BusFlows and Kind2
    ''' TramFlows.
    ''' </summary>
    Public Function GetFlowsByVehicleType(vehicleTypeIn As VehicleType) As IOdpathFlows
        Select Case vehicleTypeIn
            Case VehicleType.Kind0
                Return NormalFlows
            Case VehicleType.Kind1
                Return BusFlows
            Case VehicleType.Kind2
                Return TramFlows
            ' Pedestrian flows are never returned here even though they exist on the path; they
            ' are reachable only through the PedestrianFlows properties.
            Case VehicleType.Kind3
                Throw New NotImplementedException("Wide area shouldn't call for pedestrian.")
            Case Else
                Throw New NotImplementedException("Unsupported vehicle type.")
        End Select
    End Function

    ''' <summary>
    ''' Indexes straight into the time-segment list, so valid indices run from zero to the entry
    ''' count minus one, and out-of-range handling is left to that list.
    ''' </summary>
    Public Function GetFlowsAndResultsAt(index As Integer) As AssignmentMatrixPathsPathFlowsAndResults
        Return FlowsAndResultss(index)
    End Function

    ''' <summary>
    ''' Returns the raw string value of FromLocation with no formatting applied.
    ''' </summary>
    Public ReadOnly Property FromLocationDisplayValue As String
        Get
            Return FromLocation.Value
        End Get
    End Property

    Public ReadOnly Property ToLocationDisplayValue As String
        Get
            Return ToLocation.Value
        End Get
    End Property

End Class
End Namespace
