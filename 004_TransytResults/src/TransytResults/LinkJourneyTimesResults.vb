' Keeps one link's journey-time results (distance travelled, time spent, mean journey speed,
' journey time per PCU and route journey time) as five child data nodes under a LinkResults
' parent. A fresh instance takes its schema from the parent's "JourneyTimes" entry and may
' initialise each node. A copy made through Merge reuses another instance's node schemas and then
' receives that instance's values through AddChild. WriteXml fills the nodes from named child
' elements, WriteText writes them inside a JourneyTimes element when the schema is permitted, and
' each node's change event is passed on through this object's DataChangedEvent.
Imports TRANSYTDataModel.TRANSYTData
Imports System.IO
Imports Core
Imports TransytResults
Imports SchemaModel
Imports DataTypes
Imports Utilities
Namespace TransytResults
Public Class LinkJourneyTimesResults
    Implements IDisposable
    Implements IModelObject
    Implements IResultsJourneyTimes

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Assigned once per constructor and set to Nothing by Dispose, so Parent reads Nothing
    ''' afterwards.
    ''' </summary>
    Private _Parent As LinkResults
    Public ReadOnly Property Parent() As LinkResults
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property Parent0() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Either resolved from the parent's schema or shared with the instance being cloned; it
    ''' decides whether WriteText produces output.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IResultsJourneyTimes.Schema
        Get
            Return _Schema
        End Get
    End Property

    Private WithEvents _DistanceTravelled As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property DistanceTravelled() As DoubleField Implements IResultsJourneyTimes.DistanceTravelled
        Get
            Return _DistanceTravelled
        End Get
    End Property

    Private WithEvents _TimeSpent As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property TimeSpent() As DoubleField Implements IResultsJourneyTimes.TimeSpent
        Get
            Return _TimeSpent
        End Get
    End Property

    ''' <summary>
    ''' The only SpeedNode here; the other four are DoubleFields, but all five go through the same
    ''' ToXmlValue, LoadFromXml and CopyFrom calls.
    ''' </summary>
    Private WithEvents _MeanJourneySpeed As SpeedNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanJourneySpeed() As SpeedNode Implements IResultsJourneyTimes.MeanJourneySpeed
        Get
            Return _MeanJourneySpeed
        End Get
    End Property

    Private WithEvents _JourneyTimePerPCU As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property JourneyTimePerPCU() As DoubleField Implements IResultsJourneyTimes.JourneyTimePerPCU
        Get
            Return _JourneyTimePerPCU
        End Get
    End Property

    Private WithEvents _RouteJourneyTime As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property RouteJourneyTime() As DoubleField Implements IResultsJourneyTimes.RouteJourneyTime
        Get
            Return _RouteJourneyTime
        End Get
    End Property

    Public Sub New(ByVal parentIn As LinkResults)
        ' Callers of this overload always get initialised values.
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As LinkResults, ByVal SetDefaults As Boolean)
        _Parent = parentIn

        ' The parent's schema must have a "JourneyTimes" child that is a SchemaElement, otherwise
        ' DirectCast throws.
        _Schema = DirectCast(_Parent.Schema.Children.Item("JourneyTimes"), SchemaElement)

        _DistanceTravelled = New DoubleField(Me, "DistanceTravelled")
        _TimeSpent = New DoubleField(Me, "TimeSpent")
        _MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")
        _JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")
        _RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")
        ' InitializeFieldValue runs on the five nodes only when SetDefaults is True; otherwise
        ' they keep whatever value their constructors give.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DistanceTravelled)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimeSpent)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanJourneySpeed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_JourneyTimePerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RouteJourneyTime)
        End If
    End Sub

    ''' <summary>
    ''' Shares the schema objects of itemToClone without taking its values; values arrive only if
    ''' AddChild is called afterwards, as Merge does. itemToClone must still hold its nodes.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkResults, ByVal itemToClone As LinkJourneyTimesResults)
        _Parent = parentIn

        _Schema = itemToClone.Schema

        _DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)
        _TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)
        _MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
        _JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
        _RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Guarded by disposedValue so the release happens once, and the flag is set even when
    ''' disposing is False. Clearing the WithEvents fields also unhooks OnChildDataChanged from
    ''' those nodes, and any later member call that touches a node fails.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                _DistanceTravelled.Dispose()
                _DistanceTravelled = Nothing
                _TimeSpent.Dispose()
                _TimeSpent = Nothing
                _MeanJourneySpeed.Dispose()
                _MeanJourneySpeed = Nothing
                _JourneyTimePerPCU.Dispose()
                _JourneyTimePerPCU = Nothing
                _RouteJourneyTime.Dispose()
                _RouteJourneyTime = Nothing

                _Parent = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Produces an independent copy under cloneParent, which must be a LinkResults. The nodes are
    ''' created first and the values copied second, because AddChild needs the new nodes to exist.
    ''' </summary>
    Public Function Merge(ByVal cloneParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim cloneParent0 As LinkResults = DirectCast(cloneParent, LinkResults)
        Dim retVal As New LinkJourneyTimesResults(cloneParent0, Me)
        DirectCast(retVal, IHierarchyNode).AddChild(Me)
        Return retVal
    End Function

    ''' <summary>
    ''' Copies each field's value from another LinkJourneyTimesResults and does not attach any node.
    ''' Passing any other type throws.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim source As LinkJourneyTimesResults = DirectCast(itemToCopy, LinkJourneyTimesResults)
        _DistanceTravelled.CopyFrom(source._DistanceTravelled)
        _TimeSpent.CopyFrom(source._TimeSpent)
        _MeanJourneySpeed.CopyFrom(source._MeanJourneySpeed)
        _JourneyTimePerPCU.CopyFrom(source._JourneyTimePerPCU)
        _RouteJourneyTime.CopyFrom(source._RouteJourneyTime)

    End Sub

    ''' <summary>
    ''' Reads into the nodes from parentNode. Only direct children with the exact field names are
    ''' used, so a parentNode holding just &lt;TimeSpent&gt; changes TimeSpent and leaves the other
    ''' four as they were.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
        Dim thisNode As System.Xml.XmlNode
        thisNode = parentNode.SelectSingleNode("DistanceTravelled")
        If Not (thisNode Is Nothing) Then
            _DistanceTravelled.LoadFromXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("TimeSpent")
        If Not (thisNode Is Nothing) Then
            _TimeSpent.LoadFromXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("MeanJourneySpeed")
        If Not (thisNode Is Nothing) Then
            _MeanJourneySpeed.LoadFromXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("JourneyTimePerPCU")
        If Not (thisNode Is Nothing) Then
            _JourneyTimePerPCU.LoadFromXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("RouteJourneyTime")
        If Not (thisNode Is Nothing) Then
            _RouteJourneyTime.LoadFromXml(thisNode)
        End If
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' If the permission check fails, the stream receives nothing for this object.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            writer.WriteLine("<JourneyTimes>")
            ' Empty text from a node yields a self-closing element: "" gives <TimeSpent/>, while
            ' "12.5" gives <TimeSpent>12.5</TimeSpent>. The element names are the ones WriteXml
            ' selects, written in the same order.
            Dim Content As String = _DistanceTravelled.ToXmlValue()
            If Content = "" Then
                writer.Write("<DistanceTravelled/>")
            Else
                writer.Write("<DistanceTravelled>" & Content & "</DistanceTravelled>")
            End If
            Content = _TimeSpent.ToXmlValue()
            If Content = "" Then
                writer.Write("<TimeSpent/>")
            Else
                writer.Write("<TimeSpent>" & Content & "</TimeSpent>")
            End If
            Content = _MeanJourneySpeed.ToXmlValue()
            If Content = "" Then
                writer.Write("<MeanJourneySpeed/>")
            Else
                writer.Write("<MeanJourneySpeed>" & Content & "</MeanJourneySpeed>")
            End If
            Content = _JourneyTimePerPCU.ToXmlValue()
            If Content = "" Then
                writer.Write("<JourneyTimePerPCU/>")
            Else
                writer.Write("<JourneyTimePerPCU>" & Content & "</JourneyTimePerPCU>")
            End If
            Content = _RouteJourneyTime.ToXmlValue()
            If Content = "" Then
                writer.Write("<RouteJourneyTime/>")
            Else
                writer.Write("<RouteJourneyTime>" & Content & "</RouteJourneyTime>")
            End If
            writer.WriteLine("</JourneyTimes>")
        End If
    End Sub

    ''' <summary>
    ''' Re-raises each node's change event with the same arguments, keeping the node as the sender.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class
End Namespace
