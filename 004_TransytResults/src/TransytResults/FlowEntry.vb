' Represents one time segment's flow figures for an exit link detail: a time segment number, total
' flow in several forms, a PCU factor and a demand set group. It follows the same lifecycle as its
' parent. It is built with defaults, loaded from an XML node through WriteXml (which reads rather
' than writes), or copied with Merge, which runs the schema-only clone constructor and then
' AddChild to copy values. WriteText emits the time segment as an attribute and the other values
' as child elements of a Flows element, the same shape WriteXml reads. Child change events are
' forwarded through DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults

    Public Class FlowEntry
        Implements IDisposable
        Implements IModelObject
        Implements IMembershipItem
        Implements ITimeSegmentItem
        Implements IFlowInput

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Private _Parent As ExitLinkDetail
        Public ReadOnly Property Parent() As ExitLinkDetail
            Get
                Return _Parent
            End Get
        End Property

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

        ''' <summary>
        ''' Starts False on every construction path here, including Merge copies; nothing in this
        ''' class sets it.
        ''' </summary>
        Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection

        Public Sub New(ByVal parentIn As ExitLinkDetail)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is the "Flows" child of the parent detail's schema, which is itself a "Flows"
        ''' child, so entries form a Flows element nested inside the detail's Flows element. Unlike
        ''' the other five fields, DemandSetDataGroup is not given an initial value here.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkDetail, ByVal SetDefaults As Boolean)
            MyBase.New()
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Flows")

            _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
            _TotalFlow = New PcuFlowItem(Me, "TotalFlow")
            _TotalFlowPCU = New FlowPcuNode(Me, "TotalFlowPCU")
            _TotalFlowVeh = New FlowNode(Me, "TotalFlowVeh")
            _PCUFactor = New DoubleField(Me, "PCUFactor")
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowPCU)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowVeh)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
            End If
        End Sub

        ''' <summary>
        ''' Only the schemas are copied; values arrive afterwards through AddChild, as Merge does.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkDetail, ByVal itemToClone As FlowEntry)
            MyBase.New()
            _Parent = parentIn
            _Schema = itemToClone.Schema
            _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
            _TotalFlow = New PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
            _TotalFlowPCU = New FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
            _TotalFlowVeh = New FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
            _PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        End Sub

        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Each owned field is disposed and cleared once under the _IsDisposed guard, so a second
        ''' Dispose call is a no-op. The flag is set even when disposing is False.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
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
        ''' newParent must be an ExitLinkDetail, or the implicit narrowing throws
        ''' InvalidCastException. The copy's IsInCollection stays False, since neither the clone
        ''' constructor nor AddChild copies that flag.
        ''' </summary>
        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParentLocal As ExitLinkDetail = newParent
            Dim copy As New FlowEntry(newParentLocal, Me)
            copy.AddChild(Me)
            Return copy
        End Function


        ''' <summary>
        ''' The five scalar fields are copied with CopyFrom, while the demand set group is merged
        ''' with AddChild, the same way ExitLinkDetail treats its own group.
        ''' </summary>
        Public Sub AddChild(ByVal original As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim originalLocal As FlowEntry = original
            _AttTimeSegment.CopyFrom(originalLocal._AttTimeSegment)
            _TotalFlow.CopyFrom(originalLocal._TotalFlow)
            _TotalFlowPCU.CopyFrom(originalLocal._TotalFlowPCU)
            _TotalFlowVeh.CopyFrom(originalLocal._TotalFlowVeh)
            _PCUFactor.CopyFrom(originalLocal._PCUFactor)
            _DemandSetDataGroup.AddChild(originalLocal._DemandSetDataGroup)
        End Sub

        ''' <summary>
        ''' Despite its name, this loads state from xmlNode. A missing attribute or element leaves
        ''' that field at its current value, so entries built with SetDefaults False keep their
        ''' constructor state for absent parts.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
            Dim node As XmlNode

            ' TimeSegment is read from an attribute, which the "@" prefix selects in XPath, while
            ' every other value is a child element.
            node = xmlNode.SelectSingleNode("@" & "TimeSegment")
            If node IsNot Nothing Then
                _AttTimeSegment.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("TotalFlow")
            If node IsNot Nothing Then
                _TotalFlow.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("TotalFlowPCU")
            If node IsNot Nothing Then
                _TotalFlowPCU.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("TotalFlowVeh")
            If node IsNot Nothing Then
                _TotalFlowVeh.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("PCUFactor")
            If node IsNot Nothing Then
                _PCUFactor.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("DemandSetDataGroup")
            If node IsNot Nothing Then
                _DemandSetDataGroup.ReadXml(node)
            End If

        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.Write("<" & "Flows")
                ' The TimeSegment attribute is always written, giving TimeSegment="" when its
                ' value is empty; this is the attribute WriteXml reads back with "@TimeSegment".
                streamWriter.Write(" " & "TimeSegment" & "=""" & _AttTimeSegment.ToXmlValue() & """")

                streamWriter.WriteLine(">")

                ' Each value follows the same rule: an empty string becomes a self-closing tag and
                ' anything else is wrapped, so a serialised value of 120 is written as
                ' <TotalFlow>120</TotalFlow> with no line break after it.
                Dim value As String = _TotalFlow.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<" & "TotalFlow" & "/>")
                Else
                    streamWriter.Write("<" & "TotalFlow" & ">" & value & "</" & "TotalFlow" & ">")
                End If

                value = _TotalFlowPCU.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<" & "TotalFlowPCU" & "/>")
                Else
                    streamWriter.Write("<" & "TotalFlowPCU" & ">" & value & "</" & "TotalFlowPCU" & ">")
                End If

                value = _TotalFlowVeh.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<" & "TotalFlowVeh" & "/>")
                Else
                    streamWriter.Write("<" & "TotalFlowVeh" & ">" & value & "</" & "TotalFlowVeh" & ">")
                End If

                value = _PCUFactor.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<" & "PCUFactor" & "/>")
                Else
                    streamWriter.Write("<" & "PCUFactor" & ">" & value & "</" & "PCUFactor" & ">")
                End If

                ' The demand set group is serialised with GetXmlText rather than ToXmlValue, but
                ' the empty-string rule is the same.
                value = _DemandSetDataGroup.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<" & "DemandSetDataGroup" & "/>")
                Else
                    streamWriter.Write("<" & "DemandSetDataGroup" & ">" & value & "</" & "DemandSetDataGroup" & ">")
                End If

                ' Only the opening tag and this closing tag end a line; the inner elements are
                ' written back to back on one line.
                streamWriter.WriteLine("</" & "Flows" & ">")
            End If
        End Sub

        ''' <summary>
        ''' Forwards every child's change with the child as sender, so a change to TotalFlow reaches
        ''' this entry's listeners with TotalFlow as the sender.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        Private WithEvents _AttTimeSegment As ReportedIntField
        <CollectionItem(True, False)>
        Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
            Get
                Return _AttTimeSegment
            End Get
        End Property

        Private WithEvents _TotalFlow As PcuFlowItem
        <CollectionItem(True, False)>
        Public ReadOnly Property TotalFlow() As PcuFlowItem Implements IFlowInput.TotalFlow
            Get
                Return _TotalFlow
            End Get
        End Property

        Private WithEvents _TotalFlowPCU As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property TotalFlowPCU() As FlowPcuNode Implements IFlowInput.TotalFlowPCU
            Get
                Return _TotalFlowPCU
            End Get
        End Property

        Private WithEvents _TotalFlowVeh As FlowNode
        <CollectionItem(True, False)>
        Public ReadOnly Property TotalFlowVeh() As FlowNode Implements IFlowInput.TotalFlowVeh
            Get
                Return _TotalFlowVeh
            End Get
        End Property

        Private WithEvents _PCUFactor As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property PCUFactor() As DoubleField Implements IFlowInput.PCUFactor
            Get
                Return _PCUFactor
            End Get
        End Property

        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
        <CollectionItem(True, False)>
        Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
            Get
                Return _DemandSetDataGroup
            End Get
        End Property

    End Class
End Namespace
