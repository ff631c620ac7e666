' Holds the ordered list of bend points for a netcon node, with its schema taken from the parent
' node's "Bends" child and each item named "Bend". One collection is exposed through three
' properties, typed for the bend-list contract, the bend-collection contract and direct sortable
' access. The list is always rebuilt as a whole: AddChild clears it and deep-clones every source
' bend, WriteXml clears it and creates one item per Bend node, and WriteText writes the items back
' inside a Bends element. Change events raised by the collection are forwarded as this object's
' DataChangedEvent.
Option Strict Off
Option Explicit On

Namespace TransytResults
Public Class EntryLinkNetconBends
	Implements System.IDisposable
	Implements Core.IModelObject
	Implements BendContracts.IBendList
	Implements IBendCollection
	
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
	
	Private m_Parent As NetconNode
	Public ReadOnly Property Parent() As NetconNode
		Get
			Return m_Parent
		End Get
	End Property
	
	Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return m_Parent
		End Get
	End Property
	
	Private ReadOnly m_Schema As SchemaModel.SchemaElement
	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
		Get
			Return m_Schema
		End Get
	End Property
	
	
	Private WithEvents _Bends As Core.DataCollection(Of BendItem)
    Private ReadOnly Property IBendList_Bend() As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property

    Private ReadOnly Property IBendCollection_Bend() As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property
    <Core.CollectionItemAttribute(True, True)> Public ReadOnly Property Bends() As Core.ISortableList(Of BendItem)
		Get
			Return _Bends
		End Get
    End Property
	
	'	Constructors
    Public Sub New(ByVal parentIn As NetconNode)
		Me.New(parentIn, True)
	End Sub
    '	Attach to parent and Schema
    Public Sub New(ByVal parentIn As NetconNode, ByVal SetDefaults As Boolean)
        MyBase.New()
        m_Parent = parentIn
        m_Schema = m_Parent.Schema.Children("Bends")
        ' The schema must already be set here, because each BendItem reads its parent's schema to
        ' find the "Bend" child.
        _Bends = New Core.DataCollection(Of BendItem)(Me, "Bend")
        ' A default list holds two default bends; with False, as NetconNode passes on when
        ' building without defaults, it starts empty.
        If SetDefaults Then
            _Bends.Add(New BendItem(Me, SetDefaults))
            _Bends.Add(New BendItem(Me, SetDefaults))

        End If
    End Sub

    '	Attach to parent and Schema
    Public Sub New(ByVal parentIn As NetconNode, ByVal itemToClone As EntryLinkNetconBends)
		MyBase.New()
		m_Parent = parentIn
		m_Schema = itemToClone.Schema
		' Creates an empty list that shares the source's item schema; Merge then fills it through
		' AddChild.
		_Bends = New Core.DataCollection(Of BendItem)(Me, itemToClone._Bends.Schema)
    End Sub

    Dim _IsDisposed As Boolean
	Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return _IsDisposed
		End Get
	End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._IsDisposed Then
            If disposing Then
                ' Each bend is disposed before the list is cleared, so every bend releases its
                ' fields and its parent link.
                For Each item As BendItem In _Bends
                    item.Dispose()
                Next
                _Bends.Clear()
                _Bends = Nothing
                m_Parent = Nothing
            End If
        End If
        Me._IsDisposed = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
		Dispose(True)
		System.GC.SuppressFinalize(Me)
	End Sub
	
	Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		Dim objParent As NetconNode = CType(newParent, NetconNode)
		Dim dm As EntryLinkNetconBends = New EntryLinkNetconBends(objParent, Me)
        dm.AddChild(Me)
        Return dm
    End Function

    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim bendsinkSourceDM As EntryLinkNetconBends = CType(source, EntryLinkNetconBends)
		
		'	Remove existing items in this data model
		_Bends.Clear()
		
		'	For each child object, attach a new child data model using deep clone
		For Each bendssourceDM As BendItem In bendsinkSourceDM._Bends
			' Merge(Me) attaches each copy to this list and copies its index and position, so the
			' two lists share no BendItem objects.
			_Bends.Add(CType(bendssourceDM.Merge(Me), BendItem))
        Next
    End Sub

    '	Read all properties from the XML
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        '   find all child property nodes, set value of the corresponding sub property
        _Bends.Clear()
        ' Each Bend node becomes a new item built without defaults, so any value missing from that
        ' node is left as the field constructor made it; with no Bend nodes the list ends up
        ' empty.
        For Each xmlNode_Bend As System.Xml.XmlNode In node.SelectNodes("Bend")
            Dim newData As BendItem = New BendItem(Me, False)
            newData.WriteXml(xmlNode_Bend)
            _Bends.Add(newData)
        Next
    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' Only write the start tag if we must write at least one param within
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            writer.WriteLine("<" & "Bends" & ">")
            ' Each bend runs its own permission check, so a bend can be left out while the Bends
            ' element is still written; an empty list writes only the opening and closing tags.
            For Each bend As BendItem In _Bends
                bend.WriteText(writer)
            Next
            writer.WriteLine("</" & "Bends" & ">")

        End If
    End Sub

    Private Sub RaiseDataChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
