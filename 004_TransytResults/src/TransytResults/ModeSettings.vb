' Holds a data file's operating-mode settings as four child data items (three Boolean flags and
' one integer count) under the "Mode" schema element of its parent. The constructors create the
' items. Their values come from defaults, from XML through WriteXml, or from another instance
' through Merge and AddChild. WriteText writes them out as a <Mode> element. Change events from
' every child are passed upward through DataChangedEvent, and Dispose releases the children and
' the parent link, leaving the item fields as Nothing.
Option Explicit On 

Imports TRANSYTDataModel.TRANSYTData
Imports System.Xml
Imports System.IO

Namespace TransytResults
Public Class ModeSettings
    Implements IDisposable, Core.IModelObject, BendContracts.IOperatingMode

    ''' <summary>
    ''' Raised once for each change to any child item; subscribers receive the child item as sender,
    ''' not this object.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by every constructor and cleared by Dispose, so Parent and the interface Parent both
    ''' return Nothing after disposal.
    ''' </summary>
    Private parentItem As TRANSYTDataModel.TRANSYTData.TRANSYTDATA

    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
        Get
            Return parentItem
        End Get
    End Property

    Private ReadOnly Property ParentObject() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentItem
        End Get
    End Property

    ''' <summary>
    ''' Fixed at construction: either looked up as the parent schema's "Mode" child or shared with
    ''' the instance being cloned.
    ''' </summary>
    Private ReadOnly modeSchema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return modeSchema
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so ChildDataChanged is attached automatically; assigning a new item to
    ''' the field moves the handler to it, and setting it to Nothing detaches it.
    ''' </summary>
    Private WithEvents _AdvancedMode As DataTypes.BoolDataItem
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property AdvancedMode() As DataTypes.BoolDataItem Implements BendContracts.IOperatingMode.AdvancedMode
        Get
            Return _AdvancedMode
        End Get
    End Property

    Private WithEvents _StudentVersion As DataTypes.BoolDataItem
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property StudentVersion() As DataTypes.BoolDataItem Implements BendContracts.IOperatingMode.StudentVersion
        Get
            Return _StudentVersion
        End Get
    End Property

    Private WithEvents _UseClearanceAndAmberTimes As DataTypes.BoolDataItem
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property UseClearanceAndAmberTimes() As DataTypes.BoolDataItem
        Get
            Return _UseClearanceAndAmberTimes
        End Get
    End Property

    Private WithEvents _FileChangedForDemoRunsCount As DataTypes.IntNode
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property FileChangedForDemoRunsCount() As DataTypes.IntNode Implements BendContracts.IOperatingMode.FileChangedForDemoRunsCount
        Get
            Return _FileChangedForDemoRunsCount
        End Get
    End Property

    ''' <summary>
    ''' Same as passing True, so every item starts with its initialised value.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Requires the parent's schema to have a "Mode" child. With SetDefaults False,
    ''' InitializeFieldValue is skipped and each item keeps whatever state its own constructor gives
    ''' it.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal SetDefaults As Boolean)
        ' Initialise child items
        parentItem = parentIn
        modeSchema = parentItem.Schema.Children("Mode")

        _AdvancedMode = New DataTypes.BoolDataItem(Me, "AdvancedMode")
        _StudentVersion = New DataTypes.BoolDataItem(Me, "StudentVersion")
        _UseClearanceAndAmberTimes = New DataTypes.BoolDataItem(Me, "UseClearanceAndAmberTimes")
        _FileChangedForDemoRunsCount = New DataTypes.IntNode(Me, "FileChangedForDemoRunsCount")
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdvancedMode)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StudentVersion)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseClearanceAndAmberTimes)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FileChangedForDemoRunsCount)
        End If
    End Sub

    ''' <summary>
    ''' Builds new items from the source's schemas only; no values are copied here, which is why
    ''' Merge calls AddChild straight after. The source must not be disposed, since its item fields
    ''' would then be Nothing.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal itemToClone As ModeSettings)
        parentItem = parentIn
        modeSchema = itemToClone.Schema
        _AdvancedMode = New DataTypes.BoolDataItem(Me, itemToClone._AdvancedMode.Schema)
        _StudentVersion = New DataTypes.BoolDataItem(Me, itemToClone._StudentVersion.Schema)
        _UseClearanceAndAmberTimes = New DataTypes.BoolDataItem(Me, itemToClone._UseClearanceAndAmberTimes.Schema)
        _FileChangedForDemoRunsCount = New DataTypes.IntNode(Me, itemToClone._FileChangedForDemoRunsCount.Schema)
    End Sub

    ''' <summary>
    ''' One handler serves all four items, so a change to any of them is relayed unchanged to this
    ''' object's listeners.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _AdvancedMode.DataChangedEvent, _StudentVersion.DataChangedEvent, _UseClearanceAndAmberTimes.DataChangedEvent, _FileChangedForDemoRunsCount.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

    ' IDisposable
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property
    'IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes a repeated Dispose do nothing instead of calling Dispose on children that
        ' are already Nothing.
        If Not Me.disposedValue Then
            If disposing Then
                _AdvancedMode.Dispose()
                _AdvancedMode = Nothing
                _StudentVersion.Dispose()
                _StudentVersion = Nothing
                _UseClearanceAndAmberTimes.Dispose()
                _UseClearanceAndAmberTimes = Nothing
                _FileChangedForDemoRunsCount.Dispose()
                _FileChangedForDemoRunsCount = Nothing
                parentItem = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private disposedValue As Boolean

    ''' <summary>
    ''' Produces a copy attached to newParentObject, which must be a TRANSYTDATA or the CType fails.
    ''' The schemas come from the clone constructor and the values from AddChild(Me), so the result
    ''' matches this object but is owned by the new parent.
    ''' </summary>
    Public Function Merge(ByVal newParentObject As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim newParent As TRANSYTDataModel.TRANSYTData.TRANSYTDATA = CType(newParentObject, TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        Dim clonedObject As New ModeSettings(newParent, Me)
        clonedObject.AddChild(Me)
        Return clonedObject
    End Function

    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Throws if source is not a ModeSettings. Values are copied item by item into this
        ' object's existing items, so its schema and event wiring stay the same.
        Dim itemToCopyFrom As ModeSettings = CType(source, ModeSettings)
        _AdvancedMode.CopyFrom(itemToCopyFrom._AdvancedMode)
        _StudentVersion.CopyFrom(itemToCopyFrom._StudentVersion)
        _UseClearanceAndAmberTimes.CopyFrom(itemToCopyFrom._UseClearanceAndAmberTimes)
        _FileChangedForDemoRunsCount.CopyFrom(itemToCopyFrom._FileChangedForDemoRunsCount)
    End Sub

    ''' <summary>
    ''' Loads values from the named child elements of parentNode. Any element that is absent leaves
    ''' that item's current value as it was, so a partial node only updates the settings it
    ''' contains.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim childNode As XmlNode

        childNode = parentNode.SelectSingleNode("AdvancedMode")
        If Not childNode Is Nothing Then
            _AdvancedMode.ReadXml(childNode)
        End If
        childNode = parentNode.SelectSingleNode("StudentVersion")
        If Not childNode Is Nothing Then
            _StudentVersion.ReadXml(childNode)
        End If
        childNode = parentNode.SelectSingleNode("UseClearanceAndAmberTimes")
        If Not childNode Is Nothing Then
            _UseClearanceAndAmberTimes.ReadXml(childNode)
        End If
        childNode = parentNode.SelectSingleNode("FileChangedForDemoRunsCount")
        If Not childNode Is Nothing Then
            ' The integer item is loaded through LoadFromXml, while the Boolean items use ReadXml.
            _FileChangedForDemoRunsCount.LoadFromXml(childNode)
        End If
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
        Dim strText As String
        ' If the checker rejects this schema, nothing is written at all, not even an empty <Mode>
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, modeSchema) Then
            ' Only the opening tag ends with a newline. The child elements are written with Write,
            ' so all four, followed by </Mode>, end up on one line.
            writer.WriteLine("<Mode>")
            strText = _AdvancedMode.WriteXml()
            If strText = "" Then
                writer.Write("<AdvancedMode/>") 'Outputs an empty tag
            Else
                ' The item's text is placed between the tags as it is returned; for example, a
                ' returned text of "1" gives <AdvancedMode>1</AdvancedMode>.
                writer.Write("<AdvancedMode>" + strText + "</AdvancedMode>")
            End If
            strText = _StudentVersion.WriteXml()
            If strText = "" Then
                writer.Write("<StudentVersion/>") 'Outputs an empty tag
            Else
                writer.Write("<StudentVersion>" + strText + "</StudentVersion>")
            End If
            strText = _UseClearanceAndAmberTimes.WriteXml()
            If strText = "" Then
                writer.Write("<UseClearanceAndAmberTimes/>") 'Outputs an empty tag
            Else
                writer.Write("<UseClearanceAndAmberTimes>" + strText + "</UseClearanceAndAmberTimes>")
            End If
            ' The integer item is serialised through SaveToXml, and the same empty-versus-wrapped
            ' rule applies.
            strText = _FileChangedForDemoRunsCount.SaveToXml()
            If strText = "" Then
                writer.Write("<FileChangedForDemoRunsCount/>") 'Outputs an empty tag
            Else
                writer.Write("<FileChangedForDemoRunsCount>" + strText + "</FileChangedForDemoRunsCount>")
            End If
            writer.WriteLine("</Mode>")
        End If
    End Sub

End Class
End Namespace
