' Holds the optimisation settings of a network's options section: four directly owned data items
' plus a nested advanced-options object, each tied to a schema element. Objects are built either
' fresh from the parent's schema or as a structural copy of another instance, and Merge pairs that
' copy with AddChild so that values are copied too. WriteXml loads values from an XML node, and
' WriteText emits the matching element names as XML text. Change events from every child are
' forwarded upward through one handler, and Dispose releases the children and the parent link.
Imports System.Xml
Imports System.IO
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TransytResults
Namespace TRANSYTDataModel.TRANSYTData
Public Class OptimisationOptions
Implements IModelObject, IDisposable


    ''' <summary>
    ''' Raised only by DataChanged_Handler, so listeners on this object hear about changes in any of
    ''' its five children.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler _
         Implements IHierarchyNode.DataChangedEvent

    'Parent object
    Private _Parent As NetworkOptionsSection
    Public ReadOnly Property Parent() As NetworkOptionsSection
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface implementation, so callers using IHierarchyNode get the same parent as
    ''' the strongly typed public Parent property.
    ''' </summary>
    Private ReadOnly Property __IParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return SchemaObject
        End Get
    End Property
    ''' <summary>
    ''' ReadOnly, so it can be assigned only in the constructors: from the parent's schema in one
    ''' and from the cloned item's schema in the other.
    ''' </summary>
    ReadOnly SchemaObject As SchemaElement

    Private WithEvents _EnableOptimisation As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property EnableOptimisation() As BoolDataItem
        Get
            Return _EnableOptimisation
        End Get
    End Property
    Private WithEvents _AutoRedistribute As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property AutoRedistribute() As BoolDataItem
        Get
            Return _AutoRedistribute
        End Get
    End Property
    Private WithEvents _OptimisationLevel As OptimisationLevelSetting
    <CollectionItem(True, False)> _
    Public ReadOnly Property OptimisationLevel() As OptimisationLevelSetting
        Get
            Return _OptimisationLevel
        End Get
    End Property
    Private WithEvents _EnableOutProfileAccuracy As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property EnableOutProfileAccuracy() As BoolDataItem
        Get
            Return _EnableOutProfileAccuracy
        End Get
    End Property
    Private WithEvents _Advanced As OptimisationOptionsAdvanced
    <CollectionItem(True, False)> _
    Public ReadOnly Property Advanced() As OptimisationOptionsAdvanced
        Get
            Return _Advanced
        End Get
    End Property

    ''' <summary>
    ''' Create a new OptimisationOptions object
    ''' </summary>
    ''' <param name="parentIn">The parent object that this OptimisationOptions will belong to</param>
    Public Sub New(ByVal parentIn As NetworkOptionsSection)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Create a new OptimisationOptions object
    ''' </summary>
    ''' <param name="parentIn">The parent object that this OptimisationOptions will belong to</param>
    ''' <param name="SetDefaults">If the value is true then the default values will be set</param>
    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' The parent's schema must contain a child named "OptimisationOptions"; the item names
        ' below match the element names used by WriteXml and WriteText.
        SchemaObject = _Parent.Schema.Children("OptimisationOptions")

        _EnableOptimisation = New BoolDataItem(Me, "EnableOptimisation")
        _AutoRedistribute = New BoolDataItem(Me, "AutoRedistribute")
        _OptimisationLevel = New OptimisationLevelSetting(Me, "OptimisationLevel")
        _EnableOutProfileAccuracy = New BoolDataItem(Me, "EnableOutProfileAccuracy")
        ' The nested object receives the flag and applies its own defaults, which is why it is
        ' absent from the initialisation block below.
        _Advanced = New OptimisationOptionsAdvanced(Me, SetDefaults)

        ' When SetDefaults is False the four items keep whatever state their constructors leave,
        ' which suits callers that load values right afterwards.
        If (SetDefaults) Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableOptimisation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoRedistribute)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_OptimisationLevel)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableOutProfileAccuracy)
        End If
    End Sub

    ''' <summary>
    ''' Clone an existing OptimisationOptions object
    ''' </summary>
    ''' <param name="parentIn">The parent object that this OptimisationOptions will belong to</param>
    ''' <param name="itemToClone">The OptimisationOptions object to clone</param>
    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal itemToClone As OptimisationOptions)
        ' Only schemas are copied here, not values and not defaults; Merge copies the values
        ' afterwards with AddChild.
        _Parent = parentIn
        SchemaObject = itemToClone.Schema

        _EnableOptimisation = New BoolDataItem(Me, itemToClone._EnableOptimisation.Schema)
        _AutoRedistribute = New BoolDataItem(Me, itemToClone._AutoRedistribute.Schema)
        _OptimisationLevel = New OptimisationLevelSetting(Me, itemToClone._OptimisationLevel.Schema)
        _EnableOutProfileAccuracy = New BoolDataItem(Me, itemToClone._EnableOutProfileAccuracy.Schema)
        _Advanced = New OptimisationOptionsAdvanced(Me, itemToClone._Advanced)
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property
    Dim m_IsDisposed As Boolean
    ''' <summary>
    ''' The guard makes repeated calls do nothing, and the flag is set even when isDisposing is
    ''' False, although the children are released only on the True path.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal isDisposing As Boolean)
        If Not m_IsDisposed Then
            If (isDisposing) Then
                _EnableOptimisation.Dispose()
                ' Setting a WithEvents field to Nothing also detaches its Handles clause, so a
                ' disposed child no longer reaches DataChanged_Handler.
                _EnableOptimisation = Nothing
                _AutoRedistribute.Dispose()
                _AutoRedistribute = Nothing
                _OptimisationLevel.Dispose()
                _OptimisationLevel = Nothing
                _EnableOutProfileAccuracy.Dispose()
                _EnableOutProfileAccuracy = Nothing
                _Advanced.Dispose()
                _Advanced = Nothing
                ' After disposal every child field is Nothing, so AddChild, WriteXml and WriteText
                ' must not be called on this object.
                _Parent = Nothing
            End If
        End If
        m_IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Dispose(True) has already released the children, so a finalizer pass would add nothing.
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' parentIn must be a NetworkOptionsSection, or the implicit conversion to the constructor's
        ' parameter type fails.
        Dim clonedItem As New OptimisationOptions(parentIn, Me)
        ' The new object starts with copied schemas only; copying Me into it gives it this
        ' object's current values under the new parent.
        clonedItem.AddChild(Me)
        Return clonedItem
    End Function

    ''' <summary>
    ''' Use the data in the supplied object to update information in this object
    ''' </summary>
    ''' <param name="newData">New data to be loaded</param>
    Public Sub AddChild(ByVal newData As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' newData must be an OptimisationOptions, because the implicit narrowing conversion fails
        ' for any other node type.
        Dim newDataCasted As OptimisationOptions = newData
        _EnableOptimisation.CopyFrom(newDataCasted._EnableOptimisation)
        _AutoRedistribute.CopyFrom(newDataCasted._AutoRedistribute)
        _OptimisationLevel.CopyFrom(newDataCasted._OptimisationLevel)
        _EnableOutProfileAccuracy.CopyFrom(newDataCasted._EnableOutProfileAccuracy)
        ' The nested object merges through its own AddChild, which handles its fields in turn.
        _Advanced.AddChild(newDataCasted._Advanced)
    End Sub

    ''' <summary>
    ''' Read the data from the XmlNode into the class
    ''' </summary>
    ''' <param name="xmlNode">The XmlNode to read the data from</param>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim tmpNode As XmlNode
        ' Each missing element is skipped, so that item keeps its current value, for example its
        ' default when the object was built with SetDefaults True.
        tmpNode = xmlNode.SelectSingleNode("EnableOptimisation")
        If (Not tmpNode Is Nothing) Then
            _EnableOptimisation.ReadXml(tmpNode)
        End If
        tmpNode = xmlNode.SelectSingleNode("AutoRedistribute")
        If (Not tmpNode Is Nothing) Then
            _AutoRedistribute.ReadXml(tmpNode)
        End If
        tmpNode = xmlNode.SelectSingleNode("OptimisationLevel")
        If (Not tmpNode Is Nothing) Then
            ' This setting type reads and writes through LoadFromXml and SaveToXml instead of the
            ' ReadXml and WriteXml used by the Boolean items.
            _OptimisationLevel.LoadFromXml(tmpNode)
        End If
        tmpNode = xmlNode.SelectSingleNode("EnableOutProfileAccuracy")
        If (Not tmpNode Is Nothing) Then
            _EnableOutProfileAccuracy.ReadXml(tmpNode)
        End If
        tmpNode = xmlNode.SelectSingleNode("Advanced")
        If (Not tmpNode Is Nothing) Then
            _Advanced.WriteXml(tmpNode)
        End If
    End Sub

    ''' <summary>
    ''' Write the data to the StreamWriter
    ''' </summary>
    ''' <param name="streamWriter">The StreamWriter to write the data to</param>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted nothing is written, not even an empty
        ' OptimisationOptions element.
        If (PermittedTrafficChecker.IsSchemaPermitted(Me, SchemaObject)) Then
            streamWriter.WriteLine("<OptimisationOptions>")
            Dim tmpString As String
            tmpString = _EnableOptimisation.WriteXml()
            ' An empty value becomes a self-closing tag, so every item element is present in the
            ' output; for example "" gives <EnableOptimisation/>.
            If (tmpString = "") Then
                ' The item elements use Write, not WriteLine, so they follow one another on a
                ' single line after the opening tag.
                streamWriter.Write("<EnableOptimisation/>")
            Else
                streamWriter.Write("<EnableOptimisation>" + tmpString + "</EnableOptimisation>")
            End If
            tmpString = _AutoRedistribute.WriteXml()
            If (tmpString = "") Then
                streamWriter.Write("<AutoRedistribute/>")
            Else
                streamWriter.Write("<AutoRedistribute>" + tmpString + "</AutoRedistribute>")
            End If
            tmpString = _OptimisationLevel.SaveToXml()
            If (tmpString = "") Then
                streamWriter.Write("<OptimisationLevel/>")
            Else
                streamWriter.Write("<OptimisationLevel>" + tmpString + "</OptimisationLevel>")
            End If
            tmpString = _EnableOutProfileAccuracy.WriteXml()
            If (tmpString = "") Then
                streamWriter.Write("<EnableOutProfileAccuracy/>")
            Else
                streamWriter.Write("<EnableOutProfileAccuracy>" + tmpString + "</EnableOutProfileAccuracy>")
            End If
            ' The nested object writes its own element text between the items and the closing tag.
            _Advanced.WriteText(streamWriter)
            streamWriter.WriteLine("</OptimisationOptions>")
        End If
    End Sub

    Private Sub DataChanged_Handler(ByVal parentIn As IHierarchyNode, ByVal e As IDataChangeArgs) _
        Handles _EnableOptimisation.DataChangedEvent, _AutoRedistribute.DataChangedEvent, _
            _OptimisationLevel.DataChangedEvent, _EnableOutProfileAccuracy.DataChangedEvent, _
            _Advanced.DataChangedEvent
        ' The original sender is passed on unchanged, so handlers higher up see which child node
        ' changed, not this object.
        RaiseEvent DataChangedEvent(parentIn, e)
    End Sub
End Class
End Namespace
