Namespace TransytResults
''' <summary>
''' How items are sorted and grouped in lists and outlines.
''' </summary>
Public Class SortingOptions
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As OptionsSection
    Public ReadOnly Property Parent As OptionsSection
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SortingDirection As SortingDirectionSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SortingType As SortingTypeSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IgnorePrefixesWhenSorting As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkGrouping As LinkGroupingSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceGrouping As SourceGroupingSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DataSetGrouping As DemandSetSortingSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ShowNamesInsteadOfIDs As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseColourForDataSets As DataTypes.BoolDataItem

    Public Sub New(ByVal parentIn As OptionsSection)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Sorting" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Sorting")
        _SortingDirection = New SortingDirectionSetting(Me, "SortingDirection")
        _SortingType = New SortingTypeSetting(Me, "SortingType")
        _IgnorePrefixesWhenSorting = New DataTypes.BoolDataItem(Me, "IgnorePrefixesWhenSorting")
        _LinkGrouping = New LinkGroupingSetting(Me, "LinkGrouping")
        _SourceGrouping = New SourceGroupingSetting(Me, "SourceGrouping")
        _DataSetGrouping = New DemandSetSortingSetting(Me, "DataSetGrouping")
        _ShowNamesInsteadOfIDs = New DataTypes.BoolDataItem(Me, "ShowNamesInsteadOfIDs")
        _UseColourForDataSets = New DataTypes.BoolDataItem(Me, "UseColourForDataSets")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SortingDirection)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SortingType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IgnorePrefixesWhenSorting)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkGrouping)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceGrouping)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DataSetGrouping)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowNamesInsteadOfIDs)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseColourForDataSets)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection, ByVal itemToClone As SortingOptions)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _SortingDirection = New SortingDirectionSetting(Me, itemToClone._SortingDirection.Schema)
        _SortingType = New SortingTypeSetting(Me, itemToClone._SortingType.Schema)
        _IgnorePrefixesWhenSorting = New DataTypes.BoolDataItem(Me, itemToClone._IgnorePrefixesWhenSorting.Schema)
        _LinkGrouping = New LinkGroupingSetting(Me, itemToClone._LinkGrouping.Schema)
        _SourceGrouping = New SourceGroupingSetting(Me, itemToClone._SourceGrouping.Schema)
        _DataSetGrouping = New DemandSetSortingSetting(Me, itemToClone._DataSetGrouping.Schema)
        _ShowNamesInsteadOfIDs = New DataTypes.BoolDataItem(Me, itemToClone._ShowNamesInsteadOfIDs.Schema)
        _UseColourForDataSets = New DataTypes.BoolDataItem(Me, itemToClone._UseColourForDataSets.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_SortingDirection, _SortingType, _IgnorePrefixesWhenSorting, _LinkGrouping, _SourceGrouping, _DataSetGrouping, _ShowNamesInsteadOfIDs, _UseColourForDataSets}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"SortingDirection", "SortingType", "IgnorePrefixesWhenSorting", "LinkGrouping", "SourceGrouping", "DataSetGrouping", "ShowNamesInsteadOfIDs", "UseColourForDataSets"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneObject As New SortingOptions(DirectCast(parentNode, OptionsSection), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a SortingOptions, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As SortingOptions = DirectCast(dataNode, SortingOptions)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Sorting element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Sorting>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Sorting>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
