Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports SchemaModel

Namespace TransytResults
    Public Class JunctionCollection
        Implements IDisposable, IModelObject

#Region "Events"
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region 'Events

#Region "Fields"
        ''' <summary>
        ''' Parent Class
        ''' </summary>
        Private _parent As JunctionBase

        ''' <summary>
        ''' Description of the structure of this IXMLClass
        ''' </summary>
        Private ReadOnly _schema As SchemaElement

        Private WithEvents _TJunctions As UniqueIdCollection(Of TJunction)

        Private _disposed As Boolean
#End Region 'Fields

#Region "Constructors"
        Public Sub New(ByVal parentIn As JunctionBase)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As JunctionBase, ByVal SetDefaults As Boolean)
            _parent = parentIn
            ' The parent must not be Nothing, and its schema must have a "TJunctions" child.
            _schema = _parent.Schema.Children("TJunctions")
            _TJunctions = New UniqueIdCollection(Of TJunction)(Me, "TJunction")

        End Sub

        Public Sub New(ByVal parentIn As JunctionBase, ByVal itemToClone As JunctionCollection)
            ' This sub is used to clone this class
            ' It is called by Merge
            _parent = parentIn
            _schema = itemToClone.Schema
            _TJunctions = New UniqueIdCollection(Of TJunction)(Me, itemToClone._TJunctions.Schema)

        End Sub
#End Region 'Constructors

#Region "Methods"
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    For Each junction As TJunction In _TJunctions
                        junction.Dispose()
                    Next
                    _TJunctions.Clear()
                    ' Setting the WithEvents field to Nothing also detaches ChildDataChanged, so
                    ' disposed children no longer raise events through this object.
                    _TJunctions = Nothing
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' This method creates a copy of the current class and parents it to newParent
            Dim parentIn As JunctionBase = newParent
            Dim newClass As JunctionCollection = New JunctionCollection(parentIn, Me)

            ' The clone constructor leaves the collection empty. This call fills it with copies
            ' made by each TJunction's Merge(Me), so the copies are parented to the new collection
            ' and not to this one.
            newClass.AddChild(Me)

            Return newClass

        End Function

        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' this sub copies Objects into the current class from class passed to this sub
            Dim ItemToCopy As JunctionCollection = source

            ' Clearing first makes this a replacement rather than an append, so merging twice does
            ' not duplicate junctions.
            _TJunctions.Clear()
            For Each TJunction_loopVariable In ItemToCopy._TJunctions
                _TJunctions.Add(TJunction_loopVariable.Merge(Me))
            Next
        End Sub

        Public Sub WriteXml(ByVal node As Xml.XmlNode) Implements IModelObject.WriteXml
            ' this sets the lowlevel data in this class to the data contained in the passed xmlnode
            Dim lowLevelNode As Xml.XmlNode

            ' Existing junctions are dropped before loading. A node with no TJunction children
            ' leaves the collection empty.
            _TJunctions.Clear()
            For Each lowLevelNode In node.SelectNodes("TJunction")
                Dim newTJunction As New TJunction(Me, False)
                newTJunction.WriteXml(lowLevelNode)

                _TJunctions.Add(newTJunction)
            Next
        End Sub

        Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
            ' Writes the Xml representation of the data in this class to the stream writer

            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<TJunctions>")
                For Each _TJunction In _TJunctions
                    _TJunction.WriteText(writer)
                Next
                writer.WriteLine("</TJunctions>")
            End If
        End Sub

        ' This sub is called if a child element of this class has changed
        Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _TJunctions.DataChangedEvent
            ' The original sender is passed on unchanged, so listeners further up see which child
            ' changed.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

#End Region 'Methods

#Region "Properties"

        <CollectionItem(True, True)>
        Public Overloads ReadOnly Property TJunctions As IUniqueIndexed(Of TJunction)
            Get
                Return _TJunctions
            End Get
        End Property

        Public ReadOnly Property Parent As JunctionBase
            Get
                Return _parent
            End Get
        End Property
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property
        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property
#End Region 'Properties

    End Class
End Namespace
