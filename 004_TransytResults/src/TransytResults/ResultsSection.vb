' Holds the five result groups of an Aimsun run's results section (network, journey time, queue,
' delay and other) under an AimsunRunSettings parent, either building them fresh or copying them
' from another section. Merging, XML and text output, and disposal each pass to the five groups in
' the same fixed order. A change event from any group is raised again as this section's own event.
' After Dispose the group fields are Nothing, so the other members must not be called.
Imports System.IO
Imports System.Xml

Namespace TransytResults
Public Class ResultsSection
    Implements IDisposable, Core.IModelObject

    ''' <summary>
    ''' Raised only by ItemDataChanged, so the source argument is the child group that changed, not
    ''' this section.
    ''' </summary>
    Public Event DataChangedEvent(source As Core.IHierarchyNode, e As Core.IDataChangeArgs) Implements Core.IHierarchyNode.DataChangedEvent

    Private _Parent As AimsunRunSettings
    Public ReadOnly Property Parent() As AimsunRunSettings
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' A private explicit implementation lets IHierarchyNode callers see the parent as an
    ''' IModelObject, while the public Parent keeps the concrete AimsunRunSettings type.
    ''' </summary>
    Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly _Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' WithEvents is what lets the Handles clause on ItemDataChanged subscribe to this group;
    ''' assigning a new object to the field moves the subscription to it.
    ''' </summary>
    Private WithEvents _ANetworkResults As AimsunNetworkResults
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ANetworkResults() As AimsunNetworkResults
        Get
            Return _ANetworkResults
        End Get
    End Property

    Private WithEvents _AJourneyTimeResults As AimsunJourneyTimeResults
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AJourneyTimeResults() As AimsunJourneyTimeResults
        Get
            Return _AJourneyTimeResults
        End Get
    End Property

    Private WithEvents _AQueueResults As AimsunQueueResults
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AQueueResults() As AimsunQueueResults
        Get
            Return _AQueueResults
        End Get
    End Property

    Private WithEvents _ADelayResults As AimsunDelayResults
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ADelayResults() As AimsunDelayResults
        Get
            Return _ADelayResults
        End Get
    End Property

    Private WithEvents _AOtherResults As OtherResults
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AOtherResults() As OtherResults
        Get
            Return _AOtherResults
        End Get
    End Property

    Public Sub New(parentIn As AimsunRunSettings)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' SetDefaults is passed unchanged to every group constructor. The schema comes from the
    ''' parent's "AResults" child, so the parent's schema must already be in place.
    ''' </summary>
    Public Sub New(parentIn As AimsunRunSettings, SetDefaults As Boolean)
        _Parent = parentIn

        _Schema = _Parent.Schema.Children("AResults")

        _ANetworkResults = New AimsunNetworkResults(Me, SetDefaults)
        _AJourneyTimeResults = New AimsunJourneyTimeResults(Me, SetDefaults)
        _AQueueResults = New AimsunQueueResults(Me, SetDefaults)
        _ADelayResults = New AimsunDelayResults(Me, SetDefaults)
        _AOtherResults = New OtherResults(Me, SetDefaults)

    End Sub

    ''' <summary>
    ''' The schema is taken from itemToClone rather than looked up from the new parent. Each group
    ''' is built with its copy constructor, so the clone is a separate object tree that points back
    ''' to this new section.
    ''' </summary>
    Public Sub New(parentIn As AimsunRunSettings, itemToClone As ResultsSection)
        _Parent = parentIn
        _Schema = itemToClone.Schema

        _ANetworkResults = New AimsunNetworkResults(Me, itemToClone._ANetworkResults)
        _AJourneyTimeResults = New AimsunJourneyTimeResults(Me, itemToClone._AJourneyTimeResults)
        _AQueueResults = New AimsunQueueResults(Me, itemToClone._AQueueResults)
        _ADelayResults = New AimsunDelayResults(Me, itemToClone._ADelayResults)
        _AOtherResults = New OtherResults(Me, itemToClone._AOtherResults)

    End Sub

    Private _isDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' The _isDisposed guard makes a second call do nothing. Only the disposing path releases the
    ''' groups and drops the parent reference.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then

                _ANetworkResults.Dispose()
                _ANetworkResults = Nothing
                _AJourneyTimeResults.Dispose()
                _AJourneyTimeResults = Nothing
                _AQueueResults.Dispose()
                _AQueueResults = Nothing
                _ADelayResults.Dispose()
                _ADelayResults = Nothing
                _AOtherResults.Dispose()
                _AOtherResults = Nothing


                _Parent = Nothing
            End If
        End If

        ' This is set outside the disposing branch, so a call with False also marks the object as
        ' disposed even though nothing was released.
        _isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' parentIn must be a AimsunRunSettings, or the implicit conversion throws InvalidCastException. The
    ''' clone is built under the new parent and then matched group by group with this section
    ''' through AddChild.
    ''' </summary>
    Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim NewParent As AimsunRunSettings = parentIn
        Dim NewClone As New ResultsSection(NewParent, Me)
        ' AddChild runs on the clone with this section as its argument. Each clone group therefore
        ' receives this section's matching group as its AddChild target.
        NewClone.AddChild(Me)
        Return NewClone
    End Function

    ''' <summary>
    ''' itemToCopyTo must be a ResultsSection, or the implicit cast throws. Each group calls
    ''' AddChild with the argument's group of the same kind.
    ''' </summary>
    Public Sub AddChild(itemToCopyTo As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim typeditemToCopyTo As ResultsSection = itemToCopyTo

        _ANetworkResults.AddChild(typeditemToCopyTo._ANetworkResults)
        _AJourneyTimeResults.AddChild(typeditemToCopyTo._AJourneyTimeResults)
        _AQueueResults.AddChild(typeditemToCopyTo._AQueueResults)
        _ADelayResults.AddChild(typeditemToCopyTo._ADelayResults)
        _AOtherResults.AddChild(typeditemToCopyTo._AOtherResults)

    End Sub

    ''' <summary>
    ''' Each group writes only into the child element of RootNode that has its name. If an element
    ''' is missing, that group is skipped silently rather than having the element created; for
    ''' example, a RootNode that has only an AQueueResults child updates just the queue group.
    ''' </summary>
    Public Sub WriteXml(RootNode As XmlNode) Implements Core.IModelObject.WriteXml

        Dim Node_ANetworkResults As XmlNode = RootNode.SelectSingleNode("ANetworkResults")
        If Node_ANetworkResults IsNot Nothing Then
            _ANetworkResults.WriteXml(Node_ANetworkResults)
        End If

        Dim Node_AJourneyTimeResults As XmlNode = RootNode.SelectSingleNode("AJourneyTimeResults")
        If Node_AJourneyTimeResults IsNot Nothing Then
            _AJourneyTimeResults.WriteXml(Node_AJourneyTimeResults)
        End If

        Dim Node_AQueueResults As XmlNode = RootNode.SelectSingleNode("AQueueResults")
        If Node_AQueueResults IsNot Nothing Then
            _AQueueResults.WriteXml(Node_AQueueResults)
        End If

        Dim Node_ADelayResults As XmlNode = RootNode.SelectSingleNode("ADelayResults")
        If Node_ADelayResults IsNot Nothing Then
            _ADelayResults.WriteXml(Node_ADelayResults)
        End If

        Dim Node_AOtherResults As XmlNode = RootNode.SelectSingleNode("AOtherResults")
        If Node_AOtherResults IsNot Nothing Then
            _AOtherResults.WriteXml(Node_AOtherResults)
        End If

    End Sub

    ''' <summary>
    ''' The AResults tags and all five groups are written only when PermittedTrafficChecker accepts
    ''' this schema; otherwise nothing at all reaches the stream. The groups are written between the
    ''' tags in field order.
    ''' </summary>
    Public Sub WriteText(stream As StreamWriter) Implements Core.IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            stream.WriteLine("<AResults>")

            _ANetworkResults.WriteText(stream)
            _AJourneyTimeResults.WriteText(stream)
            _AQueueResults.WriteText(stream)
            _ADelayResults.WriteText(stream)
            _AOtherResults.WriteText(stream)

            stream.WriteLine("</AResults>")
        End If

    End Sub

    ''' <summary>
    ''' One handler serves all five groups through the Handles list, so a new group field needs both
    ''' WithEvents and an entry here before its changes reach listeners.
    ''' </summary>
    Private Sub ItemDataChanged(source As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _ANetworkResults.DataChangedEvent, _AJourneyTimeResults.DataChangedEvent, _AQueueResults.DataChangedEvent, _ADelayResults.DataChangedEvent, _AOtherResults.DataChangedEvent
        RaiseEvent DataChangedEvent(source, e)
    End Sub

End Class
End Namespace
