Imports Framework.DataModel.Types
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports System.ComponentModel
Imports Core
Imports System.IO
Imports SchemaModel
Imports DataTypes
Imports TransytResults
Namespace TransytResults
    ''' <summary> 
    ''' Stores the lanes in the EntryLink 
    ''' </summary> 
    Public Class LaneList
#Region "Class Interfaces"
        Implements IDisposable
        Implements IModelObject

        Implements ILaneOwner



#End Region


#Region "Events"
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region



#Region "Constructor/Destructor"
        ''' <summary>
        ''' The parent EntryLink
        '''</summary>
        Private _parent As EntryLink
        Public ReadOnly Property Parent As EntryLink
            Get
                Return _parent
            End Get
        End Property
        Private ReadOnly Property ParentNode As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Schema
        '''</summary>
        Private ReadOnly _schema As SchemaElement
        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' The lanes
        '''</summary>
        Private WithEvents _Lanes As UniqueIdCollection(Of EntryLinkLane)

        ''' <summary>
        ''' The same collection exposed as ILaneOwner.Lane, typed as ISchemaEnumerable(Of ILane).
        ''' </summary>
        Private ReadOnly Property LaneItems As ISchemaEnumerable(Of ILane) Implements ILaneOwner.Lane
            Get
                Return _Lanes
            End Get
        End Property

        <CollectionItem(True, True)>
        Public ReadOnly Property Lanes As IUniqueIndexed(Of EntryLinkLane)
            Get
                Return _Lanes
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the Lanes class.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLink)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Initializes a new instance of the Lanes class.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLink,
                         ByVal SetDefaults As Boolean)
            MyBase.New()
            _parent = parentIn
            ' The lanes schema is looked up under the parent EntryLink's schema, so parentIn must
            ' not be Nothing.
            _schema = _parent.Schema.Children("Lanes")
            ' The collection is owned by this list. Its change events are handled by
            ' OnLanesDataChanged.
            _Lanes = New UniqueIdCollection(Of EntryLinkLane)(Me, "Lane")


            ' With defaults the list starts with one default lane. Without defaults it starts
            ' empty, as WriteXml and cloning expect.
            If SetDefaults Then


                _Lanes.Add(New EntryLinkLane(Me, SetDefaults))

            End If
        End Sub


        ''' <summary>
        ''' Initializes a new instance of the Lanes class.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLink,
        ByVal itemToClone As LaneList)

            MyBase.New()
            _parent = parentIn
            _schema = itemToClone.Schema

            ' Clone constructor: it makes an empty collection with the source's schema. The lanes
            ' are added by AddChild from Merge.
            _Lanes = New UniqueIdCollection(Of EntryLinkLane)(Me, itemToClone._Lanes.Schema)

        End Sub
#End Region


#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Private _disposedValue As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposedValue
            End Get
        End Property
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    'child

                    For Each lane As EntryLinkLane In _Lanes


                        lane.Dispose()

                    Next

                    _Lanes.Clear()


                    _Lanes = Nothing

                    'parent
                    _parent = Nothing
                End If

            End If
            ' Set even when disposing is False, so a repeated Dispose does nothing.
            _disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Update code"


        ''' <summary>
        '''  Clones the item
        '''</summary>
        '''
        ''' <param name="parentItem">The parent of this</param>
        '''
        ''' <returns>The cloned Lanes object</returns>
        Public Function Merge(ByVal parentItem As IModelObject) _
              As IModelObject Implements IModelObject.Merge
            Dim EntryLink As EntryLink
            EntryLink = CType(parentItem, EntryLink)
            Dim copy As New LaneList(EntryLink, Me)
            ' Without this call the copy would have no lanes.
            copy.AddChild(Me)
            Return copy
        End Function
        ''' <summary>
        '''  Updates the item with the attributes specified.
        '''</summary>
        ''' <param name="newData">The Lanes object to copy the attributes from</param>
        '''
        Public Sub AddChild(ByVal newData As IHierarchyNode) _
            Implements IHierarchyNode.AddChild
            Dim c As LaneList = CType(newData, LaneList)

            ' Replaces the contents rather than appending. Each lane is merged with this list as
            ' its parent, so the copies belong here and not to the source.
            _Lanes.Clear()
            For Each lane As EntryLinkLane In c._Lanes
                _Lanes.Add(CType(lane.Merge(Me), EntryLinkLane))
            Next
        End Sub

#End Region


#Region "XML Reading"
        ''' <summary>
        ''' Reads the Lanes object from XML
        ''' </summary>
        ''' <param name="node">The node to read from</param>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml

            ' Replaces every lane. A node with no Lane children leaves an empty list, not the
            ' single default lane.
            _Lanes.Clear()

            For Each laneNode As XmlNode In node.SelectNodes("Lane")
                ' Created without defaults, so only the values read from laneNode are set.
                Dim lane As New EntryLinkLane(Me, False)
                lane.WriteXml(laneNode)
                _Lanes.Add(lane)
            Next

        End Sub


#End Region

#Region "XML Writing"
        ''' <summary>
        ''' Writes the Lanes object to XML
        ''' </summary>
        ''' <param name="xmlOut">StreamWriter to write to</param>
        Public Sub WriteText(ByVal xmlOut As StreamWriter) _
            Implements IModelObject.WriteText
            ' When the schema is not permitted, no Lanes element is written at all.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then Return

            ' An empty list still writes a Lanes element, with opening and closing tags and no
            ' lanes between them.
            xmlOut.WriteLine("<Lanes>")
            For Each lane As EntryLinkLane In _Lanes
                lane.WriteText(xmlOut)
            Next

            xmlOut.WriteLine("</Lanes>")


        End Sub

#End Region

#Region "Change notification"
        ''' <summary>
        ''' Passes on a data change of the lanes
        ''' </summary>
        Private Sub OnLanesDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) _
            Handles _Lanes.DataChangedEvent
            ' The original sender is passed on, so listeners see the lane or collection that
            ' changed.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
#End Region
    End Class


End Namespace
