' Holds one block of queue results (a results filename, a file-present flag and a list of result
' items) and moves it between XML nodes, a text stream and copies of itself. QueueResults owns a
' list of QueueResultItem objects, and each item points back to it. Each item's constructor reads
' its schema from the parent's schema, so the parent must be built first. Values are loaded by
' WriteXml, which reads a node and rebuilds the list; they are saved by WriteText, which writes
' markup only for permitted schemas. Merge builds a copy under a new parent by cloning schemas and
' then copying values through AddChild, while change events from every field bubble up unchanged.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel
Imports Framework.DataModel.Types

Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' Sits under an ErrorResultsContainer and takes its schema from that container's VQueueResults
''' child element.
''' </summary>
Public Class QueueResults
    Implements IDisposable, IModelObject, IResultsFile

    ''' <summary>
    ''' Raised only from OnChildDataChanged, carrying the sender and args of whichever field or
    ''' collection changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Not ReadOnly because Dispose sets it to Nothing; after disposal both Parent and
    ''' HierarchyParent return Nothing.
    ''' </summary>
    Private _Parent As ErrorResultsContainer
    Private ReadOnly _Schema As SchemaElement

    Public ReadOnly Property Parent As ErrorResultsContainer
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets OnChildDataChanged subscribe through its Handles clause, and setting the
    ''' field to Nothing in Dispose drops that subscription.
    ''' </summary>
    Private WithEvents _ResultsFilename As MetaString
    <CollectionItem(True, False)> _
    Public ReadOnly Property ResultsFilename As MetaString Implements IResultsFile.ResultsFilename
        Get
            Return _ResultsFilename
        End Get
    End Property

    Private WithEvents _FilePresent As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property FilePresent As BoolDataItem Implements IResultsFile.FilePresent
        Get
            Return _FilePresent
        End Get
    End Property

    ''' <summary>
    ''' One collection instance is exposed twice: untyped as ISchemaEnumerable(Of IResultItem) for
    ''' IResultsFile and typed as ISortableList(Of QueueResultItem), so both views always see the
    ''' same items.
    ''' </summary>
    Private WithEvents _ResultItems As DataCollection(Of QueueResultItem)
    Private ReadOnly Property ResultItemList As ISchemaEnumerable(Of IResultItem) Implements IResultsFile.ResultItem
        Get
            Return _ResultItems
        End Get
    End Property
    <CollectionItem(True, True)> _
    Public ReadOnly Property ResultItems As ISortableList(Of QueueResultItem)
        Get
            Return _ResultItems
        End Get
    End Property

    Public Sub New(ByVal parentIn As ErrorResultsContainer)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' SetDefaults only decides whether the filename and flag get initial values; the item list
    ''' always starts empty. The parent's schema must already be set, because the child schema is
    ''' looked up by the name VQueueResults.
    ''' </summary>
    Public Sub New(ByVal parentIn As ErrorResultsContainer, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = _Parent.Schema.Children("VQueueResults")

        _ResultsFilename = New MetaString(Me, "ResultsFilename")
        _FilePresent = New BoolDataItem(Me, "FilePresent")
        _ResultItems = New DataCollection(Of QueueResultItem)(Me, "ResultItem")

        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ResultsFilename)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FilePresent)
        End If
    End Sub
    ''' <summary>
    ''' Copies structure only: the schemas are shared with itemToClone, but the fields start fresh
    ''' and the list is empty until Merge fills them through AddChild. The new parent may differ
    ''' from the clone source's parent.
    ''' </summary>
    Public Sub New(ByVal parentIn As ErrorResultsContainer, ByVal itemToClone As QueueResults)
        _Parent = parentIn
        _Schema = itemToClone.Schema

        _ResultsFilename = New MetaString(Me, itemToClone._ResultsFilename.Schema)
        _FilePresent = New BoolDataItem(Me, itemToClone._FilePresent.Schema)
        _ResultItems = New DataCollection(Of QueueResultItem)(Me, itemToClone._ResultItems.Schema)
    End Sub

    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' Each result item is disposed before the list is cleared and released. Once _IsDisposed is
    ''' true, later calls skip all of this.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed Then
            If disposing Then
                _ResultsFilename.Dispose()
                _ResultsFilename = Nothing
                _FilePresent.Dispose()
                _FilePresent = Nothing
                For Each item In _ResultItems
                    item.Dispose()
                Next
                _ResultItems.Clear()
                _ResultItems = Nothing
                _Parent = Nothing
            End If
        End If
        ' Set on every path, so a repeated call never touches fields that are already Nothing.
        _IsDisposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new object under parentIn rather than changing this one. parentIn must be an
    ''' ErrorResultsContainer, or DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim RetVal As New QueueResults(DirectCast(parentIn, ErrorResultsContainer), Me)
        RetVal.AddChild(Me)
        Return RetVal
    End Function
    ''' <summary>
    ''' Replaces rather than appends: the list is cleared first, so a source with 3 items leaves
    ''' exactly 3 here whatever was held before. itemIn must be a QueueResults.
    ''' </summary>
    Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim typedItem = DirectCast(itemIn, QueueResults)
        _ResultsFilename.CopyFrom(typedItem._ResultsFilename)
        _FilePresent.CopyFrom(typedItem._FilePresent)
        _ResultItems.Clear()
        For Each item In typedItem._ResultItems
            ' Merging each item, instead of adding the source's object, gives the new item its own
            ' fields and makes this object its Parent.
            _ResultItems.Add(DirectCast(item.Merge(Me), QueueResultItem))
        Next
    End Sub

    ''' <summary>
    ''' Despite the name, this loads values from xmlNode. The filename and flag change only when
    ''' their child element exists; otherwise they keep their current values.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim tempNode As XmlNode
        tempNode = xmlNode.SelectSingleNode("ResultsFilename")
        If Not tempNode Is Nothing Then
            _ResultsFilename.ReadXml(tempNode)
        End If
        tempNode = xmlNode.SelectSingleNode("FilePresent")
        If Not tempNode Is Nothing Then
            _FilePresent.ReadXml(tempNode)
        End If

        ' Always cleared, so a node with no ResultItem children gives an empty list; with two
        ' children, the items are added in document order.
        _ResultItems.Clear()
        For Each tempNode In xmlNode.SelectNodes("ResultItem")
            ' False skips default initialisation, because the item's own WriteXml fills each field
            ' found in the node straight after.
            Dim newItem As New QueueResultItem(Me, False)
            newItem.WriteXml(tempNode)
            _ResultItems.Add(newItem)
        Next
    End Sub

    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, nothing is written, including every result item, so
        ' the whole block is missing from the output.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            streamWriter.WriteLine("<VQueueResults>")
            Dim tmpString As String
            tmpString = _ResultsFilename.GetXmlText()
            ' An empty value becomes a self-closing element, so ResultsFilename and FilePresent
            ' always appear in permitted output.
            If tmpString = "" Then
                streamWriter.Write("<ResultsFilename/>")
            Else
                streamWriter.Write("<ResultsFilename>" & tmpString & "</ResultsFilename>")
            End If
            tmpString = _FilePresent.WriteXml()
            If tmpString = "" Then
                streamWriter.Write("<FilePresent/>")
            Else
                streamWriter.Write("<FilePresent>" & tmpString & "</FilePresent>")
            End If
            ' Items are written in list order after the two scalar elements, and each one runs its
            ' own permission check.
            For Each Child In _ResultItems
                Child.WriteText(streamWriter)
            Next
            streamWriter.WriteLine("</VQueueResults>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three sources; passing on the original sender lets listeners higher
    ''' up tell which field changed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _ResultsFilename.DataChangedEvent, _FilePresent.DataChangedEvent, _ResultItems.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
End Class

''' <summary>
''' One named result row (index, name, multiplier, present flag and a CSV result) owned by a
''' QueueResults, whose schema supplies the ResultItem child schema.
''' </summary>
Public Class QueueResultItem
    Implements IDisposable, IModelObject, IHasIndex, IMembershipItem, INamedItem, IResultItem 'result item

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _Parent As QueueResults
    Private ReadOnly _Schema As SchemaElement

    Public ReadOnly Property Parent As QueueResults
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' A plain flag with no side effects; nothing in this class reads or changes it apart from the
    ''' property.
    ''' </summary>
    Private _ItemInCollection As Boolean = False
    Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return _ItemInCollection
        End Get
        Set(value As Boolean)
            _ItemInCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Serialised as an Index attribute of the ResultItem element, unlike the other four fields,
    ''' which are child elements.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField
    <CollectionItem(True, False)> _
    Public ReadOnly Property Index As ResultIntField Implements IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    Private WithEvents _Name As MetaString
    <CollectionItem(True, False)> _
    Public ReadOnly Property Name As MetaString Implements IResultItem.Name, INamedItem.Name
        Get
            Return _Name
        End Get
    End Property

    Private WithEvents _Multiplier As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property Multiplier As DoubleField Implements IResultItem.Multiplier
        Get
            Return _Multiplier
        End Get
    End Property

    Private WithEvents _Present As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property Present As BoolDataItem Implements IResultItem.Present
        Get
            Return _Present
        End Get
    End Property

    Private WithEvents _Result As MetaCSV
    <CollectionItem(True, False)> _
    Public ReadOnly Property Result As MetaCSV Implements IResultItem.Result
        Get
            Return _Result
        End Get
    End Property

    Public Sub New(ByVal parentIn As QueueResults)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The owning QueueResults must already have its schema, because the ResultItem child schema is
    ''' looked up from it. Pass False when values will be loaded straight after, as
    ''' QueueResults.WriteXml does.
    ''' </summary>
    Public Sub New(ByVal parentIn As QueueResults, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = _Parent.Schema.Children("ResultItem")

        _AttIndex = New ResultIntField(Me, "Index")
        _Name = New MetaString(Me, "Name")
        _Multiplier = New DoubleField(Me, "Multiplier")
        _Present = New BoolDataItem(Me, "Present")
        _Result = New MetaCSV(Me, "Result")

        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Multiplier)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Present)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Result)
        End If
    End Sub
    ''' <summary>
    ''' Reuses the clone source's schemas but creates fresh fields with no values; Merge then copies
    ''' the values in through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As QueueResults, ByVal itemToClone As QueueResultItem)
        _Parent = parentIn
        _Schema = itemToClone.Schema

        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Name = New MetaString(Me, itemToClone._Name.Schema)
        _Multiplier = New DoubleField(Me, itemToClone._Multiplier.Schema)
        _Present = New BoolDataItem(Me, itemToClone._Present.Schema)
        _Result = New MetaCSV(Me, itemToClone._Result.Schema)
    End Sub

    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' Each field is disposed and then set to Nothing, which also unhooks its WithEvents handler.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed Then
            If disposing Then
                _AttIndex.Dispose()
                _AttIndex = Nothing
                _Name.Dispose()
                _Name = Nothing
                _Multiplier.Dispose()
                _Multiplier = Nothing
                _Present.Dispose()
                _Present = Nothing
                _Result.Dispose()
                _Result = Nothing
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
    ''' parentIn must be a QueueResults, or DirectCast throws. The returned copy belongs to
    ''' parentIn, which is how QueueResults.AddChild moves items under a new owner.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim RetVal As New QueueResultItem(DirectCast(parentIn, QueueResults), Me)
        RetVal.AddChild(Me)
        Return RetVal
    End Function
    ''' <summary>
    ''' Overwrites all five fields from itemIn; there is no child list here, so there is nothing to
    ''' clear.
    ''' </summary>
    Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim typedItem = DirectCast(itemIn, QueueResultItem)
        _AttIndex.CopyFrom(typedItem._AttIndex)
        _Name.CopyFrom(typedItem._Name)
        _Multiplier.CopyFrom(typedItem._Multiplier)
        _Present.CopyFrom(typedItem._Present)
        _Result.CopyFrom(typedItem._Result)
    End Sub

    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim tempNode As XmlNode
        ' The Index and Multiplier fields load through LoadFromXml, while the string, flag and CSV
        ' fields use ReadXml.
        tempNode = xmlNode.SelectSingleNode("@Index")
        If Not tempNode Is Nothing Then
            _AttIndex.LoadFromXml(tempNode)
        End If
        tempNode = xmlNode.SelectSingleNode("Name")
        If Not tempNode Is Nothing Then
            _Name.ReadXml(tempNode)
        End If
        tempNode = xmlNode.SelectSingleNode("Multiplier")
        If Not tempNode Is Nothing Then
            _Multiplier.LoadFromXml(tempNode)
        End If
        tempNode = xmlNode.SelectSingleNode("Present")
        If Not tempNode Is Nothing Then
            _Present.ReadXml(tempNode)
        End If
        tempNode = xmlNode.SelectSingleNode("Result")
        If Not tempNode Is Nothing Then
            _Result.ReadXml(tempNode)
        End If
    End Sub

    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' Checked per item, so one result row can be left out while its siblings and the parent
        ' block are written.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            ' If the index gives 2 and every other value is empty, the output is a ResultItem
            ' element with Index="2" containing empty Name, Multiplier, Present and Result
            ' elements.
            streamWriter.Write("<ResultItem")
            streamWriter.Write(" Index=""")
            streamWriter.Write(_AttIndex.ToXmlValue())
            streamWriter.Write("""")
            streamWriter.WriteLine(">")
            Dim tmpString As String
            tmpString = _Name.GetXmlText()
            ' Empty values are written as self-closing elements, so all four child elements are
            ' always present in permitted output.
            If tmpString = "" Then
                streamWriter.Write("<Name/>")
            Else
                streamWriter.Write("<Name>" & tmpString & "</Name>")
            End If
            tmpString = _Multiplier.ToXmlValue()
            If tmpString = "" Then
                streamWriter.Write("<Multiplier/>")
            Else
                streamWriter.Write("<Multiplier>" & tmpString & "</Multiplier>")
            End If
            tmpString = _Present.WriteXml()
            If tmpString = "" Then
                streamWriter.Write("<Present/>")
            Else
                streamWriter.Write("<Present>" & tmpString & "</Present>")
            End If
            tmpString = _Result.WriteXml()
            If tmpString = "" Then
                streamWriter.Write("<Result/>")
            Else
                streamWriter.Write("<Result>" & tmpString & "</Result>")
            End If
            streamWriter.WriteLine("</ResultItem>")
        End If
    End Sub

    ''' <summary>
    ''' Forwards changes from all five fields with the original sender, so QueueResults can pass
    ''' them on to its own listeners.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Name.DataChangedEvent, _Multiplier.DataChangedEvent, _Present.DataChangedEvent, _Result.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
End Class
End Namespace
