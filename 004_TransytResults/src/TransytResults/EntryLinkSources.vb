Imports System.IO
Imports System.Xml
Imports Core
Imports SchemaModel

Namespace TransytResults
    Public Class EntryLinkSources
        Implements IDisposable, IModelObject, ILinkSources

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Creation and Destruction"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink, ByVal SetDefaults As Boolean)
            MyBase.New()
            _Parent = parentIn
            ' parentIn must not be Nothing, because its schema supplies the "Sources" element.
            _Schema = _Parent.Schema.Children("Sources")

            ' SetDefaults is passed only to Entry, and the Sources collection always starts empty.
            Me._Entry = New EntryLinkSourcesEntry(Me, SetDefaults)
            Me._Sources = New DataCollection(Of EntryLinkSourcesSource)(Me, "Source")
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink, ByVal itemToClone As EntryLinkSources)
            MyBase.New()
            _Parent = parentIn
            _Schema = itemToClone.Schema

            ' Entry is built by EntryLinkSourcesEntry's clone constructor, while Sources starts empty with
            ' the source's schema until AddChild fills it.
            Me._Entry = New EntryLinkSourcesEntry(Me, itemToClone._Entry)
            Me._Sources = New DataCollection(Of EntryLinkSourcesSource)(Me, itemToClone._Sources.Schema)
        End Sub

        ''' <summary>
        ''' Tell clients to release object references.
        ''' </summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        Protected Overridable Overloads Sub Dispose(ByVal IsDisposing As Boolean)
            If _IsDisposed = False Then
                If IsDisposing = True Then
                    ' Dispose of all items.
                    Me._Entry.Dispose() : Me._Entry = Nothing

                    ' Each source is disposed before the list is cleared and released.
                    For Each Item As EntryLinkSourcesSource In _Sources
                        Item.Dispose()
                    Next Item
                    _Sources.Clear()
                    _Sources = Nothing

                    _Parent = Nothing
                End If
            End If
            _IsDisposed = True
        End Sub
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Attempt to clone the entire collection of children from this object (copy to assume their array of child objects as being their own).
        ''' </summary>
        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' As with the clone constructor, the source items are only copied into the new object
            ' by AddChild on the next line.
            Dim theClone As New EntryLinkSources(CType(parent, TRANSYTDataModel.TRANSYTData.EntryLink), Me)
            theClone.AddChild(Me)
            Return theClone
        End Function

#End Region ' Creation and Destruction

#Region "Properties"

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private _Parent As TRANSYTDataModel.TRANSYTData.EntryLink
        ''' <summary>
        ''' The object that contains this object.
        ''' </summary>
        Public Shadows ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.EntryLink
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' XML Schema
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

#Region "Children"

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _Entry As EntryLinkSourcesEntry

        Private ReadOnly Property ILinkSources_Entry() As IEntry Implements ILinkSources.Entry
            Get
                Return _Entry
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property Entry() As EntryLinkSourcesEntry
            Get
                Return _Entry
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _Sources As DataCollection(Of EntryLinkSourcesSource)

        Private ReadOnly Property ILinkSources_Source() As ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.ILinkSource) Implements ILinkSources.Source
            Get
                Return _Sources
            End Get
        End Property

        <CollectionItem(True, True)> _
        Public ReadOnly Property Sources() As ISortableList(Of EntryLinkSourcesSource)
            Get
                Return _Sources
            End Get
        End Property
#End Region ' Children

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Attempt to update the values in this object to make it a copy of the 'CopyFromIn' values.
        ''' </summary>
        Public Sub AddChild(ByVal CopyFromIn As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Get the item whose values we are to copy.
            Dim CopyFrom As EntryLinkSources = CType(CopyFromIn, EntryLinkSources)

            ' Iterate over my (destination) items copying from the corresponding items from the 'CopyFrom' object.
            Me._Entry.AddChild(CopyFrom._Entry)

            ' Existing items are dropped before copying, and each added item is the result of
            ' Merge with this object as its parent.
            Me._Sources.Clear()
            For Each Item As EntryLinkSourcesSource In CopyFrom._Sources
                Me._Sources.Add(CType(Item.Merge(Me), EntryLinkSourcesSource))
            Next Item
        End Sub

        ''' <summary>
        ''' Attempt to initialise this object (set the properties to the values of this object in the node provided).
        ''' </summary>
        Public Sub WriteXml(ByVal Node As System.Xml.XmlNode) Implements IModelObject.WriteXml
            ' Get the node containing my items attributes and values.
            Dim nodeMember As XmlNode
            Dim nodeMembers As XmlNodeList

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("Entry")
            ' A missing Entry element leaves Entry unchanged, but Sources is always cleared and
            ' rebuilt below. A node with no Source elements therefore yields an empty list.
            If nodeMember IsNot Nothing Then
                Me._Entry.WriteXml(nodeMember)
            End If

            ' Try to get the information of each of my items from the file (if present).
            Dim ItemSources As EntryLinkSourcesSource
            Me._Sources.Clear()
            nodeMembers = Node.SelectNodes("Source")
            For Each nodeMember In nodeMembers
                ' Items are created without defaults, so any value absent from a Source element
                ' stays as constructed. Items are added in document order.
                ItemSources = New EntryLinkSourcesSource(Me, False)
                ItemSources.WriteXml(nodeMember)
                Me._Sources.Add(ItemSources)
            Next

        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.WriteLine("<Sources>")

                ' Entry is always written before the sources, which follow in list order. Nothing
                ' is written when the schema is not permitted.
                Me._Entry.WriteText(streamWriter)
                For Each Item As EntryLinkSourcesSource In _Sources
                    Item.WriteText(streamWriter)
                Next
                streamWriter.WriteLine("</Sources>")
            End If
        End Sub

        ''' <summary>
        ''' The sender is forwarded unchanged, so listeners see the entry or collection that
        ''' changed.
        ''' </summary>
        Private Sub Item_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Entry.DataChangedEvent, _Sources.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

#End Region ' Methods

    End Class

End Namespace
