' Holds the data for one minor road under a TJunction: four DistanceNode values and an
' AnalysisSetDataGroup, with its schema element found by name under the parent's schema. An
' instance is built either fresh, optionally with initialised defaults, or as an empty shell that
' borrows another instance's schemas, which Merge then fills through AddChild. WriteXml reads
' matching child elements from an XML node into the children, and WriteText writes the children
' out as XML text. Change events from any child are re-raised as this object's own
' DataChangedEvent.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
Public Class MinorRoad
    Implements IDisposable
    Implements IModelObject
    Implements IMembershipItem

#Region "Reference to Parents"
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set once by a constructor and cleared only by Dispose, so Parent returns Nothing after
    ''' disposal.
    ''' </summary>
    Private _parent As TJunction
    ''' <summary>
    ''' The first constructors look this up as the parent schema's "MinorRoad" child; the clone
    ''' constructor takes the source instance's schema instead.
    ''' </summary>
    Private ReadOnly _mySchema As SchemaElement
    Public ReadOnly Property Parent As TJunction
        Get
            Return _parent
        End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _mySchema
        End Get
    End Property

    Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection
#End Region

    ''' <summary>
    ''' Declared WithEvents, like the other children, so ChildDataChanged can handle its
    ''' DataChangedEvent.
    ''' </summary>
    Private WithEvents _tjWBC As DistanceNode
    <CollectionItem(True, False)>
    Public ReadOnly Property TjWbc As DistanceNode
        Get
            Return _tjWBC
        End Get
    End Property
    Private WithEvents _tjWBA As DistanceNode
    <CollectionItem(True, False)>
    Public ReadOnly Property TjWba As DistanceNode
        Get
            Return _tjWBA
        End Get
    End Property
    Private WithEvents _tjVBC As DistanceNode
    <CollectionItem(True, False)>
    Public ReadOnly Property TjVbc As DistanceNode
        Get
            Return _tjVBC
        End Get
    End Property
    Private WithEvents _tjVBA As DistanceNode
    <CollectionItem(True, False)>
    Public ReadOnly Property TjVba As DistanceNode
        Get
            Return _tjVBA
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property


    Public Sub New(parentIn As TJunction)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read at once. When SetDefaults is True,
    ''' only the four distance nodes go through InitializeFieldValue; AnalysisSetDataGroup is
    ''' created but not initialised here.
    ''' </summary>
    Public Sub New(ByVal parentIn As TJunction, SetDefaults As Boolean)
        _parent = parentIn
        _mySchema = _parent.Schema.Children.Item("MinorRoad")


        _tjWBC = New DistanceNode(Me, "tj_WBC")
        _tjWBA = New DistanceNode(Me, "tj_WBA")
        _tjVBC = New DistanceNode(Me, "tj_VBC")
        _tjVBA = New DistanceNode(Me, "tj_VBA")

        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")


        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_tjWBC)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_tjWBA)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_tjVBC)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_tjVBA)

        End If

    End Sub
    ''' <summary>
    ''' Copies only the schema of each child, not its value, so the new children start unset until
    ''' AddChild copies the data across, as Merge does.
    ''' </summary>
    Public Sub New(parentIn As TJunction, itemToClone As MinorRoad)
        _parent = parentIn
        _mySchema = itemToClone.Schema
        _tjWBC = New DistanceNode(Me, itemToClone._tjWBC.Schema)
        _tjWBA = New DistanceNode(Me, itemToClone._tjWBA.Schema)
        _tjVBC = New DistanceNode(Me, itemToClone._tjVBC.Schema)
        _tjVBA = New DistanceNode(Me, itemToClone._tjVBA.Schema)

        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)


    End Sub

#Region "Dispose Pattern"


    Private _Disposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _Disposed
        End Get
    End Property

    ''' <summary>
    ''' _Disposed is set even when disposing is False, so any later call skips the cleanup. After
    ''' cleanup, the child accessors return Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _Disposed Then
            If (disposing) Then
                ' dispose managed state (managed objects).
                _tjWBC.Dispose()
                _tjWBC = Nothing

                _tjWBA.Dispose()
                _tjWBA = Nothing

                _tjVBC.Dispose()
                _tjVBC = Nothing

                _tjVBA.Dispose()
                _tjVBA = Nothing

                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing

                _parent = Nothing
            End If
        End If
        _Disposed = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' The copy is built from Me and then filled from Me. parentIn must be a TJunction, or CType
    ''' throws an InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim copy As New MinorRoad(CType(parentIn, TJunction), Me)
        copy.AddChild(Me)
        Return copy
    End Function
    ''' <summary>
    ''' objectToCopy must be a MinorRoad, or the cast throws. The distance nodes copy through
    ''' CopyFrom, while the group merges through its own AddChild.
    ''' </summary>
    Public Sub AddChild(objectToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
        With CType(objectToCopy, MinorRoad)
            _tjWBC.CopyFrom(._tjWBC)
            _tjWBA.CopyFrom(._tjWBA)
            _tjVBC.CopyFrom(._tjVBC)
            _tjVBA.CopyFrom(._tjVBA)
            _AnalysisSetDataGroup.AddChild(._AnalysisSetDataGroup)
        End With
    End Sub
    ''' <summary>
    ''' Each child is loaded only when an element with its name exists directly under xmlNode1, so a
    ''' missing element leaves that child's current value in place.
    ''' </summary>
    Public Sub WriteXml(xmlNode1 As System.Xml.XmlNode) Implements IModelObject.WriteXml

        Dim alvBase As XmlNode
        alvBase = xmlNode1.SelectSingleNode("tj_WBC")
        If alvBase IsNot Nothing Then
            _tjWBC.LoadFromXml(alvBase)
        End If

        alvBase = xmlNode1.SelectSingleNode("tj_WBA")
        If alvBase IsNot Nothing Then
            _tjWBA.LoadFromXml(alvBase)
        End If

        alvBase = xmlNode1.SelectSingleNode("tj_VBC")
        If alvBase IsNot Nothing Then
            _tjVBC.LoadFromXml(alvBase)
        End If

        alvBase = xmlNode1.SelectSingleNode("tj_VBA")
        If alvBase IsNot Nothing Then
            _tjVBA.LoadFromXml(alvBase)
        End If

        alvBase = xmlNode1.SelectSingleNode("AnalysisSetDataGroup")
        If alvBase IsNot Nothing Then
            _AnalysisSetDataGroup.ReadXml(alvBase)
        End If

    End Sub
    Public Sub WriteText(streamWriter1 As StreamWriter) Implements IModelObject.WriteText
        ' If the schema is not permitted, nothing is written, not even an empty MinorRoad element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _mySchema) Then
            streamWriter1.WriteLine("<MinorRoad>")
            Dim ser As String

            ' An empty serialisation gives a self-closing tag: "" writes "<tj_WBC/>", while "12"
            ' writes "<tj_WBC>12</tj_WBC>". Children are written with Write, so they all land on
            ' one line after the opening tag's WriteLine.
            ser = _tjWBC.ToXmlValue
            If ser = "" Then
                streamWriter1.Write("<tj_WBC/>")
            Else
                streamWriter1.Write("<tj_WBC>" & ser & "</tj_WBC>")
            End If

            ser = _tjWBA.ToXmlValue
            If ser = "" Then
                streamWriter1.Write("<tj_WBA/>")
            Else
                streamWriter1.Write("<tj_WBA>" & ser & "</tj_WBA>")
            End If

            ser = _tjVBC.ToXmlValue
            If ser = "" Then
                streamWriter1.Write("<tj_VBC/>")
            Else
                streamWriter1.Write("<tj_VBC>" & ser & "</tj_VBC>")
            End If

            ser = _tjVBA.ToXmlValue
            If ser = "" Then
                streamWriter1.Write("<tj_VBA/>")
            Else
                streamWriter1.Write("<tj_VBA>" & ser & "</tj_VBA>")
            End If

            ' The group serialises through GetXmlText rather than ToXmlValue, but the same
            ' empty-tag rule applies.
            ser = _AnalysisSetDataGroup.GetXmlText
            If ser = "" Then
                streamWriter1.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter1.Write("<AnalysisSetDataGroup>" & ser & "</AnalysisSetDataGroup>")
            End If


            streamWriter1.WriteLine("</MinorRoad>")
        End If
    End Sub

    ''' <summary>
    ''' The original sender is passed on unchanged, so listeners higher up can tell which child
    ''' changed.
    ''' </summary>
    Private Sub ChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _tjWBC.DataChangedEvent, _tjWBA.DataChangedEvent, _tjVBC.DataChangedEvent, _tjVBA.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
