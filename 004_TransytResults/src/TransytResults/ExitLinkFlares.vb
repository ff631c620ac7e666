' Keeps the list of flares under one ExitLink and moves it between XML input, copies and text
' output. The schema is looked up by the name Flares among the parent's schema children, and the
' collection is built for items named Flare, the same element name WriteXml selects. Merge first
' builds an empty shell with the clone constructor and then calls AddChild, which adds each flare
' as the result of its own Merge against the new list. Change events from the collection are
' re-raised with the original sender, and Dispose releases the flares before dropping the
' collection and the parent.
Imports Core
Imports SchemaModel


Namespace TransytResults
''' <summary>
''' Holds the flares of an ExitLink and passes their change notices upward. It owns its ExitLinkFlare items
''' and disposes them along with itself.
''' </summary>
Public Class ExitLinkFlares
    Implements IDisposable
    Implements IModelObject
    Implements IFlareList

#Region "Parent linkages"
    Private _Parent As TRANSYTDataModel.TRANSYTData.ExitLink
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.ExitLink
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Hands the same ExitLink to the hierarchy interface; after Dispose it returns Nothing because
    ''' _Parent is cleared.
    ''' </summary>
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
    Public ReadOnly Property Flares As ISortableList(Of ExitLinkFlare)
        Get
            Return _Flares
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so OnChildDataChanged receives the collection's DataChangedEvent; when
    ''' Dispose assigns Nothing here, Visual Basic detaches that handler.
    ''' </summary>
    Private WithEvents _Flares As DataCollection(Of ExitLinkFlare)

    ''' <summary>
    ''' Returns the same collection object seen through IFlareList, so changes made through either
    ''' property land in one list.
    ''' </summary>
    Private ReadOnly Property __Flare As ISchemaEnumerable(Of IFlare) _
      Implements IFlareList.Flare
        Get
            Return _Flares
        End Get
    End Property
#End Region

#Region "Constructor & clone"
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The list always starts empty here; flares arrive later through WriteXml or AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal SetDefaults As Boolean)

        'Standard template stuff
        _Parent = parentIn
        ' The schema is found by name in the parent's schema, so the parent must already carry its
        ' schema when this constructor runs.
        _Schema = _Parent.Schema.Children.Item("Flares")

        'Setup collection
        _Flares = New DataCollection(Of ExitLinkFlare)(Me, "Flare")

    End Sub

    ''' <summary>
    ''' Builds an empty shell that reuses the source's schemas but holds none of its flares; Merge
    ''' fills it afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal itemToClone As ExitLinkFlares)

        'Standard template stuff
        _Parent = parentIn
        _Schema = itemToClone.Schema

        'Setup collections
        _Flares = New DataCollection(Of ExitLinkFlare)(Me, itemToClone._Flares.Schema)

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
    ''' Flares are disposed first, then the list is cleared and references dropped. _Disposed
    ''' is set on every path, so a second call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposeManagedResources As Boolean)
        If Not _Disposed Then
            If disposeManagedResources Then
                For Each item In _Flares
                    item.Dispose()
                Next
                _Flares.Clear()
                _Flares = Nothing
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

        ' The implicit conversion throws at run time if parentIn cannot be converted to an
        ' ExitLink.
        Dim parentInToUse As TRANSYTDataModel.TRANSYTData.ExitLink = parentIn
        Dim newClass As New ExitLinkFlares(parentInToUse, Me)
        ' The shell must exist first, because AddChild adds the merged flares into its collection.
        newClass.AddChild(Me)
        Return newClass

    End Function

    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim itemToCopyFrom As ExitLinkFlares = itemToCopy

        ' The flares held are cleared first, so the copy replaces them.
        _Flares.Clear()
        For Each item In itemToCopyFrom._Flares
            ' Each flare is merged with this list as its parent, so the copies belong here rather
            ' than to the source list.
            _Flares.Add(CType(item.Merge(Me), ExitLinkFlare))
        Next

    End Sub

    Public Sub WriteXml(ByVal xmlFragmentIn As System.Xml.XmlNode) Implements IModelObject.WriteXml

        _Flares.Clear()
        ' Loads from the node: each Flare child becomes a ExitLinkFlare built without defaults; the
        ' flares held before are cleared first.
        For Each currentXMLNode As System.Xml.XmlNode In xmlFragmentIn.SelectNodes("Flare")

            Dim newClass As New ExitLinkFlare(Me, False)
            newClass.WriteXml(currentXMLNode)
            _Flares.Add(newClass)

        Next

    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

        ' When the schema is not permitted nothing is written, not even an empty pair of Flares
        ' tags.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            writer.WriteLine("<Flares>")
            For Each currentListOfType In _Flares
                currentListOfType.WriteText(writer)
            Next
            writer.WriteLine("</Flares>")
        End If

    End Sub
#End Region

#Region "Events"
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' The sender is passed on unchanged, so listeners further up see the node that actually
    ''' changed, not this list.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Flares.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

End Class
End Namespace
