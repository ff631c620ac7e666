' Holds one event log entry of a results section as a set of data-model fields: an index, event
' name, description, user name, data sets, date and event type. The entry is built under an
' EventLogSection, takes its schema from that section's "EventLogs" child, and passes change
' events from every field on to its own listeners. WriteXml fills the fields from an XML node and
' WriteText emits them as an "EventLogs" element. Merge duplicates the entry by building an empty
' copy with the copy constructor and then filling it through AddChild.
Imports System.Xml
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports Core
Imports Utilities.DataModelUtilities
Imports DataTypes
Imports SchemaModel
Imports BendContracts

#Region "NameSpace TransytResults"
Namespace TransytResults
Public Class EventLogItem
    Implements IModelObject,
    System.IDisposable,
        IHasIndex,
        IMembershipItem,
        IEventLog

#Region " Class Member Declarations "
    ''' <summary>
    ''' Owning section; the first constructor reads its schema from it, and Dispose clears this
    ''' reference.
    ''' </summary>
    Private mParent As EventLogSection
#End Region 'Class Member Declarations

    Public Event DataChangedEvent(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As EventLogSection
        Get
            Return mParent
        End Get
    End Property

    ''' <summary>
    ''' Returns the same parent through the hierarchy interface, typed as a general model object.
    ''' </summary>
    Private ReadOnly Property ParentNode() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return mParent
        End Get
    End Property

    ''' <summary>
    ''' Schema of this entry, set once in a constructor; WriteText checks it with
    ''' PermittedTrafficChecker before writing anything.
    ''' </summary>
    Private ReadOnly Schema1 As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Schema1
        End Get
    End Property

    ''' <summary>
    ''' Plain stored flag with no logic of its own; it changes only through the IsInCollection
    ''' setter.
    ''' </summary>
    Private mInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return mInCollection
        End Get
        Set(ByVal value As Boolean)
            mInCollection = value
        End Set
    End Property

#Region "Properties"
    ''' <summary>
    ''' WithEvents lets OnDataChanged handle DataChangedEvent from this field and from the six
    ''' fields declared below it.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField
    <CollectionItem(True, False)> Public ReadOnly Property Index() As ResultIntField Implements IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    Private WithEvents _EventName As MetaString
    <CollectionItem(True, False)> Public ReadOnly Property EventName() As MetaString Implements IEventLog.EventName
        Get
            Return _EventName
        End Get
    End Property

    Private WithEvents _Description As MetaString
    <CollectionItem(True, False)> Public ReadOnly Property Description() As MetaString Implements IEventLog.Description
        Get
            Return _Description
        End Get
    End Property

    Private WithEvents _UserName As MetaString
    <CollectionItem(True, False)> Public ReadOnly Property UserName() As MetaString Implements IEventLog.UserName
        Get
            Return _UserName
        End Get
    End Property

    Private WithEvents _DataSets As MetaString
    <CollectionItem(True, False)> Public ReadOnly Property DataSets() As MetaString Implements IEventLog.DataSets
        Get
            Return _DataSets
        End Get
    End Property

    Private WithEvents _Date As DateTimeDataItem
    <CollectionItem(True, False)> Public ReadOnly Property [Date]() As DateTimeDataItem Implements IEventLog.[Date]
        Get
            Return _Date
        End Get
    End Property

    Private WithEvents _EventType As MetaString
    <CollectionItem(True, False)> Public ReadOnly Property EventType() As MetaString Implements IEventLog.EventType
        Get
            Return _EventType
        End Get
    End Property
#End Region ' Attributes

#Region "Constructors"
    'Init
    Public Sub New(ByVal parentIn As EventLogSection)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults True, each field except _Date goes through InitializeFieldValue; with
    ''' False, every field stays as its own constructor left it.
    ''' </summary>
    Public Sub New(ByVal parentIn As EventLogSection, ByVal SetDefaults As Boolean)
        mParent = parentIn
        ' The schema is the parent's child named "EventLogs", the same name WriteText uses as the
        ' element tag, so the parent must already have its schema.
        Schema1 = mParent.Schema.Children("EventLogs")

        ' Each field is bound to this entry by a field name here, whereas the copy constructor
        ' binds them to the source entry's field schemas.
        _AttIndex = New ResultIntField(Me, "Index")

        _EventName = New MetaString(Me, "EventName")
        _Description = New MetaString(Me, "Description")
        _UserName = New MetaString(Me, "UserName")
        _DataSets = New MetaString(Me, "DataSets")
        _Date = New DateTimeDataItem(Me, "Date")
        _EventType = New MetaString(Me, "EventType")

        If SetDefaults = True Then
            UtilDataModel.InitializeFieldValue(_AttIndex)

            UtilDataModel.InitializeFieldValue(_EventName)
            UtilDataModel.InitializeFieldValue(_Description)
            UtilDataModel.InitializeFieldValue(_UserName)
            UtilDataModel.InitializeFieldValue(_DataSets)
            UtilDataModel.InitializeFieldValue(_EventType)
        End If
    End Sub

    'Copy cstr
    Public Sub New(ByVal parentIn As EventLogSection, ByVal itemToClone As EventLogItem)
        ' Copies only the schemas from itemToClone, not its values, so the new fields start
        ' without the source's data; Merge fills them straight afterwards through AddChild. The
        ' entry's schema comes from the source rather than from the new parent.
        mParent = parentIn
        Schema1 = itemToClone.Schema

        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)

        _EventName = New MetaString(Me, itemToClone._EventName.Schema)
        _Description = New MetaString(Me, itemToClone._Description.Schema)
        _UserName = New MetaString(Me, itemToClone._UserName.Schema)
        _DataSets = New MetaString(Me, itemToClone._DataSets.Schema)
        _Date = New DateTimeDataItem(Me, itemToClone._Date.Schema)
        _EventType = New MetaString(Me, itemToClone._EventType.Schema)
    End Sub
#End Region 'Constructors

#Region "Destructors and Clean Up"
    Private mDisposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return mDisposed
        End Get
    End Property

    ''' <summary>
    ''' Fields and the parent reference are disposed and cleared only when disposing is True; the
    ''' flag is set either way, so a later call does nothing but set it again.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        'Overridable because can be inherited.
        If mDisposed = False Then
            If disposing Then
                _AttIndex.Dispose()
                _AttIndex = Nothing

                _EventName.Dispose()
                _EventName = Nothing

                _Description.Dispose()
                _Description = Nothing

                _UserName.Dispose()
                _UserName = Nothing

                _DataSets.Dispose()
                _DataSets = Nothing

                _Date.Dispose()
                _Date = Nothing

                _EventType.Dispose()
                _EventType = Nothing

                mParent = Nothing
            End If
        End If
        mDisposed = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        ' The fields were already released by Dispose(True), so the runtime is told not to
        ' finalize this object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region 'Destructors and Clean Up

#Region " Methods "
    ''' <summary>
    ''' Builds the copy in two steps: the copy constructor attaches fresh fields to typedParent with
    ''' this entry's schemas, then AddChild on the copy copies each value from this entry. Without
    ''' the second step the result would carry the schemas but none of the values. parentIn must be
    ''' an EventLogSection for the conversion to succeed.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim typedParent As EventLogSection = parentIn

        Dim cloneItem As New EventLogItem(typedParent, Me)
        CType((cloneItem), IHierarchyNode).AddChild(Me)
        Return cloneItem

    End Function

    ''' <summary>
    ''' Overwrites each field of this entry with the matching field of itemToClone through CopyFrom,
    ''' rather than attaching a node; the argument must be an EventLogItem.
    ''' </summary>
    Public Sub AddChild(ByVal itemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim typedItemToClone As EventLogItem = itemToClone

        _AttIndex.CopyFrom(typedItemToClone._AttIndex)

        _EventName.CopyFrom(typedItemToClone._EventName)
        _Description.CopyFrom(typedItemToClone._Description)
        _UserName.CopyFrom(typedItemToClone._UserName)
        _DataSets.CopyFrom(typedItemToClone._DataSets)
        _Date.CopyFrom(typedItemToClone._Date)
        _EventType.CopyFrom(typedItemToClone._EventType)
    End Sub


    ''' <summary>
    ''' Reads values from node rather than writing to it: the index comes from the Index attribute
    ''' through LoadFromXml, and each other field from the child element of its name through
    ''' ReadXml. A missing attribute or element is skipped and that field keeps its current value; a
    ''' node holding only &lt;EventName&gt; changes EventName alone.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
        Dim data As XmlNode

        data = node.SelectSingleNode("@Index")
        If Not (data Is Nothing) Then
            _AttIndex.LoadFromXml(data)
        End If

        data = node.SelectSingleNode("EventName")
        If Not (data Is Nothing) Then
            _EventName.ReadXml(data)
        End If

        data = node.SelectSingleNode("Description")
        If Not (data Is Nothing) Then
            _Description.ReadXml(data)
        End If

        data = node.SelectSingleNode("UserName")
        If Not (data Is Nothing) Then
            _UserName.ReadXml(data)
        End If

        data = node.SelectSingleNode("DataSets")
        If Not (data Is Nothing) Then
            _DataSets.ReadXml(data)
        End If

        data = node.SelectSingleNode("Date")
        If Not (data Is Nothing) Then
            _Date.ReadXml(data)
        End If

        data = node.SelectSingleNode("EventType")
        If Not (data Is Nothing) Then
            _EventType.ReadXml(data)
        End If
    End Sub

    Public Sub WriteText(ByVal textStream As IO.StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, nothing is written at all, not even the opening tag.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema1) = False Then Exit Sub

        textStream.Write("<EventLogs")
        ' The index is written as a quoted attribute, matching the @Index lookup in WriteXml.
        textStream.Write(" Index=""")
        textStream.Write(_AttIndex.ToXmlValue)
        textStream.Write("""")
        textStream.WriteLine(">")

        Dim Value As String
        Value = _EventName.GetXmlText
        ' An empty value becomes a self-closing element such as <EventName/>; otherwise the text
        ' goes between the tags as returned. Each field below follows the same rule.
        If Value = "" Then
            textStream.Write("<EventName/>")
        Else
            textStream.Write("<EventName>" & Value & "</EventName>")
        End If
        Value = _Description.GetXmlText
        If Value = "" Then
            textStream.Write("<Description/>")
        Else
            textStream.Write("<Description>" & Value & "</Description>")
        End If
        Value = _UserName.GetXmlText
        If Value = "" Then
            textStream.Write("<UserName/>")
        Else
            textStream.Write("<UserName>" & Value & "</UserName>")
        End If
        Value = _DataSets.GetXmlText
        If Value = "" Then
            textStream.Write("<DataSets/>")
        Else
            textStream.Write("<DataSets>" & Value & "</DataSets>")
        End If
        ' The date text comes from the item's WriteXml function instead of GetXmlText, but is
        ' wrapped in the same way.
        Value = _Date.WriteXml
        If Value = "" Then
            textStream.Write("<Date/>")
        Else
            textStream.Write("<Date>" & Value & "</Date>")
        End If
        Value = _EventType.GetXmlText
        If Value = "" Then
            textStream.Write("<EventType/>")
        Else
            textStream.Write("<EventType>" & Value & "</EventType>")
        End If

        ' Only the opening and closing tags end their lines, so all the field elements land
        ' together on one line between them.
        textStream.WriteLine("</EventLogs>")
    End Sub

#End Region 'Methods

    ''' <summary>
    ''' Re-raises each field's change with the original sender, so listeners on this entry can tell
    ''' which field changed.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _EventName.DataChangedEvent, _Description.DataChangedEvent, _UserName.DataChangedEvent, _DataSets.DataChangedEvent, _Date.DataChangedEvent, _EventType.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
#End Region
