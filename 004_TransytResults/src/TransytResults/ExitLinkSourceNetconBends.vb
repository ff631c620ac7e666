' Keeps the ordered bend points beneath one NetconSettings and moves them between XML input,
' copies and text output. The schema comes from the parent's child named Bends, and the collection
' is built for items named Bend, matching the element name WriteXml selects. A list made with
' defaults starts with two default bends, while WriteXml and AddChild both clear whatever is held
' before adding. The one collection is handed out under two bend interfaces, and its change events
' are re-raised with the original sender.
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports BendContracts


Namespace TransytResults
''' <summary>
''' Holds the ordered bends of a NetconSettings and passes their change notices upward. It owns its
''' ExitLinkSourceNetconBend items, so disposing the collection disposes each bend.
''' </summary>
Public Class ExitLinkSourceNetconBends
    Implements IDisposable
    Implements IModelObject
    Implements IBendList
    Implements IBendCollection

#Region "Parent linkages"
    Private _Parent As NetconSettings
    Public ReadOnly Property Parent As NetconSettings
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly Property __Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
#End Region

#Region "Schema linkages"
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
#End Region

#Region "Child collections"
    <CollectionItem(True, True)> _
    Public ReadOnly Property Bends As ISortableList(Of ExitLinkSourceNetconBend)
        Get
            Return _Bends
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so OnChildDataChanged receives the collection's changes; when Dispose
    ''' assigns Nothing here, that handler is detached.
    ''' </summary>
    Private WithEvents _Bends As DataCollection(Of ExitLinkSourceNetconBend)

    ''' <summary>
    ''' Both interface properties return the one _Bends collection, so a bend added through any view
    ''' is seen through all of them.
    ''' </summary>
    Private ReadOnly Property __Bend As ISchemaEnumerable(Of IIndexedBend) _
      Implements IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property

    Private ReadOnly Property __Item As ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) _
      Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property
#End Region

#Region "Constructor & clone"
    Public Sub New(ByVal parentIn As NetconSettings)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As NetconSettings, ByVal SetDefaults As Boolean)

        'Standard template stuff
        _Parent = parentIn
        ' The schema is found by name among the parent's schema children, so the parent must
        ' already carry its schema.
        _Schema = _Parent.Schema.Children.Item("Bends")

        'Setup collection
        _Bends = New DataCollection(Of ExitLinkSourceNetconBend)(Me, "Bend")

        'Do defaults if needed
        If SetDefaults Then
            ' With SetDefaults True the list holds exactly two bends, each also built with its own
            ' defaults because the same flag is passed on.
            _Bends.Add(New ExitLinkSourceNetconBend(Me, SetDefaults))
            _Bends.Add(New ExitLinkSourceNetconBend(Me, SetDefaults))
        End If

    End Sub

    ''' <summary>
    ''' Builds an empty shell with the source's schemas and no bends; Merge fills it through
    ''' AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconSettings, ByVal itemToClone As ExitLinkSourceNetconBends)

        'Standard template stuff
        _Parent = parentIn
        _Schema = itemToClone.Schema

        'Setup collections
        _Bends = New DataCollection(Of ExitLinkSourceNetconBend)(Me, itemToClone._Bends.Schema)

    End Sub
#End Region

#Region "Dispose"
    Private _Disposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _Disposed
        End Get
    End Property

    ''' <summary>
    ''' Called with False it only marks the list disposed and keeps its bends, so a later call with
    ''' True disposes none of them.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposeManagedResources As Boolean)
        If Not _Disposed Then
            If disposeManagedResources Then
                ' Each bend is disposed before the list is cleared and dropped.
                For Each item In _Bends
                    item.Dispose()
                Next
                _Bends.Clear()
                _Bends = Nothing
                _Parent = Nothing
            End If
        End If
        _Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Populate"
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        ' The implicit conversion throws at run time if parentIn cannot be converted to
        ' NetconSettings.
        Dim parentInToUse As NetconSettings = parentIn
        Dim newClass As New ExitLinkSourceNetconBends(parentInToUse, Me)
        ' The shell must exist first, because AddChild adds the merged bends into its collection.
        newClass.AddChild(Me)
        Return newClass

    End Function

    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim itemToCopyFrom As ExitLinkSourceNetconBends = itemToCopy

        ' The bends held are cleared first, so the copy replaces them.
        _Bends.Clear()
        For Each item In itemToCopyFrom._Bends
            ' Each bend is merged with this list as its parent, so the copies belong here rather
            ' than to the source list.
            _Bends.Add(CType(item.Merge(Me), ExitLinkSourceNetconBend))
        Next

    End Sub

    Public Sub WriteXml(ByVal xmlFragmentIn As System.Xml.XmlNode) Implements IModelObject.WriteXml

        ' For example, a list built with defaults holds 2 bends; loading a node with 3 Bend
        ' children leaves 3, not 5.
        _Bends.Clear()
        ' Loads from the node: each Bend child becomes a ExitLinkSourceNetconBend built without defaults. The bends
        ' held before (the defaults included) are cleared first.
        For Each currentXMLNode As System.Xml.XmlNode In xmlFragmentIn.SelectNodes("Bend")

            Dim newClass As New ExitLinkSourceNetconBend(Me, False)
            newClass.WriteXml(currentXMLNode)
            _Bends.Add(newClass)

        Next

    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

        ' When the schema is not permitted nothing is written, not even an empty pair of Bends
        ' tags.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            writer.WriteLine("<Bends>")
            For Each currentListOfType In _Bends
                currentListOfType.WriteText(writer)
            Next
            writer.WriteLine("</Bends>")
        End If

    End Sub
#End Region

#Region "Events"
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' The sender is passed on unchanged, so listeners see the bend or field that changed rather
    ''' than this list.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

End Class
End Namespace
