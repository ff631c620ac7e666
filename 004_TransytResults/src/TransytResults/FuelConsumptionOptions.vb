' Holds the FuelConsumption options of a network: a mean weight and a proportion for each of seven
' vehicle classes, all as doubles, plus a list of FuelParameters items. The fourteen doubles are
' handled through the parallel Leaves and LeafNames arrays, while the list sits in a WithEvents
' DataCollection whose changes reach OnChildDataChanged through a Handles clause instead of
' AddHandler. Both routes raise this object's DataChangedEvent with the original sender. Merge,
' AddChild, WriteXml and WriteText each deal with the scalar values first and the list second, and
' they rebuild the list rather than merging it item by item. Dispose removes the handlers,
' disposes the list's items, and drops both the list and the parent.
Namespace TransytResults
''' <summary>
''' The mean weight and proportion of each vehicle class, and the fuel parameters.
''' </summary>
Public Class FuelConsumptionOptions
    Implements IDisposable, Core.IModelObject

    ''' <summary>
    ''' Raised only from OnChildDataChanged, for changes from any scalar value or from the
    ''' FuelParameters collection.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set to Nothing by Dispose, after which both Parent properties return Nothing.
    ''' </summary>
    Private _Parent As NetworkOptionsSection
    Public ReadOnly Property Parent As NetworkOptionsSection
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
    Public ReadOnly Property MeanWeightCarPetrol As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanWeightCarDiesel As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanWeightLGVPetrol As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanWeightLGVDiesel As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanWeightOGV1 As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanWeightOGV2 As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanWeightPSV As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProportionCarPetrol As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProportionCarDiesel As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProportionLGVPetrol As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProportionLGVDiesel As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProportionOGV1 As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProportionOGV2 As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProportionPSV As DataTypes.DoubleField
    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged follow whichever collection this
    ''' field holds; assigning a new value moves that link to the new collection.
    ''' </summary>
    Private WithEvents _FuelParameterss As Core.DataCollection(Of FuelParameters)
    ''' <summary>
    ''' Returns the collection held by the field, typed as the interface; after Dispose it returns
    ''' Nothing.
    ''' </summary>
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property FuelParameterss As Core.ISortableList(Of FuelParameters)
        Get
            Return _FuelParameterss
        End Get
    End Property

    Public Sub New(ByVal parentIn As NetworkOptionsSection)
        ' Delegates with SetDefaults True, so the scalar values get their initial values.
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "FuelConsumption" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("FuelConsumption")
        _MeanWeightCarPetrol = New DataTypes.DoubleField(Me, "MeanWeightCarPetrol")
        _MeanWeightCarDiesel = New DataTypes.DoubleField(Me, "MeanWeightCarDiesel")
        _MeanWeightLGVPetrol = New DataTypes.DoubleField(Me, "MeanWeightLGVPetrol")
        _MeanWeightLGVDiesel = New DataTypes.DoubleField(Me, "MeanWeightLGVDiesel")
        _MeanWeightOGV1 = New DataTypes.DoubleField(Me, "MeanWeightOGV1")
        _MeanWeightOGV2 = New DataTypes.DoubleField(Me, "MeanWeightOGV2")
        _MeanWeightPSV = New DataTypes.DoubleField(Me, "MeanWeightPSV")
        _ProportionCarPetrol = New DataTypes.DoubleField(Me, "ProportionCarPetrol")
        _ProportionCarDiesel = New DataTypes.DoubleField(Me, "ProportionCarDiesel")
        _ProportionLGVPetrol = New DataTypes.DoubleField(Me, "ProportionLGVPetrol")
        _ProportionLGVDiesel = New DataTypes.DoubleField(Me, "ProportionLGVDiesel")
        _ProportionOGV1 = New DataTypes.DoubleField(Me, "ProportionOGV1")
        _ProportionOGV2 = New DataTypes.DoubleField(Me, "ProportionOGV2")
        _ProportionPSV = New DataTypes.DoubleField(Me, "ProportionPSV")
        ' The list starts empty and the defaults below leave it alone; items arrive only through
        ' AddChild, WriteXml or callers of FuelParameterss.
        _FuelParameterss = New Core.DataCollection(Of FuelParameters)(Me, "FuelParameters")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanWeightCarPetrol)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanWeightCarDiesel)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanWeightLGVPetrol)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanWeightLGVDiesel)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanWeightOGV1)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanWeightOGV2)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanWeightPSV)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionCarPetrol)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionCarDiesel)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionLGVPetrol)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionLGVDiesel)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionOGV1)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionOGV2)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProportionPSV)
        End If
        ' The collection is not in Leaves, so only the scalars are hooked here; collection events
        ' arrive through the Handles clause instead.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal itemToClone As FuelConsumptionOptions)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _MeanWeightCarPetrol = New DataTypes.DoubleField(Me, itemToClone._MeanWeightCarPetrol.Schema)
        _MeanWeightCarDiesel = New DataTypes.DoubleField(Me, itemToClone._MeanWeightCarDiesel.Schema)
        _MeanWeightLGVPetrol = New DataTypes.DoubleField(Me, itemToClone._MeanWeightLGVPetrol.Schema)
        _MeanWeightLGVDiesel = New DataTypes.DoubleField(Me, itemToClone._MeanWeightLGVDiesel.Schema)
        _MeanWeightOGV1 = New DataTypes.DoubleField(Me, itemToClone._MeanWeightOGV1.Schema)
        _MeanWeightOGV2 = New DataTypes.DoubleField(Me, itemToClone._MeanWeightOGV2.Schema)
        _MeanWeightPSV = New DataTypes.DoubleField(Me, itemToClone._MeanWeightPSV.Schema)
        _ProportionCarPetrol = New DataTypes.DoubleField(Me, itemToClone._ProportionCarPetrol.Schema)
        _ProportionCarDiesel = New DataTypes.DoubleField(Me, itemToClone._ProportionCarDiesel.Schema)
        _ProportionLGVPetrol = New DataTypes.DoubleField(Me, itemToClone._ProportionLGVPetrol.Schema)
        _ProportionLGVDiesel = New DataTypes.DoubleField(Me, itemToClone._ProportionLGVDiesel.Schema)
        _ProportionOGV1 = New DataTypes.DoubleField(Me, itemToClone._ProportionOGV1.Schema)
        _ProportionOGV2 = New DataTypes.DoubleField(Me, itemToClone._ProportionOGV2.Schema)
        _ProportionPSV = New DataTypes.DoubleField(Me, itemToClone._ProportionPSV.Schema)
        ' Creates an empty collection that shares the source's schema; AddChild then fills it with
        ' merged copies of the source's items.
        _FuelParameterss = New Core.DataCollection(Of FuelParameters)(Me, itemToClone._FuelParameterss.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Covers the fourteen scalar values only, in the order of LeafNames; each method handles
        ' the FuelParameters list on its own.
        Return New Core.IXmlTextSerializable() {_MeanWeightCarPetrol, _MeanWeightCarDiesel, _MeanWeightLGVPetrol, _MeanWeightLGVDiesel, _MeanWeightOGV1, _MeanWeightOGV2, _MeanWeightPSV, _ProportionCarPetrol, _ProportionCarDiesel, _ProportionLGVPetrol, _ProportionLGVDiesel, _ProportionOGV1, _ProportionOGV2, _ProportionPSV}
    End Function
    ''' <summary>
    ''' Each name serves as both the XPath read in WriteXml and the element name written in
    ''' WriteText, and none of them is an attribute.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"MeanWeightCarPetrol", "MeanWeightCarDiesel", "MeanWeightLGVPetrol", "MeanWeightLGVDiesel", "MeanWeightOGV1", "MeanWeightOGV2", "MeanWeightPSV", "ProportionCarPetrol", "ProportionCarDiesel", "ProportionLGVPetrol", "ProportionLGVDiesel", "ProportionOGV1", "ProportionOGV2", "ProportionPSV"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard also stops a second call from enumerating _FuelParameterss after it has been
        ' set to Nothing.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            ' Items are disposed before Clear, while the list still holds them.
            For Each childItem As FuelParameters In _FuelParameterss
                childItem.Dispose()
            Next
            FuelParameterss.Clear()
            ' Assigning Nothing to the WithEvents field also removes the Handles link from the old
            ' collection.
            _FuelParameterss = Nothing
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
        ' parentNode must be a NetworkOptionsSection; any other type makes DirectCast throw
        ' InvalidCastException.
        Dim cloneObject As New FuelConsumptionOptions(DirectCast(parentNode, NetworkOptionsSection), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a FuelConsumptionOptions, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As FuelConsumptionOptions = DirectCast(dataNode, FuelConsumptionOptions)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Values are paired by position in the two Leaves arrays, and each item copies its
            ' value from its counterpart.
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        ' Clearing first makes the result a copy of the source's list rather than a union: with
        ' two items here and three in the source, three remain.
        FuelParameterss.Clear()
        For Each childItem As FuelParameters In dataToClone._FuelParameterss
            ' Each item is merged with Me as its new parent, so the copies belong to this object
            ' and not to the source.
            _FuelParameterss.Add(DirectCast(childItem.Merge(Me), FuelParameters))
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
        ' The list is rebuilt from the elements found, so with no FuelParameters elements it ends
        ' empty, whereas an absent scalar keeps its value.
        FuelParameterss.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("FuelParameters")
            ' SetDefaults is False because the next line loads the item's values from childNode.
            Dim childItem As New FuelParameters(Me, False)
            childItem.WriteXml(childNode)
            ' Items are added after loading, in the document order of the FuelParameters elements.
            _FuelParameterss.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the FuelConsumption element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When this returns False nothing is written at all, the FuelParameters items included.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        ' This element has no attributes, so every LeafNames entry is written as a child element.
        writer.WriteLine("<FuelConsumption>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                ' For example, empty ProportionPSV text gives <ProportionPSV/>, while 0.02 gives
                ' <ProportionPSV>0.02</ProportionPSV>.
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' Items come after the scalar elements and inside FuelConsumption, in list order, and each
        ' one writes its own element.
        For Each childItem As FuelParameters In _FuelParameterss
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</FuelConsumption>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _FuelParameterss.DataChangedEvent
        ' Reached by two routes: AddHandler for the scalar items and the Handles clause for the
        ' collection.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
