' Keeps the eight bus-flow settings of one assignment-matrix path as child data items, each built
' against the "BusFlows" schema element taken from the parent path. The value constructor creates
' the children and, by default, initialises most of them. The clone constructor only copies
' schemas, and Merge then copies the values across with AddChild. XML is read per child element by
' WriteXml and written as one BusFlows element by WriteText, which is skipped unless
' PermittedTrafficChecker allows the schema. Change events from every child are re-raised through
' this node's own DataChangedEvent.
Imports System.IO
Imports System.Xml

Namespace TransytResults
''' <summary>
''' node - BusFlows
''' </summary>
    Public Class BusFlows
        Implements Core.IModelObject, IDisposable, TRANSYTDataModel.TRANSYTData.IOdpathFlows

#Region " Event Handlers "

#Region " Private "

#End Region 'Private

#End Region ' Event Handlers

#Region " Properties "

#Region " Public "

        ''' <summary>
        ''' Raised only by OnChildDataChanged, which passes on the child's sender and arguments
        ''' unchanged, so listeners above this node can tell which child changed.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath
            Get
                Return m_parent
            End Get
        End Property
        ''' <summary>
        ''' Private explicit implementation of the interface Parent, so the public Parent can return
        ''' the typed path while interface callers get the same m_parent as an IModelObject.
        ''' </summary>
        Private ReadOnly Property Parent2() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m_parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return m_schema
            End Get
        End Property
        'private field and property
        Private WithEvents _PermittedFlowType As DataTypes.BoolDataItem
        <Core.CollectionItemAttribute(True, False)> _
        Public ReadOnly Property PermittedFlowType() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.PermittedFlowType
            Get
                Return _PermittedFlowType
            End Get
        End Property
        'private field and property
        Private WithEvents _AllocationType As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType
        <Core.CollectionItemAttribute(True, False)> _
        Public ReadOnly Property AllocationType() As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.AllocationType
            Get
                Return _AllocationType
            End Get
        End Property
        'private field and property
        Private WithEvents _DisabledType As DisabledTypeSetting
        <Core.CollectionItemAttribute(True, False)> _
        Public ReadOnly Property DisabledType() As DisabledTypeSetting Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.DisabledType
            Get
                Return _DisabledType
            End Get
        End Property
        'private field and property
        Private WithEvents _Percentage As DataTypes.IntNode
        <Core.CollectionItemAttribute(True, False)> _
        Public ReadOnly Property Percentage() As DataTypes.IntNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.Percentage
            Get
                Return _Percentage
            End Get
        End Property
        'private field and property
        Private WithEvents _FixedFlow As DataTypes.PcuFlowItem
        <Core.CollectionItemAttribute(True, False)> _
        Public ReadOnly Property FixedFlow() As DataTypes.PcuFlowItem Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlow
            Get
                Return _FixedFlow
            End Get
        End Property
        'private field and property
        Private WithEvents _FixedFlowPCU As DataTypes.FlowPcuNode
        <Core.CollectionItemAttribute(True, False)> _
        Public ReadOnly Property FixedFlowPCU() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlowPCU
            Get
                Return _FixedFlowPCU
            End Get
        End Property
        'private field and property
        Private WithEvents _FixedFlowVeh As DataTypes.FlowNode
        <Core.CollectionItemAttribute(True, False)> _
        Public ReadOnly Property FixedFlowVeh() As DataTypes.FlowNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlowVeh
            Get
                Return _FixedFlowVeh
            End Get
        End Property
        'private field and property
        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
        <Core.CollectionItemAttribute(True, False)> _
        Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.DemandSetDataGroup
            Get
                Return _DemandSetDataGroup
            End Get
        End Property
#End Region 'Public

#End Region ' Properties

#Region " Methods "

#Region " Public "

        ''' <summary>
        ''' Convenience overload that always applies the default values.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath)
            Me.New(parentIn, True)
        End Sub
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath, ByVal SetDefaults As Boolean)
            m_parent = parentIn
            ' Needs a non-null parent whose schema has a "BusFlows" child, because every child
            ' item below is created relative to this node.
            m_schema = m_parent.Schema.Children("BusFlows")

            ' Each child is named after the XML element that WriteXml reads and WriteText writes,
            ' so a rename must change all three places together.
            _PermittedFlowType = New DataTypes.BoolDataItem(Me, "PermittedFlowType")
            _AllocationType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType(Me, "AllocationType")
            _DisabledType = New DisabledTypeSetting(Me, "DisabledType")
            _Percentage = New DataTypes.IntNode(Me, "Percentage")
            _FixedFlow = New DataTypes.PcuFlowItem(Me, "FixedFlow")
            _FixedFlowPCU = New DataTypes.FlowPcuNode(Me, "FixedFlowPCU")
            _FixedFlowVeh = New DataTypes.FlowNode(Me, "FixedFlowVeh")
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

            ' Only seven children are initialised; the demand set group is constructed but never
            ' passed to InitializeFieldValue, so it keeps whatever its constructor gives it.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PermittedFlowType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllocationType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisabledType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Percentage)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlow)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlowPCU)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlowVeh)
            End If
        End Sub
        'clone
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath, ByVal itemToClone As BusFlows)
            ' Clone path: each child is built from the source child's schema rather than by name,
            ' and no values are copied here; Merge calls AddChild afterwards to do that.
            m_parent = parentIn
            m_schema = itemToClone.Schema

            _PermittedFlowType = New DataTypes.BoolDataItem(Me, itemToClone._PermittedFlowType.Schema)
            _AllocationType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType(Me, itemToClone._AllocationType.Schema)
            _DisabledType = New DisabledTypeSetting(Me, itemToClone._DisabledType.Schema)
            _Percentage = New DataTypes.IntNode(Me, itemToClone._Percentage.Schema)
            _FixedFlow = New DataTypes.PcuFlowItem(Me, itemToClone._FixedFlow.Schema)
            _FixedFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._FixedFlowPCU.Schema)
            _FixedFlowVeh = New DataTypes.FlowNode(Me, itemToClone._FixedFlowVeh.Schema)
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        End Sub
        ''' <summary>
        ''' Flag: Has Dispose already been called?
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return m_isDisposed
            End Get
        End Property
        'private bool to track disposal status
        Private m_isDisposed As Boolean
        ''' <summary>
        ''' dispose method
        ''' </summary>
        ''' <param name="disposing">if true dispose used elsewhere</param>
        ''' <remarks></remarks>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Children are disposed only once; a second call skips this block and just sets the
            ' flag again.
            If Not m_isDisposed Then
                If disposing Then
                    'Dispose objects here
                    _PermittedFlowType.Dispose()
                    ' Setting a WithEvents field to Nothing also unhooks its DataChangedEvent from
                    ' OnChildDataChanged, so a disposed child can no longer raise events through
                    ' this node.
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

                    ' Clearing the parent drops the upward reference; after this, Parent returns
                    ' Nothing and the children are gone, so no other member should be called.
                    m_parent = Nothing
                End If
            End If
            ' Remember that the object has been disposed so you don't try to
            ' dispose of it again later.
            m_isDisposed = True
        End Sub
        'implement IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in above.
            Dispose(True)
            ' Tells the runtime that no finalizer run is needed, because cleanup has already been
            ' done.
            GC.SuppressFinalize(Me)
        End Sub
        ''' <summary>
        ''' Clones this object under the given parent and copies its data
        ''' </summary>
        ''' <returns>the cloned object</returns>
        Public Function Merge(ByVal parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' The new parent must be an AssignmentMatrixPathsPath; anything else makes DirectCast
            ' throw InvalidCastException.
            Dim parentPath As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath = DirectCast(parent, TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath)
            ' This creates an empty copy with the same schemas, and AddChild(Me) then fills it.
            ' For example, if this node holds Percentage 40, the clone gets its own IntNode that
            ' is then set to 40, so later edits to either node do not affect the other.
            Dim cloned As BusFlows = New BusFlows(parentPath, Me)
            cloned.AddChild(Me)
            Return cloned
        End Function
        ''' <summary>
        ''' Copies data from otherObj into this object
        ''' </summary>
        ''' <param name="otherObj">the data of this parameter is copied into this object</param>
        ''' <remarks></remarks>
        Public Sub AddChild(ByVal otherObj As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' The argument must be a BusFlows; otherwise DirectCast throws. The seven value items
            ' copy with CopyFrom, while the demand set group uses AddChild so it can copy its own
            ' nested children.
            Dim otherSame As BusFlows = DirectCast(otherObj, BusFlows)
            _PermittedFlowType.CopyFrom(otherSame._PermittedFlowType)
            _AllocationType.CopyFrom(otherSame._AllocationType)
            _DisabledType.CopyFrom(otherSame._DisabledType)
            _Percentage.CopyFrom(otherSame._Percentage)
            _FixedFlow.CopyFrom(otherSame._FixedFlow)
            _FixedFlowPCU.CopyFrom(otherSame._FixedFlowPCU)
            _FixedFlowVeh.CopyFrom(otherSame._FixedFlowVeh)
            _DemandSetDataGroup.AddChild(otherSame._DemandSetDataGroup)
        End Sub
        ''' <summary>
        ''' Interface read data from xml
        ''' </summary>
        ''' <param name="xmlNode">parent node to read from</param>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml

            ' Although named WriteXml, this reads values in from the children of xmlNode.
            ' SelectSingleNode with a bare name matches the first direct child of that name. A
            ' missing element leaves the matching item as it was, so defaults from the constructor
            ' survive in partial input.
            Dim permittedflowtypeNode As XmlNode = xmlNode.SelectSingleNode("PermittedFlowType")
            ' PermittedFlowType and DemandSetDataGroup load through ReadXml, while the other items
            ' use LoadFromXml, matching the API of each item type.
            If Not permittedflowtypeNode Is Nothing Then _PermittedFlowType.ReadXml(permittedflowtypeNode)
            Dim allocationtypeNode As XmlNode = xmlNode.SelectSingleNode("AllocationType")
            If Not allocationtypeNode Is Nothing Then _AllocationType.LoadFromXml(allocationtypeNode)
            Dim disabledtypeNode As XmlNode = xmlNode.SelectSingleNode("DisabledType")
            If Not disabledtypeNode Is Nothing Then _DisabledType.LoadFromXml(disabledtypeNode)
            Dim percentageNode As XmlNode = xmlNode.SelectSingleNode("Percentage")
            If Not percentageNode Is Nothing Then _Percentage.LoadFromXml(percentageNode)
            Dim fixedflowNode As XmlNode = xmlNode.SelectSingleNode("FixedFlow")
            If Not fixedflowNode Is Nothing Then _FixedFlow.LoadFromXml(fixedflowNode)
            Dim fixedflowpcuNode As XmlNode = xmlNode.SelectSingleNode("FixedFlowPCU")
            If Not fixedflowpcuNode Is Nothing Then _FixedFlowPCU.LoadFromXml(fixedflowpcuNode)
            Dim fixedflowvehNode As XmlNode = xmlNode.SelectSingleNode("FixedFlowVeh")
            If Not fixedflowvehNode Is Nothing Then _FixedFlowVeh.LoadFromXml(fixedflowvehNode)
            Dim demandsetdatagroupNode As XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
            If Not demandsetdatagroupNode Is Nothing Then _DemandSetDataGroup.ReadXml(demandsetdatagroupNode)
        End Sub
        ''' <summary>
        ''' write data to xml 
        ''' </summary>
        ''' <param name="streamWriter">stream to write to</param>
        ''' <remarks></remarks>
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
            ' When the checker refuses this schema, nothing at all is written, not even an empty
            ' BusFlows element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
                ' Only the opening and closing tags use WriteLine; the child elements are written
                ' with Write, so they all end up on one line between the tags.
                streamWriter.WriteLine("<BusFlows>")
                Dim elementString As String

                elementString = _PermittedFlowType.WriteXml()
                ' An empty result still produces a self-closing element, so every child tag always
                ' appears when the node is written. For example, an empty Percentage gives
                ' <Percentage/>, while "50" gives <Percentage>50</Percentage>.
                If elementString = "" Then
                    'write an empty element
                    streamWriter.Write("<PermittedFlowType/>")
                Else
                    streamWriter.Write("<PermittedFlowType>" + elementString + "</PermittedFlowType>")
                End If
                ' Items differ in their text method: the enumerations and Percentage use
                ' SaveToXml, the flow items use ToXmlValue, and the boolean uses WriteXml. The
                ' returned text is inserted between the tags exactly as returned.
                elementString = _AllocationType.SaveToXml()
                If elementString = "" Then
                    'write an empty element
                    streamWriter.Write("<AllocationType/>")
                Else
                    streamWriter.Write("<AllocationType>" + elementString + "</AllocationType>")
                End If
                elementString = _DisabledType.SaveToXml()
                If elementString = "" Then
                    'write an empty element
                    streamWriter.Write("<DisabledType/>")
                Else
                    streamWriter.Write("<DisabledType>" + elementString + "</DisabledType>")
                End If
                elementString = _Percentage.SaveToXml()
                If elementString = "" Then
                    'write an empty element
                    streamWriter.Write("<Percentage/>")
                Else
                    streamWriter.Write("<Percentage>" + elementString + "</Percentage>")
                End If
                ' Children are written in the same order in which they are declared and read,
                ' keeping the element order stable between saves.
                elementString = _FixedFlow.ToXmlValue()
                If elementString = "" Then
                    'write an empty element
                    streamWriter.Write("<FixedFlow/>")
                Else
                    streamWriter.Write("<FixedFlow>" + elementString + "</FixedFlow>")
                End If
                elementString = _FixedFlowPCU.ToXmlValue()
                If elementString = "" Then
                    'write an empty element
                    streamWriter.Write("<FixedFlowPCU/>")
                Else
                    streamWriter.Write("<FixedFlowPCU>" + elementString + "</FixedFlowPCU>")
                End If
                elementString = _FixedFlowVeh.ToXmlValue()
                If elementString = "" Then
                    'write an empty element
                    streamWriter.Write("<FixedFlowVeh/>")
                Else
                    streamWriter.Write("<FixedFlowVeh>" + elementString + "</FixedFlowVeh>")
                End If
                ' The demand set group returns its own nested markup, which is wrapped in a
                ' DemandSetDataGroup element like the simple values.
                elementString = _DemandSetDataGroup.GetXmlText()
                If elementString = "" Then
                    'write an empty element
                    streamWriter.Write("<DemandSetDataGroup/>")
                Else
                    streamWriter.Write("<DemandSetDataGroup>" + elementString + "</DemandSetDataGroup>")
                End If
                ' Closes the element opened above; it sits inside the permission check, so opening
                ' and closing tags are always written together.
                streamWriter.WriteLine("</BusFlows>")
            End If
        End Sub
#End Region 'Public

#Region " Private "
        ''' <summary>
        ''' One handler serves all eight WithEvents children and relays their changes upward. A
        ''' child replaced or cleared through its field stops being relayed automatically.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal Args As Core.IDataChangeArgs) Handles _PermittedFlowType.DataChangedEvent, _AllocationType.DataChangedEvent, _DisabledType.DataChangedEvent, _Percentage.DataChangedEvent, _FixedFlow.DataChangedEvent, _FixedFlowPCU.DataChangedEvent, _FixedFlowVeh.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, Args)
        End Sub
#End Region 'Private

#End Region ' Methods

#Region " Data "

#Region " Private "

        ''' <summary>
        ''' Not ReadOnly because Dispose clears it, whereas m_schema is fixed once by whichever
        ''' constructor runs.
        ''' </summary>
        Private m_parent As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath
        Private ReadOnly m_schema As SchemaModel.SchemaElement

#End Region 'Private

#End Region ' Data

    End Class

End Namespace
