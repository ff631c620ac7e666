' Represents one bend point holding two fields, an integer Index result and a Position vector, and
' moves their values between XML input, copies and text output. Its schema is looked up by the
' name Bend under the owning list's schema, and both fields are built with this bend as their
' owner. WriteXml takes Index from an attribute and Position from a child element, the same shape
' WriteText produces. Merge pairs the clone constructor, which makes new fields with the source's
' schemas, with AddChild, which copies the values into them. Changes in either field are re-raised
' as this bend's DataChangedEvent.
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports BendContracts
Imports DataTypes
Imports Utilities


Namespace TransytResults
''' <summary>
''' One bend point of a link, made of an Index and a Position. It is owned by a ExitLinkSourceNetconBends,
''' which disposes it.
''' </summary>
Public Class ExitLinkSourceNetconBend
    Implements IDisposable
    Implements IModelObject
    Implements Framework.DataModel.IHasIndex
    Implements IMembershipItem
    Implements IIndexedBend
    Implements TRANSYTDataModel.TRANSYTData.IBend

#Region "Parent linkages"
    Private _Parent As ExitLinkSourceNetconBends
    Public ReadOnly Property Parent As ExitLinkSourceNetconBends
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly Property __Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
#End Region

#Region "Schema linkages"
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
#End Region

#Region "IsInCollection tracker"
    ''' <summary>
    ''' A plain stored flag with no side effects; it starts False and changes only when something
    ''' sets it through IMembershipItem.
    ''' </summary>
    Private _IsInCollection As Boolean = False
    Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return _IsInCollection
        End Get
        Set(value As Boolean)
            _IsInCollection = value
        End Set
    End Property
#End Region

#Region "Attributes"

    <CollectionItem(True, False)> _
    Public ReadOnly Property Index As ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so OnChildDataChanged receives its changes; Dispose sets it to Nothing,
    ''' which detaches that handler.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField

    <CollectionItem(True, False)> _
    Public ReadOnly Property Position As Framework.DataModel.Types.MetaVector Implements IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
        Get
            Return _Position
        End Get
    End Property

    Private WithEvents _Position As Framework.DataModel.Types.MetaVector

#End Region

#Region "Constructor & clone"
    Public Sub New(ByVal parentIn As ExitLinkSourceNetconBends)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults False the fields are left as constructed, ready to be filled by WriteXml;
    ''' the list's WriteXml builds bends this way.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkSourceNetconBends, ByVal SetDefaults As Boolean)

        'Standard template stuff
        _Parent = parentIn
        _Schema = _Parent.Schema.Children.Item("Bend")

        'Initalise the attributes
        _AttIndex = New ResultIntField(Me, "Index")
        _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")

        'Do defaults if needed
        If SetDefaults Then
            ' Defaults are applied only once both fields exist.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
        End If

    End Sub

    ''' <summary>
    ''' The new fields reuse the source's schema objects but carry no values yet; AddChild copies
    ''' the values in.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkSourceNetconBends, ByVal itemToClone As ExitLinkSourceNetconBend)

        'Standard template stuff
        _Parent = parentIn
        _Schema = itemToClone.Schema

        'Setup the attributes
        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)

    End Sub
#End Region

#Region "Dispose"
    Private _Disposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _Disposed
        End Get
    End Property

    ''' <summary>
    ''' Called with False it only marks the bend disposed and keeps its fields, so a later call with
    ''' True releases nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposeManagedResources As Boolean)
        If Not _Disposed Then
            If disposeManagedResources Then
                _AttIndex.Dispose()
                _AttIndex = Nothing
                _Position.Dispose()
                _Position = Nothing
                _Parent = Nothing
            End If
        End If
        _Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Populate"
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        ' parentIn must convert to ExitLinkSourceNetconBends. The copy gets its own new field objects,
        ' filled from this bend's values.
        Dim parentInToUse As ExitLinkSourceNetconBends = parentIn
        Dim newClass As New ExitLinkSourceNetconBend(parentInToUse, Me)
        ' The order matters: AddChild copies into the fields that the clone constructor has just
        ' created.
        newClass.AddChild(Me)
        Return newClass

    End Function

    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' The implicit conversion throws at run time if itemToCopy is not an
        ' ExitLinkSourceNetconBend.
        Dim itemToCopyFrom As ExitLinkSourceNetconBend = itemToCopy

        'Copy the attributes
        _AttIndex.CopyFrom(itemToCopyFrom._AttIndex)
        _Position.CopyFrom(itemToCopyFrom._Position)

    End Sub

    Public Sub WriteXml(ByVal xmlFragmentIn As System.Xml.XmlNode) Implements IModelObject.WriteXml

        'Read the attributes
        Dim xmlNewNode As System.Xml.XmlNode = xmlFragmentIn.SelectSingleNode("@Index")
        ' A missing Index attribute or Position element leaves that field as it was, so a bend
        ' built without defaults keeps that field unset.
        If Not xmlNewNode Is Nothing Then _AttIndex.LoadFromXml(xmlNewNode)
        xmlNewNode = xmlFragmentIn.SelectSingleNode("Position")
        If Not xmlNewNode Is Nothing Then _Position.LoadFromXml(xmlNewNode)

    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

            writer.Write("<Bend")

            'Attributes
            writer.Write(" Index=""")
            ' For an Index whose ToXmlValue is 3, the opening written is <Bend Index="3"> followed
            ' by a line break.
            writer.Write(_AttIndex.ToXmlValue())
            writer.Write("""")
            writer.WriteLine(">")

            'Child collections
            Dim currentString As String = _Position.SaveToXml()
            ' An empty Position result gives the self-closing <Position/> instead of an empty open
            ' and close pair.
            If currentString = "" Then
                writer.Write("<Position/>")
            Else
                writer.Write("<Position>" & currentString & "</Position>")
            End If

            ' Position is written without a line break, so </Bend> follows it on the same line.
            writer.WriteLine("</Bend>")
        End If

    End Sub
#End Region

#Region "Events"
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Both fields share this handler, and the original sender is passed on unchanged.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

End Class
End Namespace
