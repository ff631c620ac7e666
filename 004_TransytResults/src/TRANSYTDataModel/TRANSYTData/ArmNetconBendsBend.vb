' Holds one bend point of an arm's network connection: an integer Index and a Position vector,
' both child fields owned by the bend. A bend is built under a bends collection, and its own
' "Bend" schema is looked up through that collection's schema. It is then filled in one of three
' ways: by default initialisation, by reading an XML node, or by copying another bend through
' Merge and AddChild. WriteText writes it back out as a Bend element with an Index attribute and a
' Position child. Change notices from either field are re-raised by the bend so that its parent
' can pass them further up.
Option Explicit On
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports BendContracts
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
Public Class ArmNetconBendsBend
    Implements IDisposable, IModelObject, Framework.DataModel.IHasIndex, IMembershipItem, IIndexedBend, IBend


#Region "Constructor(s)"

    Public Sub New(ByVal parentIn As ArmNetconBends)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The schema is found through the parent's Schema, so the parent must already have its own
    ''' schema assigned before any bend is built. With SetDefaults False both fields are created but
    ''' left uninitialised, which is how the XML reader builds bends it is about to fill.
    ''' </summary>
    Public Sub New(ByVal parentIn As ArmNetconBends, ByVal SetDefaults As Boolean)
        m_parent = parentIn
        m_schema = m_parent.Schema.Children("Bend")

		'   Child Attribute(s).
        _AttIndex = New ResultIntField(Me, "Index")
        _Position = New MetaVector(Me, "Position")

        If SetDefaults Then
            ' Set Default Values for attributes. 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
        End If
    End Sub

    ''' <summary>
    ''' Clone constructor: builds new, empty fields that reuse the source fields' schemas but copies
    ''' no values. Merge follows it with AddChild to copy the values.
    ''' </summary>
    Public Sub New(ByVal parentIn As ArmNetconBends, ByVal itemToClone As ArmNetconBendsBend)
        m_parent = parentIn
        m_schema = itemToClone.Schema

        '   Child Attribute(s).
        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New MetaVector(Me, itemToClone._Position.Schema)
    End Sub

#End Region


#Region "Dispose"

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Cleanup runs only on the first call; a later call finds m_isDisposed set and skips the
    ''' fields, which are already Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_isDisposed Then
            If disposing Then ' Dispose managed resources. 

                '   Child Attribute(s).
                _AttIndex.Dispose()
                ' Assigning Nothing to a WithEvents field also unhooks PassOnDataChangedEvent from
                ' the disposed field.
                _AttIndex = Nothing
                _Position.Dispose()
                _Position = Nothing

                ' References to Parent(s). 
                m_parent = Nothing
            End If
        End If
        m_isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Rather put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "XML Serialisation"

    ''' <summary>
    ''' Returns a new bend attached to parentObject, which must be an ArmNetconBends or the cast
    ''' throws. The clone constructor gives the new bend its own fields, and AddChild then copies
    ''' Index and Position into them, so the copy shares no field objects with this bend.
    ''' </summary>
    Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim Parent As ArmNetconBends = DirectCast(parentObject, ArmNetconBends)
        Dim item As New ArmNetconBendsBend(Parent, Me)
        item.AddChild(Me)
        Return item
    End Function

    ''' <summary>
    ''' source must be an ArmNetconBendsBend; its values are copied into this bend's existing fields
    ''' rather than replacing the field objects.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemToCopy As ArmNetconBendsBend = DirectCast(source, ArmNetconBendsBend)

        '   Child Attribute(s).
        _AttIndex.CopyFrom(itemToCopy._AttIndex)
        _Position.CopyFrom(itemToCopy._Position)
    End Sub

    ''' <summary>
    ''' Reads node into this bend. The Index attribute and the Position child element are each
    ''' loaded only when present, so a missing one leaves that field as it was.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
        Dim NodeToRead As XmlNode

        '   Child Attribute(s).
        NodeToRead = node.SelectSingleNode("@Index")
        If NodeToRead IsNot Nothing Then
            _AttIndex.LoadFromXml(NodeToRead)
        End If
        NodeToRead = node.SelectSingleNode("Position")
        If NodeToRead IsNot Nothing Then
            _Position.LoadFromXml(NodeToRead)
        End If
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' When the schema check fails, the bend writes nothing at all, not even an empty element.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
            Return
        End If
        writer.Write("<Bend")

        '   Child Attribute(s).
        writer.Write(" Index=" + Chr(34))
        writer.Write(_AttIndex.ToXmlValue())
        writer.Write("""")

        writer.WriteLine(">")

        Dim strXmlData As String = _Position.SaveToXml()

        ' An empty Position text is written as a self-closing Position element; otherwise the text
        ' is wrapped in Position start and end tags.
        If strXmlData = "" Then
            writer.Write("<Position/>")
        Else
            writer.Write("<Position>" + strXmlData + "</Position>")
        End If

        writer.WriteLine("</Bend>")
    End Sub

#End Region


#Region "Schema Property"

    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return m_schema
        End Get
    End Property

#End Region


#Region "Events"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Change events from both fields arrive here and are re-raised with the same sender and hint,
    ''' so listeners above see which field reported the change.
    ''' </summary>
    Private Sub PassOnDataChangedEvent(ByVal UpdatedObject As IHierarchyNode, ByVal hint As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(UpdatedObject, hint)
    End Sub

#End Region

#Region "Class Members"

    Private m_parent As ArmNetconBends      ' Reference to Parent object.
    Private ReadOnly m_schema As SchemaElement
    ''' <summary>
    ''' Starts False and is only stored and reported through IsInCollection; nothing in this class
    ''' changes it.
    ''' </summary>
    Private m_isInCollection As Boolean = False                         ' Used to track whether object is in a collection.
    Private m_isDisposed As Boolean                         ' To detect redundant calls

    ' Child Attribute member variables. 
    Private WithEvents _AttIndex As ResultIntField
    Private WithEvents _Position As MetaVector

#End Region

#Region "Class Public Properties"

	Public ReadOnly Property Parent() As ArmNetconBends
		Get
			Return m_parent
		End Get
	End Property

    ''' <summary>
    ''' Gives IHierarchyNode callers the same parent, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_parent
        End Get
    End Property

	' Child Attribute(s).
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return m_isInCollection
        End Get
        Set(ByVal Value As Boolean)
            m_isInCollection = Value
        End Set
    End Property


    <CollectionItem(True, False)> _
    Public ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    ''' <summary>
    ''' The same vector object serves both IIndexedBend.Position and IBend.Position.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property Position() As MetaVector Implements IIndexedBend.Position, IBend.Position
        Get
            Return _Position
        End Get
    End Property

#End Region

End Class
End Namespace
