' Holds the two true/false report options for the collections part of a report section and keeps
' them linked into the model tree. A ReportSectionSettings parent builds it in one of two ways:
' fresh from the schema, or as a copy without values that Merge then fills through AddChild.
' WriteXml loads values from matching child XML nodes, and WriteText emits them as a
' ReportCollections element. A change in either item is raised again as this object's own
' DataChangedEvent.
Option Explicit On
Option Strict On
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities

Namespace TransytResults
Public Class ReportCollectionsSection
    Implements IModelObject
    Implements IDisposable

    ''' <summary>
    ''' Raised whenever either owned item reports a change; the source argument is the item, not
    ''' this section, so listeners can tell which option changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private ReadOnly schema_ As SchemaElement

    ''' <summary>
    ''' WithEvents lets InputValueChanged handle this item's changes; assigning Nothing to the field
    ''' in Dispose also unhooks that handler.
    ''' </summary>
    Private WithEvents _Collections As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property Collections As BoolDataItem
        Get
            Return _Collections
        End Get
    End Property

    Private WithEvents _IncludeNonCollectionItems As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property IncludeNonCollectionItems As BoolDataItem
        Get
            Return _IncludeNonCollectionItems
        End Get
    End Property

    Public Sub New(ByVal parentIn As ReportSectionSettings)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parent_ must be set before schema_, because the schema lookup goes through Parent. Pass
    ''' False for SetDefaults to skip InitializeFieldValue on both items.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSectionSettings, ByVal SetDefaults As Boolean)
        parent_ = parentIn
        ' The section's schema element is the parent's child named ReportCollections, the same
        ' name WriteText uses as the wrapper tag.
        schema_ = Me.Parent.Schema.Children("ReportCollections")
        _Collections = New BoolDataItem(Me, "Collections")
        _IncludeNonCollectionItems = New BoolDataItem(Me, "IncludeNonCollectionItems")
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Collections)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeNonCollectionItems)
        End If
    End Sub

    ''' <summary>
    ''' Copy constructor used by Merge: it reuses the source's schemas but copies no values and
    ''' applies no defaults, so the items hold nothing until AddChild runs.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSectionSettings, ByVal itemToClone As ReportCollectionsSection)
        parent_ = parentIn
        schema_ = itemToClone.Schema
        _Collections = New BoolDataItem(Me, itemToClone._Collections.Schema)
        _IncludeNonCollectionItems = New BoolDataItem(Me, itemToClone._IncludeNonCollectionItems.Schema)
    End Sub

    Private bIsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return bIsDisposed
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)
        ' A second call does nothing, so the items are not disposed twice and the Nothing fields
        ' set below are never dereferenced.
        If bIsDisposed Then Exit Sub
        ' With bDisposing False only the flag is set; the items and the parent link are left
        ' alone.
        If bDisposing Then
            _Collections.Dispose()
            _Collections = Nothing
            _IncludeNonCollectionItems.Dispose()
            _IncludeNonCollectionItems = Nothing
            parent_ = Nothing
        End If
        bIsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Private parent_ As ReportSectionSettings
    Public ReadOnly Property Parent As ReportSectionSettings
        Get
            Return parent_
        End Get
    End Property

    Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return parent_
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
        Get
            Return schema_
        End Get
    End Property

    ''' <summary>
    ''' newParent must be a ReportSectionSettings, or CType throws InvalidCastException. The result is a
    ''' new object under newParent that carries this object's values, and this object is left in
    ''' place.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParent_ As ReportSectionSettings = CType(newParent, ReportSectionSettings)
        Dim returnObj As New ReportCollectionsSection(newParent_, Me)
        returnObj.AddChild(Me)
        Return returnObj
    End Function

    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' CType throws InvalidCastException unless source is a ReportCollectionsSection; each item
        ' then copies from its counterpart in source.
        Dim typedSource = CType(source, ReportCollectionsSection)
        _Collections.CopyFrom(typedSource._Collections)
        _IncludeNonCollectionItems.CopyFrom(typedSource._IncludeNonCollectionItems)
    End Sub

    Public Sub WriteXml(ByVal ParentNode As XmlNode) Implements IModelObject.WriteXml
        Dim childNode As XmlNode
        ' Each item reads only when its child node is present, so an absent node leaves that
        ' item's current value, default or not, untouched.
        childNode = ParentNode.SelectSingleNode("Collections")
        If childNode IsNot Nothing Then _Collections.ReadXml(childNode)
        childNode = ParentNode.SelectSingleNode("IncludeNonCollectionItems")
        If childNode IsNot Nothing Then _IncludeNonCollectionItems.ReadXml(childNode)
    End Sub

    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' Nothing at all is written when the checker rejects this schema, not even an empty
        ' ReportCollections element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schema_) Then
            Dim valueString As String
            streamWriter.WriteLine("<ReportCollections>")
            valueString = _Collections.WriteXml()
            ' An empty value string gives a self-closing tag, so no value appears as
            ' <Collections/>, while any other string v is written as <Collections>v</Collections>.
            ' Item tags use Write without a line break, so both share the line ending in
            ' </ReportCollections>.
            If valueString = "" Then
                streamWriter.Write("<Collections/>")
            Else
                streamWriter.Write("<Collections>" & valueString & "</Collections>")
            End If
            valueString = _IncludeNonCollectionItems.WriteXml()
            If valueString = "" Then
                streamWriter.Write("<IncludeNonCollectionItems/>")
            Else
                streamWriter.Write("<IncludeNonCollectionItems>" & valueString & "</IncludeNonCollectionItems>")
            End If
            streamWriter.WriteLine("</ReportCollections>")
        End If
    End Sub

    ''' <summary>
    ''' Forwards changes from both items, passing the original source and arguments on unchanged.
    ''' </summary>
    Private Sub InputValueChanged(source As IHierarchyNode, e As IDataChangeArgs) Handles _Collections.DataChangedEvent, _IncludeNonCollectionItems.DataChangedEvent
        RaiseEvent DataChangedEvent(source, e)
    End Sub

End Class
End Namespace
