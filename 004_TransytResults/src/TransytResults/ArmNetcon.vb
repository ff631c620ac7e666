' Holds the network-connection settings of an arm: a bends collection and five boolean flags for
' user movements, automatic setting of those movements and pedestrian double-head display. All of
' these are owned child objects. Construction looks up the Netcon schema through the parent Arm
' and builds each child against it. The children are then filled by default initialisation, by
' reading an XML node, or by copying another instance through Merge and AddChild. WriteText writes
' the collection followed by the five flags inside a Netcon element. Every child's change event is
' re-raised from here, and the IMovementSettings members map onto the same children.
Option Explicit On
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class ArmNetcon
    Implements IDisposable, IModelObject, IMovementSettings


#Region "Constructor(s)"

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Arm)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Order matters here: m_schema must be assigned before the bends collection is built, because
    ''' ArmNetconBends reads this object's Schema to find its own "Bends" schema. SetDefaults is
    ''' passed through. With True, the collection starts with its default bends (Index 0 and 1) and
    ''' every flag is initialised; with False, everything is left empty for a reader to fill.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Arm, ByVal SetDefaults As Boolean)
        m_parent = parentIn
        m_schema = m_parent.Schema.Children("Netcon")

        ' Child Collection(s). 
        _Bends = New ArmNetconBends(Me, SetDefaults)

        '   Child Attribute(s).
        _LeftUserMovement = New BoolDataItem(Me, "LeftUserMovement")
        _AheadUserMovement = New BoolDataItem(Me, "AheadUserMovement")
        _RightUserMovement = New BoolDataItem(Me, "RightUserMovement")
        _AutoSetUserMovements = New BoolDataItem(Me, "AutoSetUserMovements")
        _ShowPedDoubleHead = New BoolDataItem(Me, "ShowPedDoubleHead")

        If SetDefaults Then
            ' Set Default Values for attributes. 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_LeftUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AheadUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RightUserMovement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoSetUserMovements)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedDoubleHead)
        End If
    End Sub

    ''' <summary>
    ''' Clone constructor: the collection and each flag are rebuilt with the source's schemas but no
    ''' values, and the bends collection starts empty. Merge supplies the values afterwards through
    ''' AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Arm, ByVal itemToClone As ArmNetcon)
        m_parent = parentIn
        m_schema = itemToClone.Schema

        ' Child Collection(s). 
        _Bends = New ArmNetconBends(Me, itemToClone._Bends)

        '   Child Attribute(s).
        _LeftUserMovement = New BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
        _AheadUserMovement = New BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
        _RightUserMovement = New BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
        _AutoSetUserMovements = New BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
        _ShowPedDoubleHead = New BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
    End Sub

#End Region


#Region "Dispose"

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Cleanup runs only on the first call. The bends collection disposes its own bends before
    ''' itself, and assigning Nothing to each WithEvents field detaches the forwarding handler.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_isDisposed Then
            If disposing Then ' Dispose managed resources. 

                ' Child Collection(s). 
                _Bends.Dispose()
                _Bends = Nothing

                '   Child Attribute(s).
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
    ''' Copies this object under a new Arm; parentObject must be an Arm or the cast throws. The
    ''' clone constructor gives empty children, then AddChild copies the bends and flags, so the
    ''' result holds its own bend objects rather than this instance's.
    ''' </summary>
    Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim Parent As TRANSYTDataModel.TRANSYTData.Arm = DirectCast(parentObject, TRANSYTDataModel.TRANSYTData.Arm)
        Dim item As New ArmNetcon(Parent, Me)
        item.AddChild(Me)
        Return item
    End Function

    ''' <summary>
    ''' source must be an ArmNetcon. The bends collection replaces its whole contents with merged
    ''' copies of the source's bends, then each flag copies its value from the matching source flag.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemToCopy As ArmNetcon = DirectCast(source, ArmNetcon)

        ' Child Collection(s). 
        _Bends.AddChild(itemToCopy._Bends)

        '   Child Attribute(s).
        _LeftUserMovement.CopyFrom(itemToCopy._LeftUserMovement)
        _AheadUserMovement.CopyFrom(itemToCopy._AheadUserMovement)
        _RightUserMovement.CopyFrom(itemToCopy._RightUserMovement)
        _AutoSetUserMovements.CopyFrom(itemToCopy._AutoSetUserMovements)
        _ShowPedDoubleHead.CopyFrom(itemToCopy._ShowPedDoubleHead)
    End Sub

    ''' <summary>
    ''' Reads node into this object. Each child element is read only when present, so an element
    ''' missing from the XML leaves that child unchanged. For example, with no Bends element the
    ''' bends already held, such as the two defaults, remain; a Bends element with no Bend children
    ''' clears them.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
        Dim NodeToRead As XmlNode

        ' Child Collection(s). 
        NodeToRead = node.SelectSingleNode("Bends")
        If NodeToRead IsNot Nothing Then
            _Bends.WriteXml(NodeToRead)
        End If

        '   Child Attribute(s).
        NodeToRead = node.SelectSingleNode("LeftUserMovement")
        If NodeToRead IsNot Nothing Then
            _LeftUserMovement.ReadXml(NodeToRead)
        End If
        NodeToRead = node.SelectSingleNode("AheadUserMovement")
        If NodeToRead IsNot Nothing Then
            _AheadUserMovement.ReadXml(NodeToRead)
        End If
        NodeToRead = node.SelectSingleNode("RightUserMovement")
        If NodeToRead IsNot Nothing Then
            _RightUserMovement.ReadXml(NodeToRead)
        End If
        NodeToRead = node.SelectSingleNode("AutoSetUserMovements")
        If NodeToRead IsNot Nothing Then
            _AutoSetUserMovements.ReadXml(NodeToRead)
        End If
        NodeToRead = node.SelectSingleNode("ShowPedDoubleHead")
        If NodeToRead IsNot Nothing Then
            _ShowPedDoubleHead.ReadXml(NodeToRead)
        End If
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' A failed schema check suppresses the whole Netcon element, bends included.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
            Return
        End If
        ' The flags below are written with Write rather than WriteLine, so after the Bends block
        ' all five share one line, which the closing Netcon tag ends.
        writer.WriteLine("<Netcon>")


        ' Child Collection(s). 
        _Bends.WriteText(writer)

        '   Child Attribute(s).
        Dim strXmlData As String = _LeftUserMovement.WriteXml()

        ' A flag whose text is empty becomes a self-closing element; otherwise it is written as
        ' start tag, text and end tag. The same pattern repeats for each flag.
        If strXmlData = "" Then
            writer.Write("<LeftUserMovement/>")
        Else
            writer.Write("<LeftUserMovement>" + strXmlData + "</LeftUserMovement>")
        End If
        ' strXmlData is reused for each flag in turn, and this sequence fixes the output order:
        ' Left, Ahead, Right, AutoSet, then ShowPedDoubleHead.
        strXmlData = _AheadUserMovement.WriteXml()

        If strXmlData = "" Then
            writer.Write("<AheadUserMovement/>")
        Else
            writer.Write("<AheadUserMovement>" + strXmlData + "</AheadUserMovement>")
        End If
        strXmlData = _RightUserMovement.WriteXml()

        If strXmlData = "" Then
            writer.Write("<RightUserMovement/>")
        Else
            writer.Write("<RightUserMovement>" + strXmlData + "</RightUserMovement>")
        End If
        strXmlData = _AutoSetUserMovements.WriteXml()

        If strXmlData = "" Then
            writer.Write("<AutoSetUserMovements/>")
        Else
            writer.Write("<AutoSetUserMovements>" + strXmlData + "</AutoSetUserMovements>")
        End If
        strXmlData = _ShowPedDoubleHead.WriteXml()

        If strXmlData = "" Then
            writer.Write("<ShowPedDoubleHead/>")
        Else
            writer.Write("<ShowPedDoubleHead>" + strXmlData + "</ShowPedDoubleHead>")
        End If

        writer.WriteLine("</Netcon>")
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
    ''' One handler serves the collection and all five flags. It re-raises each event with the
    ''' sender and hint the child reported, so listeners on this object hear about changes anywhere
    ''' below it.
    ''' </summary>
    Private Sub PassOnDataChangedEvent(ByVal UpdatedObject As IHierarchyNode, ByVal hint As IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
        RaiseEvent DataChangedEvent(UpdatedObject, hint)
    End Sub

#End Region

#Region "Class Members"

    ''' <summary>
    ''' Kept until Dispose clears it; after that, Parent and the IHierarchyNode view both return
    ''' Nothing.
    ''' </summary>
    Private m_parent As TRANSYTDataModel.TRANSYTData.Arm        ' Reference to Parent object.
    Private ReadOnly m_schema As SchemaElement
    Private m_isDisposed As Boolean                         ' To detect redundant calls

    ' Child Collection member variables. 
    Private WithEvents _Bends As ArmNetconBends

    '   Child Attribute member variables. 
    Private WithEvents _LeftUserMovement As BoolDataItem
    Private WithEvents _AheadUserMovement As BoolDataItem
    Private WithEvents _RightUserMovement As BoolDataItem
    Private WithEvents _AutoSetUserMovements As BoolDataItem
    Private WithEvents _ShowPedDoubleHead As BoolDataItem

#End Region

#Region "Class Public Properties"

    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.Arm
        Get
            Return m_parent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_parent
        End Get
    End Property

    ' Child Collection(s). 
    Private ReadOnly Property IMovementSettings_Bends() As IBendCollection Implements IMovementSettings.Bends
        Get
            ' IMovementSettings callers get the same collection object as the public Bends
            ' property, typed only as IBendCollection.
            Return _Bends
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Bends() As ArmNetconBends
        Get
            Return _Bends
        End Get
    End Property


    '   Child Attribute(s).

    <CollectionItem(True, False)> _
    Public ReadOnly Property LeftUserMovement() As BoolDataItem Implements IMovementSettings.LeftUserMovement
        Get
            ' Each flag property returns the owned field object itself, so changes made through it
            ' change the stored setting directly.
            Return _LeftUserMovement
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property AheadUserMovement() As BoolDataItem Implements IMovementSettings.AheadUserMovement
        Get
            Return _AheadUserMovement
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property RightUserMovement() As BoolDataItem Implements IMovementSettings.RightUserMovement
        Get
            Return _RightUserMovement
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property AutoSetUserMovements() As BoolDataItem Implements IMovementSettings.AutoSetUserMovements
        Get
            Return _AutoSetUserMovements
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property ShowPedDoubleHead() As BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
        Get
            Return _ShowPedDoubleHead
        End Get
    End Property

#End Region

End Class
End Namespace
