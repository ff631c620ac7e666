' Models one observed flow as a TrafficStream meta string and a FlowValue PCU node, owned by an
' ObservedFlowsCollection. The constructor resolves the "ObservedFlows" schema from the parent and
' creates both children, optionally with defaults. Merge clones the child schemas under a new
' parent and then copies values via AddChild. WriteXml loads both fields from sub-elements,
' WriteText emits an ObservedFlows element, and child change events are forwarded to this object's
' listeners.
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities


Namespace TRANSYTDataModel.TRANSYTData
    Public Class ObservedFlowsObservedFlows
        Implements IDisposable, IModelObject, IMembershipItem

#Region "Data Members"
        Private mParent As ObservedFlowsCollection
        Private ReadOnly mSchema As SchemaElement
        Private mIsInCollection As Boolean = False
        ''' <summary>
        ''' WithEvents ties these fields to OnChildDataChanged; clearing them in Dispose drops that
        ''' binding.
        ''' </summary>
        Private WithEvents _TrafficStream As MetaString
        Private WithEvents _FlowValue As FlowPcuNode
        Private mDisposed As Boolean
#End Region

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Object Model"
        Public ReadOnly Property Parent() As ObservedFlowsCollection
            Get
                Return mParent
            End Get
        End Property

        Private ReadOnly Property ParentObject() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return mParent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return mSchema
            End Get
        End Property

        ''' <summary>
        ''' A plain stored flag; this class never reads it itself.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return mIsInCollection
            End Get
            Set(ByVal value As Boolean)
                mIsInCollection = value
            End Set
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficStream() As MetaString
            Get
                Return _TrafficStream
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property FlowValue() As FlowPcuNode
            Get
                Return _FlowValue
            End Get
        End Property

#End Region

#Region "Construction"
        Public Sub New(ByVal parentIn As ObservedFlowsCollection)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As ObservedFlowsCollection, ByVal SetDefaults As Boolean)
            mParent = parentIn
            ' parentIn must be non-null and its schema must have an "ObservedFlows" child, or
            ' construction fails here.
            mSchema = mParent.Schema.Children("ObservedFlows")
            _TrafficStream = New MetaString(Me, "TrafficStream")
            _FlowValue = New FlowPcuNode(Me, "FlowValue")
            ' ObservedFlowsCollection.WriteXml passes False, so fields are not defaulted before
            ' being loaded from XML.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficStream)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowValue)
            End If
        End Sub

        ''' <summary>
        ''' Only child schemas are taken from itemToClone; values arrive when Merge calls AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As ObservedFlowsCollection, ByVal itemToClone As ObservedFlowsObservedFlows)
            mParent = parentIn
            mSchema = itemToClone.Schema
            _TrafficStream = New MetaString(Me, itemToClone._TrafficStream.Schema)
            _FlowValue = New FlowPcuNode(Me, itemToClone._FlowValue.Schema)
        End Sub
#End Region

#Region "Disposal"
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return mDisposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes the children before nulling them, and marks the object disposed in every case
        ''' so repeated calls are no-ops.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not mDisposed Then
                If disposing Then
                    _TrafficStream.Dispose()
                    _TrafficStream = Nothing
                    _FlowValue.Dispose()
                    _FlowValue = Nothing
                    mParent = Nothing
                End If
            End If
            mDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Persistence"
        Public Function Merge(ByVal newParentObject As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As ObservedFlowsCollection = DirectCast(newParentObject, ObservedFlowsCollection)
            ' Merge returns a fresh object and does not alter the source; the caller in
            ' ObservedFlowsCollection.AddChild adds the result to its own list.
            Dim newItem As ObservedFlowsObservedFlows = New ObservedFlowsObservedFlows(newParent, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As ObservedFlowsObservedFlows = DirectCast(source, ObservedFlowsObservedFlows)
            ' Each field is filled from the same-named field of the source; a source of another
            ' type fails the DirectCast with InvalidCastException.
            _TrafficStream.CopyFrom(other._TrafficStream)
            _FlowValue.CopyFrom(other._FlowValue)
        End Sub

        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            ' The meta string is read through ReadXml while the flow node uses LoadFromXml; an
            ' absent element leaves the field as it was.
            Dim trafficStreamNode As XmlNode = node.SelectSingleNode("TrafficStream")
            If trafficStreamNode IsNot Nothing Then
                _TrafficStream.ReadXml(trafficStreamNode)
            End If
            Dim flowValueNode As XmlNode = node.SelectSingleNode("FlowValue")
            If flowValueNode IsNot Nothing Then
                _FlowValue.LoadFromXml(flowValueNode)
            End If
        End Sub

        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            ' Output is suppressed entirely when the checker rejects this schema.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
                writer.WriteLine("<ObservedFlows>")
                ' Empty text yields "<TrafficStream/>"; text "A" yields
                ' "<TrafficStream>A</TrafficStream>", written on the same line as the FlowValue
                ' tag.
                Dim value As String = _TrafficStream.GetXmlText()
                If value = "" Then
                    writer.Write("<TrafficStream/>")
                Else
                    writer.Write("<TrafficStream>" & value & "</TrafficStream>")
                End If
                value = _FlowValue.ToXmlValue()
                If value = "" Then
                    writer.Write("<FlowValue/>")
                Else
                    writer.Write("<FlowValue>" & value & "</FlowValue>")
                End If
                writer.WriteLine("</ObservedFlows>")
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Forwards the original sender, so listeners see which field changed rather than this
        ''' item.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _TrafficStream.DataChangedEvent, _FlowValue.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
