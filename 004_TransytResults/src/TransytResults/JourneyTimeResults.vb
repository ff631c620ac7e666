' Holds one journey-time results block under an ErrorResultsContainer: a results filename, a
' file-present flag and an ordered collection of VissimJourneyTimeResultItem children. Its schema
' element is the parent's "VJourneyTimeResults" child. WriteXml reads state in from an XmlNode and
' rebuilds the item collection, while WriteText streams the same shape back out as XML text, but
' only when PermittedTrafficChecker allows the schema. Merge builds a copy under a new parent by
' calling the cloning constructor and then AddChild, which copies the field values and merges
' every child item. Change events from both fields and the collection are re-raised as this
' object's DataChangedEvent, so listeners higher in the hierarchy see edits to children.
Namespace TransytResults

Public Class JourneyTimeResults
    Implements System.IDisposable
    Implements Core.IModelObject
    Implements IResultsFile

    ''' <summary>
    ''' Set only by the constructors and cleared in Dispose; the typed Parent and the interface
    ''' HierarchyParent both return it.
    ''' </summary>
    Private _Parent As ErrorResultsContainer
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' These three are declared WithEvents so that DataChangedHandler can subscribe to their change
    ''' events.
    ''' </summary>
    Private WithEvents _ResultsFilename As Framework.DataModel.Types.MetaString
    Private WithEvents _FilePresent As DataTypes.BoolDataItem
    Private WithEvents _ResultItems As Core.DataCollection(Of VissimJourneyTimeResultItem)

    ' Event raised when values are changed within this object or its children.
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Public Overloads ReadOnly Property Parent() As ErrorResultsContainer
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Implemented privately, so the parent is seen as an IModelObject only through IHierarchyNode,
    ''' while the public Parent keeps the concrete type.
    ''' </summary>
    Private ReadOnly Property HierarchyParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
        Get
            Return _Schema
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property ResultsFilename() As Framework.DataModel.Types.MetaString Implements IResultsFile.ResultsFilename
        Get
            Return _ResultsFilename
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property FilePresent() As DataTypes.BoolDataItem Implements IResultsFile.FilePresent
        Get
            Return _FilePresent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same collection as ResultItems, but as read-only enumeration of IResultItem for
    ''' IResultsFile consumers.
    ''' </summary>
    Private ReadOnly Property ResultItem() As Core.ISchemaEnumerable(Of IResultItem) Implements IResultsFile.ResultItem
        Get
            Return _ResultItems
        End Get
    End Property

    '' <summary>
    '' The list of ResultItems (Name and Value pairs)
    '' </summary>
    <Core.CollectionItem(True, True)> Public ReadOnly Property ResultItems() As Core.ISortableList(Of VissimJourneyTimeResultItem)
        Get
            Return _ResultItems
        End Get
    End Property

    Public Sub New(ByVal parentIn As ErrorResultsContainer)
        Call Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The parent must be non-null and have a schema, because the schema lookup goes through it.
    ''' The item collection always starts empty, so SetDefaults only affects the two scalar fields.
    ''' </summary>
    Public Sub New(ByVal parentIn As ErrorResultsContainer, ByVal SetDefaults As Boolean)

        _Parent = parentIn

        _Schema = _Parent.Schema.Children("VJourneyTimeResults")
        _ResultsFilename = New Framework.DataModel.Types.MetaString(Me, "ResultsFilename")
        _FilePresent = New DataTypes.BoolDataItem(Me, "FilePresent")
        _ResultItems = New Core.DataCollection(Of VissimJourneyTimeResultItem)(Me, "ResultItem")

        If SetDefaults = True Then
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ResultsFilename)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FilePresent)
        End If

    End Sub

    ''' <summary>
    ''' Only schema elements are taken from itemToClone, not values; Merge follows this with
    ''' AddChild to copy the data.
    ''' </summary>
    Public Sub New(ByVal parentIn As ErrorResultsContainer, ByVal itemToClone As JourneyTimeResults)

        _Parent = parentIn

        _Schema = itemToClone.Schema
        _ResultsFilename = New Framework.DataModel.Types.MetaString(Me, itemToClone._ResultsFilename.Schema)
        _FilePresent = New DataTypes.BoolDataItem(Me, itemToClone._FilePresent.Schema)
        _ResultItems = New Core.DataCollection(Of VissimJourneyTimeResultItem)(Me, itemToClone._ResultItems.Schema)
    End Sub

    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return Me._IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' A second call does nothing. Afterwards every field is Nothing, so the object must not be
    ''' used again.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposeManagedResources As Boolean)
        If Not Me._IsDisposed Then
            If disposeManagedResources Then
                ' MEMBER AUTO DISPOSE BLOCK START

                _ResultsFilename.Dispose()
                _ResultsFilename = Nothing

                _FilePresent.Dispose()
                _FilePresent = Nothing

                ' Each child is disposed before the collection is cleared, so the children release
                ' their own fields too.
                For Each dataItem In _ResultItems
                    dataItem.Dispose()
                Next
                Call _ResultItems.Clear()
                _ResultItems = Nothing

                Me._Parent = Nothing

                ' MEMBER AUTO DISPOSE BLOCK FINISH
            End If

            ' Release unmanaged resources here (alway release unmanaged resources even during finalization
            ' from the Finalize method).
        End If
        ' Set outside the test, so Dispose(False) also marks the object disposed.
        Me._IsDisposed = True
    End Sub

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' CType throws if newParent is not an ErrorResultsContainer.
        Dim cloneItem As JourneyTimeResults = New JourneyTimeResults(CType(newParent, ErrorResultsContainer), Me)
        Call cloneItem.AddChild(Me)
        Return cloneItem
    End Function

    ''' <summary>
    ''' Replaces rather than appends: a source with 3 items leaves exactly 3 here, whatever was held
    ''' before. Each child is merged so that its copy has this object as parent.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceItem As JourneyTimeResults = CType(source, JourneyTimeResults)
        _ResultsFilename.CopyFrom(sourceItem._ResultsFilename)
        _FilePresent.CopyFrom(sourceItem._FilePresent)
        Call _ResultItems.Clear()
        For Each childItem As VissimJourneyTimeResultItem In sourceItem._ResultItems
            Call _ResultItems.Add(CType(childItem.Merge(Me), VissimJourneyTimeResultItem))
        Next
    End Sub

    ''' <summary>
    ''' A missing ResultsFilename or FilePresent node leaves that field unchanged. The items,
    ''' however, are always cleared, so a node with no ResultItem elements empties the collection.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        Dim nodeResultsFilename As System.Xml.XmlNode = xmlNode.SelectSingleNode("ResultsFilename")
        If IsNothing(nodeResultsFilename) = False Then
            _ResultsFilename.ReadXml(nodeResultsFilename)
        End If
        Dim nodeFilePresent As System.Xml.XmlNode = xmlNode.SelectSingleNode("FilePresent")
        If IsNothing(nodeFilePresent) = False Then
            _FilePresent.ReadXml(nodeFilePresent)
        End If

        Call _ResultItems.Clear()
        For Each nodeResultItem As System.Xml.XmlNode In xmlNode.SelectNodes("ResultItem")
            ' Created without defaults, so only values present in the XML are set on the new item.
            Dim tempResultItem As VissimJourneyTimeResultItem = New VissimJourneyTimeResultItem(Me, False)
            Call tempResultItem.WriteXml(nodeResultItem)
            Call _ResultItems.Add(tempResultItem)
        Next
    End Sub

    ''<summary>
    ''Writes this object and its child objects to the Xml text stream.
    ''</summary>
    ''<param name="streamWriter">The stream to write the Xml text to.</param>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' When not permitted, the whole element, children included, is left out of the stream.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = True Then

            ' Write the file header
            Call streamWriter.WriteLine("<VJourneyTimeResults>")

            Dim tempString As String = _ResultsFilename.GetXmlText()
            ' An empty value is written as a self-closing element. Fields use Write, so they share
            ' one line after the header.
            If tempString = "" Then
                Call streamWriter.Write("<ResultsFilename/>")
            Else
                Call streamWriter.Write("<ResultsFilename>" & tempString & "</ResultsFilename>")
            End If
            tempString = _FilePresent.WriteXml()
            If tempString = "" Then
                Call streamWriter.Write("<FilePresent/>")
            Else
                Call streamWriter.Write("<FilePresent>" & tempString & "</FilePresent>")
            End If

            ' Each child applies its own permission check and may write nothing.
            For Each childItem In _ResultItems
                childItem.WriteText(streamWriter)
            Next

            ' Write the file footer
            Call streamWriter.WriteLine("</VJourneyTimeResults>")
        End If
    End Sub

    ' Handles any change in values within this object or its children.
    Private Sub DataChangedHandler(ByVal sender As Core.IHierarchyNode, ByVal eventData As Core.IDataChangeArgs) Handles _ResultsFilename.DataChangedEvent, _FilePresent.DataChangedEvent, _ResultItems.DataChangedEvent
        ' The original sender is passed on unchanged, so listeners can tell which node changed.
        RaiseEvent DataChangedEvent(sender, eventData)
    End Sub

End Class

End Namespace
