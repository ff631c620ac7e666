' Holds three TRANSYT model nodes. Two of them each carry a single Netcon position vector for an
' OD matrix location and differ only in their parent type. The third holds an OD matrix's
' collection of assignment paths. Each node takes its schema from its parent's child element and
' re-raises its child's DataChangedEvent so changes travel up the hierarchy. WriteXml reads state
' from an XmlNode, and WriteText emits element text only when PermittedTrafficChecker allows the
' node's schema. Copying goes through Merge, which builds an empty clone under a new parent and
' then fills it with AddChild.
Imports System.IO
Imports System.Xml
Imports Core
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types
Imports TRANSYTDataModel

Namespace TransytResults

    'Netcon position of a location in an OD matrix
    Public Class OdMatrixLocationNetcon
        Implements IDisposable, IModelObject, INetconItem

        ''' <summary>
        ''' Typed parent reference, dropped on dispose so the node no longer holds its parent.
        ''' </summary>
        Private _parent As TRANSYTData.ODMatrixLocationsLocation
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Declared WithEvents so OnChildDataChanged receives the vector's DataChangedEvent; this
        ''' node owns the vector and disposes it.
        ''' </summary>
        Private WithEvents _Position As MetaVector
        Private _disposed As Boolean

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As TRANSYTData.ODMatrixLocationsLocation
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent through IHierarchyNode under a private name, so the public
        ''' Parent property can keep its typed return.
        ''' </summary>
        Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _schema
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Position As MetaVector Implements INetconItem.Position
            Get
                Return _Position
            End Get
        End Property

        Public Sub New(parentIn As TRANSYTData.ODMatrixLocationsLocation)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is looked up as the parent's "Netcon" child, so the parent must already have
        ''' its schema. With SetDefaults the vector's value comes from InitializeFieldValue;
        ''' otherwise it is left as MetaVector constructs it.
        ''' </summary>
        Public Sub New(parentIn As TRANSYTData.ODMatrixLocationsLocation, SetDefaults As Boolean)
            _parent = parentIn
            _schema = _parent.Schema.Children("Netcon")
            _Position = New MetaVector(Me, "Position")
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
            End If
        End Sub

        ''' <summary>
        ''' The clone constructor reuses the source's schemas but copies no position value; Merge
        ''' calls AddChild afterwards to copy it.
        ''' </summary>
        Public Sub New(parentIn As TRANSYTData.ODMatrixLocationsLocation, itemToClone As OdMatrixLocationNetcon)
            _parent = parentIn
            _schema = itemToClone.Schema
            _Position = New MetaVector(Me, itemToClone._Position.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Only the disposing path releases the vector and clears the parent. A second call skips
        ''' that block and just sets the flag again.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _Position.Dispose()
                    _Position = Nothing
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' newParent must be an ODMatrixLocationsLocation, or DirectCast throws
        ''' InvalidCastException. The result is a new node under that parent, and this node is left
        ''' unchanged.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentLocation As TRANSYTData.ODMatrixLocationsLocation = DirectCast(newParent, TRANSYTData.ODMatrixLocationsLocation)
            Dim copy As New OdMatrixLocationNetcon(parentLocation, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Copies the source's position into this node's vector rather than adding a child; the
        ''' source must be an OdMatrixLocationNetcon.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As OdMatrixLocationNetcon = DirectCast(source, OdMatrixLocationNetcon)
            _Position.CopyFrom(other._Position)
        End Sub

        ''' <summary>
        ''' Despite its name, this reads: it loads the position from the node's "Position" child. If
        ''' there is no such child, the current position is kept.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            Dim positionNode As XmlNode = node.SelectSingleNode("Position")
            If positionNode IsNot Nothing Then
                _Position.LoadFromXml(positionNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes nothing at all when the schema is not permitted. Because Position is written
        ''' without a line break, an empty SaveToXml result gives a "&lt;Netcon&gt;" line followed
        ''' by "&lt;Position/&gt;&lt;/Netcon&gt;" on one line.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Netcon>")
                Dim text As String = _Position.SaveToXml()
                If text = "" Then
                    writer.Write("<Position/>")
                Else
                    writer.Write("<Position>" & text & "</Position>")
                End If
                writer.WriteLine("</Netcon>")
            End If
        End Sub

        ''' <summary>
        ''' Forwards the original sender rather than Me, so listeners see the vector that changed.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _Position.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
    End Class

    'Netcon position of a location in an OD matrix location set
    Public Class NetconLocation
        Implements IDisposable, IModelObject, INetconItem

        ''' <summary>
        ''' Same behaviour as OdMatrixLocationNetcon, but the parent is an OdMatrixLocationSet,
        ''' whose schema must have a "Netcon" child.
        ''' </summary>
        Private _parent As OdMatrixLocationSet
        Private ReadOnly _schema As SchemaElement
        Private WithEvents _Position As MetaVector
        Private _disposed As Boolean

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As OdMatrixLocationSet
            Get
                Return _parent
            End Get
        End Property

        Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _schema
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Position As MetaVector Implements INetconItem.Position
            Get
                Return _Position
            End Get
        End Property

        Public Sub New(parentIn As OdMatrixLocationSet)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Takes its schema from the set's "Netcon" child. SetDefaults chooses whether
        ''' InitializeFieldValue sets the starting position.
        ''' </summary>
        Public Sub New(parentIn As OdMatrixLocationSet, SetDefaults As Boolean)
            _parent = parentIn
            _schema = _parent.Schema.Children("Netcon")
            _Position = New MetaVector(Me, "Position")
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
            End If
        End Sub

        ''' <summary>
        ''' Builds an empty copy sharing the source's schemas; the position value is filled in later
        ''' by AddChild.
        ''' </summary>
        Public Sub New(parentIn As OdMatrixLocationSet, itemToClone As NetconLocation)
            _parent = parentIn
            _schema = itemToClone.Schema
            _Position = New MetaVector(Me, itemToClone._Position.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Releases the vector and parent only when disposing, and only on the first call.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _Position.Dispose()
                    _Position = Nothing
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' newParent must be an OdMatrixLocationSet, or the cast throws. The copy's position is
        ''' filled by AddChild from this node.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentSet As OdMatrixLocationSet = DirectCast(newParent, OdMatrixLocationSet)
            Dim copy As New NetconLocation(parentSet, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As NetconLocation = DirectCast(source, NetconLocation)
            _Position.CopyFrom(other._Position)
        End Sub

        ''' <summary>
        ''' Reads the "Position" child if present; otherwise the existing position stays.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            Dim positionNode As XmlNode = node.SelectSingleNode("Position")
            If positionNode IsNot Nothing Then
                _Position.LoadFromXml(positionNode)
            End If
        End Sub

        ''' <summary>
        ''' Emits nothing when the schema is not permitted. An empty vector text is written as a
        ''' self-closing Position element.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Netcon>")
                Dim text As String = _Position.SaveToXml()
                If text = "" Then
                    writer.Write("<Position/>")
                Else
                    writer.Write("<Position>" & text & "</Position>")
                End If
                writer.WriteLine("</Netcon>")
            End If
        End Sub

        Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _Position.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
    End Class

    'Collection of assignment paths in an OD matrix
    Public Class OdMatrixPaths
        Implements IDisposable, IModelObject, IAssignmentMatrixPaths

        Private _parent As TRANSYTData.ODMatrix
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' This node owns every path in the collection and disposes them. Events from the
        ''' collection are forwarded through OnChildDataChanged.
        ''' </summary>
        Private WithEvents _Paths As UniqueIdCollection(Of TRANSYTData.ODMatrixPathsPath)
        Private _disposed As Boolean

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As TRANSYTData.ODMatrix
            Get
                Return _parent
            End Get
        End Property

        Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' Returns the same collection, not a copy, viewed as IAssignmentPath items for
        ''' IAssignmentMatrixPaths.
        ''' </summary>
        Private ReadOnly Property AssignmentPaths As ISchemaEnumerable(Of IAssignmentPath) Implements IAssignmentMatrixPaths.Path
            Get
                Return _Paths
            End Get
        End Property

        <CollectionItem(True, True)>
        Public ReadOnly Property Paths As IUniqueIndexed(Of TRANSYTData.ODMatrixPathsPath)
            Get
                Return _Paths
            End Get
        End Property

        Public Sub New(parentIn As TRANSYTData.ODMatrix)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Takes the schema from the matrix's "Paths" child and starts with an empty collection
        ''' built for the "Path" element.
        ''' </summary>
        Public Sub New(parentIn As TRANSYTData.ODMatrix, SetDefaults As Boolean)
            _parent = parentIn
            _schema = _parent.Schema.Children("Paths")
            _Paths = New UniqueIdCollection(Of TRANSYTData.ODMatrixPathsPath)(Me, "Path")
        End Sub

        ''' <summary>
        ''' Creates an empty collection with the source's schema; the paths are copied later by
        ''' AddChild.
        ''' </summary>
        Public Sub New(parentIn As TRANSYTData.ODMatrix, itemToClone As OdMatrixPaths)
            _parent = parentIn
            _schema = itemToClone.Schema
            _Paths = New UniqueIdCollection(Of TRANSYTData.ODMatrixPathsPath)(Me, itemToClone._Paths.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Each path is disposed before the collection is cleared, because the collection is not
        ''' shown disposing its items.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    For Each path As TRANSYTData.ODMatrixPathsPath In _Paths
                        path.Dispose()
                    Next
                    _Paths.Clear()
                    _Paths = Nothing
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentMatrix As TRANSYTData.ODMatrix = DirectCast(newParent, TRANSYTData.ODMatrix)
            Dim copy As New OdMatrixPaths(parentMatrix, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Replaces rather than appends: the collection is cleared, then each source path is merged
        ''' with Me as the new parent so that the copies belong to this node. For example, a source
        ''' with 3 paths leaves exactly 3 new path objects here, whatever was held before.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As OdMatrixPaths = DirectCast(source, OdMatrixPaths)
            _Paths.Clear()
            For Each path As TRANSYTData.ODMatrixPathsPath In other._Paths
                _Paths.Add(DirectCast(path.Merge(Me), TRANSYTData.ODMatrixPathsPath))
            Next
        End Sub

        ''' <summary>
        ''' Reads rather than writes: existing paths are discarded and one path is built for each
        ''' "Path" child element. With no such elements, the collection ends empty.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            _Paths.Clear()
            For Each pathNode As XmlNode In node.SelectNodes("Path")
                ' SetDefaults is False because the path's values come from pathNode just below;
                ' each path is filled before it is added to the collection.
                Dim path As New TRANSYTData.ODMatrixPathsPath(Me, False)
                path.WriteXml(pathNode)
                _Paths.Add(path)
            Next
        End Sub

        ''' <summary>
        ''' Each path writes its own text between the wrapper lines. An empty collection gives just
        ''' a "&lt;Paths&gt;" line and a "&lt;/Paths&gt;" line, and a schema that is not permitted
        ''' gives no output.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Paths>")
                For Each path As TRANSYTData.ODMatrixPathsPath In _Paths
                    path.WriteText(writer)
                Next
                writer.WriteLine("</Paths>")
            End If
        End Sub

        ''' <summary>
        ''' Changes in any path reach this node's listeners with the original sender.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _Paths.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
    End Class

End Namespace
