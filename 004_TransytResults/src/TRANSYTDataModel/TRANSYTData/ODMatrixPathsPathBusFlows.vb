' Holds the bus-flow settings of one OD matrix path as eight child data nodes, each created with
' this object as owner, under the "BusFlows" schema taken from the parent path. The constructors
' either build fresh children, with optional default values, or build empty children that reuse
' another instance's schemas. Merge pairs the cloning constructor with AddChild so that values are
' copied only after the structure exists. WriteXml loads values from matching child XML elements,
' and WriteText emits a BusFlows element only when the permitted-traffic check passes. Change
' events from any child are re-raised through this object's own DataChangedEvent.
Imports System.Xml

Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities


Namespace TRANSYTDataModel.TRANSYTData
    Public Class ODMatrixPathsPathBusFlows
        Implements IDisposable, IModelObject, IOdpathFlows

        ''' <summary>
        ''' Raised only from ItemChanged, so it fires whenever any of the eight child nodes reports
        ''' a change.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Assigned once by each constructor and set to Nothing on disposal.
        ''' </summary>
        Private _parent As ODMatrixPathsPath

        Public ReadOnly Property Parent As ODMatrixPathsPath
            Get
                Return _parent
            End Get
        End Property
        ''' <summary>
        ''' Exposes the same parent to hierarchy code as an IModelObject, while class users see the
        ''' typed Parent property.
        ''' </summary>
        Private ReadOnly Property ParentNode As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property
        ''' <summary>
        ''' Fixed at construction: either looked up from the parent's schema or shared with the
        ''' instance being cloned. WriteText checks it before writing anything.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so that the Handles clause on ItemChanged hooks this node's
        ''' DataChangedEvent. When Dispose assigns Nothing to the field, VB removes that handler
        ''' from the old node.
        ''' </summary>
        Private WithEvents _PermittedFlowType As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property PermittedFlowType As BoolDataItem Implements IOdpathFlows.PermittedFlowType
            Get
                Return _PermittedFlowType
            End Get
        End Property
        Private WithEvents _AllocationType As MetaEnumerationAllocationType
        <CollectionItem(True, False)>
        Public ReadOnly Property AllocationType As MetaEnumerationAllocationType Implements IOdpathFlows.AllocationType
            Get
                Return _AllocationType
            End Get
        End Property
        Private WithEvents _DisabledType As DisabledTypeSetting
        <CollectionItem(True, False)>
        Public ReadOnly Property DisabledType As DisabledTypeSetting Implements IOdpathFlows.DisabledType
            Get
                Return _DisabledType
            End Get
        End Property
        Private WithEvents _Percentage As IntNode
        <CollectionItem(True, False)>
        Public ReadOnly Property Percentage As IntNode Implements IOdpathFlows.Percentage
            Get
                Return _Percentage
            End Get
        End Property
        Private WithEvents _FixedFlow As PcuFlowItem
        <CollectionItem(True, False)>
        Public ReadOnly Property FixedFlow As PcuFlowItem Implements IOdpathFlows.FixedFlow
            Get
                Return _FixedFlow
            End Get
        End Property
        Private WithEvents _FixedFlowPCU As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FixedFlowPCU As FlowPcuNode Implements IOdpathFlows.FixedFlowPCU
            Get
                Return _FixedFlowPCU
            End Get
        End Property
        Private WithEvents _FixedFlowVeh As FlowNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FixedFlowVeh As FlowNode Implements IOdpathFlows.FixedFlowVeh
            Get
                Return _FixedFlowVeh
            End Get
        End Property
        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
        <CollectionItem(True, False)>
        Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode Implements IOdpathFlows.DemandSetDataGroup
            Get
                Return _DemandSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' New paths get default values, because this overload passes True for SetDefaults.
        ''' </summary>
        Sub New(ByVal parentIn As ODMatrixPathsPath)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' _parent must be assigned before the schema lookup, since the lookup reads
        ''' _parent.Schema. The children are built after _Schema is set and receive Me as their
        ''' owner.
        ''' </summary>
        Sub New(ByVal parentIn As ODMatrixPathsPath, ByVal SetDefaults As Boolean)
            _parent = parentIn
            _Schema = _parent.Schema.Children("BusFlows")

            _PermittedFlowType = New BoolDataItem(Me, "PermittedFlowType")
            _AllocationType = New MetaEnumerationAllocationType(Me, "AllocationType")
            _DisabledType = New DisabledTypeSetting(Me, "DisabledType")
            _Percentage = New IntNode(Me, "Percentage")
            _FixedFlow = New PcuFlowItem(Me, "FixedFlow")
            _FixedFlowPCU = New FlowPcuNode(Me, "FixedFlowPCU")
            _FixedFlowVeh = New FlowNode(Me, "FixedFlowVeh")
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")


            ' With SetDefaults False the children stay as their own constructors left them, which
            ' suits callers that load values next. _DemandSetDataGroup is never initialised here
            ' in either case.
            If SetDefaults Then
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_PermittedFlowType)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllocationType)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisabledType)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_Percentage)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlow)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlowPCU)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlowVeh)
            End If

        End Sub

        ''' <summary>
        ''' Copies only the structure: each new child gets the matching schema from itemToClone, but
        ''' no values are copied and no defaults are applied. Merge calls AddChild afterwards to
        ''' fill in the values.
        ''' </summary>
        Public Sub New(ByVal parentIn As ODMatrixPathsPath, ByVal itemToClone As ODMatrixPathsPathBusFlows)

            _parent = parentIn
            ' Shares the source's schema object instead of looking it up under parentIn, so a
            ' clone keeps the source's schema even under a different parent.
            _Schema = itemToClone.Schema

            _PermittedFlowType = New BoolDataItem(Me, itemToClone._PermittedFlowType.Schema)
            _AllocationType = New MetaEnumerationAllocationType(Me, itemToClone._AllocationType.Schema)
            _DisabledType = New DisabledTypeSetting(Me, itemToClone._DisabledType.Schema)
            _Percentage = New IntNode(Me, itemToClone._Percentage.Schema)
            _FixedFlow = New PcuFlowItem(Me, itemToClone._FixedFlow.Schema)
            _FixedFlowPCU = New FlowPcuNode(Me, itemToClone._FixedFlowPCU.Schema)
            _FixedFlowVeh = New FlowNode(Me, itemToClone._FixedFlowVeh.Schema)
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)


        End Sub


#Region " IDisposable Support "
        ''' <summary>
        ''' Set after the first Dispose call. Members other than IsDisposed must not be used after
        ''' that, because the child fields they read are Nothing.
        ''' </summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' With disposing True, each child is disposed and its field cleared, then the parent link
        ''' is dropped. Repeated calls do nothing because of the _IsDisposed guard.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me._IsDisposed Then
                If disposing Then
                    ' dispose managed state (managed objects).
                    _PermittedFlowType.Dispose()
                    _PermittedFlowType = Nothing
                    _AllocationType.Dispose()
                    _AllocationType = Nothing
                    _DisabledType.Dispose()
                    _DisabledType = Nothing
                    _Percentage.Dispose()
                    _Percentage = Nothing
                    _FixedFlow.Dispose()
                    _FixedFlow = Nothing
                    _FixedFlowPCU.Dispose()
                    _FixedFlowPCU = Nothing
                    _FixedFlowVeh.Dispose()
                    _FixedFlowVeh = Nothing
                    _DemandSetDataGroup.Dispose()
                    _DemandSetDataGroup = Nothing

                    _parent = Nothing

                End If

                ' Note that this is not thread safe.
            End If
            ' Placed outside the guard, so the object is marked disposed even when disposing is
            ' False and no children were released.
            Me._IsDisposed = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Tells the runtime not to run a finaliser on an object that has already been cleaned
            ' up.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' parentIn must be an ODMatrixPathsPath, otherwise CType throws InvalidCastException. The
        ''' clone gets this instance's schemas, and AddChild then copies this instance's values into
        ''' it. The copy is returned and this instance is left as the source.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As ODMatrixPathsPath = CType(parentIn, ODMatrixPathsPath)
            Dim theClone As New ODMatrixPathsPathBusFlows(newParent, Me)
            theClone.AddChild(Me)
            Return theClone
        End Function

        ''' <summary>
        ''' The cast requires another ODMatrixPathsPathBusFlows. Seven value children are
        ''' overwritten through CopyFrom. The demand-set group goes through its own AddChild
        ''' instead, so what happens to it depends on DemandSetNode.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim source As ODMatrixPathsPathBusFlows = CType(itemToCloneFrom, ODMatrixPathsPathBusFlows)

            _PermittedFlowType.CopyFrom(source._PermittedFlowType)
            _AllocationType.CopyFrom(source._AllocationType)
            _DisabledType.CopyFrom(source._DisabledType)
            _Percentage.CopyFrom(source._Percentage)
            _FixedFlow.CopyFrom(source._FixedFlow)
            _FixedFlowPCU.CopyFrom(source._FixedFlowPCU)
            _FixedFlowVeh.CopyFrom(source._FixedFlowVeh)
            _DemandSetDataGroup.AddChild(source._DemandSetDataGroup)

        End Sub

        ''' <summary>
        ''' Reads rather than writes: each named element found as a direct child of xmlNode is
        ''' loaded into the matching node. An element that is missing leaves that node's current
        ''' value, such as a constructor default, untouched.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Dim thenode As XmlNode

            ' PermittedFlowType and DemandSetDataGroup load through ReadXml, while the other nodes
            ' use LoadFromXml. These pair with the different writer methods used in WriteText.
            thenode = xmlNode.SelectSingleNode("PermittedFlowType")
            If IsNothing(thenode) = False Then
                Call _PermittedFlowType.ReadXml(thenode)
            End If

            thenode = xmlNode.SelectSingleNode("AllocationType")
            If IsNothing(thenode) = False Then
                Call _AllocationType.LoadFromXml(thenode)
            End If

            thenode = xmlNode.SelectSingleNode("DisabledType")
            If IsNothing(thenode) = False Then
                Call _DisabledType.LoadFromXml(thenode)
            End If

            thenode = xmlNode.SelectSingleNode("Percentage")
            If IsNothing(thenode) = False Then
                Call _Percentage.LoadFromXml(thenode)
            End If

            thenode = xmlNode.SelectSingleNode("FixedFlow")
            If IsNothing(thenode) = False Then
                Call _FixedFlow.LoadFromXml(thenode)
            End If

            thenode = xmlNode.SelectSingleNode("FixedFlowPCU")
            If IsNothing(thenode) = False Then
                Call _FixedFlowPCU.LoadFromXml(thenode)
            End If

            thenode = xmlNode.SelectSingleNode("FixedFlowVeh")
            If IsNothing(thenode) = False Then
                Call _FixedFlowVeh.LoadFromXml(thenode)
            End If

            thenode = xmlNode.SelectSingleNode("DemandSetDataGroup")
            If IsNothing(thenode) = False Then
                Call _DemandSetDataGroup.ReadXml(thenode)
            End If

        End Sub

        ''' <summary>
        ''' Writes nothing at all when the schema is not permitted for this object. Otherwise it
        ''' writes the opening tag on its own line, then all eight elements on one line, and ends
        ''' with the closing tag.
        ''' </summary>
        Public Sub WriteText(ByVal Thestreamwriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            Dim theString As String

            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = True Then

                Thestreamwriter.WriteLine("<BusFlows>")

                ' Each node type has its own text method: WriteXml, SaveToXml, ToXmlValue or
                ' GetXmlText. Its result is inserted as returned, so any escaping is left to that
                ' method.
                theString = _PermittedFlowType.WriteXml()
                ' An empty result becomes a self-closing tag. For example, Percentage returning ""
                ' writes <Percentage/>, while "50" writes <Percentage>50</Percentage>. Both forms
                ' leave WriteXml with an element to find.
                If theString = "" Then
                    Thestreamwriter.Write("<PermittedFlowType/>")
                Else
                    Thestreamwriter.Write("<PermittedFlowType>" + theString + "</PermittedFlowType>")
                End If
                theString = _AllocationType.SaveToXml()
                If theString = "" Then
                    Thestreamwriter.Write("<AllocationType/>")
                Else
                    Thestreamwriter.Write("<AllocationType>" + theString + "</AllocationType>")
                End If
                theString = _DisabledType.SaveToXml()
                If theString = "" Then
                    Thestreamwriter.Write("<DisabledType/>")
                Else
                    Thestreamwriter.Write("<DisabledType>" + theString + "</DisabledType>")
                End If
                theString = _Percentage.SaveToXml()
                If theString = "" Then
                    Thestreamwriter.Write("<Percentage/>")
                Else
                    Thestreamwriter.Write("<Percentage>" + theString + "</Percentage>")
                End If
                theString = _FixedFlow.ToXmlValue()
                If theString = "" Then
                    Thestreamwriter.Write("<FixedFlow/>")
                Else
                    Thestreamwriter.Write("<FixedFlow>" + theString + "</FixedFlow>")
                End If
                theString = _FixedFlowPCU.ToXmlValue()
                If theString = "" Then
                    Thestreamwriter.Write("<FixedFlowPCU/>")
                Else
                    Thestreamwriter.Write("<FixedFlowPCU>" + theString + "</FixedFlowPCU>")
                End If
                theString = _FixedFlowVeh.ToXmlValue()
                If theString = "" Then
                    Thestreamwriter.Write("<FixedFlowVeh/>")
                Else
                    Thestreamwriter.Write("<FixedFlowVeh>" + theString + "</FixedFlowVeh>")
                End If
                ' The demand-set group supplies its whole inner XML text, which is wrapped in a
                ' single DemandSetDataGroup element.
                theString = _DemandSetDataGroup.GetXmlText()
                If theString = "" Then
                    Thestreamwriter.Write("<DemandSetDataGroup/>")
                Else
                    Thestreamwriter.Write("<DemandSetDataGroup>" + theString + "</DemandSetDataGroup>")
                End If
                Thestreamwriter.WriteLine("</BusFlows>")
            End If

        End Sub

        ''' <summary>
        ''' Forwards the original sender rather than Me, so listeners higher in the hierarchy can
        ''' tell which child changed.
        ''' </summary>
        Private Sub ItemChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _PermittedFlowType.DataChangedEvent, _AllocationType.DataChangedEvent, _DisabledType.DataChangedEvent, _Percentage.DataChangedEvent, _FixedFlow.DataChangedEvent, _FixedFlowPCU.DataChangedEvent, _FixedFlowVeh.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
