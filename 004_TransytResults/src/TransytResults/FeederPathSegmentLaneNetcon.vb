Imports System.Drawing.Drawing2D


#Region " Class Netcon "

Namespace TransytResults
''' <summary>
''' Holds the bends and the five movement flags under one FeederPathSegmentLane parent. Every child is created in
''' the constructor and stays non-Nothing until Dispose. The copy, paste and XML methods depend on
''' that, because none of them check for Nothing.
''' </summary>
Public Class FeederPathSegmentLaneNetcon
    Implements IMovementSettings
    Implements IDisposable


#Region " Events "

    ' Use this event to fire when one of your child data items fires its DataChanged event.
    ' This way your parent DataItem is notified and passes this notification up to its parent etc.
    ' Finally the Session receives notification of a change occurring somewhere in the data model,
    ' The viewers can act on this and update themselves as appropriate.
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' The child's own sender and args are passed on unchanged, so listeners higher up see which
    ''' child changed rather than this item.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

#Region " Parents "

    Private _parent As FeederPathSegmentLane

    Public ReadOnly Property Parent() As FeederPathSegmentLane
        Get
            Return _parent
        End Get
    End Property

    Private ReadOnly Property IParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property


#End Region

#Region " Schema "

    Private ReadOnly _schema As SchemaModel.SchemaElement

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

#End Region

#Region " Children "

#Region " Bends "

    Private WithEvents _Bends As BendList

    Private ReadOnly Property IBends() As IBendCollection Implements IMovementSettings.Bends
        Get
            Return _Bends
        End Get
    End Property

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Bends() As BendList
        Get
            Return _Bends
        End Get
    End Property

#End Region

#Region " LeftUserMovement "

    Private WithEvents _LeftUserMovement As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property LeftUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.LeftUserMovement
        Get
            Return _LeftUserMovement
        End Get

    End Property

#End Region

#Region " AheadUserMovement "

    Private WithEvents _AheadUserMovement As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AheadUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.AheadUserMovement
        Get
            Return _AheadUserMovement
        End Get

    End Property

#End Region

#Region " RightUserMovement "

    Private WithEvents _RightUserMovement As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property RightUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.RightUserMovement
        Get
            Return _RightUserMovement
        End Get

    End Property

#End Region

#Region " AutoSetUserMovements "

    Private WithEvents _AutoSetUserMovements As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AutoSetUserMovements() As DataTypes.BoolDataItem Implements IMovementSettings.AutoSetUserMovements
        Get
            Return _AutoSetUserMovements
        End Get

    End Property

#End Region

#Region " ShowPedDoubleHead "

    Private WithEvents _ShowPedDoubleHead As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ShowPedDoubleHead() As DataTypes.BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
        Get
            Return _ShowPedDoubleHead
        End Get

    End Property

#End Region

#End Region


#Region " Initialisation "

    Public Sub New(ByVal parentIn As FeederPathSegmentLane)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, and its schema must have a "Netcon" child. _schema has to be
    ''' set before the BendList is created, because the BendList constructor reads this item's
    ''' Schema.Children("Bends"). With SetDefaults False the bend list starts empty instead of
    ''' holding two default bends.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegmentLane, ByVal SetDefaults As Boolean)
        MyBase.New()
        ' Set parent.
        _parent = parentIn
        ' Set schema.
        _schema = _parent.Schema.Children("Netcon")
        ' Create child items.
        _Bends = New BendList(Me, SetDefaults)
        _LeftUserMovement = New DataTypes.BoolDataItem(Me, "LeftUserMovement")
        _AheadUserMovement = New DataTypes.BoolDataItem(Me, "AheadUserMovement")
        _RightUserMovement = New DataTypes.BoolDataItem(Me, "RightUserMovement")
        _AutoSetUserMovements = New DataTypes.BoolDataItem(Me, "AutoSetUserMovements")
        _ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, "ShowPedDoubleHead")

        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LeftUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AheadUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RightUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AutoSetUserMovements)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ShowPedDoubleHead)
        End If
    End Sub

#End Region

#Region " Clone "

    ' The copy constructor.
    ' This simply performs a deep copy of all members.
    ' Ideally the IPlugin would create a copy and then 
    ' pass the copy to UtilDataModel.Paste() which copies
    ' the values into the original instance.
    Public Sub New(ByVal parentIn As FeederPathSegmentLane, _
                   ByVal itemToClone As FeederPathSegmentLaneNetcon)
        ' Only schemas are taken from itemToClone: the bend list starts empty and no flag values
        ' are copied. The data arrives when AddChild is called on the new item, as Merge does, so
        ' this constructor on its own gives an empty shell.
        MyBase.New()
        ' Set parent.
        _parent = parentIn
        ' Set schema. If we created a dummy item to store the data being imported from XML 
        ' we need to ensure that the schema is valid.
        _schema = itemToClone.Schema
        ' Create child items.
        _Bends = New BendList(Me, itemToClone._Bends)
        _LeftUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
        _AheadUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
        _RightUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
        _AutoSetUserMovements = New DataTypes.BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
        _ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
    End Sub

#End Region

#Region " Disposal "

#Region " IsDisposed "

    ' Use a backing field rather than relying upon the presence or 
    ' otherwise of some other data in order to record wthether the
    ' item has been disposed. Some items may legitimately set themselves 
    ' to Nothing during the course of their life.
    Private _isDisposed As Boolean

    ' By default IsDisposed simply returns this private variable.
    ' In classes where Dispose(True) does not normally set all 
    ' variables to Nothing (i.e. only those variables which need explicit 
    ' disposal) the IsDisposed Property can be overridden
    ' and the disposal status of some variable which Dispose(True) sets
    ' to Nothing should  be checked
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

#End Region

#Region " Dispose "

    ' This procedure is essential otherwise unmanaged code (i.e. action
    ' links) do not get properly disposed.
    ' Dispose any child items first and then this item.

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Is the object not already disposed?
        If Not Me._isDisposed Then
            ' Is the dispose process running?
            If disposing Then
                ' Dispose, release and set to nothing any
                ' child objects here.
                _Bends.Dispose()
                ' Each field is set to Nothing after it is disposed. After Dispose the child
                ' properties return Nothing, and any call that reaches a child fails with a
                ' NullReferenceException.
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
                _parent = Nothing
            End If
        End If
        ' Set a flag so we know that the object has been disposed.
        Me._isDisposed = True
    End Sub

    ''' <summary>
    ''' A second call does nothing more, because _isDisposed skips the child disposal, which would
    ''' otherwise call Dispose on fields already set to Nothing. Dispose(False) only sets the flag.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Call to the protected Dispose method.
        Dispose(True)
        ' Tell the the garbage collector not to call the Finalize 
        ' method of this instance.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region " Cloning "


    ''' <summary>
    ''' parentIn must be a FeederPathSegmentLane, or DirectCast throws InvalidCastException. The copy constructor
    ''' builds an empty item with matching schemas, and AddChild then fills it from this item.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Cast output parameter to correct type.
        Dim newParent As FeederPathSegmentLane = DirectCast(parentIn, FeederPathSegmentLane)
        ' Create new object using the copy constructor.
        Dim clone As New FeederPathSegmentLaneNetcon(newParent, Me)

        ' Use AddChild() to copy all data.
        clone.AddChild(Me)

        Return DirectCast(clone, Core.IModelObject)

    End Function

    ''' <summary>
    ''' itemIn must be a FeederPathSegmentLaneNetcon, or DirectCast throws InvalidCastException. The bends are replaced,
    ''' not appended to: the bend list is cleared and refilled with copies of the source's bends.
    ''' </summary>
    Public Sub AddChild(ByVal itemIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

        ' Casting is safe because this class can only have the same type of parent.
        Dim itemToPaste As FeederPathSegmentLaneNetcon = DirectCast(itemIn, FeederPathSegmentLaneNetcon)

        ' Copy the data of any child items.
        _Bends.AddChild(itemToPaste._Bends)
        _LeftUserMovement.CopyFrom(itemToPaste._LeftUserMovement)
        _AheadUserMovement.CopyFrom(itemToPaste._AheadUserMovement)
        _RightUserMovement.CopyFrom(itemToPaste._RightUserMovement)
        _AutoSetUserMovements.CopyFrom(itemToPaste._AutoSetUserMovements)
        _ShowPedDoubleHead.CopyFrom(itemToPaste._ShowPedDoubleHead)

    End Sub

#End Region

#Region " XML Input "

    ''' <summary>
    ''' Despite its name, this loads values from xmlNode. An absent child element leaves the current
    ''' value as it was. A missing Bends element therefore keeps the bends already held, such as the
    ''' two defaults, while a Bends element with no Bend inside empties the list. Only the first
    ''' element of each name is read.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml


        ' Use SelectSingleNode in order to select the first of any nodes 
        ' regardless of whether we are using a one to many attribute or not
        ' If a one-to-many attribute/child-item then more than one of these
        ' nodes will be present.

        ' Read the data of any child items.
        Dim tempNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("Bends")
        If Not tempNode Is Nothing Then
            _Bends.WriteXml(tempNode)
        End If

        tempNode = xmlNode.SelectSingleNode("LeftUserMovement")
        If Not tempNode Is Nothing Then
            _LeftUserMovement.ReadXml(tempNode)
        End If

        tempNode = xmlNode.SelectSingleNode("AheadUserMovement")
        If Not tempNode Is Nothing Then
            _AheadUserMovement.ReadXml(tempNode)
        End If

        tempNode = xmlNode.SelectSingleNode("RightUserMovement")
        If Not tempNode Is Nothing Then
            _RightUserMovement.ReadXml(tempNode)
        End If

        tempNode = xmlNode.SelectSingleNode("AutoSetUserMovements")
        If Not tempNode Is Nothing Then
            _AutoSetUserMovements.ReadXml(tempNode)
        End If

        tempNode = xmlNode.SelectSingleNode("ShowPedDoubleHead")
        If Not tempNode Is Nothing Then
            _ShowPedDoubleHead.ReadXml(tempNode)
        End If

    End Sub

#End Region

#Region " XML Output "

    ' Generates the XML which represents this DataItem and all the data which descends from it.
    ' Called on the root DataItem, this recursucsively generates all XML associated with the
    ' model data which descends from there. 
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' When the schema is not permitted, nothing is written, not even an empty Netcon element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False Then Exit Sub

        ' Write this DataItems opening tag.
        streamWriter.WriteLine("<" & "Netcon" & ">")

        ' Current DataItem in scope. All data children regardless of 
        ' complexity wrt XML. Those with one to many attributes and those with
        ' only a few elements
        ' one-to-many attributes and child-items.
        _Bends.WriteText(streamWriter)


        ' An empty string gives a self-closing element, so each flag element is written even when
        ' it has no value. These tag names must match the names WriteXml selects, or the value is
        ' lost on the round trip. The flags use Write rather than WriteLine, so all five end up on
        ' one line.
        Dim tempStr As String = Me._LeftUserMovement.WriteXml()
        If tempStr = "" Then
            streamWriter.Write("<LeftUserMovement" & "/>")
        Else
            streamWriter.Write("<LeftUserMovement" & ">" & tempStr & "</" & "LeftUserMovement" & ">")
        End If

        tempStr = Me._AheadUserMovement.WriteXml()
        If tempStr = "" Then
            streamWriter.Write("<AheadUserMovement" & "/>")
        Else
            streamWriter.Write("<AheadUserMovement" & ">" & tempStr & "</" & "AheadUserMovement" & ">")
        End If

        tempStr = Me._RightUserMovement.WriteXml()
        If tempStr = "" Then
            streamWriter.Write("<RightUserMovement" & "/>")
        Else
            streamWriter.Write("<RightUserMovement" & ">" & tempStr & "</" & "RightUserMovement" & ">")
        End If


        tempStr = Me._AutoSetUserMovements.WriteXml()
        If tempStr = "" Then
            streamWriter.Write("<AutoSetUserMovements" & "/>")
        Else
            streamWriter.Write("<AutoSetUserMovements" & ">" & tempStr & "</" & "AutoSetUserMovements" & ">")
        End If

        tempStr = Me._ShowPedDoubleHead.WriteXml()
        If tempStr = "" Then
            streamWriter.Write("<ShowPedDoubleHead" & "/>")
        Else
            streamWriter.Write("<ShowPedDoubleHead" & ">" & tempStr & "</" & "ShowPedDoubleHead" & ">")
        End If

        ' Write this DataItems closing tag.
        streamWriter.WriteLine("</" & "Netcon" & ">")

    End Sub

#End Region

End Class
End Namespace

#End Region
