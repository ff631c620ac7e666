' Holds one origin-destination path in a results model: its identity, description, from and to
' locations, the path's item list, four per-kind flow children, a time-segmented list of
' FlowsAndResults items and a result-set field. Every attribute and child is created in a
' constructor with this object as its owner, and any DataChangedEvent they raise is re-raised
' unchanged from here, so listeners on the path see changes made anywhere below it. WriteXml loads
' values from an XML node, and WriteText streams them back out as XML text in a fixed element
' order. Merge builds an empty shell with the clone constructor and then fills it through
' AddChild, so the two must be used together to get a full copy.
Imports System.Collections.Generic
Imports System.IO
Imports TRANSYTDataModel.Utilities

Namespace TRANSYTDataModel.TRANSYTData
    'ODMatrixPathsPath

    Partial Public Class ODMatrixPathsPath
        Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, TransytResults.IAssignmentPath


        ''' <summary>
        ''' Raised only by DataChangedEventHandler, which forwards events from the owned attributes
        ''' and children.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Returns the same object as the interface Parent below; this one is typed as the concrete
        ''' OdMatrixPaths so callers such as StartLocation can reach its own Parent.
        ''' </summary>
        Public ReadOnly Property Parent As TransytResults.OdMatrixPaths
            Get
                Return _ParentODMatrixPaths
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface member that returns the same owner as Parent, typed as IModelObject
        ''' for generic hierarchy walking.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _ParentODMatrixPaths
            End Get
        End Property

        ''' <summary>
        ''' Set by every constructor and cleared to Nothing on Dispose, so Parent, StartLocation and
        ''' EndLocation cannot be used after disposal.
        ''' </summary>
        Dim _ParentODMatrixPaths As TransytResults.OdMatrixPaths
        ''' <summary>
        ''' Resolved once in the constructor, either from the owner's "Path" child schema or from
        ''' the item being cloned, and never changed after that.
        ''' </summary>
        Private ReadOnly _SchemaODMatrixPathsPath As SchemaModel.SchemaElement

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema

            Get
                Return _SchemaODMatrixPathsPath
            End Get

        End Property

        Dim _IsInCollectionODMatrixPathsPath As Boolean = False

        ''' <summary>
        ''' A stored flag that defaults to False; nothing in this class reads it, so its meaning
        ''' depends on whoever sets it.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection

            Get
                Return _IsInCollectionODMatrixPathsPath
            End Get

            Set(ByVal Value As Boolean)
                _IsInCollectionODMatrixPathsPath = Value
            End Set

        End Property

#Region " Attribute Definitions "
#Region " Attribute ID "
        '.....Attribute ID
        Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID

        <Core.CollectionItem(True, False)> Public ReadOnly Property UniqueID() As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
            Get
                Return _ID
            End Get
        End Property
#End Region
#Region " Attribute Description "
        '.....Attribute Description
        Private WithEvents _Description As Framework.DataModel.Types.MetaString

        <Core.CollectionItem(True, False)> Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString
            Get
                Return _Description
            End Get
        End Property
#End Region
#Region " Attribute FromLocation "
        '.....Attribute FromLocation
        Private WithEvents _FromLocation As Framework.DataModel.Types.MetaString

        <Core.CollectionItem(True, False)> Public ReadOnly Property FromLocation() As Framework.DataModel.Types.MetaString Implements TransytResults.IAssignmentPath.FromLocation
            Get
                Return _FromLocation
            End Get
        End Property
#End Region
#Region " Attribute ToLocation "
        '.....Attribute ToLocation
        Private WithEvents _ToLocation As Framework.DataModel.Types.MetaString

        <Core.CollectionItem(True, False)> Public ReadOnly Property ToLocation() As Framework.DataModel.Types.MetaString Implements TransytResults.IAssignmentPath.ToLocation
            Get
                Return _ToLocation
            End Get
        End Property
#End Region
#Region " Attribute PathItems "
        '.....Attribute PathItems
        Private WithEvents _PathItems As Framework.DataModel.Types.MetaCSV

        <Core.CollectionItem(True, False)> Public ReadOnly Property PathItems() As Framework.DataModel.Types.MetaCSV Implements TransytResults.IAssignmentPath.PathItems
            Get
                Return _PathItems
            End Get
        End Property
#End Region
#End Region

#Region " Child Definitions "
        '.....Child NormalFlows
        Private WithEvents _NormalFlows As ODMatrixPathsPathNormalFlows

        ''' <summary>
        ''' Hands out the same NormalFlows object through the IAssignmentPath interface, typed as
        ''' IOdpathFlows. The Bus, Tram and Pedestrian members below follow the same pattern.
        ''' </summary>
        Private ReadOnly Property IOdpathFlows_NormalFlows() As IOdpathFlows Implements TransytResults.IAssignmentPath.NormalFlows
            Get
                Return _NormalFlows
            End Get
        End Property

        <Core.CollectionItem(True, False)> Public ReadOnly Property NormalFlows() As ODMatrixPathsPathNormalFlows
            Get
                Return _NormalFlows
            End Get
        End Property
        '.....Child BusFlows
        Private WithEvents _BusFlows As ODMatrixPathsPathBusFlows

        Private ReadOnly Property IOdpathFlows_BusFlows() As IOdpathFlows Implements TransytResults.IAssignmentPath.BusFlows
            Get
                Return _BusFlows
            End Get
        End Property

        <Core.CollectionItem(True, False)> Public ReadOnly Property BusFlows() As ODMatrixPathsPathBusFlows
            Get
                Return _BusFlows
            End Get
        End Property
        '.....Child TramFlows
        Private WithEvents _TramFlows As ODMatrixPathsPathTramFlows

        Private ReadOnly Property IOdpathFlows_TramFlows() As IOdpathFlows Implements TransytResults.IAssignmentPath.TramFlows
            Get
                Return _TramFlows
            End Get
        End Property

        <Core.CollectionItem(True, False)> Public ReadOnly Property TramFlows() As ODMatrixPathsPathTramFlows
            Get
                Return _TramFlows
            End Get
        End Property
        '.....Child PedestrianFlows
        Private WithEvents _PedestrianFlows As ODMatrixPathsPathPedestrianFlows

        Private ReadOnly Property IOdpathFlows_PedestrianFlows() As IOdpathFlows Implements TransytResults.IAssignmentPath.PedestrianFlows
            Get
                Return _PedestrianFlows
            End Get
        End Property

        <Core.CollectionItem(True, False)> Public ReadOnly Property PedestrianFlows() As ODMatrixPathsPathPedestrianFlows
            Get
                Return _PedestrianFlows
            End Get
        End Property
        '.....Child FlowsAndResultss
        Private WithEvents _FlowsAndResultss As Core.TimeSegmentCollection(Of ODMatrixPathsPathFlowsAndResults)

        ''' <summary>
        ''' Exposes the same collection that FlowsAndResultss returns, seen through the interface as
        ''' an enumerable of IFlowAndResult.
        ''' </summary>
        Private ReadOnly Property IOdpathFlows_FlowsAndResults() As Core.ISchemaEnumerable(Of TransytResults.IFlowAndResult) Implements TransytResults.IAssignmentPath.FlowsAndResults
            Get
                Return _FlowsAndResultss
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other members, this is marked CollectionItem(True, True). It returns the live
        ''' collection, so adding or removing items here changes the path directly.
        ''' </summary>
        <Core.CollectionItem(True, True)> Public ReadOnly Property FlowsAndResultss() As Core.ITimeSegmentList(Of ODMatrixPathsPathFlowsAndResults)
            Get
                Return _FlowsAndResultss
            End Get
        End Property
        '.....Child ResultSetDataGroup
        Private WithEvents _ResultSetDataGroup As DataTypes.ResultSetField

        <Core.CollectionItem(True, False)> Public ReadOnly Property ResultSetDataGroup() As DataTypes.ResultSetField
            Get
                Return _ResultSetDataGroup
            End Get
        End Property
#End Region

#Region " Constuctors and Destructors "

        ''' <summary>
        ''' Shortcut for a new path with defaults applied, which also gives it one FlowsAndResults
        ''' item.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.OdMatrixPaths)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, because its Schema is read straight away. Each attribute
        ''' is bound to this object by name, and each flow child receives the SetDefaults flag so it
        ''' can initialise itself the same way.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.OdMatrixPaths, ByVal SetDefaults As Boolean)

            _ParentODMatrixPaths = parentIn
            _SchemaODMatrixPathsPath = _ParentODMatrixPaths.Schema.Children("Path")

            _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
            _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
            _FromLocation = New Framework.DataModel.Types.MetaString(Me, "FromLocation")
            _ToLocation = New Framework.DataModel.Types.MetaString(Me, "ToLocation")
            _PathItems = New Framework.DataModel.Types.MetaCSV(Me, "PathItems")
            _NormalFlows = New ODMatrixPathsPathNormalFlows(Me, SetDefaults)
            _BusFlows = New ODMatrixPathsPathBusFlows(Me, SetDefaults)
            _TramFlows = New ODMatrixPathsPathTramFlows(Me, SetDefaults)
            _PedestrianFlows = New ODMatrixPathsPathPedestrianFlows(Me, SetDefaults)
            _FlowsAndResultss = New Core.TimeSegmentCollection(Of ODMatrixPathsPathFlowsAndResults)(Me, "FlowsAndResults")
            _ResultSetDataGroup = New DataTypes.ResultSetField(Me, "ResultSetDataGroup")

            ' With SetDefaults False, the FlowsAndResults list stays empty and the five attributes
            ' keep their unset state. WriteXml relies on this so it can fill the list from XML
            ' without a stray default item.
            If SetDefaults = True Then
                _FlowsAndResultss.Add(New ODMatrixPathsPathFlowsAndResults(Me, SetDefaults))
                ' Only ID, Description, FromLocation, ToLocation and PathItems get initial values
                ' here; the flow children handle their own defaults through the flag passed above.
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FromLocation)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ToLocation)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathItems)
            End If

        End Sub

        ''' <summary>
        ''' Builds a shell that shares itemToClone's schemas but copies none of its attribute values
        ''' and none of its FlowsAndResults items. The data is copied later by a call to AddChild,
        ''' as Merge does.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.OdMatrixPaths, ByVal itemToClone As ODMatrixPathsPath)

            _ParentODMatrixPaths = parentIn
            _SchemaODMatrixPathsPath = itemToClone.Schema

            _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
            _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
            _FromLocation = New Framework.DataModel.Types.MetaString(Me, itemToClone._FromLocation.Schema)
            _ToLocation = New Framework.DataModel.Types.MetaString(Me, itemToClone._ToLocation.Schema)
            _PathItems = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._PathItems.Schema)
            _NormalFlows = New ODMatrixPathsPathNormalFlows(Me, itemToClone._NormalFlows)
            _BusFlows = New ODMatrixPathsPathBusFlows(Me, itemToClone._BusFlows)
            _TramFlows = New ODMatrixPathsPathTramFlows(Me, itemToClone._TramFlows)
            _PedestrianFlows = New ODMatrixPathsPathPedestrianFlows(Me, itemToClone._PedestrianFlows)
            _FlowsAndResultss = New Core.TimeSegmentCollection(Of ODMatrixPathsPathFlowsAndResults)(Me, itemToClone._FlowsAndResultss.Schema)
            _ResultSetDataGroup = New DataTypes.ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)

        End Sub
        '.....Implement IDisposable.

        Dim _IsDisposed As Boolean = False

        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Does its work only on the first call with intDisposing True. A call with intDisposing
        ''' False skips all clean-up and just marks the object as disposed.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal intDisposing As Boolean)

            If _IsDisposed = False Then
                If intDisposing = True Then
                    '.....Dispose attributes.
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
                    '.....Dispose Child nodes
                    _NormalFlows.Dispose()
                    _NormalFlows = Nothing
                    _BusFlows.Dispose()
                    _BusFlows = Nothing
                    _TramFlows.Dispose()
                    _TramFlows = Nothing
                    _PedestrianFlows.Dispose()
                    _PedestrianFlows = Nothing
                    ' Each FlowsAndResults item is disposed before the list is cleared, because
                    ' Clear only removes the entries and does not dispose them.
                    For Each odmatrixpathsPathFlowsAndResults As ODMatrixPathsPathFlowsAndResults In _FlowsAndResultss
                        odmatrixpathsPathFlowsAndResults.Dispose()
                    Next
                    _FlowsAndResultss.Clear()
                    ' Setting these WithEvents fields to Nothing also unhooks
                    ' DataChangedEventHandler from the old objects.
                    _FlowsAndResultss = Nothing
                    _ResultSetDataGroup.Dispose()
                    _ResultSetDataGroup = Nothing
                    '.....Dispose Parent
                    _ParentODMatrixPaths = Nothing
                End If
            End If
            ' Set outside both checks, so later calls, including ones with intDisposing False,
            ' leave the already-released fields alone.
            _IsDisposed = True

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            '.....Don't change, this should only call Dispose(ByVal intDisposing As Boolean)
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' parentIn must be an OdMatrixPaths, or the CType conversion throws an
        ''' InvalidCastException. The new item is built with the clone constructor and then filled
        ''' from this object through AddChild, so the copy ends up owned by parentIn rather than by
        ''' this object's parent.
        ''' </summary>
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

            Dim newItem As New ODMatrixPathsPath(CType(parentIn, TransytResults.OdMatrixPaths), Me)
            newItem.AddChild(Me)
            Return newItem

        End Function

        ''' <summary>
        ''' Overwrites this path's values with those of itemToCopyFrom, which must be an
        ''' ODMatrixPathsPath or the cast throws. Attributes are copied with CopyFrom, and the flow
        ''' children and result-set field copy themselves recursively through their own AddChild.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopyFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            Dim pathItemToCopyFrom As ODMatrixPathsPath = CType(itemToCopyFrom, ODMatrixPathsPath)

            _ID.CopyFrom(pathItemToCopyFrom._ID)
            _Description.CopyFrom(pathItemToCopyFrom._Description)
            _FromLocation.CopyFrom(pathItemToCopyFrom._FromLocation)
            _ToLocation.CopyFrom(pathItemToCopyFrom._ToLocation)
            _PathItems.CopyFrom(pathItemToCopyFrom._PathItems)
            _NormalFlows.AddChild(pathItemToCopyFrom._NormalFlows)
            _BusFlows.AddChild(pathItemToCopyFrom._BusFlows)
            _TramFlows.AddChild(pathItemToCopyFrom._TramFlows)
            _PedestrianFlows.AddChild(pathItemToCopyFrom._PedestrianFlows)
            ' The list is replaced, not appended to. For example, if the target held two items and
            ' the source holds three, the target ends with three merged copies, each one
            ' re-parented to this object through Merge(Me).
            _FlowsAndResultss.Clear()
            For Each odmatrixpathsPathFlowsAndResults As ODMatrixPathsPathFlowsAndResults In pathItemToCopyFrom._FlowsAndResultss
                _FlowsAndResultss.Add(CType(odmatrixpathsPathFlowsAndResults.Merge(Me), ODMatrixPathsPathFlowsAndResults))
            Next
            _ResultSetDataGroup.AddChild(pathItemToCopyFrom._ResultSetDataGroup)

        End Sub

        ''' <summary>
        ''' Despite its name, this method reads: it loads the child elements of xmlNode into this
        ''' object. An attribute or flow child whose element is missing keeps its current value.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            Dim xmlNodeToRead As System.Xml.XmlNode

            xmlNodeToRead = xmlNode.SelectSingleNode("ID")
            If xmlNodeToRead Is Nothing = False Then
                _ID.ReadXml(xmlNodeToRead)
            End If
            xmlNodeToRead = xmlNode.SelectSingleNode("Description")
            If xmlNodeToRead Is Nothing = False Then
                _Description.ReadXml(xmlNodeToRead)
            End If
            xmlNodeToRead = xmlNode.SelectSingleNode("FromLocation")
            If xmlNodeToRead Is Nothing = False Then
                _FromLocation.ReadXml(xmlNodeToRead)
            End If
            xmlNodeToRead = xmlNode.SelectSingleNode("ToLocation")
            If xmlNodeToRead Is Nothing = False Then
                _ToLocation.ReadXml(xmlNodeToRead)
            End If
            xmlNodeToRead = xmlNode.SelectSingleNode("PathItems")
            If xmlNodeToRead Is Nothing = False Then
                _PathItems.ReadXml(xmlNodeToRead)
            End If
            xmlNodeToRead = xmlNode.SelectSingleNode("NormalFlows")
            If xmlNodeToRead Is Nothing = False Then
                _NormalFlows.WriteXml(xmlNodeToRead)
            End If
            xmlNodeToRead = xmlNode.SelectSingleNode("BusFlows")
            If xmlNodeToRead Is Nothing = False Then
                _BusFlows.WriteXml(xmlNodeToRead)
            End If
            xmlNodeToRead = xmlNode.SelectSingleNode("TramFlows")
            If xmlNodeToRead Is Nothing = False Then
                _TramFlows.WriteXml(xmlNodeToRead)
            End If
            xmlNodeToRead = xmlNode.SelectSingleNode("PedestrianFlows")
            If xmlNodeToRead Is Nothing = False Then
                _PedestrianFlows.WriteXml(xmlNodeToRead)
            End If

            ' The FlowsAndResults list is always rebuilt. It gets one item per FlowsAndResults
            ' element, so a node with no such elements leaves the list empty. Each item is created
            ' with SetDefaults False so that only the XML values end up in it.
            _FlowsAndResultss.Clear()
            For Each xmlNodeChild As System.Xml.XmlNode In xmlNode.SelectNodes("FlowsAndResults")
                Dim odmatrixpathsPathFlowsAndResults As New ODMatrixPathsPathFlowsAndResults(Me, False)
                odmatrixpathsPathFlowsAndResults.WriteXml(xmlNodeChild)
                _FlowsAndResultss.Add(odmatrixpathsPathFlowsAndResults)
            Next
            xmlNodeToRead = xmlNode.SelectSingleNode("ResultSetDataGroup")
            If xmlNodeToRead Is Nothing = False Then
                _ResultSetDataGroup.ReadXml(xmlNodeToRead)
            End If

        End Sub

        ''' <summary>
        ''' Writes nothing at all, not even the Path wrapper, unless PermittedTrafficChecker accepts
        ''' this object and its schema. Otherwise it emits the elements in a fixed order: ID,
        ''' Description, FromLocation, ToLocation, PathItems, the four flow children, every
        ''' FlowsAndResults item, then ResultSetDataGroup.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText

            Dim xmlData As String

            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _SchemaODMatrixPathsPath) = True Then
                streamWriter.WriteLine("<Path>")

                xmlData = _ID.GetXmlText()
                ' An empty value is written as a self-closing tag, so for example a blank ID
                ' becomes <ID/> rather than <ID></ID>. The same rule applies to each simple
                ' element below.
                If xmlData = "" Then
                    streamWriter.Write("<ID/>")
                Else
                    streamWriter.Write("<ID>" & xmlData & "</ID>")
                End If
                xmlData = _Description.GetXmlText()
                If xmlData = "" Then
                    streamWriter.Write("<Description/>")
                Else
                    streamWriter.Write("<Description>" & xmlData & "</Description>")
                End If
                xmlData = _FromLocation.GetXmlText()
                If xmlData = "" Then
                    streamWriter.Write("<FromLocation/>")
                Else
                    streamWriter.Write("<FromLocation>" & xmlData & "</FromLocation>")
                End If
                xmlData = _ToLocation.GetXmlText()
                If xmlData = "" Then
                    streamWriter.Write("<ToLocation/>")
                Else
                    streamWriter.Write("<ToLocation>" & xmlData & "</ToLocation>")
                End If
                ' PathItems gets its text from the CSV field's WriteXml rather than from
                ' GetXmlText, unlike the other attributes.
                xmlData = _PathItems.WriteXml()
                If xmlData = "" Then
                    streamWriter.Write("<PathItems/>")
                Else
                    streamWriter.Write("<PathItems>" & xmlData & "</PathItems>")
                End If
                ' Each flow child writes its own element, and may also apply its own permission
                ' check.
                _NormalFlows.WriteText(streamWriter)
                _BusFlows.WriteText(streamWriter)
                _TramFlows.WriteText(streamWriter)
                _PedestrianFlows.WriteText(streamWriter)
                For Each odmatrixpathsPathFlowsAndResults As ODMatrixPathsPathFlowsAndResults In _FlowsAndResultss
                    odmatrixpathsPathFlowsAndResults.WriteText(streamWriter)
                Next
                xmlData = _ResultSetDataGroup.GetXmlText()
                If xmlData = "" Then
                    streamWriter.Write("<ResultSetDataGroup/>")
                Else
                    streamWriter.Write("<ResultSetDataGroup>" & xmlData & "</ResultSetDataGroup>")
                End If

                streamWriter.WriteLine("</Path>")
            End If

        End Sub

        ''' <summary>
        ''' Forwards the original selfItem and arguments, not Me, so listeners can tell which
        ''' attribute or child actually changed.
        ''' </summary>
        Private Sub DataChangedEventHandler(ByVal selfItem As Core.IHierarchyNode, ByVal containedData As Core.IDataChangeArgs) Handles _ID.DataChangedEvent, _Description.DataChangedEvent, _FromLocation.DataChangedEvent, _ToLocation.DataChangedEvent, _PathItems.DataChangedEvent, _NormalFlows.DataChangedEvent, _BusFlows.DataChangedEvent, _TramFlows.DataChangedEvent, _PedestrianFlows.DataChangedEvent, _FlowsAndResultss.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent

            RaiseEvent DataChangedEvent(selfItem, containedData)

        End Sub

#End Region

#Region " Flow Methods "

        ''' <summary>
        ''' Maps a vehicle kind to its flow child: Kind0 gives NormalFlows, Kind1 gives BusFlows,
        ''' Kind2 gives TramFlows and Kind3 gives PedestrianFlows. Any other value throws
        ''' NotImplementedException.
        ''' </summary>
        Public Function GetFlows(typeOfVehicle As VehicleType) As IOdpathFlows

            Select Case typeOfVehicle

                Case VehicleType.Kind0
                    Return NormalFlows

                Case VehicleType.Kind1
                    Return BusFlows

                Case VehicleType.Kind2
                    Return TramFlows

                Case VehicleType.Kind3
                    Return PedestrianFlows

                Case Else
                    Throw New NotImplementedException("Unsupported vehicle type.")

            End Select

        End Function

        ''' <summary>
        ''' Indexes straight into the live time-segment list, so range handling is whatever that
        ''' collection does.
        ''' </summary>
        Public Function GetFlowsAndResultsAt(index As Integer) As ODMatrixPathsPathFlowsAndResults

            Return FlowsAndResultss(index)

        End Function

        ''' <summary>
        ''' Does the same as GetFlowsAndResultsAt.
        ''' </summary>
        Public Function GetFlowsAndResultsItem(index As Integer) As ODMatrixPathsPathFlowsAndResults

            Return FlowsAndResultss(index)

        End Function

        ''' <summary>
        ''' Returns a new list on every call, so adding to or removing from it does not change the
        ''' path. It holds NormalFlows, BusFlows, TramFlows and PedestrianFlows in that order.
        ''' </summary>
        Public Function GetAllFlows() As IList(Of IOdpathFlows)

            ' The list itself is new on each call, but its entries are the live child objects, so
            ' changes made through them do change this path.
            Return New List(Of IOdpathFlows)() From {
                NormalFlows,
                BusFlows,
                TramFlows,
                PedestrianFlows
            }

        End Function

#End Region

#Region " Properties "

        ''' <summary>
        ''' Uses the FromLocation value as a key into the object two levels up (the owner's own
        ''' Parent). It fails if this path has been disposed, because the owner reference is cleared
        ''' then.
        ''' </summary>
        Public ReadOnly Property StartLocation() As ODMatrixLocationsLocation
            Get
                Return Parent.Parent(FromLocation.Value)
            End Get
        End Property

        ''' <summary>
        ''' Same lookup as StartLocation, but keyed by the ToLocation value.
        ''' </summary>
        Public ReadOnly Property EndLocation() As ODMatrixLocationsLocation
            Get
                Return Parent.Parent(ToLocation.Value)
            End Get
        End Property

#End Region

    End Class
End Namespace
