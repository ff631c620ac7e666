Imports System.Xml
Imports System.IO

Namespace TransytResults
''' <summary>
''' Item Netcon in an item of class LinkLane
''' </summary>
''' <remarks></remarks>
Public Class LinkLaneNetcon
    Implements IDisposable, Core.IModelObject, IMovementSettings

    ''' <summary>
    ''' Data for one lane connector: its bend list plus five flag items. Every child is created by
    ''' the constructors and stays in place until Dispose, which sets them all to Nothing.
    ''' </summary>
    Private m_Parent As LinkLane
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    Private WithEvents _Bends As LinkLaneNetconBends
    Private WithEvents _LeftUserMovement As DataTypes.BoolDataItem
    Private WithEvents _AheadUserMovement As DataTypes.BoolDataItem
    Private WithEvents _RightUserMovement As DataTypes.BoolDataItem
    Private WithEvents _AutoSetUserMovements As DataTypes.BoolDataItem
    Private WithEvents _ShowPedDoubleHead As DataTypes.BoolDataItem
    Private m_IsDisposed As Boolean

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As LinkLane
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

    Private ReadOnly Property Bends_Interface() As IBendCollection Implements IMovementSettings.Bends
        Get
            Return _Bends
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Bends() As LinkLaneNetconBends
        Get
            Return _Bends
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LeftUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.LeftUserMovement
        Get
            Return _LeftUserMovement
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AheadUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.AheadUserMovement
        Get
            Return _AheadUserMovement
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RightUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.RightUserMovement
        Get
            Return _RightUserMovement
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AutoSetUserMovements() As DataTypes.BoolDataItem Implements IMovementSettings.AutoSetUserMovements
        Get
            Return _AutoSetUserMovements
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ShowPedDoubleHead() As DataTypes.BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
        Get
            Return _ShowPedDoubleHead
        End Get
    End Property

    ' item constructor 
    Public Sub New(ByVal parentIn As LinkLane)
        Call Me.New(parentIn, True)
    End Sub

    ' item constructor 
    Public Sub New(ByVal parentIn As LinkLane, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' Requires a non-null parent whose schema has a "Netcon" child. Otherwise this line throws
        ' before any child exists.
        m_Schema = m_Parent.Schema.Children("Netcon")
        ' SetDefaults is passed down, so a default connector starts with two default bends. With
        ' False the bend list starts empty.
        _Bends = New LinkLaneNetconBends(Me, SetDefaults)
        _LeftUserMovement = New DataTypes.BoolDataItem(Me, "LeftUserMovement")
        _AheadUserMovement = New DataTypes.BoolDataItem(Me, "AheadUserMovement")
        _RightUserMovement = New DataTypes.BoolDataItem(Me, "RightUserMovement")
        _AutoSetUserMovements = New DataTypes.BoolDataItem(Me, "AutoSetUserMovements")
        _ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, "ShowPedDoubleHead")
        ' With SetDefaults False the flags keep whatever the data item constructor gives them.
        ' Values are then expected to come from a later WriteXml or AddChild.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LeftUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AheadUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RightUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoSetUserMovements)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedDoubleHead)
        End If
    End Sub

    ' item clone constructor 
    Public Sub New(ByVal parentIn As LinkLane, ByVal itemToClone As LinkLaneNetcon)
        m_Parent = parentIn
        ' The clone constructor only builds the same structure on the same schemas. It copies no
        ' values and leaves the bend list empty. Merge fills it by calling AddChild straight
        ' afterwards.
        m_Schema = itemToClone.Schema
        _Bends = New LinkLaneNetconBends(Me, itemToClone._Bends)
        _LeftUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
        _AheadUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
        _RightUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
        _AutoSetUserMovements = New DataTypes.BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
        _ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
    End Sub

    ''' <summary>
    ''' Returns True if the Netcon instance has been disposed.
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
    ''' Disposes of the Netcon instance.
    ''' </summary>
    ''' <param name="disposing">True if the child items should be disposed as well.</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Guards against a second call, which would otherwise dispose children that are already
        ' Nothing and throw.
        If Not m_IsDisposed Then
            If disposing Then
                ' Once these are Nothing, any later AddChild, WriteXml or WriteText on this
                ' instance throws NullReferenceException.
                _Bends.Dispose()
                _Bends = Nothing
                _LeftUserMovement.Dispose()
                _LeftUserMovement = Nothing
                _AheadUserMovement.Dispose()
                _AheadUserMovement = Nothing
                _RightUserMovement.Dispose()
                _RightUserMovement = Nothing
                _AutoSetUserMovements.Dispose()
                _AutoSetUserMovements = Nothing
                _ShowPedDoubleHead.Dispose()
                _ShowPedDoubleHead = Nothing
                m_Parent = Nothing
            End If
        End If
        ' note that the IsDisposed flag is also used by any remaining CollectionUpdate 
        ' or DataChanged events to ignore any further event messages (which should not exist, 
        '   but just in case). So don't remove this line!
        m_IsDisposed = True
    End Sub

    ''' <summary>
    ''' Disposes of the Netcon instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Create a new instance of Netcon which is a clone of this one
    ''' </summary>
    ''' <param name="parentIn">The LinkLane instance which will be the parent of the new instance. May or may not be the same as the original instance parent.</param>
    ''' <returns></returns>
    ''' <remarks>Used when copying all or part of a network</remarks>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Throws InvalidCastException if parentIn is not a LinkLane. The copy is built against that
        ' parent's schema-independent clone constructor, so it works for any LinkLane.
        Dim ParentCast As LinkLane = DirectCast(parentIn, LinkLane)
        Dim NewCopy As New LinkLaneNetcon(ParentCast, Me)
        ' Construction and copying are two steps: the clone constructor makes empty children, and
        ' AddChild then copies the bends and flag values into them.
        NewCopy.AddChild(Me)
        Return NewCopy
    End Function

    ''' <summary>
    ''' Copy data from an existing instance of Netcon into this one.
    ''' </summary>
    ''' <param name="itemToCopy">The instance to copy from.</param>
    ''' <remarks>Used when moving or copying network data within the application.</remarks>
    Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Overwrites rather than appends. The bend list is cleared and refilled, and each flag
        ' takes the source value. Throws InvalidCastException for any other node type.
        Dim CastItem As LinkLaneNetcon = DirectCast(itemToCopy, LinkLaneNetcon)
        _Bends.AddChild(CastItem._Bends)
        _LeftUserMovement.CopyFrom(CastItem._LeftUserMovement)
        _AheadUserMovement.CopyFrom(CastItem._AheadUserMovement)
        _RightUserMovement.CopyFrom(CastItem._RightUserMovement)
        _AutoSetUserMovements.CopyFrom(CastItem._AutoSetUserMovements)
        _ShowPedDoubleHead.CopyFrom(CastItem._ShowPedDoubleHead)
    End Sub

    ''' <summary>
    ''' Populate the instance from an xmlNode
    ''' </summary>
    ''' <param name="xmlNode">The xml node containing the item data</param>
    ''' <remarks>Normally used to populate network data following loading from file.</remarks>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
        ' Despite its name, this method reads from xmlNode into the instance. Any element missing
        ' from the node leaves that child's current value untouched, such as defaults or earlier
        ' values.
        Dim XMLChildNode As XmlNode
        ' A bare name in SelectSingleNode matches direct child elements only. Element order in the
        ' file does not matter here.
        XMLChildNode = xmlNode.SelectSingleNode("Bends")
        If XMLChildNode IsNot Nothing Then
            Call _Bends.WriteXml(XMLChildNode)
        End If
        XMLChildNode = xmlNode.SelectSingleNode("LeftUserMovement")
        If XMLChildNode IsNot Nothing Then
            Call _LeftUserMovement.ReadXml(XMLChildNode)
        End If
        XMLChildNode = xmlNode.SelectSingleNode("AheadUserMovement")
        If XMLChildNode IsNot Nothing Then
            Call _AheadUserMovement.ReadXml(XMLChildNode)
        End If
        XMLChildNode = xmlNode.SelectSingleNode("RightUserMovement")
        If XMLChildNode IsNot Nothing Then
            Call _RightUserMovement.ReadXml(XMLChildNode)
        End If
        XMLChildNode = xmlNode.SelectSingleNode("AutoSetUserMovements")
        If XMLChildNode IsNot Nothing Then
            Call _AutoSetUserMovements.ReadXml(XMLChildNode)
        End If
        XMLChildNode = xmlNode.SelectSingleNode("ShowPedDoubleHead")
        If XMLChildNode IsNot Nothing Then
            Call _ShowPedDoubleHead.ReadXml(XMLChildNode)
        End If
    End Sub

    ''' <summary>
    ''' Write out data in xml format
    ''' </summary>
    ''' <param name="streamWriter">The file to write data to.</param>
    ''' <remarks>Used when writing a network file.
    ''' </remarks>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
        Dim DataAsXML As String
        ' When the schema is not permitted, nothing is written, not even an empty Netcon element.
        ' On reading, WriteXml tolerates the missing elements.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.WriteLine("<Netcon>")
            ' Bends are written first and then the flags. The flags use Write, not WriteLine, so
            ' they share one line. This is harmless to XML.
            _Bends.WriteText(streamWriter)
            DataAsXML = _LeftUserMovement.WriteXml()
            ' An empty value is still written as a self-closing element, so every flag element is
            ' always present in the output.
            If DataAsXML = "" Then
                streamWriter.Write("<LeftUserMovement/>")
            Else
                ' The value is inserted exactly as the data item returns it. No escaping is done
                ' at this level.
                streamWriter.Write("<LeftUserMovement>" & DataAsXML & "</LeftUserMovement>")
            End If
            DataAsXML = _AheadUserMovement.WriteXml()
            If DataAsXML = "" Then
                streamWriter.Write("<AheadUserMovement/>")
            Else
                streamWriter.Write("<AheadUserMovement>" & DataAsXML & "</AheadUserMovement>")
            End If
            DataAsXML = _RightUserMovement.WriteXml()
            If DataAsXML = "" Then
                streamWriter.Write("<RightUserMovement/>")
            Else
                streamWriter.Write("<RightUserMovement>" & DataAsXML & "</RightUserMovement>")
            End If
            DataAsXML = _AutoSetUserMovements.WriteXml()
            If DataAsXML = "" Then
                streamWriter.Write("<AutoSetUserMovements/>")
            Else
                streamWriter.Write("<AutoSetUserMovements>" & DataAsXML & "</AutoSetUserMovements>")
            End If
            DataAsXML = _ShowPedDoubleHead.WriteXml()
            If DataAsXML = "" Then
                streamWriter.Write("<ShowPedDoubleHead/>")
            Else
                streamWriter.Write("<ShowPedDoubleHead>" & DataAsXML & "</ShowPedDoubleHead>")
            End If
            streamWriter.WriteLine("</Netcon>")
        End If
    End Sub

    ''' <summary>
    ''' Forwards each child change with the original sender, so listeners can see which leaf
    ''' changed. Bend changes arrive here already forwarded through LinkLaneNetconBends.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
End Class 'LinkLaneNetcon
End Namespace
