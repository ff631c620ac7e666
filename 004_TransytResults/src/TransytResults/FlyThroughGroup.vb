' Keeps the flythrough items of a NetconRoot model in a schema-backed collection node, and passes
' the collection's change events up as its own. A normal construction looks up the "Flythroughs"
' child of the parent's schema. A clone reuses the source group's schema and starts empty. Merge
' builds that empty clone and then calls AddChild, which fills it with merged copies of the
' source's items. WriteXml rebuilds the items from "FlyThrough" child nodes, and WriteText writes
' them between Flythroughs tags only when the schema check passes.
Imports System.IO
Imports System.Xml

Namespace TransytResults
    Public Class FlyThroughGroup
        Implements IDisposable
        Implements Core.IModelObject
        Implements BendContracts.IFlythroughList

#Region " Events"
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region

#Region " Private m_ variables"
        Private m_Parent As NetconRoot
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
#End Region

#Region " Public Constructors"
        Public Sub New(ByVal parentIn As NetconRoot)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' When SetDefaults is True, the group starts with one default FlyThroughItem. When it is
        ''' False, the list stays empty so that a later load or merge can fill it.
        ''' </summary>
        Public Sub New(ByVal parentIn As NetconRoot, ByVal SetDefaults As Boolean)
            m_Parent = parentIn
            ' m_Parent must be assigned before this line, because the schema lookup goes through
            ' the parent.
            m_Schema = m_Parent.Schema.Children(_ModuleName)
            _FlyThroughs = New Core.CollectionNode(Of FlyThroughItem)(Me, "FlyThrough")
            If SetDefaults Then
                _FlyThroughs.Add(New FlyThroughItem(Me, SetDefaults))
            End If
        End Sub

        ''' <summary>
        ''' The new collection reuses the source's schema but gets no items here. AddChild copies
        ''' them in afterwards, as Merge does.
        ''' </summary>
        Public Sub New(ByVal parentIn As NetconRoot, ByVal itemToClone As FlyThroughGroup)
            m_Parent = parentIn
            m_Schema = itemToClone.Schema
            _FlyThroughs = New Core.CollectionNode(Of FlyThroughItem)(Me, itemToClone._FlyThroughs.Schema)
        End Sub

#End Region

#Region " Public Properties"
        Public ReadOnly Property Parent() As NetconRoot
            Get
                Return m_Parent
            End Get
        End Property

        Private ReadOnly Property ParentModelObject() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property

#End Region

#Region " Collections "
        <Core.CollectionItem(True, True)>
        Public ReadOnly Property FlyThroughs() As Core.ISchemaList(Of FlyThroughItem)
            Get
                Return _FlyThroughs
            End Get
        End Property
        Private WithEvents _FlyThroughs As Core.CollectionNode(Of FlyThroughItem)

        Private ReadOnly Property _IMITFlythroughs() As Core.ISchemaEnumerable(Of BendContracts.IFlythrough) Implements BendContracts.IFlythroughList.FlyThrough
            Get
                Return _FlyThroughs
            End Get
        End Property

#End Region

#Region " Implementations"
        ''' <summary>
        ''' Raises the collection's change event again as the group's own, keeping the original
        ''' sender so listeners can see which node changed.
        ''' </summary>
        Private Sub _FlyThroughs_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _FlyThroughs.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

#Region " IClonable"
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' parentIn must really be a NetconRoot, or this implicit conversion fails at runtime.
            Dim castParent As NetconRoot = parentIn
            Dim newItem As New FlyThroughGroup(castParent, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        Public Sub AddChild(ByVal NewSubnetwork As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' NewSubnetwork must be a FlyThroughGroup. Each source item is merged with this group
            ' as its new parent, so the copies belong to this group and not to the source.
            Dim cloneSource As FlyThroughGroup = NewSubnetwork

            'clear the old and fill with new
            _FlyThroughs.Clear()
            For Each aPref As FlyThroughItem In cloneSource._FlyThroughs
                _FlyThroughs.Add(aPref.Merge(Me))
            Next
        End Sub
#End Region

#Region " IXMLSerializable"
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
            ' Existing items are replaced, not appended to. A node with no "FlyThrough" children
            ' leaves the group empty.
            _FlyThroughs.Clear()
            For Each innerNode As XmlNode In xmlNode.SelectNodes("FlyThrough")
                ' Each item is created without defaults so that its own WriteXml alone sets its
                ' values.
                Dim ftIn As New FlyThroughItem(Me, False)
                ftIn.WriteXml(innerNode)
                _FlyThroughs.Add(ftIn)
            Next
        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
            ' If the check rejects the schema, nothing is written, not even the opening and
            ' closing tags.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then Exit Sub
            streamWriter.WriteLine("<Flythroughs>")
            For Each ftOut As FlyThroughItem In _FlyThroughs
                ftOut.WriteText(streamWriter)
            Next
            streamWriter.WriteLine("</Flythroughs>")
        End Sub
#End Region

#Region " Namespace"
        Private Const _ModuleName As String = "Flythroughs"
#End Region

#Region "Disposable Implementation"
        Private m_Disposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return m_Disposed
            End Get
        End Property

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Items are disposed before the collection that holds them, and then the references
            ' are cleared.
            If Not m_Disposed Then
                If disposing Then
                    For Each item As FlyThroughItem In _FlyThroughs
                        item.Dispose()
                    Next
                    _FlyThroughs.Dispose()
                    _FlyThroughs = Nothing
                    m_Parent = Nothing
                End If
            End If
            ' This runs even when disposing is False, so any later call does nothing.
            m_Disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace
