' Holds nineteen display settings, stored as separate items: Show, 3D, Units and XPath for each of
' the A, B, C and E labels, plus Show, Units and XPath for the connector. Each item is created
' against the schema element found under the parent TextSet, or against the schemas of another
' instance when cloning. Values arrive in four ways: schema defaults at construction, WriteXml
' reading child elements of a node, AddChild copying from another instance, and Merge, which
' combines cloning and AddChild. WriteText serialises the same nineteen items as one ArmText
' element. Change events from every item pass through ChildDataChanged to this object's own
' DataChangedEvent.
Imports System.Xml
Imports Framework.DataModel
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
    ''' <summary>
    ''' Arm Text Postion Parameters
    ''' </summary>
    Public Class ArmTextSettings
        Implements IDisposable, IModelObject

        ''' <summary>
        ''' Raised for a change in any of the nineteen items, with the changed item as sender.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Set by every constructor and cleared only by Dispose. It is kept as a TextSet so the
        ''' first constructors can reach the parent's Schema.
        ''' </summary>
        Private parentItem As TextSet
        ''' <summary>
        ''' Fixed once per instance. It is either the "ArmText" child of the parent's schema or,
        ''' when cloning, the source instance's own element. WriteText hands it to the permission
        ''' check.
        ''' </summary>
        Private ReadOnly schemaElement As SchemaElement

        ''' <summary>
        ''' Gives the typed parent. Merge and the constructors only accept a TextSet, so hierarchy
        ''' code can rely on that type being here.
        ''' </summary>
        Public ReadOnly Property Parent As TextSet
            Get
                Return parentItem
            End Get
        End Property

        ''' <summary>
        ''' The same object as Parent, typed as IModelObject for the hierarchy interface.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return parentItem
            End Get
        End Property

        ''' <summary>
        ''' Returns the element chosen at construction. The clone constructor reads it from the
        ''' source instance, so a whole chain of merged copies shares one schema element.
        ''' </summary>
        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return schemaElement
            End Get
        End Property

        ''' <summary>
        ''' Because this is a WithEvents field, assigning an item to it hooks that item's
        ''' DataChangedEvent to ChildDataChanged, and assigning Nothing unhooks it. The same holds
        ''' for all nineteen item fields.
        ''' </summary>
        Private WithEvents _ArmTextAShow As BoolDataItem
        ''' <summary>
        ''' Each of the nineteen item properties carries this same CollectionItem(True, False)
        ''' attribute. Each returns the field itself rather than a copy, because WithEvents fields
        ''' are class references, so a caller changing the item changes this object's setting.
        ''' </summary>
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextAShow As BoolDataItem
            Get
                Return _ArmTextAShow
            End Get
        End Property

        Private WithEvents _ArmTextA3D As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextA3D As BoolDataItem
            Get
                Return _ArmTextA3D
            End Get
        End Property

        Private WithEvents _ArmTextAUnits As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextAUnits As BoolDataItem
            Get
                Return _ArmTextAUnits
            End Get
        End Property

        ''' <summary>
        ''' The XPath settings use Types.MetaString rather than BoolDataItem. WriteText therefore
        ''' reads their text with GetXmlText instead of WriteXml.
        ''' </summary>
        Private WithEvents _ArmTextAXPath As Types.MetaString
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextAXPath As Types.MetaString
            Get
                Return _ArmTextAXPath
            End Get
        End Property

        Private WithEvents _ArmTextBShow As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextBShow As BoolDataItem
            Get
                Return _ArmTextBShow
            End Get
        End Property

        Private WithEvents _ArmTextB3D As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextB3D As BoolDataItem
            Get
                Return _ArmTextB3D
            End Get
        End Property

        Private WithEvents _ArmTextBUnits As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextBUnits As BoolDataItem
            Get
                Return _ArmTextBUnits
            End Get
        End Property

        Private WithEvents _ArmTextBXPath As Types.MetaString
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextBXPath As Types.MetaString
            Get
                Return _ArmTextBXPath
            End Get
        End Property

        Private WithEvents _ArmTextCShow As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextCShow As BoolDataItem
            Get
                Return _ArmTextCShow
            End Get
        End Property

        Private WithEvents _ArmTextC3D As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextC3D As BoolDataItem
            Get
                Return _ArmTextC3D
            End Get
        End Property

        Private WithEvents _ArmTextCUnits As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextCUnits As BoolDataItem
            Get
                Return _ArmTextCUnits
            End Get
        End Property

        Private WithEvents _ArmTextCXPath As Types.MetaString
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextCXPath As Types.MetaString
            Get
                Return _ArmTextCXPath
            End Get
        End Property

        Private WithEvents _ArmTextEShow As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextEShow As BoolDataItem
            Get
                Return _ArmTextEShow
            End Get
        End Property

        Private WithEvents _ArmTextE3D As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextE3D As BoolDataItem
            Get
                Return _ArmTextE3D
            End Get
        End Property

        Private WithEvents _ArmTextEUnits As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextEUnits As BoolDataItem
            Get
                Return _ArmTextEUnits
            End Get
        End Property

        Private WithEvents _ArmTextEXPath As Types.MetaString
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextEXPath As Types.MetaString
            Get
                Return _ArmTextEXPath
            End Get
        End Property

        ''' <summary>
        ''' The connector group starts here. It has three items where each label group has four.
        ''' </summary>
        Private WithEvents _ArmTextConnectorShow As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextConnectorShow As BoolDataItem
            Get
                Return _ArmTextConnectorShow
            End Get
        End Property

        Private WithEvents _ArmTextConnectorUnits As BoolDataItem
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextConnectorUnits As BoolDataItem
            Get
                Return _ArmTextConnectorUnits
            End Get
        End Property

        Private WithEvents _ArmTextConnectorXPath As Types.MetaString
        <CollectionItem(True, False)> Public ReadOnly Property ArmTextConnectorXPath As Types.MetaString
            Get
                Return _ArmTextConnectorXPath
            End Get
        End Property

        ''' <summary>
        ''' Applies the schema defaults to every item.
        ''' </summary>
        Sub New(ByVal parentIn As TextSet)
            ' Chains to the two-argument constructor, so schema lookup and item creation happen in
            ' one place.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is the child named "ArmText" of parentIn's schema, so parentIn must not be
        ''' Nothing. With SetDefaults False the items keep whatever their own constructors give
        ''' them.
        ''' </summary>
        Sub New(ByVal parentIn As TextSet, ByVal SetDefaults As Boolean)
            ' Assigned before the schema lookup on the next line, because that lookup goes through
            ' parentItem.Schema.
            parentItem = parentIn
            ' The lookup key "ArmText" is also the element name WriteText emits for this object.
            schemaElement = parentItem.Schema.Children.Item("ArmText")
            ' Set classes and types
            _ArmTextAShow = New BoolDataItem(Me, "Arm_Text_AShow")
            ' Each item is given Me as owner and a name string. That string matches the element
            ' name that WriteXml looks for and WriteText emits for the same item, so renaming one
            ' place without the others breaks loading or saving.
            _ArmTextA3D = New BoolDataItem(Me, "Arm_Text_A3D")
            _ArmTextAUnits = New BoolDataItem(Me, "Arm_Text_AUnits")
            _ArmTextAXPath = New Types.MetaString(Me, "Arm_Text_AXPath")
            _ArmTextBShow = New BoolDataItem(Me, "Arm_Text_BShow")
            _ArmTextB3D = New BoolDataItem(Me, "Arm_Text_B3D")
            _ArmTextBUnits = New BoolDataItem(Me, "Arm_Text_BUnits")
            _ArmTextBXPath = New Types.MetaString(Me, "Arm_Text_BXPath")
            _ArmTextCShow = New BoolDataItem(Me, "Arm_Text_CShow")
            _ArmTextC3D = New BoolDataItem(Me, "Arm_Text_C3D")
            _ArmTextCUnits = New BoolDataItem(Me, "Arm_Text_CUnits")
            _ArmTextCXPath = New Types.MetaString(Me, "Arm_Text_CXPath")
            _ArmTextEShow = New BoolDataItem(Me, "Arm_Text_EShow")
            _ArmTextE3D = New BoolDataItem(Me, "Arm_Text_E3D")
            _ArmTextEUnits = New BoolDataItem(Me, "Arm_Text_EUnits")
            _ArmTextEXPath = New Types.MetaString(Me, "Arm_Text_EXPath")
            ' The connector has Show, Units and XPath settings but no 3D setting, unlike the A, B,
            ' C and E labels.
            _ArmTextConnectorShow = New BoolDataItem(Me, "Arm_Text_ConnectorShow")
            ' Like every item here, this one is hooked to ChildDataChanged as soon as it is
            ' assigned.
            _ArmTextConnectorUnits = New BoolDataItem(Me, "Arm_Text_ConnectorUnits")
            _ArmTextConnectorXPath = New Types.MetaString(Me, "Arm_Text_ConnectorXPath")

            ' Set default values to child classes
            If SetDefaults Then
                ' Defaults are applied only after all nineteen items exist. Because the WithEvents
                ' fields are already hooked, any change event an item raises while being
                ' initialised goes through ChildDataChanged.
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextAShow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextA3D)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextAUnits)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextAXPath)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextBShow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextB3D)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextBUnits)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextBXPath)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextCShow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextC3D)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextCUnits)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextCXPath)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextEShow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextE3D)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextEUnits)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextEXPath)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextConnectorShow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextConnectorUnits)
                ' The items follow the same order as their declarations, in groups A, B, C, E and
                ' then the connector. WriteXml, AddChild, Dispose and WriteText all keep that
                ' order.
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextConnectorXPath)
            End If
        End Sub

        ''' <summary>
        ''' Takes only the schemas of itemToClone, not its values, and applies no defaults; Merge
        ''' supplies the values afterwards through AddChild. The schema element is the source's own
        ''' rather than one looked up under parentIn. itemToClone must not be disposed, since its
        ''' item fields are then Nothing.
        ''' </summary>
        Sub New(ByVal parentIn As TextSet, ByVal itemToClone As ArmTextSettings)
            ' parentIn is stored without any check. Merge passes in the TextSet it has just cast.
            Me.parentItem = parentIn
            ' The source's schema element is reused rather than looked up again. This holds even
            ' when parentIn's schema differs from the source parent's.
            schemaElement = itemToClone.Schema

            ' Each new item takes the Schema of the matching source item, so item names and rules
            ' carry over while values stay at whatever the item constructor gives.
            _ArmTextAShow = New BoolDataItem(Me, itemToClone._ArmTextAShow.Schema)
            _ArmTextA3D = New BoolDataItem(Me, itemToClone._ArmTextA3D.Schema)
            _ArmTextAUnits = New BoolDataItem(Me, itemToClone._ArmTextAUnits.Schema)
            _ArmTextAXPath = New Types.MetaString(Me, itemToClone._ArmTextAXPath.Schema)
            _ArmTextBShow = New BoolDataItem(Me, itemToClone._ArmTextBShow.Schema)
            _ArmTextB3D = New BoolDataItem(Me, itemToClone._ArmTextB3D.Schema)
            _ArmTextBUnits = New BoolDataItem(Me, itemToClone._ArmTextBUnits.Schema)
            _ArmTextBXPath = New Types.MetaString(Me, itemToClone._ArmTextBXPath.Schema)
            _ArmTextCShow = New BoolDataItem(Me, itemToClone._ArmTextCShow.Schema)
            _ArmTextC3D = New BoolDataItem(Me, itemToClone._ArmTextC3D.Schema)
            _ArmTextCUnits = New BoolDataItem(Me, itemToClone._ArmTextCUnits.Schema)
            _ArmTextCXPath = New Types.MetaString(Me, itemToClone._ArmTextCXPath.Schema)
            _ArmTextEShow = New BoolDataItem(Me, itemToClone._ArmTextEShow.Schema)
            _ArmTextE3D = New BoolDataItem(Me, itemToClone._ArmTextE3D.Schema)
            _ArmTextEUnits = New BoolDataItem(Me, itemToClone._ArmTextEUnits.Schema)
            _ArmTextEXPath = New Types.MetaString(Me, itemToClone._ArmTextEXPath.Schema)
            _ArmTextConnectorShow = New BoolDataItem(Me, itemToClone._ArmTextConnectorShow.Schema)
            _ArmTextConnectorUnits = New BoolDataItem(Me, itemToClone._ArmTextConnectorUnits.Schema)
            ' The items are assigned in the same order here as in the first constructor, so both
            ' paths produce the same hooked set of nineteen items.
            _ArmTextConnectorXPath = New Types.MetaString(Me, itemToClone._ArmTextConnectorXPath.Schema)

        End Sub

        ''' <summary>
        ''' Backs IsDisposed. It is set on any Dispose call, whether disposing is True or False.
        ''' </summary>
        Private disposedValue As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second call does nothing. With disposing False only the flag is set and the items
            ' are neither disposed nor released.
            If Not Me.disposedValue Then
                ' The items are released only on the explicit Dispose path. Any call to Dispose on
                ' an already-released item would throw, which the outer check prevents.
                If disposing Then
                    ' Setting a WithEvents field to Nothing also unhooks ChildDataChanged from
                    ' that item. After disposal the item properties and Parent return Nothing.
                    _ArmTextAShow.Dispose()
                    ' Each item is disposed before its field is cleared. After the field is
                    ' cleared, the item can no longer reach ChildDataChanged.
                    _ArmTextAShow = Nothing
                    _ArmTextA3D.Dispose()
                    _ArmTextA3D = Nothing
                    _ArmTextAUnits.Dispose()
                    _ArmTextAUnits = Nothing
                    _ArmTextAXPath.Dispose()
                    _ArmTextAXPath = Nothing
                    _ArmTextBShow.Dispose()
                    _ArmTextBShow = Nothing
                    _ArmTextB3D.Dispose()
                    _ArmTextB3D = Nothing
                    _ArmTextBUnits.Dispose()
                    _ArmTextBUnits = Nothing
                    _ArmTextBXPath.Dispose()
                    _ArmTextBXPath = Nothing
                    _ArmTextCShow.Dispose()
                    _ArmTextCShow = Nothing
                    _ArmTextC3D.Dispose()
                    _ArmTextC3D = Nothing
                    _ArmTextCUnits.Dispose()
                    _ArmTextCUnits = Nothing
                    _ArmTextCXPath.Dispose()
                    _ArmTextCXPath = Nothing
                    _ArmTextEShow.Dispose()
                    _ArmTextEShow = Nothing
                    _ArmTextE3D.Dispose()
                    _ArmTextE3D = Nothing
                    _ArmTextEUnits.Dispose()
                    _ArmTextEUnits = Nothing
                    _ArmTextEXPath.Dispose()
                    _ArmTextEXPath = Nothing
                    _ArmTextConnectorShow.Dispose()
                    _ArmTextConnectorShow = Nothing
                    _ArmTextConnectorUnits.Dispose()
                    _ArmTextConnectorUnits = Nothing
                    _ArmTextConnectorXPath.Dispose()
                    _ArmTextConnectorXPath = Nothing
                    ' Clearing the parent drops this object's link upward. The parent is not
                    ' disposed here.
                    parentItem = Nothing
                End If
            End If
            ' Placed outside both checks, so even a Dispose(False) call marks the object as
            ' disposed.
            Me.disposedValue = True
        End Sub
        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Runs the full release with disposing True.
            Me.Dispose(True)
            ' Stops the garbage collector from finalising an object whose items are already
            ' released.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Builds a new object under newParent that shares this object's schemas, then copies the
        ''' values across with AddChild. newParent must be a TextSet, or CType throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' The cast is done first, so a wrong parent type fails before any clone is built.
            Dim parentIn As TextSet = CType(newParent, TextSet)
            ' The clone gets this object's schemas but no values. The clone constructor does not
            ' call InitializeFieldValue, so schema defaults do not overwrite anything yet.
            Dim clone As ArmTextSettings = New ArmTextSettings(parentIn, Me)
            ' Values are copied after construction so that the clone's items already exist. If
            ' this object is disposed, its item fields are Nothing by now.
            clone.AddChild(Me)

            ' Returns the new object typed as IModelObject. This object is left unchanged and
            ' still attached to its own parent.
            Return clone
        End Function

        ''' <summary>
        ''' Overwrites every setting of this object with the matching setting of source; nothing is
        ''' appended. source must be an ArmTextSettings, or CType throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' The private item fields of other are read directly, which Visual Basic allows within
            ' the same class. If this object has been disposed, its own fields are Nothing and the
            ' first CopyFrom call throws NullReferenceException.
            Dim other As ArmTextSettings = CType(source, ArmTextSettings)

            ' Each setting copies from the item of the same name in source. Source values are
            ' never mixed across groups.
            _ArmTextAShow.CopyFrom(other._ArmTextAShow)
            _ArmTextA3D.CopyFrom(other._ArmTextA3D)
            _ArmTextAUnits.CopyFrom(other._ArmTextAUnits)
            _ArmTextAXPath.CopyFrom(other._ArmTextAXPath)
            _ArmTextBShow.CopyFrom(other._ArmTextBShow)
            _ArmTextB3D.CopyFrom(other._ArmTextB3D)
            _ArmTextBUnits.CopyFrom(other._ArmTextBUnits)
            _ArmTextBXPath.CopyFrom(other._ArmTextBXPath)
            _ArmTextCShow.CopyFrom(other._ArmTextCShow)
            _ArmTextC3D.CopyFrom(other._ArmTextC3D)
            _ArmTextCUnits.CopyFrom(other._ArmTextCUnits)
            _ArmTextCXPath.CopyFrom(other._ArmTextCXPath)
            _ArmTextEShow.CopyFrom(other._ArmTextEShow)
            _ArmTextE3D.CopyFrom(other._ArmTextE3D)
            _ArmTextEUnits.CopyFrom(other._ArmTextEUnits)
            _ArmTextEXPath.CopyFrom(other._ArmTextEXPath)
            _ArmTextConnectorShow.CopyFrom(other._ArmTextConnectorShow)
            _ArmTextConnectorUnits.CopyFrom(other._ArmTextConnectorUnits)
            _ArmTextConnectorXPath.CopyFrom(other._ArmTextConnectorXPath)

        End Sub

        ''' <summary>
        ''' Despite its name, this loads values: each setting is read from the direct child element
        ''' of node carrying its name. A missing element leaves that setting as it was, so defaults
        ''' or earlier values survive a partial file.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            ' Reused for every lookup. It is reassigned before each test, so a match for one name
            ' is never carried into the next.
            Dim childNode As XmlNode

            ' A plain name selects only direct children of node, not deeper descendants.
            childNode = node.SelectSingleNode("Arm_Text_AShow")
            ' Missing elements are skipped here, so WriteXml on a node with none of the nineteen
            ' children changes nothing.
            If Not (childNode Is Nothing) Then
                ' The item parses its own element, so the value format belongs to BoolDataItem,
                ' not to this class.
                _ArmTextAShow.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_A3D")
            If Not (childNode Is Nothing) Then
                _ArmTextA3D.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_AUnits")
            If Not (childNode Is Nothing) Then
                _ArmTextAUnits.ReadXml(childNode)
            End If
            ' The XPath items are loaded through the MetaString's own ReadXml. This pairs with
            ' GetXmlText in WriteText.
            childNode = node.SelectSingleNode("Arm_Text_AXPath")
            If Not (childNode Is Nothing) Then
                _ArmTextAXPath.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_BShow")
            If Not (childNode Is Nothing) Then
                _ArmTextBShow.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_B3D")
            If Not (childNode Is Nothing) Then
                _ArmTextB3D.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_BUnits")
            If Not (childNode Is Nothing) Then
                _ArmTextBUnits.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_BXPath")
            If Not (childNode Is Nothing) Then
                _ArmTextBXPath.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_CShow")
            If Not (childNode Is Nothing) Then
                _ArmTextCShow.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_C3D")
            If Not (childNode Is Nothing) Then
                _ArmTextC3D.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_CUnits")
            If Not (childNode Is Nothing) Then
                _ArmTextCUnits.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_CXPath")
            If Not (childNode Is Nothing) Then
                _ArmTextCXPath.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_EShow")
            If Not (childNode Is Nothing) Then
                _ArmTextEShow.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_E3D")
            If Not (childNode Is Nothing) Then
                _ArmTextE3D.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_EUnits")
            If Not (childNode Is Nothing) Then
                _ArmTextEUnits.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_EXPath")
            If Not (childNode Is Nothing) Then
                _ArmTextEXPath.ReadXml(childNode)
            End If
            ' The connector has no 3D element to read, matching its missing 3D item.
            childNode = node.SelectSingleNode("Arm_Text_ConnectorShow")
            If Not (childNode Is Nothing) Then
                _ArmTextConnectorShow.ReadXml(childNode)
            End If
            childNode = node.SelectSingleNode("Arm_Text_ConnectorUnits")
            If Not (childNode Is Nothing) Then
                _ArmTextConnectorUnits.ReadXml(childNode)
            End If
            ' This is the last of the nineteen lookups. Any child element of node whose name is
            ' not among them is ignored.
            childNode = node.SelectSingleNode("Arm_Text_ConnectorXPath")
            If Not (childNode Is Nothing) Then
                _ArmTextConnectorXPath.ReadXml(childNode)
            End If

        End Sub

        ''' <summary>
        ''' Emits the settings as an ArmText element. When the schema is not permitted, nothing at
        ''' all is written, not even an empty ArmText element, so a reader must allow the element to
        ''' be absent.
        ''' </summary>
        Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
            ' The check runs before anything is written, so a refused schema leaves the writer
            ' untouched.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
                ' Returning early writes nothing at all, and the other settings are not partly
                ' written.
                Return
            End If
            ' Holds each item's serialised text in turn. Each item's text is read once and then
            ' tested.
            Dim text As String

            ' Only the outer tags end with a line break; the child elements follow one another on
            ' a single line.
            writer.WriteLine("<ArmText>")

            ' For example, if this call returns a text t, the writer gets "<Arm_Text_AShow>"
            ' followed by t and then "</Arm_Text_AShow>". An empty result gives
            ' "<Arm_Text_AShow/>" instead.
            text = _ArmTextAShow.WriteXml
            ' An empty value is written as a self-closing element rather than left out. On
            ' reading, that element is found and passed to ReadXml, whereas a missing element is
            ' skipped and keeps the old value.
            If text = "" Then
                writer.Write("<Arm_Text_AShow/>")
            Else
                writer.Write("<Arm_Text_AShow>" & text & "</Arm_Text_AShow>")
            End If
            text = _ArmTextA3D.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_A3D/>")
            Else
                writer.Write("<Arm_Text_A3D>" & text & "</Arm_Text_A3D>")
            End If
            text = _ArmTextAUnits.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_AUnits/>")
            Else
                writer.Write("<Arm_Text_AUnits>" & text & "</Arm_Text_AUnits>")
            End If
            ' MetaString items are serialised with GetXmlText. The same empty-text rule then
            ' decides between the self-closing and full element.
            text = _ArmTextAXPath.GetXmlText
            If text = "" Then
                writer.Write("<Arm_Text_AXPath/>")
            Else
                writer.Write("<Arm_Text_AXPath>" & text & "</Arm_Text_AXPath>")
            End If

            text = _ArmTextBShow.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_BShow/>")
            Else
                writer.Write("<Arm_Text_BShow>" & text & "</Arm_Text_BShow>")
            End If
            text = _ArmTextB3D.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_B3D/>")
            Else
                writer.Write("<Arm_Text_B3D>" & text & "</Arm_Text_B3D>")
            End If
            text = _ArmTextBUnits.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_BUnits/>")
            Else
                writer.Write("<Arm_Text_BUnits>" & text & "</Arm_Text_BUnits>")
            End If
            text = _ArmTextBXPath.GetXmlText
            If text = "" Then
                writer.Write("<Arm_Text_BXPath/>")
            Else
                writer.Write("<Arm_Text_BXPath>" & text & "</Arm_Text_BXPath>")
            End If

            text = _ArmTextCShow.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_CShow/>")
            Else
                writer.Write("<Arm_Text_CShow>" & text & "</Arm_Text_CShow>")
            End If
            text = _ArmTextC3D.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_C3D/>")
            Else
                writer.Write("<Arm_Text_C3D>" & text & "</Arm_Text_C3D>")
            End If
            text = _ArmTextCUnits.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_CUnits/>")
            Else
                writer.Write("<Arm_Text_CUnits>" & text & "</Arm_Text_CUnits>")
            End If
            text = _ArmTextCXPath.GetXmlText
            If text = "" Then
                writer.Write("<Arm_Text_CXPath/>")
            Else
                writer.Write("<Arm_Text_CXPath>" & text & "</Arm_Text_CXPath>")
            End If

            text = _ArmTextEShow.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_EShow/>")
            Else
                writer.Write("<Arm_Text_EShow>" & text & "</Arm_Text_EShow>")
            End If
            text = _ArmTextE3D.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_E3D/>")
            Else
                writer.Write("<Arm_Text_E3D>" & text & "</Arm_Text_E3D>")
            End If
            text = _ArmTextEUnits.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_EUnits/>")
            Else
                writer.Write("<Arm_Text_EUnits>" & text & "</Arm_Text_EUnits>")
            End If
            text = _ArmTextEXPath.GetXmlText
            If text = "" Then
                writer.Write("<Arm_Text_EXPath/>")
            Else
                writer.Write("<Arm_Text_EXPath>" & text & "</Arm_Text_EXPath>")
            End If


            ' The connector block writes three elements with no 3D element, matching the three
            ' connector items.
            text = _ArmTextConnectorShow.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_ConnectorShow/>")
            Else
                writer.Write("<Arm_Text_ConnectorShow>" & text & "</Arm_Text_ConnectorShow>")
            End If
            text = _ArmTextConnectorUnits.WriteXml
            If text = "" Then
                writer.Write("<Arm_Text_ConnectorUnits/>")
            Else
                writer.Write("<Arm_Text_ConnectorUnits>" & text & "</Arm_Text_ConnectorUnits>")
            End If
            ' The last child element is written with no line break after it. The closing tag then
            ' follows on that same line.
            text = _ArmTextConnectorXPath.GetXmlText
            If text = "" Then
                writer.Write("<Arm_Text_ConnectorXPath/>")
            Else
                writer.Write("<Arm_Text_ConnectorXPath>" & text & "</Arm_Text_ConnectorXPath>")
            End If

            ' The full output is three lines: the opening tag, then all nineteen child elements on
            ' one line followed by the closing tag, which WriteLine ends with a line break.
            writer.WriteLine("</ArmText>")
        End Sub


        ''' <summary>
        ''' Passes the child's change on with the child as sender, not this object, so listeners can
        ''' tell which setting changed. Every item field must appear in Handles; a field left out
        ''' changes without notice.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _ArmTextAShow.DataChangedEvent, _ArmTextA3D.DataChangedEvent, _ArmTextAUnits.DataChangedEvent, _ArmTextAXPath.DataChangedEvent, _ArmTextBShow.DataChangedEvent, _ArmTextB3D.DataChangedEvent, _ArmTextBUnits.DataChangedEvent, _ArmTextBXPath.DataChangedEvent, _ArmTextCShow.DataChangedEvent, _ArmTextC3D.DataChangedEvent, _ArmTextCUnits.DataChangedEvent, _ArmTextCXPath.DataChangedEvent, _ArmTextEShow.DataChangedEvent, _ArmTextE3D.DataChangedEvent, _ArmTextEUnits.DataChangedEvent, _ArmTextEXPath.DataChangedEvent, _ArmTextConnectorShow.DataChangedEvent, _ArmTextConnectorUnits.DataChangedEvent, _ArmTextConnectorXPath.DataChangedEvent
            ' Args are passed on unchanged, so a listener sees the same change data the item
            ' raised.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

    End Class
End Namespace
