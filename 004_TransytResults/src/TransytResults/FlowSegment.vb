' Holds the flow values for one time segment of a path segment: the time segment number, total
' flow, the PCU and vehicle flow totals, the PCU factor and a demand set group. Each value is a
' child field created with this object as its owner. Their change events are relayed upward
' through this object's own DataChangedEvent. New objects are built either from schema names under
' the parent, optionally with default values, or as an empty copy of the schema layout of an
' existing segment. Merge builds such a copy and then pulls the values across with AddChild.
' WriteXml fills the fields from an XML node, and WriteText writes them out as a Flows element.
Option Strict On
Option Explicit On

Imports TRANSYTDataModel

Namespace TransytResults
Public Class FlowSegment
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem, IFlowInput

    ''' <summary>
    ''' Raised by OnDataChanged whenever any of the six child fields changes, passing on the child's
    ''' own sender and arguments, so listeners on this object see every nested change.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Owning object, set by both constructors and cleared on Dispose; Parent returns it typed,
    ''' while firstParentPrivate hands the same reference to the hierarchy interface.
    ''' </summary>
    Private parentFlow As PathSegmentFlow
    Private ReadOnly schemaElement As SchemaModel.SchemaElement

    Public ReadOnly Property Parent() As PathSegmentFlow
        Get
            Return parentFlow
        End Get
    End Property

    Private ReadOnly Property firstParentPrivate As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentFlow
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaElement
        End Get
    End Property

    ''' <summary>
    ''' Only stored and returned here; nothing in this class reads the flag.
    ''' </summary>
    Private inCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
        Get
            Return Me.inCollection
        End Get
        Set(ByVal Value As Boolean)
            Me.inCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnDataChanged subscribes to it; Dispose setting
    ''' the field to Nothing also detaches that handler.
    ''' </summary>
    Private WithEvents _AttTimeSegment As DataTypes.ReportedIntField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AttTimesegment As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment
        Get
            Return _AttTimeSegment
        End Get
    End Property

    Private WithEvents _TotalFlow As DataTypes.PcuFlowItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalFlow As DataTypes.PcuFlowItem Implements IFlowInput.TotalFlow
        Get
            Return _TotalFlow
        End Get
    End Property

    Private WithEvents _TotalFlowPCU As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalFlowPCU As DataTypes.FlowPcuNode Implements IFlowInput.TotalFlowPCU
        Get
            Return _TotalFlowPCU
        End Get
    End Property

    Private WithEvents _TotalFlowVeh As DataTypes.FlowNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalFlowVeh As DataTypes.FlowNode Implements IFlowInput.TotalFlowVeh
        Get
            Return _TotalFlowVeh
        End Get
    End Property

    Private WithEvents _PCUFactor As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PCUFactor As DataTypes.DoubleField Implements IFlowInput.PCUFactor
        Get
            Return _PCUFactor
        End Get
    End Property

    ''' <summary>
    ''' Not part of IFlowInput, and never given a default value. It is handled with AddChild,
    ''' ReadXml and GetXmlText rather than the CopyFrom, LoadFromXml and ToXmlValue calls used for
    ''' the other fields.
    ''' </summary>
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

    ''' <summary>
    ''' Shorthand for building a segment with default field values.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentFlow)
        Me.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As PathSegmentFlow, ByVal SetDefaults As Boolean)
        parentFlow = parentIn

        ' Reads the parent's Schema, so the parent must have assigned its own schema before
        ' constructing a segment; PathSegmentFlow does this before adding its default segment.
        schemaElement = parentFlow.Schema.Children("Flows")

        _AttTimeSegment = New DataTypes.ReportedIntField(Me, "TimeSegment")
        _TotalFlow = New DataTypes.PcuFlowItem(Me, "TotalFlow")
        _TotalFlowPCU = New DataTypes.FlowPcuNode(Me, "TotalFlowPCU")
        _TotalFlowVeh = New DataTypes.FlowNode(Me, "TotalFlowVeh")
        _PCUFactor = New DataTypes.DoubleField(Me, "PCUFactor")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        ' False is used when the values are about to be loaded from XML, so the fields are left
        ' uninitialised; the demand set group is not initialised in either case.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlow)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowPCU)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowVeh)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
        End If

    End Sub

    ''' <summary>
    ''' Shares the source's schema and creates fresh fields with the same schemas, but copies no
    ''' values; Merge calls AddChild afterwards to fill them.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentFlow, ByVal itemToClone As FlowSegment)
        parentFlow = parentIn

        schemaElement = itemToClone.Schema

        _AttTimeSegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
        _TotalFlow = New DataTypes.PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
        _TotalFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
        _TotalFlowVeh = New DataTypes.FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
        _PCUFactor = New DataTypes.DoubleField(Me, itemToClone._PCUFactor.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean

    ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second Dispose call does nothing; disposedValue is set even when disposing is False,
        ' so later calls skip the cleanup.
        If Not Me.disposedValue Then
            If disposing Then
                _AttTimeSegment.Dispose()
                _AttTimeSegment = Nothing
                _TotalFlow.Dispose()
                _TotalFlow = Nothing
                _TotalFlowPCU.Dispose()
                _TotalFlowPCU = Nothing
                _TotalFlowVeh.Dispose()
                _TotalFlowVeh = Nothing
                _PCUFactor.Dispose()
                _PCUFactor = Nothing
                _DemandSetDataGroup.Dispose()
                _DemandSetDataGroup = Nothing
                parentFlow = Nothing

            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' DirectCast throws InvalidCastException unless newParent is a PathSegmentFlow. The result is
    ''' a new segment owned by newParent holding copies of this segment's values, and this segment
    ''' is left unchanged.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentIn As PathSegmentFlow = DirectCast(newParent, PathSegmentFlow)
        Dim result As New TransytResults.FlowSegment(parentIn, Me)
        result.AddChild(Me)
        Return result
    End Function

    ''' <summary>
    ''' Copies every value from source into this segment's existing fields, and source must be a
    ''' FlowSegment. The demand set group is combined through its own AddChild rather than CopyFrom.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceSegment As FlowSegment = DirectCast(source, FlowSegment)

        _AttTimeSegment.CopyFrom(sourceSegment._AttTimeSegment)
        _TotalFlow.CopyFrom(sourceSegment._TotalFlow)
        _TotalFlowPCU.CopyFrom(sourceSegment._TotalFlowPCU)
        _TotalFlowVeh.CopyFrom(sourceSegment._TotalFlowVeh)
        _PCUFactor.CopyFrom(sourceSegment._PCUFactor)
        _DemandSetDataGroup.AddChild(sourceSegment._DemandSetDataGroup)

    End Sub

    ''' <summary>
    ''' Reads from the node rather than writing to it. Each field is loaded only when its node is
    ''' present, so a missing node leaves the current value as it was. The time segment comes from
    ''' the TimeSegment attribute, and the other fields come from child elements.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlnode_AttTimeSegment As Xml.XmlNode = node.SelectSingleNode("@TimeSegment")
        If Not xmlnode_AttTimeSegment Is Nothing Then
            _AttTimeSegment.LoadFromXml(xmlnode_AttTimeSegment)
        End If

        Dim xmlnode_TotalFlow As Xml.XmlNode = node.SelectSingleNode("TotalFlow")
        If Not xmlnode_TotalFlow Is Nothing Then
            _TotalFlow.LoadFromXml(xmlnode_TotalFlow)
        End If


        Dim xmlnode_TotalFlowPCU As Xml.XmlNode = node.SelectSingleNode("TotalFlowPCU")
        If Not xmlnode_TotalFlowPCU Is Nothing Then
            _TotalFlowPCU.LoadFromXml(xmlnode_TotalFlowPCU)
        End If

        Dim xmlnode_TotalFlowVeh As Xml.XmlNode = node.SelectSingleNode("TotalFlowVeh")
        If Not xmlnode_TotalFlowVeh Is Nothing Then
            _TotalFlowVeh.LoadFromXml(xmlnode_TotalFlowVeh)
        End If

        Dim xmlnode_PCUFactor As Xml.XmlNode = node.SelectSingleNode("PCUFactor")
        If Not xmlnode_PCUFactor Is Nothing Then
            _PCUFactor.LoadFromXml(xmlnode_PCUFactor)
        End If

        Dim xmlnode_demandset As Xml.XmlNode = node.SelectSingleNode("DemandSetDataGroup")
        If Not xmlnode_demandset Is Nothing Then
            _DemandSetDataGroup.ReadXml(xmlnode_demandset)
        End If
    End Sub


    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the permission check fails, nothing at all is written for this segment.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
            writer.Write("<Flows")

            ' The time segment is written as an attribute, and the value text is inserted exactly
            ' as ToXmlValue returns it.
            writer.Write(" TimeSegment=""" & _AttTimeSegment.ToXmlValue() & """")

            writer.WriteLine(">")

            ' The comparison with vbNullString is true for both Nothing and an empty string, so an
            ' empty value produces a self-closing tag; for example, a blank PCU factor is written
            ' as <PCUFactor/>.
            Dim s As String = _TotalFlow.ToXmlValue()
            If s = vbNullString Then
                writer.Write("<TotalFlow/>")
            Else
                writer.Write("<TotalFlow>" & s & "</TotalFlow>")
            End If

            s = _TotalFlowPCU.ToXmlValue()
            If s = vbNullString Then
                writer.Write("<TotalFlowPCU/>")
            Else
                writer.Write("<TotalFlowPCU>" & s & "</TotalFlowPCU>")
            End If

            s = _TotalFlowVeh.ToXmlValue()
            If s = vbNullString Then
                writer.Write("<TotalFlowVeh/>")
            Else
                writer.Write("<TotalFlowVeh>" & s & "</TotalFlowVeh>")
            End If

            s = _PCUFactor.ToXmlValue()
            If s = vbNullString Then
                writer.Write("<PCUFactor/>")
            Else
                writer.Write("<PCUFactor>" & s & "</PCUFactor>")
            End If

            s = _DemandSetDataGroup.GetXmlText()
            If s = vbNullString Then
                writer.Write("<DemandSetDataGroup/>")
            Else
                writer.Write("<DemandSetDataGroup>" & s & "</DemandSetDataGroup>")
            End If

            writer.WriteLine("</Flows>")
        End If
    End Sub


    ''' <summary>
    ''' One handler covers all six child fields, and the original sender is passed on unchanged.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _
_AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _
_DemandSetDataGroup.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
