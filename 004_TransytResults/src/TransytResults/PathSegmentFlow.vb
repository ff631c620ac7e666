' Groups the flow data of one path segment: a profile type setting, a collection of FlowSegment
' objects keyed by time segment, advanced settings and a demand set group. The same collection and
' settings are also offered through IFlowOwner as interface types. The object is built from schema
' names under the parent path segment, optionally with defaults, or as an empty copy of another
' object's schema layout. Merge pairs that copy with AddChild, which rebuilds the segment list by
' merging each source segment into this object. WriteXml loads the values from an XML node, and
' WriteText emits a Flows element that wraps one Flows element per segment.
Option Strict On
Option Explicit On

Imports TRANSYTDataModel

Namespace TransytResults
Public Class PathSegmentFlow
    Implements IDisposable, Core.IModelObject, IFlowOwner

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Owning path segment, whose Schema provides this object's schema; it is cleared on Dispose.
    ''' </summary>
    Private parentSegment As TRANSYTData.PathSegmentsPathSegment
    Private ReadOnly schemaElement As SchemaModel.SchemaElement


    Public ReadOnly Property Parent() As TRANSYTData.PathSegmentsPathSegment
        Get
            Return parentSegment
        End Get
    End Property

    Private ReadOnly Property firstParentPrivate As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentSegment
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaElement
        End Get
    End Property

    Private WithEvents _ProfileType As TransytResults.ProfileTypeSetting
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ProfileType As TransytResults.ProfileTypeSetting Implements IFlowOwner.ProfileType
        Get
            Return _ProfileType
        End Get
    End Property


    ''' <summary>
    ''' A single collection serves two views: flows exposes it to IFlowOwner as an enumerable of
    ''' IFlowInput, and Flowss exposes it as a time segment list.
    ''' </summary>
    Private WithEvents _Flowss As Core.TimeSegmentCollection(Of TransytResults.FlowSegment)
    Private ReadOnly Property flows As Core.ISchemaEnumerable(Of IFlowInput) Implements IFlowOwner.Flows

        Get
            Return _Flowss
        End Get

    End Property

    <Core.CollectionItem(True, True)> _
    Public ReadOnly Property Flowss As Core.ITimeSegmentList(Of TransytResults.FlowSegment)
        Get
            Return _Flowss
        End Get
    End Property

    ''' <summary>
    ''' Exposed as IAdvancedSettings for IFlowOwner and as the concrete type through Advanced.
    ''' </summary>
    Private WithEvents _Advanced As TransytResults.PathSegmentFlowsAdvanced
    Private ReadOnly Property advancedSettings As IAdvancedSettings Implements IFlowOwner.Advanced
        Get
            Return _Advanced
        End Get
    End Property

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Advanced As TransytResults.PathSegmentFlowsAdvanced
        Get
            Return _Advanced
        End Get
    End Property

    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

    Sub New(ByVal parentIn As TRANSYTData.PathSegmentsPathSegment)
        Me.New(parentIn, True)
    End Sub
    Sub New(ByVal parentIn As TRANSYTData.PathSegmentsPathSegment, ByVal SetDefaults As Boolean)
        parentSegment = parentIn

        ' This must be assigned before the default FlowSegment is created below, because that
        ' constructor reads Schema.Children("Flows") from this object.
        schemaElement = parentSegment.Schema.Children("Flows")


        _ProfileType = New TransytResults.ProfileTypeSetting(Me, "ProfileType")
        _Flowss = New Core.TimeSegmentCollection(Of TransytResults.FlowSegment)(Me, "Flows")
        ' SetDefaults is passed straight through, so the advanced settings follow the same default
        ' choice.
        _Advanced = New TransytResults.PathSegmentFlowsAdvanced(Me, SetDefaults)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        If SetDefaults Then

            ' With defaults, the collection starts with exactly one default-initialised segment;
            ' the demand set group is not initialised.
            _Flowss.Add(New TransytResults.FlowSegment(Me, SetDefaults))

            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProfileType)



        End If
    End Sub

    ''' <summary>
    ''' Clone constructor: the collection is created empty with the source's schema, and the
    ''' advanced settings are built by their own clone constructor; no values are copied until
    ''' AddChild runs.
    ''' </summary>
    Sub New(ByVal parentIn As TRANSYTData.PathSegmentsPathSegment, ByVal itemToClone As PathSegmentFlow)
        parentSegment = parentIn


        schemaElement = itemToClone.Schema


        _ProfileType = New TransytResults.ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
        _Flowss = New Core.TimeSegmentCollection(Of TransytResults.FlowSegment)(Me, itemToClone._Flowss.Schema)
        _Advanced = New TransytResults.PathSegmentFlowsAdvanced(Me, itemToClone._Advanced)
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
        If Not Me.disposedValue Then
            If disposing Then
                _ProfileType.Dispose()
                _ProfileType = Nothing

                ' Each segment is disposed before the collection is cleared, so its child fields
                ' are released as well.
                For Each element As TransytResults.FlowSegment In _Flowss
                    element.Dispose()
                Next
                _Flowss.Clear()
                _Flowss = Nothing

                _Advanced.Dispose()
                _Advanced = Nothing

                _DemandSetDataGroup.Dispose()
                _DemandSetDataGroup = Nothing

                parentSegment = Nothing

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
    ''' DirectCast throws unless newParent is a PathSegmentsPathSegment; the source object is left
    ''' unchanged.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim pathSegmentsPathSegment As TRANSYTData.PathSegmentsPathSegment = DirectCast(newParent, TRANSYTData.PathSegmentsPathSegment)
        Dim result As New TransytResults.PathSegmentFlow(pathSegmentsPathSegment, Me)
        result.AddChild(Me)
        Return result
    End Function

    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceFlow As TransytResults.PathSegmentFlow = DirectCast(source, TransytResults.PathSegmentFlow)
        _ProfileType.CopyFrom(sourceFlow._ProfileType)

        ' Existing segments are removed from the list, and each source segment is merged so that
        ' the copy is owned by this object. The list order follows the source's enumeration order.
        Me._Flowss.Clear()
        For Each current As TransytResults.FlowSegment In sourceFlow._Flowss
            Me._Flowss.Add(DirectCast(current.Merge(Me), TransytResults.FlowSegment))
        Next

        _Advanced.AddChild(sourceFlow._Advanced)

        Me._DemandSetDataGroup.AddChild(sourceFlow._DemandSetDataGroup)
    End Sub

    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim profileTypeNode As Xml.XmlNode = node.SelectSingleNode("ProfileType")
        If Not profileTypeNode Is Nothing Then
            _ProfileType.LoadFromXml(profileTypeNode)
        End If

        ' The collection is rebuilt with one segment per Flows child element, in document order,
        ' so three Flows elements yield three segments and none yields an empty list. Each segment
        ' is built without defaults, so only the values found in its XML are set.
        Me._Flowss.Clear()
        For Each flowNode As Xml.XmlNode In node.SelectNodes("Flows")
            Dim flows1 As New TransytResults.FlowSegment(Me, False)
            flows1.WriteXml(flowNode)
            Me._Flowss.Add(flows1)
        Next

        Dim xmlnode_Advanced As Xml.XmlNode = node.SelectSingleNode("Advanced")
        If Not xmlnode_Advanced Is Nothing Then
            _Advanced.WriteXml(xmlnode_Advanced)
        End If

        Dim xmlnode_demandset As Xml.XmlNode = node.SelectSingleNode("DemandSetDataGroup")
        If Not xmlnode_demandset Is Nothing Then _DemandSetDataGroup.ReadXml(xmlnode_demandset)
    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' When the permission check fails, the whole Flows element, including every segment, is
        ' skipped.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
            writer.WriteLine("<Flows>")

            Dim s As String = _ProfileType.SaveToXml()
            If s = vbNullString Then
                writer.Write("<ProfileType/>")
            Else
                writer.Write("<ProfileType>" & s & "</ProfileType>")
            End If


            ' Each segment writes its own nested Flows element and applies its own permission
            ' check, so individual segments can be omitted.
            For Each myFlows As TransytResults.FlowSegment In _Flowss
                myFlows.WriteText(writer)
            Next

            _Advanced.WriteText(writer)

            s = _DemandSetDataGroup.GetXmlText()
            If s = vbNullString Then
                writer.Write("<DemandSetDataGroup/>")
            Else
                writer.Write("<DemandSetDataGroup>" & s & "</DemandSetDataGroup>")
            End If

            writer.WriteLine("</Flows>")
        End If
    End Sub

    Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _
  _ProfileType.DataChangedEvent, _Flowss.DataChangedEvent, _Advanced.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Default property, so flow(n) gives the flows of time segment n (Nothing when it has none).
    ''' </summary>
    Default Public ReadOnly Property getFlowsObj(ByVal index As Integer) As FlowSegment
        Get
            Return Me.Flowss.GetItemByTimeSegment(index)
        End Get
    End Property
End Class
End Namespace
