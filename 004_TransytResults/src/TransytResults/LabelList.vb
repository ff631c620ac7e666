' Keeps the ordered label items of one Netcon root. It loads them from the Label children of an
' XML node, writes them back as a <Labels> block, and copies them into a fresh list on merge. The
' items live in a DataCollection whose change events are re-raised unchanged to whoever listens on
' this list, which NetconRoot does. A merge takes two steps: the clone constructor builds an empty
' list with the same schema, then AddChild fills it from the source.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports BendContracts

Namespace TransytResults

    ''' <summary>
    ''' Holds the scene's NetconLabelItem items under the "Labels" schema element and passes their change
    ''' notifications up to the root.
    ''' </summary>
    Public Class LabelList
        Implements IModelObject
        Implements ILabelList
        Implements IDisposable

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Set by both constructors and cleared on dispose. The same object is also returned, typed
        ''' as IModelObject, through IHierarchyNode.Parent.
        ''' </summary>
        Private parentRoot As NetconRoot

        Public ReadOnly Property Parent() As NetconRoot
            Get
                Return parentRoot
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return parentRoot
            End Get
        End Property

        Private ReadOnly schemaElement As SchemaElement

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return schemaElement
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'MetaObjects Declaration
        '- - - - - - - - - - - - - -

        Private WithEvents _Labels As DataCollection(Of NetconLabelItem)

        Private ReadOnly Property ILabelList_Label() As ISchemaEnumerable(Of ILabel) Implements ILabelList.Label
            Get
                Return _Labels
            End Get
        End Property

        <CollectionItem(True, True)> _
        Public ReadOnly Property Labels() As ISortableList(Of NetconLabelItem)
            Get
                Return _Labels
            End Get
        End Property

        '- - - - - - - - - - - - - -
        'Constructor
        '- - - - - - - - - - - - - -
        Public Sub New(parentIn As NetconRoot)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As NetconRoot, SetDefaults As Boolean)

            parentRoot = parentIn
            ' The schema is looked up by name under the parent's schema, so the parent must have
            ' its own schema assigned before it constructs this list. NetconRoot assigns it first.
            schemaElement = parentRoot.Schema.Children("Labels")

            'MetaObjects Initialization
            _Labels = New DataCollection(Of NetconLabelItem)(DirectCast(Me, IModelObject), "Label")

        End Sub

        ''' <summary>
        ''' Clone constructor. It takes only the schema from itemToClone and starts with an empty
        ''' collection; the labels themselves are copied afterwards by AddChild, as Merge does.
        ''' </summary>
        Public Sub New(ByVal parentIn As NetconRoot, ByVal itemToClone As LabelList)

            parentRoot = parentIn
            schemaElement = itemToClone.Schema

            'MetaObjects Initialization
            _Labels = New DataCollection(Of NetconLabelItem)(DirectCast(Me, IModelObject), itemToClone._Labels.Schema)

        End Sub

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        Private disposedValue As Boolean

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag turns a second call into a no-op, so the labels are not disposed twice.
            If Not disposedValue Then

                If disposing Then

                    'MetaObjects Dispose
                    For Each label As NetconLabelItem In _Labels
                        ' Each label is disposed before the collection is cleared. Afterwards both
                        ' Labels and Parent return Nothing.
                        label.Dispose()
                    Next
                    _Labels.Clear()
                    _Labels = Nothing
                    parentRoot = Nothing

                End If
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        '- - - - - - - - - - - - - -
        '- - - - - - - - - - - - - -
        'Methods
        '- - - - - - - - - - - - - -
        '- - - - - - - - - - - - - -

        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge

            ' newParent must be a NetconRoot; any other type makes DirectCast throw
            ' InvalidCastException.
            Dim Parent As NetconRoot = DirectCast(newParent, NetconRoot)

            Dim returnClass As New LabelList(Parent, Me)
            ' Fills the new, empty list by copying the labels from this one.
            returnClass.AddChild(Me)
            Return returnClass

        End Function

        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild

            ' source must be a LabelList, otherwise DirectCast throws.
            Dim SourceLabelList As LabelList = DirectCast(source, LabelList)

            'MetaObjects Copy Members From
            _Labels.Clear()
            ' The list was cleared first, so AddChild replaces rather than appends: a target
            ' holding 3 labels and a source holding 2 ends with 2. Each copy comes from the
            ' label's own Merge, with this list as its new parent.
            For Each label As NetconLabelItem In SourceLabelList._Labels
                _Labels.Add(DirectCast(label.Merge(Me), NetconLabelItem))
            Next

        End Sub

        ''' <summary>
        ''' Replaces the current labels with one NetconLabelItem for each Label child of node, in document
        ''' order. A node without Label children leaves the list empty.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml

            'MetaObjects Read Xml

            _Labels.Clear()

            Dim label As NetconLabelItem

            For Each xmlChildNode_Child As XmlNode In node.SelectNodes("Label")
                ' Each item is built with SetDefaults False, then filled from its own Label
                ' element before it is added.
                label = New NetconLabelItem(Me, False)
                label.WriteXml(xmlChildNode_Child)
                _Labels.Add(label)
            Next




        End Sub

        '- - - - - - - - - - - - - -
        'WriteXML Functionality:
        '- - - - - - - - - - - - - -
        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

            ' When the schema is not permitted, nothing is written at all, not even the <Labels>
            ' tags.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
                Return
            End If

            Dim label As NetconLabelItem

            ' An empty list still writes the opening and closing tags, each on its own line.
            writer.WriteLine("<Labels>")

            'MetaObjects Write Xml
            For Each label In _Labels
                label.WriteText(writer)
            Next

            writer.WriteLine("</Labels>")

        End Sub

        Private Sub Labels_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Labels.DataChangedEvent
            ' Sender and args are passed on unchanged, so listeners above receive the sender the
            ' collection reported, not this list.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

        '- - - - - - - - - - - - - -
        'MetaObjects Methods
        '- - - - - - - - - - - - - -
        Public Function GetLabel(index As Integer) As NetconLabelItem
            ' Reads through Labels, which is the same collection as _Labels.
            Return Labels(index)
        End Function


    End Class

End Namespace
