' Represents one bend point with an integer Index and a vector Position, owned by a BendContainer
' whose "Bend" schema child it uses. Values come in through the SetDefaults constructor, through
' WriteXml reading the Index attribute and Position element, or through Merge followed by AddChild
' copying both fields from a source bend. WriteText writes the same shape back out as a <Bend
' Index="..."> element that wraps a <Position> element. Change events from either field are
' re-raised on the bend, and from there on the container.
Imports System.ComponentModel
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core

Namespace TransytResults
Public Class EntryLinkSourceNetconBend
    Implements IDisposable, IModelObject, Framework.DataModel.IHasIndex, IMembershipItem, BendContracts.IIndexedBend, TRANSYTDataModel.TRANSYTData.IBend

    Private _ParentIn As BendContainer
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Only stored and returned here; the membership contract sets it from outside.
    ''' </summary>
    Private _IsInCollection As Boolean = False
    ''' <summary>
    ''' Serialised as the Index attribute, not as a child element.
    ''' </summary>
    Private WithEvents _AttIndex As DataTypes.ResultIntField
    Private WithEvents _Position As Framework.DataModel.Types.MetaVector
    Private _IsDisposed As Boolean

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property [Parent]() As BendContainer
        Get
            Return _ParentIn
        End Get
    End Property
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _ParentIn
        End Get
    End Property
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return _IsInCollection
        End Get
        Set(ByVal value As Boolean)
            _IsInCollection = value
        End Set
    End Property
    ''' <summary>
    ''' The CollectionItem attribute marks both fields with True, False, whereas the container's
    ''' Bends list uses True, True.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
        Get
            Return _Position
        End Get
    End Property

    Public Sub New(ByVal parentIn As BendContainer)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The parent must be non-null with a schema holding a "Bend" child, or the lookup fails before
    ''' any field exists.
    ''' </summary>
    Public Sub New(ByVal parentIn As BendContainer, ByVal SetDefaults As Boolean)
        _ParentIn = parentIn
        _Schema = _ParentIn.Schema.Children("Bend")
        ' Fields are always created, so WriteXml and AddChild can load into them even when
        ' SetDefaults is False.
        _AttIndex = New DataTypes.ResultIntField(Me, "Index")
        _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")


        ' Only default construction fills in starting values. The False path is used when the
        ' values will be overwritten at once by XML.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
        End If
    End Sub
    ''' <summary>
    ''' Shares the source's field schemas but copies no values; AddChild, called by Merge, does that
    ''' step.
    ''' </summary>
    Public Sub New(ByVal parentIn As BendContainer, ByVal itemToClone As EntryLinkSourceNetconBend)
        _ParentIn = parentIn
        _Schema = itemToClone.Schema
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)

    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' Each field is disposed and then released, and the parent link is cut; a repeat call is
    ''' skipped by the _IsDisposed guard.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._IsDisposed Then
            If disposing Then
                _AttIndex.Dispose()
                _AttIndex = Nothing
                _Position.Dispose()
                _Position = Nothing

                _ParentIn = Nothing
            End If
        End If
        Me._IsDisposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Throws InvalidCastException unless parentIn is a BendContainer.
        Dim NewParent As BendContainer = CType(parentIn, BendContainer)
        Dim NewCopy As New EntryLinkSourceNetconBend(NewParent, Me)
        NewCopy.AddChild(Me)
        Return NewCopy
    End Function
    Public Sub AddChild(ByVal cloneSourceIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim cloneSource As EntryLinkSourceNetconBend = CType(cloneSourceIn, EntryLinkSourceNetconBend)
        ' Copies values into the fields made by the clone constructor, so the copy keeps no link
        ' to the source's field objects.
        _AttIndex.CopyFrom(cloneSource._AttIndex)
        _Position.CopyFrom(cloneSource._Position)
    End Sub

    Public Sub WriteXml(ByVal objectNode As XmlNode) Implements IModelObject.WriteXml

        ' Index is an attribute, hence the "@" in the path; if it is absent, the field keeps the
        ' value it was built with.
        Dim ChildAttNode As XmlNode = objectNode.SelectSingleNode("@Index")
        If ChildAttNode IsNot Nothing Then
            _AttIndex.LoadFromXml(ChildAttNode)
        End If


        ' A missing Position element leaves the vector as constructed, which matches the text
        ' writer's empty <Position/> case.
        Dim ChildNode As XmlNode = objectNode.SelectSingleNode("Position")
        If ChildNode IsNot Nothing Then
            _Position.LoadFromXml(ChildNode)
        End If

    End Sub
    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            ' For example, Index 3 with vector text "1 2" produces <Bend Index="3">, a newline,
            ' <Position>1 2</Position> and then </Bend>.
            streamWriterIn.Write("<Bend")
            streamWriterIn.Write(" Index=""")
            streamWriterIn.Write(_AttIndex.ToXmlValue())
            streamWriterIn.Write("""")

            streamWriterIn.WriteLine(">")

            Dim ChildString As String = _Position.SaveToXml()
            ' An empty vector string becomes a self-closing element, so the Position element is
            ' always present in the output.
            If ChildString = "" Then
                streamWriterIn.Write("<Position/>")
            Else
                streamWriterIn.Write("<Position>" & ChildString & "</Position>")
            End If

            streamWriterIn.WriteLine("</Bend>")
        End If 'Schema.ShouldSerialise
    End Sub

    ''' <summary>
    ''' One handler serves both fields and forwards the field itself as sender.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class
End Namespace
