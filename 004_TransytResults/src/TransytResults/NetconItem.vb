' Holds two nodes of the results data tree: one that keeps a single position vector under a
' location list, and one that keeps an id-keyed collection of path items under an assignment
' matrix. Both follow the same life cycle. A constructor takes its schema from the parent's schema
' children or from a clone source, and Merge builds a fresh node under a new parent and fills it
' through AddChild. WriteXml loads state from an XML node, WriteText emits XML text when the
' schema is permitted, and Dispose releases children and the parent link. Change events raised by
' the child vector or collection are passed upward through DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel
Imports Framework.DataModel.Exceptions
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Public Class NetconItem
        Implements System.IDisposable
        Implements IModelObject
        Implements INetconItem

        Sub New(ByVal parentIn As LocationListHolder)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' When SetDefaults is True the position vector gets its default field values; the
        ''' one-argument constructor always passes True, while XML loading can skip defaults because
        ''' the values are read in afterwards.
        ''' </summary>
        Sub New(ByVal parentIn As LocationListHolder, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Netcon")
            _Position = New MetaVector(Me, "Position")
            If SetDefaults = True Then
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor: it reuses the source's schema and builds an empty vector on the
        ''' source vector's schema without setting defaults, because Merge copies the values in
        ''' straight after through AddChild.
        ''' </summary>
        Sub New(ByVal parentIn As LocationListHolder, ByVal itemToClone As NetconItem)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            _Position = New MetaVector(Me, itemToClone._Position.Schema)
        End Sub


        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set by Dispose so that a second Dispose call does nothing.
        ''' </summary>
        Dim _IsDisposed As Boolean = False
        Private _Parent As LocationListHolder

        Public ReadOnly Property Parent() As LocationListHolder
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so MessageRelay is hooked to the vector's changes; setting it to
        ''' Nothing in Dispose unhooks that handler.
        ''' </summary>
        Private WithEvents _Position As MetaVector
        <CollectionItem(True, False)>
        Public ReadOnly Property Position As MetaVector Implements INetconItem.Position
            Get
                Return _Position
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property


        ''' <summary>
        ''' The flag is set even when disposing is False, but the position and parent are released
        ''' only on an explicit Dispose, and only the first time.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If _IsDisposed = False Then
                If disposing Then
                    _Position.Dispose()
                    _Position = Nothing
                    _Parent = Nothing
                End If
            End If
            _IsDisposed = True
        End Sub


        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Call Dispose(disposing:=True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Produces a copy under parentIn, which must be a LocationListHolder or CType throws. The
        ''' new item shares this item's schema and takes its position values through AddChild.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim NewNetcon As New NetconItem(CType(parentIn, LocationListHolder), Me)
            NewNetcon.AddChild(Me)
            Return NewNetcon
        End Function

        ''' <summary>
        ''' Replaces the position values rather than adding to them, so copying twice leaves the
        ''' same result; itemToCopy must be a NetconItem.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim NetconToCopy As NetconItem = CType(itemToCopy, NetconItem)
            _Position.CopyFrom(NetconToCopy._Position)
        End Sub

        ''' <summary>
        ''' Reads rather than writes: it finds the child Position element and loads it, and if there
        ''' is none the position keeps its current values.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
            Dim PositionNode As XmlNode = xmlNode.SelectSingleNode("Position")
            If Not PositionNode Is Nothing Then _Position.LoadFromXml(PositionNode)
        End Sub

        ''' <summary>
        ''' Skipped entirely when the schema is not permitted. An empty vector serialisation gives a
        ''' self-closing Position tag, and because Position is written without a newline the closing
        ''' Netcon tag follows on the same line.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                writer.WriteLine("<Netcon>")
                Dim Temp1Text As String = _Position.SaveToXml
                If Temp1Text = "" Then
                    writer.Write("<Position/>")
                Else
                    writer.Write("<Position>" & Temp1Text & "</Position>")
                End If
                writer.WriteLine("</Netcon>")
            End If
        End Sub

        ''' <summary>
        ''' Passes vector changes on with the original sender, so listeners see which node really
        ''' changed.
        ''' </summary>
        Private Sub MessageRelay(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Position.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

    Public Class AssignmentMatrixPaths
        Implements System.IDisposable
        Implements IModelObject
        Implements IAssignmentMatrixPaths

        Sub New(ByVal parentIn As AssignmentMatrix)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Always starts with an empty path collection under the parent's "Paths" schema child;
        ''' paths are added later by WriteXml or AddChild.
        ''' </summary>
        Sub New(ByVal parentIn As AssignmentMatrix, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Paths")
            _Paths = New UniqueIdCollection(Of AssignmentMatrixPathsPath)(Me, "Path")
        End Sub

        ''' <summary>
        ''' Clone constructor: it builds an empty collection on the source collection's schema,
        ''' which Merge then fills.
        ''' </summary>
        Sub New(ByVal parentIn As AssignmentMatrix, ByVal itemToClone As AssignmentMatrixPaths)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            _Paths = New UniqueIdCollection(Of AssignmentMatrixPathsPath)(Me, itemToClone._Paths.Schema)
        End Sub


        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Dim _IsDisposed As Boolean = False
        Private _Parent As AssignmentMatrix

        Public ReadOnly Property Parent() As AssignmentMatrix
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' WithEvents so that collection change events reach MessageRelay.
        ''' </summary>
        Private WithEvents _Paths As UniqueIdCollection(Of AssignmentMatrixPathsPath)

        ''' <summary>
        ''' Exposes the same collection under the interface's element type, so callers through the
        ''' interface see IAssignmentPath items.
        ''' </summary>
        Private ReadOnly Property IAssignmentMatrixPaths_Path As ISchemaEnumerable(Of IAssignmentPath) Implements IAssignmentMatrixPaths.Path
            Get
                Return _Paths
            End Get
        End Property
        <CollectionItem(True, True)>
        Public ReadOnly Property Paths As IUniqueIndexed(Of AssignmentMatrixPathsPath)
            Get
                Return _Paths
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property


        ''' <summary>
        ''' Each path is disposed before the collection is cleared, since clearing alone would leave
        ''' the paths' own children and parent links in place.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If _IsDisposed = False Then
                If disposing Then
                    For Each CurrentAssignmentMatrixPathsPath In _Paths
                        CurrentAssignmentMatrixPathsPath.Dispose()
                    Next
                    _Paths.Clear()
                    _Paths = Nothing
                    _Parent = Nothing
                End If
            End If
            _IsDisposed = True
        End Sub


        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Call Dispose(disposing:=True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Deep copy: the new node is created under parentIn, which must be an AssignmentMatrix,
        ''' and every path is merged in turn, so no path object is shared with the source.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim NewAssignmentMatrixPaths As New AssignmentMatrixPaths(CType(parentIn, AssignmentMatrix), Me)
            NewAssignmentMatrixPaths.AddChild(Me)
            Return NewAssignmentMatrixPaths
        End Function

        ''' <summary>
        ''' Clears this collection first, then merges each source path with Me as parent so that
        ''' each copy belongs to this node; a source with two paths yields two new path objects
        ''' here.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim AssignmentMatrixPathsToCopy As AssignmentMatrixPaths = CType(itemToCopy, AssignmentMatrixPaths)
            _Paths.Clear()
            For Each CurrentAssignmentMatrixPathsPath In AssignmentMatrixPathsToCopy._Paths
                Call _Paths.Add(CType(CurrentAssignmentMatrixPathsPath.Merge(Me), AssignmentMatrixPathsPath))
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds the collection from the XML: it clears existing paths, then creates, loads and
        ''' adds one path for each Path child element, so a node with no Path elements leaves the
        ''' collection empty. Paths are built with SetDefaults False because their values come from
        ''' the XML.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
            _Paths.Clear()
            Dim PathsNode As XmlNode
            For Each PathsNode In xmlNode.SelectNodes("Path")
                Dim NewAssignmentMatrixPathsPath As New AssignmentMatrixPathsPath(Me, False)
                NewAssignmentMatrixPathsPath.WriteXml(PathsNode)
                Call _Paths.Add(NewAssignmentMatrixPathsPath)
            Next
        End Sub

        ''' <summary>
        ''' Paths are written nested in collection order; an empty collection gives just the opening
        ''' and closing Paths lines.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                writer.WriteLine("<Paths>")
                For Each CurrentAssignmentMatrixPathsPath In _Paths
                    CurrentAssignmentMatrixPathsPath.WriteText(writer)
                Next
                writer.WriteLine("</Paths>")
            End If
        End Sub

        ''' <summary>
        ''' Relays changes raised through the path collection upward unchanged.
        ''' </summary>
        Private Sub MessageRelay(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Paths.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
