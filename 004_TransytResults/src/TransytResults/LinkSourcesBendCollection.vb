' Holds the ordered bends of a NetconElement and converts them between the model, XML and a text
' stream. One list of LinkSourcesSourceNetconBendsBend is offered under two bend contracts and as
' a sortable list, so all three views share the same storage. A collection built with defaults
' starts with two default bends, while XML loading and copying replace the contents entirely.
' Changes raised by the list are passed upward, and Dispose tears down each bend before the list.
Option Strict Off
Option Explicit On

Imports System.IO

Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
    Public Class LinkSourcesBendCollection
        Implements IDisposable
        Implements Core.IModelObject
        Implements BendContracts.IBendList
        Implements IBendCollection

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
        Private _Parent As NetconElement
        Public ReadOnly Property Parent() As NetconElement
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

        ''' <summary>
        ''' Declared WithEvents so that ChildDataChanged can relay the list's change events.
        ''' </summary>
        Private WithEvents _Bends As Core.DataCollection(Of LinkSourcesSourceNetconBendsBend)

        ''' <summary>
        ''' The IBendList view and the IBendCollection view both return this same list, each typed
        ''' by its own bend contract.
        ''' </summary>
        Private ReadOnly Property IBendList_Bend() As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
            Get
                Return _Bends
            End Get
        End Property

        Private ReadOnly Property IBendCollection_Bend() As Core.ISchemaEnumerable(Of IBend) Implements IBendCollection.Bend
            Get
                Return _Bends
            End Get
        End Property

        <Core.CollectionItem(True, True)> _
        Public ReadOnly Property Bends() As Core.ISortableList(Of LinkSourcesSourceNetconBendsBend)
            Get
                Return _Bends
            End Get
        End Property

        Public Sub New(ByVal parentIn As NetconElement)
            Me.New(parentIn, True)

        End Sub
        ''' <summary>
        ''' Requires a "Bends" child in the parent's schema. Example: New(parent) passes True,
        ''' giving two bends, each with Index and Position initialised to defaults; passing False
        ''' gives an empty list.
        ''' </summary>
        Public Sub New(ByVal parentIn As NetconElement, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Bends")

            _Bends = New Core.DataCollection(Of LinkSourcesSourceNetconBendsBend)(Me, "Bend")

            If SetDefaults Then
                _Bends.Add(New LinkSourcesSourceNetconBendsBend(Me, SetDefaults))
                _Bends.Add(New LinkSourcesSourceNetconBendsBend(Me, SetDefaults))

            End If
        End Sub 'New

        ''' <summary>
        ''' Cloning constructor: it reuses the source's schemas and starts with an empty list, with
        ''' no default bends, because Merge fills it through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As NetconElement, ByVal itemToClone As LinkSourcesBendCollection)
            _Parent = parentIn
            _Schema = itemToClone.Schema

            _Bends = New Core.DataCollection(Of LinkSourcesSourceNetconBendsBend)(Me, itemToClone._Bends.Schema)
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
        ''' Each bend is disposed before the list, then the parent reference is cleared; a second
        ''' call skips all of this because the flag is already set.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    For Each item As LinkSourcesSourceNetconBendsBend In _Bends
                        item.Dispose()

                    Next
                    _Bends.Dispose()
                    _Bends = Nothing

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
        ''' parent_primary must be a NetconElement. The copy gets its own bend objects, each
        ''' produced by that bend's Merge with the new collection as parent.
        ''' </summary>
        Public Function Merge(ByVal parent_primary As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

            Dim clonedItem As LinkSourcesBendCollection = New LinkSourcesBendCollection(CType(parent_primary, NetconElement), Me)
            clonedItem.AddChild(Me)

            Return clonedItem

        End Function

        ''' <summary>
        ''' Clearing first means the copy replaces any bends already present, including the two
        ''' defaults, rather than appending to them.
        ''' </summary>
        Public Sub AddChild(ByVal o As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            Dim itemToCopy As LinkSourcesBendCollection = CType(o, LinkSourcesBendCollection)

            ' Copy Data

            _Bends.Clear()

            For Each item As LinkSourcesSourceNetconBendsBend In itemToCopy._Bends

                _Bends.Add(CType(item.Merge(Me), LinkSourcesSourceNetconBendsBend))

            Next


        End Sub

        ''' <summary>
        ''' Clearing also discards the two default bends that a defaulted constructor added. For
        ''' example, after loading a node with three Bend children the list holds exactly three
        ''' bends, each filled only from its XML.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            ' Read data
            _Bends.Clear()

            For Each link As System.Xml.XmlNode In xmlNode.SelectNodes("Bend")

                Dim newBend As LinkSourcesSourceNetconBendsBend = New LinkSourcesSourceNetconBendsBend(Me, False)

                newBend.WriteXml(link)

                _Bends.Add(newBend)

            Next


        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText

            ' When the schema is not permitted, neither the Bends wrapper nor any bend is written.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then

                streamWriter.WriteLine("<Bends>")

                For Each item As LinkSourcesSourceNetconBendsBend In _Bends

                    item.WriteText(streamWriter)

                Next

                streamWriter.WriteLine("</Bends>")

            End If
        End Sub



        ''' <summary>
        ''' Relays list changes with the original sender kept, so listeners on the NetconElement see
        ''' which node changed.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent

            RaiseEvent DataChangedEvent(sender, e)

        End Sub
    End Class
End Namespace
