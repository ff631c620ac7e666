' Holds the list of flares belonging to a Link and moves them between the model, XML and a text
' stream. The collection creates items itself during XML loading, and during AddChild it copies
' them one at a time through each flare's Merge, so every contained flare is parented to this
' collection. WriteText wraps each flare's own output in a Flares element, and change events from
' the list are passed upward unchanged. Dispose disposes each flare, then the list, then drops the
' parent reference.
Option Strict Off
Option Explicit On

Imports System.IO

Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
    Public Class LinkFlaresCollection
        Implements IDisposable
        Implements Core.IModelObject
        Implements IFlareList

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
        Private _Parent As Link
        Public ReadOnly Property Parent() As Link
            Get
                Return _Parent
            End Get
        End Property
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property
        Private ReadOnly _Schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        Private WithEvents _Flares As Core.DataCollection(Of LinkFlaresFlare)
        ''' <summary>
        ''' Exposes the same list through the IFlareList contract, typed as general flares rather
        ''' than LinkFlaresFlare.
        ''' </summary>
        Private ReadOnly Property IFlareList_Flare() As Core.ISchemaEnumerable(Of IFlare) Implements IFlareList.Flare
            Get
                Return _Flares
            End Get
        End Property
        <Core.CollectionItem(True, True)> _
        Public ReadOnly Property Flares() As Core.ISortableList(Of LinkFlaresFlare)
            Get
                Return _Flares
            End Get
        End Property

        Public Sub New(ByVal parentIn As Link)
            Me.New(parentIn, True)

        End Sub
        ''' <summary>
        ''' The list starts empty whichever value SetDefaults has. The parent link's schema must
        ''' have a "Flares" child.
        ''' </summary>
        Public Sub New(ByVal parentIn As Link, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Flares")

            _Flares = New Core.DataCollection(Of LinkFlaresFlare)(Me, "Flare")

        End Sub 'New

        ''' <summary>
        ''' Cloning constructor: it reuses the source's schemas and creates an empty list, which
        ''' Merge then fills through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As Link, ByVal itemToClone As LinkFlaresCollection)
            _Parent = parentIn
            _Schema = itemToClone.Schema

            _Flares = New Core.DataCollection(Of LinkFlaresFlare)(Me, itemToClone._Flares.Schema)
        End Sub 'New

#Region "IDisposable Support"
        Private _IsDisposed As Boolean

        ' IDisposable
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Each flare is disposed before the list itself, and the parent reference is cleared last;
        ''' the flag is set even when disposing is False.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    For Each item As LinkFlaresFlare In _Flares
                        item.Dispose()

                    Next
                    _Flares.Dispose()
                    _Flares = Nothing

                    _Parent = Nothing

                End If


            End If
            _IsDisposed = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub

#End Region

        ''' <summary>
        ''' parent_primary must be a Link. For example, merging a collection of three flares gives a
        ''' new collection whose three flares are fresh copies parented to it, not the same objects.
        ''' </summary>
        Public Function Merge(ByVal parent_primary As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

            Dim clonedItem As LinkFlaresCollection = New LinkFlaresCollection(CType(parent_primary, Link), Me)
            clonedItem.AddChild(Me)

            Return clonedItem

        End Function

        ''' <summary>
        ''' Clearing first makes the copy replace rather than extend the current contents, so
        ''' calling this twice still leaves one flare per source flare.
        ''' </summary>
        Public Sub AddChild(ByVal o As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            Dim itemToCopy As LinkFlaresCollection = CType(o, LinkFlaresCollection)

            ' Copy Data

            _Flares.Clear()

            For Each item As LinkFlaresFlare In itemToCopy._Flares

                _Flares.Add(CType(item.Merge(Me), LinkFlaresFlare))

            Next


        End Sub

        ''' <summary>
        ''' Rebuilds the list from the node. Current flares are cleared, and one flare is created
        ''' per Flare child, built without defaults so that only the XML supplies its values. A node
        ''' with no Flare children leaves the list empty.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            ' Read data
            _Flares.Clear()

            For Each link As System.Xml.XmlNode In xmlNode.SelectNodes("Flare")

                Dim newFlare As LinkFlaresFlare = New LinkFlaresFlare(Me, False)

                newFlare.WriteXml(link)

                _Flares.Add(newFlare)

            Next


        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText

            ' When the schema is not permitted, neither the Flares wrapper nor any flare is
            ' written.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then

                streamWriter.WriteLine("<Flares>")

                For Each item As LinkFlaresFlare In _Flares

                    item.WriteText(streamWriter)

                Next

                streamWriter.WriteLine("</Flares>")

            End If
        End Sub



        ''' <summary>
        ''' Relays list changes with the original sender kept, so listeners on the Link see which
        ''' node changed.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Flares.DataChangedEvent

            RaiseEvent DataChangedEvent(sender, e)

        End Sub
    End Class
End Namespace
