Imports System.Xml
Imports System.IO

Namespace TransytResults
''' <summary>
''' Item Bend in an item of class LinkLaneNetconBends
''' </summary>
''' <remarks></remarks>
Public Class LinkLaneNetconBend
    Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, BendContracts.IIndexedBend, TRANSYTDataModel.TRANSYTData.IBend

    ''' <summary>
    ''' One bend point of a connector. It has an integer Index, stored as an XML attribute, and a
    ''' Position vector, stored as a child element.
    ''' </summary>
    Private m_Parent As LinkLaneNetconBends
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    Private WithEvents _AttIndex As DataTypes.ResultIntField
    Private WithEvents _Position As Framework.DataModel.Types.MetaVector
    Private m_IsDisposed As Boolean

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As LinkLaneNetconBends
        Get
            Return m_Parent
        End Get
    End Property

    Private ReadOnly Property Parent_Interface() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
        Get
            Return m_Schema
        End Get
    End Property

    ''' <summary>
    ''' This class never sets this property itself. It stays False unless other code sets it.
    ''' </summary>
    Public Property IsInCollection As Boolean = False Implements Core.IMembershipItem.IsInCollection

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
        Get
            Return _Position
        End Get
    End Property

    ' item constructor 
    Public Sub New(ByVal parentIn As LinkLaneNetconBends)
        Call Me.New(parentIn, True)
    End Sub

    ' item constructor 
    Public Sub New(ByVal parentIn As LinkLaneNetconBends, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        m_Schema = m_Parent.Schema.Children("Bend")
        ' The field is named "Index" to match the XML attribute that WriteXml reads as "@Index"
        ' and WriteText writes as Index="...".
        _AttIndex = New DataTypes.ResultIntField(Me, "Index")
        _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
        End If
    End Sub

    ' item clone constructor 
    Public Sub New(ByVal parentIn As LinkLaneNetconBends, ByVal itemToClone As LinkLaneNetconBend)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema
        ' Copies only the schemas. Merge copies the Index and Position values through AddChild.
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
    End Sub

    ''' <summary>
    ''' Returns True if the Bend instance has been disposed.
    ''' </summary>
    ''' <value></value>
    ''' <returns>True if disposed.</returns>
    ''' <remarks>This is not the same as ObjectDisposedException which tests if 
    ''' the .Net Framework object that represents the control has been disposed.</remarks>
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Disposes of the Bend instance.
    ''' </summary>
    ''' <param name="disposing">True if the child items should be disposed as well.</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_IsDisposed Then
            If disposing Then
                ' After this, AddChild, WriteXml and WriteText throw NullReferenceException, and a
                ' second Dispose is skipped by the guard.
                _AttIndex.Dispose()
                _AttIndex = Nothing
                _Position.Dispose()
                _Position = Nothing
                ' release reference to the parent item.
                m_Parent = Nothing
            End If
        End If
        ' note that the IsDisposed flag may also be used by any remaining CollectionUpdate 
        ' or DataChanged events to ignore any further event messages (which should not exist, 
        '   but just in case). So don't remove this line!
        m_IsDisposed = True
    End Sub

    ''' <summary>
    ''' Disposes of the Bend instance. 
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Create a new instance of Bend which is a clone of this one
    ''' </summary>
    ''' <param name="parentIn">The LinkLaneNetconBends instance which will be the parent of the new instance. May or may not be the same as the original instance parent - depending on circumstances.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim ParentCast As LinkLaneNetconBends = DirectCast(parentIn, LinkLaneNetconBends)
        Dim NewCopy As New LinkLaneNetconBend(ParentCast, Me)
        NewCopy.AddChild(Me)
        Return NewCopy
    End Function

    ''' <summary>
    ''' Copy data from an existing instance of Bend into this one.
    ''' </summary>
    ''' <param name="itemToCopy"></param>
    ''' <remarks></remarks>
    Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim CastItem As LinkLaneNetconBend = DirectCast(itemToCopy, LinkLaneNetconBend)
        ' Overwrites both values from the source. Throws InvalidCastException if itemToCopy is not
        ' a LinkLaneNetconBend.
        _AttIndex.CopyFrom(CastItem._AttIndex)
        _Position.CopyFrom(CastItem._Position)
    End Sub

    ''' <summary>
    ''' Populate the instance from an xmlNode
    ''' </summary>
    ''' <param name="xmlNode">The xml node containing the item data</param>
    ''' <remarks></remarks>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
        Dim XMLChildNode As XmlNode
        ' "@Index" selects the attribute, while "Position" below selects a child element. When
        ' either is absent, that value is left unchanged.
        XMLChildNode = xmlNode.SelectSingleNode("@Index")
        If XMLChildNode IsNot Nothing Then
            Call _AttIndex.LoadFromXml(XMLChildNode)
        End If
        XMLChildNode = xmlNode.SelectSingleNode("Position")
        If XMLChildNode IsNot Nothing Then
            Call _Position.LoadFromXml(XMLChildNode)
        End If
    End Sub

    ''' <summary>
    ''' Write out data in xml format
    ''' </summary>
    ''' <param name="streamWriter"></param>
    ''' <remarks></remarks>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
        Dim DataAsXML As String
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.Write("<Bend")
            streamWriter.Write(" Index=""")
            ' The value is placed between double quotes exactly as returned. No quoting or
            ' escaping is added here.
            streamWriter.Write(_AttIndex.ToXmlValue())
            streamWriter.Write("""")
            streamWriter.WriteLine(">")
            DataAsXML = _Position.SaveToXml()
            ' An empty position still produces a self-closing Position element, so every written
            ' Bend has one.
            If DataAsXML = "" Then
                streamWriter.Write("<Position/>")
            Else
                streamWriter.Write("<Position>" & DataAsXML & "</Position>")
            End If
            streamWriter.WriteLine("</Bend>")
        End If
    End Sub

    ''' <summary>
    ''' Forwards field changes upward with the original sender. LinkLaneNetconBends and then LinkLaneNetcon pass them
    ''' on unchanged.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class 'LinkLaneNetconBend

End Namespace
