' Holds the flow data of one exit link: a profile type setting, a time-segmented list of flow
' entries, advanced settings and a demand set group, all owned and disposed by this node. Values
' arrive in one of three ways. The defaulting constructor creates them, WriteXml reads them from
' an XML node despite its name, or Merge builds an empty shell with the clone constructor and then
' fills it with AddChild. WriteText serialises the same four parts back as a Flows element and
' hands each flow entry and the advanced settings to their own writers. Change events from every
' child are raised again from this node so the parent hierarchy sees them.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities

Namespace TransytResults

    Public Class ExitLinkDetail
        Implements IDisposable
        Implements IModelObject
        Implements IFlowOwner

        ''' <summary>
        ''' Raised by OnChildDataChanged whenever an owned child reports a change; the sender passed
        ''' on is that child, not this node.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Private _Parent As ExitLink
        Public ReadOnly Property Parent() As ExitLink
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface implementation that returns the same parent as Parent, widened to
        ''' IModelObject for generic hierarchy walks.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        Public Sub New(ByVal parentIn As ExitLink)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is the parent's "Flows" child, so the parent's schema must already be set.
        ''' With SetDefaults True the list starts with one defaulted flow entry and ProfileType gets
        ''' its initial value. With False the list is empty and fields keep what their constructors
        ''' give, which suits loading from XML afterwards.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLink, ByVal SetDefaults As Boolean)
            MyBase.New()
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Flows")

            _ProfileType = New ProfileTypeSetting(Me, "ProfileType")
            _Flowss = New TimeSegmentCollection(Of FlowEntry)(Me, "Flows")
            _Advanced = New ExitLinkFlowsAdvanced(Me, SetDefaults)
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
            If SetDefaults Then
                _Flowss.Add(New FlowEntry(Me, SetDefaults))
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProfileType)
            End If
        End Sub

        ''' <summary>
        ''' Copies only the schemas of itemToClone, not its values, and leaves the flow list empty;
        ''' Merge relies on AddChild to fill in the data afterwards, so this constructor alone
        ''' yields an unpopulated copy.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLink, ByVal itemToClone As ExitLinkDetail)
            MyBase.New()
            _Parent = parentIn
            _Schema = itemToClone.Schema

            _ProfileType = New ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)

            _Flowss = New TimeSegmentCollection(Of FlowEntry)(Me, itemToClone._Flowss.Schema)
            _Advanced = New ExitLinkFlowsAdvanced(Me, itemToClone._Advanced)

            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        End Sub

        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Guarded by _IsDisposed, so a second call does nothing. Every flow entry is disposed
        ''' before the list is cleared, and the parent link is dropped so the node holds no
        ''' reference upward. The flag is set even when disposing is False.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    _ProfileType.Dispose()
                    _ProfileType = Nothing

                    For Each Flows As FlowEntry In _Flowss
                        Flows.Dispose()
                    Next
                    _Flowss.Clear()
                    _Flowss = Nothing
                    _Advanced.Dispose()
                    _Advanced = Nothing
                    _DemandSetDataGroup.Dispose()
                    _DemandSetDataGroup = Nothing
                    _Parent = Nothing
                End If
            End If
            _IsDisposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' newParent is narrowed to ExitLink implicitly, so passing any other model object throws
        ''' InvalidCastException at runtime. The two steps must run in this order: the clone
        ''' constructor builds empty children with matching schemas, then AddChild copies the values
        ''' in.
        ''' </summary>
        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParentLocal As ExitLink = newParent
            Dim copy As ExitLinkDetail = New ExitLinkDetail(newParentLocal, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Replaces rather than appends the flow list: it is cleared, then each original entry is
        ''' merged with this node as its new parent, so the copies point here and not at the
        ''' original's owner. original must be an ExitLinkDetail.
        ''' </summary>
        Public Sub AddChild(ByVal original As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim originalLocal As ExitLinkDetail = original
            _ProfileType.CopyFrom(originalLocal._ProfileType)
            _Flowss.Clear()
            For Each Flows As FlowEntry In originalLocal._Flowss
                _Flowss.Add(CType(Flows.Merge(Me), FlowEntry))
            Next
            _Advanced.AddChild(originalLocal._Advanced)
            _DemandSetDataGroup.AddChild(originalLocal._DemandSetDataGroup)
        End Sub

        ''' <summary>
        ''' Despite its name, this loads state from xmlNode. ProfileType, Advanced and
        ''' DemandSetDataGroup keep their current values when their elements are absent. The flow
        ''' list is cleared first, though, so a node with no Flows children leaves it empty even if
        ''' a default entry was present.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
            Dim singleNode = xmlNode.SelectSingleNode("ProfileType")
            If singleNode IsNot Nothing Then
                _ProfileType.LoadFromXml(singleNode)
            End If

            _Flowss.Clear()
            Dim nodes = xmlNode.SelectNodes("Flows")

            For Each nodeLocal As XmlNode In nodes
                ' Entries are created without defaults because their own WriteXml fills them from
                ' the element.
                Dim reader As New FlowEntry(Me, False)
                reader.WriteXml(nodeLocal)
                _Flowss.Add(reader)
            Next

            Dim node = xmlNode.SelectSingleNode("Advanced")
            If node IsNot Nothing Then
                _Advanced.WriteXml(node)
            End If
            Dim node0 = xmlNode.SelectSingleNode("DemandSetDataGroup")
            If node0 IsNot Nothing Then
                _DemandSetDataGroup.ReadXml(node0)
            End If

        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            ' When the permission check fails, nothing is written at all, including the flow
            ' entries and advanced settings below.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.WriteLine("<" & "Flows" & ">")
                Dim value As String = _ProfileType.SaveToXml()
                ' An empty serialised value produces a self-closing tag such as "<ProfileType/>"
                ' instead of an empty element pair.
                If value = "" Then
                    streamWriter.Write("<" & "ProfileType" & "/>")
                Else
                    streamWriter.Write("<" & "ProfileType" & ">" & value & "</" & "ProfileType" & ">")
                End If
                For Each Flows As FlowEntry In _Flowss
                    Flows.WriteText(streamWriter)
                Next
                _Advanced.WriteText(streamWriter)
                value = _DemandSetDataGroup.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<" & "DemandSetDataGroup" & "/>")
                Else
                    streamWriter.Write("<" & "DemandSetDataGroup" & ">" & value & "</" & "DemandSetDataGroup" & ">")
                End If
                streamWriter.WriteLine("</" & "Flows" & ">")

            End If
        End Sub

        ''' <summary>
        ''' One handler covers all four children and passes the original sender through unchanged.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ProfileType.DataChangedEvent, _Flowss.DataChangedEvent, _Advanced.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        Private WithEvents _ProfileType As ProfileTypeSetting
        <CollectionItem(True, False)>
        Public ReadOnly Property ProfileType() As ProfileTypeSetting Implements IFlowOwner.ProfileType
            Get
                Return _ProfileType
            End Get
        End Property

        Private WithEvents _Flowss As TimeSegmentCollection(Of FlowEntry)
        ''' <summary>
        ''' Exposes the same collection instance as Flowss through the IFlowOwner interface, so
        ''' edits through either view change the same list.
        ''' </summary>
        Private ReadOnly Property IFlowOwner_Flows() As ISchemaEnumerable(Of IFlowInput) Implements IFlowOwner.Flows
            Get
                Return _Flowss
            End Get
        End Property

        <CollectionItem(True, True)>
        Public ReadOnly Property Flowss() As ITimeSegmentList(Of FlowEntry)
            Get
                Return _Flowss
            End Get
        End Property

        Private WithEvents _Advanced As ExitLinkFlowsAdvanced
        Private ReadOnly Property IFlowOwner_Advanced() As IAdvancedSettings Implements IFlowOwner.Advanced
            Get
                Return _Advanced
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Advanced() As ExitLinkFlowsAdvanced
            Get
                Return _Advanced
            End Get
        End Property

        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
        <CollectionItem(True, False)>
        Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
            Get
                Return _DemandSetDataGroup
            End Get
        End Property

#Region "get Summary Output Objects"

        ''' <summary>
        ''' Default property: detail(i) is shorthand for Flowss(i), the i-th flow entry in list
        ''' order.
        ''' </summary>
        Default Public ReadOnly Property getFlowsObj(ByVal index As Integer) As FlowEntry
            Get
                Return Flowss(index)
            End Get
        End Property

#End Region

    End Class
End Namespace
