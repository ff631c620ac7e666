Imports System.Drawing.Drawing2D


#Region " Class Bend "

Namespace TransytResults
''' <summary>
''' One bend point, made of an Index and a Position. Index is stored as an XML attribute and
''' Position as a child element. WriteXml and WriteText must keep that split, or the values are lost
''' on a round trip.
''' </summary>
Public Class FeederPathSegmentLaneNetconBend
    Implements IDisposable
    Implements Core.IModelObject
    Implements Framework.DataModel.IHasIndex
    Implements Core.IMembershipItem
    Implements BendContracts.IIndexedBend
    Implements TRANSYTDataModel.TRANSYTData.IBend


#Region " Events "

    ' Use this event to fire when one of your child data items fires its DataChanged event.
    ' This way your parent DataItem is notified and passes this notification up to its parent etc.
    ' Finally the Session receives notification of a change occurring somewhere in the data model,
    ' The viewers can act on this and update themselves as appropriate.
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Changes to Index or Position are passed up with the original sender, so BendList and FeederPathSegmentLaneNetcon
    ''' listeners see which field changed.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

#Region " Parents "

    Private _parent As BendList

    Public ReadOnly Property Parent() As BendList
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

#Region " IsInCollection "

    ''' <summary>
    ''' A plain flag. Within this class it is only read and set through the property below.
    ''' </summary>
    Private _isInCollection As Boolean = False

    Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
        Get
            Return _isInCollection
        End Get
        Set(ByVal value As Boolean)
            _isInCollection = value
        End Set
    End Property

#End Region

#Region " Attributes "

#Region " Index "

    Private WithEvents _AttIndex As DataTypes.ResultIntField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

#End Region

#Region " Position "

    Private WithEvents _Position As Framework.DataModel.Types.MetaVector

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
        Get
            Return _Position
        End Get
    End Property

#End Region

#End Region

#Region " Initialisation "

    Public Sub New(ByVal parentIn As BendList)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, and its schema must have a "Bend" child. BendList.WriteXml
    ''' passes SetDefaults False and then fills Index and Position from the XML.
    ''' </summary>
    Public Sub New(ByVal parentIn As BendList, _
                   ByVal SetDefaults As Boolean)
        MyBase.New()
        ' Set parent.
        _parent = parentIn
        ' Set schema.
        _schema = _parent.Schema.Children("Bend")
        ' Create attributes.
        _AttIndex = New DataTypes.ResultIntField(Me, "Index")
        _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")
        ' Without defaults, a field that is absent from the XML keeps whatever value it was
        ' created with.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttIndex)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Position)
        End If
    End Sub

#End Region

#Region " Clone "

    ' The copy constructor. 
    ' This simply performs a deep copy of all members.
    ' Ideally the IPlugin would create a copy and then 
    ' pass the copy to UtilDataModel.Paste() which copies
    ' the values into the original instance.
    Public Sub New(ByVal parentIn As BendList, _
                   ByVal itemToClone As FeederPathSegmentLaneNetconBend)
        ' Only the schemas of Index and Position are taken from itemToClone. The values come from
        ' AddChild, which Merge calls next.
        MyBase.New()
        ' Set parent.
        _parent = parentIn
        ' Set schema. If we created a dummy item to store the data being imported from XML 
        ' we need to ensure that the schema is valid.
        _schema = itemToClone.Schema
        ' Create attributes.
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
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
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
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
                _AttIndex.Dispose()
                ' After Dispose, Index and Position return Nothing. A second Dispose is skipped by
                ' the _isDisposed check, so Dispose is never called on Nothing.
                _AttIndex = Nothing
                _Position.Dispose()
                _Position = Nothing

                _parent = Nothing
            End If
        End If
        ' Set a flag so we know that the object has been disposed.
        Me._isDisposed = True
    End Sub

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
    ''' parentIn must be a BendList, or DirectCast throws InvalidCastException. The clone is a new
    ''' FeederPathSegmentLaneNetconBend whose parent is the new list.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Cast output parameter to correct type.
        Dim newParent As BendList = DirectCast(parentIn, BendList)
        ' Create new object using the copy constructor.
        Dim clone As New FeederPathSegmentLaneNetconBend(newParent, Me)

        ' Use AddChild() to copy all data.
        clone.AddChild(Me)

        Return DirectCast(clone, Core.IModelObject)

    End Function

    ''' <summary>
    ''' itemIn must be a FeederPathSegmentLaneNetconBend. Both fields are overwritten from the source, and the parent stays as
    ''' it was.
    ''' </summary>
    Public Sub AddChild(ByVal itemIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Casting is safe because this class can only have the same type of parent.
        Dim itemToPaste As FeederPathSegmentLaneNetconBend = DirectCast(itemIn, FeederPathSegmentLaneNetconBend)
        ' Copy the data of any attributes.
        _AttIndex.CopyFrom(itemToPaste._AttIndex)
        _Position.CopyFrom(itemToPaste._Position)
    End Sub

#End Region

#Region " XML Input "

    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        ' Use SelectSingleNode in order to select the first of any nodes 
        ' regardless of whether we are using a one to many attribute or not
        ' If a one-to-many attribute then more than one of these
        ' nodes will be present.

        ' Read each attribute.
        Dim tempNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("@Index")
        If Not tempNode Is Nothing Then
            _AttIndex.LoadFromXml(tempNode)
        End If

        tempNode = xmlNode.SelectSingleNode("Position")
        If Not tempNode Is Nothing Then
            _Position.LoadFromXml(tempNode)
        End If

    End Sub

#End Region

#Region " XML Output "

    ' Generates the XML which represents this DataItem and all the data which descends from it.
    ' Called on the root DataItem, this recursucsively generates all XML associated with the
    ' model data which descends from there. 
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' When not permitted, the bend is skipped entirely, so the enclosing Bends element holds
        ' one fewer Bend.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False Then Exit Sub

        Dim tempStr As String

#Region " Default order == original order "

        ' Write this DataItems opening tag.
        streamWriter.Write("<" & "Bend")

        ' Current DataItem in scope. All data children regardless of 
        ' complexity wrt XML. Those with one to many attributes and those with
        ' only a few elements one-to-many attributes and child-items.

#Region " Attributes "

        ' Write out specified attributes.
        streamWriter.Write(" " & "Index" & "=""")
        ' Index is written unconditionally as an attribute, and the ToXmlValue output goes between
        ' the quotes as given.
        streamWriter.Write(_AttIndex.ToXmlValue())
        streamWriter.Write("""")

#End Region

        ' This line closes the opening tag, so any new attribute must be written above it.
        streamWriter.WriteLine(">")

#Region " Elements "

#Region " Position "

        ' Write out specific children.

        tempStr = _Position.SaveToXml()
        ' An empty Position gives a self-closing element, so a Position element is present for
        ' every written bend.
        If tempStr = "" Then
            streamWriter.Write("<" & "Position" & "/>")
        Else
            streamWriter.Write("<" & "Position" & ">" & tempStr & "</" & "Position" & ">")
        End If
#End Region

#End Region

        ' Write this DataItems closing tag.
        streamWriter.WriteLine("</" & "Bend" & ">")

#End Region


    End Sub

#End Region

End Class
End Namespace

#End Region
