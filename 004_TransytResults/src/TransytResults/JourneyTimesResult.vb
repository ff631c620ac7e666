' Holds the journey time results of a bus results parent: distance travelled, time spent, mean
' journey speed, journey time per PCU and route journey time, each a child data item bound to this
' object. Children are created by schema element name with optional defaults, or from another
' instance's child schemas when copying, after which Merge uses AddChild to copy the values
' across. WriteXml loads child values from matching XML elements and WriteText emits a
' JourneyTimes element. Every child's change event is re-raised from this object, and Dispose
' releases the children and clears the parent.
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class JourneyTimesResult
    Implements IDisposable
    Implements IHierarchyNode
    Implements IModelObject
    Implements IResultsJourneyTimes


#Region "Parents"

    ''' <summary>
    ''' Assigned in both constructors and set to Nothing only by Dispose.
    ''' </summary>
    Private _Parent As BusResults

    Public ReadOnly Property Parent As BusResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Hands the same parent to the hierarchy interface as an IModelObject; the public Parent keeps
    ''' the BusResults type.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

#End Region '...Parents

#Region "Schema"
    'Defines the schema of this item. 
    Private ReadOnly _Schema As SchemaElement

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

#End Region '...Schema

#Region "Properties"
    ''' <summary>
    ''' WithEvents lets SubDataChanged handle this field's DataChangedEvent, as it does for the four
    ''' other value fields.
    ''' </summary>
    Private WithEvents _DistanceTravelled As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property DistanceTravelled As DoubleField Implements IResultsJourneyTimes.DistanceTravelled
        Get
            Return _DistanceTravelled
        End Get
    End Property

    Private WithEvents _TimeSpent As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property TimeSpent As DoubleField Implements IResultsJourneyTimes.TimeSpent
        Get
            Return _TimeSpent
        End Get
    End Property

    Private WithEvents _MeanJourneySpeed As SpeedNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanJourneySpeed As SpeedNode Implements IResultsJourneyTimes.MeanJourneySpeed
        Get
            Return _MeanJourneySpeed
        End Get
    End Property

    Private WithEvents _JourneyTimePerPCU As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property JourneyTimePerPCU As DoubleField Implements IResultsJourneyTimes.JourneyTimePerPCU
        Get
            Return _JourneyTimePerPCU
        End Get
    End Property

    Private WithEvents _RouteJourneyTime As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property RouteJourneyTime As DoubleField Implements IResultsJourneyTimes.RouteJourneyTime
        Get
            Return _RouteJourneyTime
        End Get
    End Property
#End Region '...Properties

#Region "Constructors"

    ''' <summary>
    ''' Always asks for default values on every child.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As BusResults, ByVal SetDefaults As Boolean)
        MyBase.new()
        _Parent = parentIn
        ' Looks up the "JourneyTimes" element beneath the parent's schema, so the parent must be
        ' set and already have its schema before this runs.
        _Schema = _Parent.Schema.Children("JourneyTimes")

        _DistanceTravelled = New DoubleField(Me, "DistanceTravelled")
        _TimeSpent = New DoubleField(Me, "TimeSpent")
        _MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")
        _JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")
        _RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")

        ' Skipping defaults leaves each child as its constructor made it, for callers that fill
        ' the values themselves.
        If SetDefaults Then
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_DistanceTravelled)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimeSpent)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanJourneySpeed)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_JourneyTimePerPCU)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_RouteJourneyTime)
        End If

    End Sub

    ''' <summary>
    ''' Reuses the schema of the source and of each source child, but no values; Merge calls
    ''' AddChild afterwards to copy them.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults, ByVal itemToClone As JourneyTimesResult)
        MyBase.new()
        Me._Parent = parentIn
        Me._Schema = itemToClone.Schema

        _DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)
        _TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)
        _MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
        _JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
        _RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)

    End Sub

#End Region '...Constructors

#Region "IDisposable Support"

    Private disposedValue As Boolean '...To detect redundant calls


    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property


    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' Guards against running the release steps twice.
        If disposedValue Then Exit Sub

        ' The children are disposed only on an explicit call; otherwise just the flag is set.
        If disposing Then
            _DistanceTravelled.Dispose()
            ' Setting a WithEvents field to Nothing unhooks SubDataChanged from that child, and
            ' the matching property returns Nothing from here on.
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

        disposedValue = True
    End Sub


    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        ' Disposal is complete, so finalization is suppressed for this object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Clone (IClonableTreeNode) "

    '****************************************************************************
    'IClonableTreeNode functions for all clonable and tree node classes 
    '****************************************************************************
    Public Function Merge(ByVal pParent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' pParent must be a BusResults or the cast fails with an InvalidCastException; the copy is
        ' created under it with shared schemas and then filled from this instance.
        Dim NewItem As New JourneyTimesResult(CType(pParent, BusResults), Me)
        'copy One item of XML data
        NewItem.AddChild(Me)
        Return NewItem
    End Function


    '****************************************************************************
    'AddChild() - Copy the data of another item
    '****************************************************************************
    Public Sub AddChild(ByVal clone As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Only a JourneyTimesResult is accepted; the values go into this object's existing
        ' children, which stay attached to this object.
        Dim SourceCast As JourneyTimesResult = CType(clone, JourneyTimesResult)
        _DistanceTravelled.CopyFrom(SourceCast._DistanceTravelled)
        _TimeSpent.CopyFrom(SourceCast._TimeSpent)
        _MeanJourneySpeed.CopyFrom(SourceCast._MeanJourneySpeed)
        _JourneyTimePerPCU.CopyFrom(SourceCast._JourneyTimePerPCU)
        _RouteJourneyTime.CopyFrom(SourceCast._RouteJourneyTime)
    End Sub

#End Region '...Clone (IClonableTreeNode)

#Region "Read/Write XML"

    '****************************************************************************
    'WriteXml() - this loads in a class whose children store all the data
    '****************************************************************************
    Public Sub WriteXml(ByVal node As Xml.XmlNode) Implements IModelObject.WriteXml

        ' This reads rather than writes: each value is taken from the child element of the same
        ' name, and an absent element keeps that value as it was. For example, a node with only
        ' TimeSpent and RouteJourneyTime changes those two and leaves the other three.
        Dim SubNodeDistanceTravelled As Xml.XmlNode = node.SelectSingleNode("DistanceTravelled")
        If SubNodeDistanceTravelled IsNot Nothing Then
            ' Every child here is loaded the same way, through LoadFromXml.
            _DistanceTravelled.LoadFromXml(SubNodeDistanceTravelled)
        End If

        Dim SubNodeTimeSpent As Xml.XmlNode = node.SelectSingleNode("TimeSpent")
        If SubNodeTimeSpent IsNot Nothing Then
            _TimeSpent.LoadFromXml(SubNodeTimeSpent)
        End If

        Dim SubNodeMeanJourneySpeed As Xml.XmlNode = node.SelectSingleNode("MeanJourneySpeed")
        If SubNodeMeanJourneySpeed IsNot Nothing Then
            _MeanJourneySpeed.LoadFromXml(SubNodeMeanJourneySpeed)
        End If

        Dim SubNodeJourneyTimePerPCU As Xml.XmlNode = node.SelectSingleNode("JourneyTimePerPCU")
        If SubNodeJourneyTimePerPCU IsNot Nothing Then
            _JourneyTimePerPCU.LoadFromXml(SubNodeJourneyTimePerPCU)
        End If

        Dim SubNodeRouteJourneyTime As Xml.XmlNode = node.SelectSingleNode("RouteJourneyTime")
        If SubNodeRouteJourneyTime IsNot Nothing Then
            _RouteJourneyTime.LoadFromXml(SubNodeRouteJourneyTime)
        End If

    End Sub

    '****************************************************************************
    'WriteText() - writes this item and its children as XML
    '****************************************************************************
    Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
        Dim xmlString As String

        ' When the schema is not permitted, the whole JourneyTimes element is left out.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            streamWriter.WriteLine("<JourneyTimes>")

            xmlString = _DistanceTravelled.ToXmlValue()
            ' An empty value is written as a self-closing tag, so an emitted JourneyTimes always
            ' has all five children in this order, each on the same line between the outer tags.
            If xmlString = "" Then
                streamWriter.Write("<DistanceTravelled/>")
            Else
                streamWriter.Write("<DistanceTravelled>" + xmlString + "</DistanceTravelled>")
            End If

            xmlString = _TimeSpent.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<TimeSpent/>")
            Else
                streamWriter.Write("<TimeSpent>" + xmlString + "</TimeSpent>")
            End If

            xmlString = _MeanJourneySpeed.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<MeanJourneySpeed/>")
            Else
                streamWriter.Write("<MeanJourneySpeed>" + xmlString + "</MeanJourneySpeed>")
            End If

            xmlString = _JourneyTimePerPCU.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<JourneyTimePerPCU/>")
            Else
                streamWriter.Write("<JourneyTimePerPCU>" + xmlString + "</JourneyTimePerPCU>")
            End If

            xmlString = _RouteJourneyTime.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<RouteJourneyTime/>")
            Else
                streamWriter.Write("<RouteJourneyTime>" + xmlString + "</RouteJourneyTime>")
            End If

            streamWriter.WriteLine("</JourneyTimes>")
        End If

    End Sub

#End Region

#Region "Event Handling"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' A single handler covers all five children and forwards the sender it was given, so listeners
    ''' see the child that changed rather than this object.
    ''' </summary>
    Private Sub SubDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

#End Region

End Class '...Node
End Namespace
