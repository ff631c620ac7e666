#Region "Option Statements"

Option Strict Off
Option Explicit On

#End Region

#Region "Imports statements"

Imports System
Imports System.Xml

#End Region

Namespace TransytResults

''' <remarks>
'''   Generated from complexType "ResultItem". This should not be edited.
'''   ResultItem  class.
'''   Refer to the associated schema detailing the properties of this collection for more details.
''' </remarks>
#Region "Class ResultItem"

''' <summary>
''' Result entry whose five fields raise DataChanged through this class. It can be copied into
''' another VissimNetworkResults, loaded from an XmlNode and written as a &lt;ResultItem&gt; element.
''' </summary>
Public Class VissimNetworkResultItem
    Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, Core.INamedItem, IResultItem
#Region "Public instance constructors"

    ''' <summary>
    '''   Constructor.
    ''' </summary>
    Public Sub New(ByVal parentIn As VissimNetworkResults)
        ' Default values are always applied here. Use the two-argument form with False when every
        ' field will be loaded straight after construction.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    '''   Constructor.
    ''' </summary>
    Public Sub New(ByVal parentIn As VissimNetworkResults, ByVal SetDefaults As Boolean)
        MyBase.New()

        m_Parent = parentIn

        ' parentIn must not be Nothing, because the element schema is taken from the parent's
        ' schema by the child name "ResultItem".
        m_Schema = m_Parent.Schema.Children("ResultItem")

        Me._AttIndex = New DataTypes.ResultIntField(Me, "Index")
        Me._Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        Me._Multiplier = New DataTypes.DoubleField(Me, "Multiplier")
        Me._Present = New DataTypes.BoolDataItem(Me, "Present")
        Me._Result = New Framework.DataModel.Types.MetaCSV(Me, "Result")

        ' When False, the fields keep whatever their constructors give them until values are
        ' loaded or copied in.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Multiplier)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Present)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Result)
        End If
    End Sub

    ''' <summary>
    '''   Copy constructor.
    ''' </summary>
    Public Sub New(ByVal parentIn As VissimNetworkResults, ByVal itemToClone As VissimNetworkResultItem)
        ' Only schemas are taken from itemToClone here, and the schema object is shared rather
        ' than looked up again under parentIn. Field values are not copied and no defaults are
        ' applied, so Merge follows this with AddChild to fill them.
        m_Parent = parentIn
        m_Schema = itemToClone.Schema
        Me._AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        Me._Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        Me._Multiplier = New DataTypes.DoubleField(Me, itemToClone._Multiplier.Schema)
        Me._Present = New DataTypes.BoolDataItem(Me, itemToClone._Present.Schema)
        Me._Result = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Result.Schema)
    End Sub

#End Region

#Region "IDisposable and Finaliser"

    Private m_Disposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_Disposed
        End Get
    End Property

    ''' <summary>
    '''   Standard IDisposable pattern implementation
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second call does not dispose the fields again. The fields are Nothing afterwards, so
        ' members that use them throw NullReferenceException.
        If Not Me.m_Disposed Then
            If disposing Then
                ' Dispose of managed resources.
                Me._AttIndex.Dispose()
                Me._AttIndex = Nothing
                Me._Name.Dispose()
                Me._Name = Nothing
                Me._Multiplier.Dispose()
                Me._Multiplier = Nothing
                Me._Present.Dispose()
                Me._Present = Nothing
                Me._Result.Dispose()
                Me._Result = Nothing

                Me.m_Parent = Nothing
            End If
        End If
        ' Set on every path, including disposing = False, where the fields are left as they are.
        m_Disposed = True
    End Sub

    ''' <summary>
    '''   Standard IDisposable pattern implementation
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Clone method"

    ''' <summary>
    '''   Clones this instance.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' parentIn must be a VissimNetworkResults, or DirectCast throws InvalidCastException. The copy
        ' belongs to parentIn, not to this item's parent.
        Dim NewClass As New VissimNetworkResultItem(DirectCast(parentIn, VissimNetworkResults), Me)
        NewClass.AddChild(Me)
        Return NewClass
    End Function

#End Region

#Region "Restore"

    ''' <summary>
    '''   Restores data to this instance from the specified source
    ''' </summary>
    Public Sub AddChild(ByVal Source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Source must be a VissimNetworkResultItem, or DirectCast throws InvalidCastException. Values are
        ' copied field by field into this instance's own field objects.
        Dim SourceClass As VissimNetworkResultItem = DirectCast(Source, VissimNetworkResultItem)
        Me._AttIndex.CopyFrom(SourceClass._AttIndex)
        Me._Name.CopyFrom(SourceClass._Name)
        Me._Multiplier.CopyFrom(SourceClass._Multiplier)
        Me._Present.CopyFrom(SourceClass._Present)
        Me._Result.CopyFrom(SourceClass._Result)
    End Sub

#End Region

#Region "XML serialization"

    ''' <summary>
    '''   Initialises data in this instance to those given in the XmlNode
    ''' </summary>
    Public Sub WriteXml(ByVal xmlIn As XmlNode) Implements Core.IModelObject.WriteXml
        'Index - Attribute
        Dim NodeAttIndex As XmlNode = xmlIn.SelectSingleNode("@Index")
        ' Index is read from an attribute and the rest from child elements. Any node that is
        ' missing leaves that field's current value (default or earlier) unchanged.
        If Not NodeAttIndex Is Nothing Then
            Me._AttIndex.LoadFromXml(NodeAttIndex)
        End If
        Dim NodeName As XmlNode = xmlIn.SelectSingleNode("Name")
        If Not NodeName Is Nothing Then
            Me._Name.ReadXml(NodeName)
        End If

        Dim NodeMultiplier As XmlNode = xmlIn.SelectSingleNode("Multiplier")
        If Not NodeMultiplier Is Nothing Then
            Me._Multiplier.LoadFromXml(NodeMultiplier)
        End If

        Dim NodePresent As XmlNode = xmlIn.SelectSingleNode("Present")
        If Not NodePresent Is Nothing Then
            Me._Present.ReadXml(NodePresent)
        End If

        Dim NodeResult As XmlNode = xmlIn.SelectSingleNode("Result")
        If Not NodeResult Is Nothing Then
            Me._Result.ReadXml(NodeResult)
        End If

    End Sub

    ''' <summary>
    '''   Writes the contents of this instance to the given StreamWriter as XML.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        'If this node is current or part of the "current path" then Me node
        ' and children are written, Then Me is probably part of the user data Or something
        ' which has changed from the default.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then

            ' Nothing at all is written when the schema check fails, so the element is left out
            ' rather than written empty. When it passes, the Index attribute is always written.
            streamWriter.Write("<ResultItem")
            streamWriter.Write(" Index=""")
            streamWriter.Write(_AttIndex.ToXmlValue())
            streamWriter.Write("""")
            streamWriter.WriteLine(">")

            Dim InnerXMLString As String

            'Name - data type "String"
            InnerXMLString = _Name.GetXmlText()
            ' An empty value is written as a self-closing element, so the element is present even
            ' when it holds no text.
            If InnerXMLString = "" Then
                streamWriter.Write("<Name/>")
            Else
                ' The field's string is placed between the tags as returned, with no further
                ' escaping at this point.
                streamWriter.Write("<Name>" & InnerXMLString & "</Name>")
            End If

            'Multiplier - data type "Double"
            InnerXMLString = _Multiplier.ToXmlValue()
            If InnerXMLString = "" Then
                streamWriter.Write("<Multiplier/>")
            Else
                streamWriter.Write("<Multiplier>" & InnerXMLString & "</Multiplier>")
            End If

            'Present - data type "Boolean"
            InnerXMLString = _Present.WriteXml()
            If InnerXMLString = "" Then
                streamWriter.Write("<Present/>")
            Else
                streamWriter.Write("<Present>" & InnerXMLString & "</Present>")
            End If

            'Result - data type "String"
            InnerXMLString = _Result.WriteXml()
            If InnerXMLString = "" Then
                streamWriter.Write("<Result/>")
            Else
                streamWriter.Write("<Result>" & InnerXMLString & "</Result>")
            End If

            streamWriter.WriteLine("</ResultItem>")
        End If
    End Sub

#End Region

#Region "Data change notification"

    ''' <summary>
    '''   Notifies when data in this instance or children have been modified.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    '''   Handler for notifying when some of this instance's
    '''   data or its children' data have been modified.
    ''' </summary>
    Private Sub MyOnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal ea As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Name.DataChangedEvent, _Multiplier.DataChangedEvent, _Present.DataChangedEvent, _Result.DataChangedEvent
        ' The original sender is passed on, so listeners receive the field that changed rather
        ' than this item.
        RaiseEvent DataChangedEvent(sender, ea)
    End Sub

    ''' <summary>
    '''   Whether this class is attached to any parents.
    ''' </summary>
    Public Property IsInCollection() As Boolean = False Implements Core.IMembershipItem.IsInCollection

#End Region

#Region "Parent"

    ''' <summary>
    '''   parent object.
    ''' </summary>
    Private m_Parent As VissimNetworkResults
    ''' <summary>
    '''   Schema of this element.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaModel.SchemaElement

    ''' <summary>
    '''   parent object.
    ''' </summary>
    Public ReadOnly Property Parent() As VissimNetworkResults
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Gives the hierarchy interface the same parent as the typed Parent property, as IModelObject.
    ''' It is Nothing after Dispose.
    ''' </summary>
    Private ReadOnly Property _Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return (Me.m_Parent)
        End Get
    End Property

    ''' <summary>
    '''   Schema of this element.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
        Get
            Return m_Schema
        End Get
    End Property

#End Region

#Region "Data Member: Index - Attribute"

    ''' <summary>
    '''   Index - Attribute.
    ''' </summary>
    Private WithEvents _AttIndex As DataTypes.ResultIntField

    ''' <remarks>
    '''   Singular identifier (relative to other <ResultItem>s)
    ''' </remarks>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return Me._AttIndex
        End Get
    End Property

#End Region

#Region "Data Member: Name - Element"

    ''' <summary>
    '''   Name - Element.
    ''' </summary>
    Private WithEvents _Name As Framework.DataModel.Types.MetaString

    ''' <remarks>
    '''   Displayed name of the result
    ''' </remarks>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements IResultItem.Name, Core.INamedItem.Name
        Get
            Return Me._Name
        End Get
    End Property

#End Region

#Region "Data Member: Multiplier - Element"

    ''' <summary>
    '''   Multiplier - Element.
    ''' </summary>
    Private WithEvents _Multiplier As DataTypes.DoubleField

    ''' <remarks>
    '''   Result to be displayed will be multiplied by the value given in this tag
    ''' </remarks>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Multiplier() As DataTypes.DoubleField Implements IResultItem.Multiplier
        Get
            Return Me._Multiplier
        End Get
    End Property

#End Region

#Region "Data Member: Present - Element"

    ''' <summary>
    '''   Present - Element.
    ''' </summary>
    Private WithEvents _Present As DataTypes.BoolDataItem

    ''' <remarks>
    '''   Should the result be displayed?
    ''' </remarks>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Present() As DataTypes.BoolDataItem Implements IResultItem.Present
        Get
            Return Me._Present
        End Get
    End Property

#End Region

#Region "Data Member: Result - Element"

    ''' <summary>
    '''   Result - Element.
    ''' </summary>
    Private WithEvents _Result As Framework.DataModel.Types.MetaCSV

    ''' <remarks>
    '''   The actual result
    ''' </remarks>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Result() As Framework.DataModel.Types.MetaCSV Implements IResultItem.Result
        Get
            Return Me._Result
        End Get
    End Property

#End Region

End Class

#End Region

End Namespace
