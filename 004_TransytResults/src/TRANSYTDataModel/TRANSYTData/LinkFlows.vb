' Two model nodes hang beneath a parent: flow settings beneath a LinkFlowSet and signal settings
' beneath a Link. Each holds field items that are tied to schema elements and are built from the
' parent's schema. Values are loaded from XML child elements by WriteXml and copied between
' instances by Merge and AddChild. WriteText writes them as tagged text, but only when the node's
' schema is permitted. Change events from the field items are re-raised to listeners on the node,
' and Dispose releases the items.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

    ''' <summary>
    ''' Holds the "Advanced" group of a link flow set, which is a single CSV-style Detectors item.
    ''' </summary>
    Public Class LinkFlowsAdvanced
        Implements IDisposable
        Implements IModelObject
        Implements IAdvancedSettings

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly, so that Dispose can clear the back-reference to the owning set.
        ''' </summary>
        Private _parent As LinkFlowSet
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Declared WithEvents, so assigning it wires ChildDataChanged, and setting it to Nothing
        ''' in Dispose unhooks that handler.
        ''' </summary>
        Private WithEvents _Detectors As MetaCSV

        Public ReadOnly Property Parent As LinkFlowSet
            Get
                Return _parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Detectors As MetaCSV
            Get
                Return _Detectors
            End Get
        End Property

        Public Sub New(parentIn As LinkFlowSet)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The parent's schema must already have an "Advanced" child, because the lookup happens
        ''' before any field item exists. SetDefaults False leaves the item uninitialised, for
        ''' callers that load values from XML straight after.
        ''' </summary>
        Public Sub New(parentIn As LinkFlowSet, SetDefaults As Boolean)
            _parent = parentIn
            _schema = _parent.Schema.Children("Advanced")
            _Detectors = New MetaCSV(Me, "Detectors")
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Detectors)
            End If
        End Sub

        ''' <summary>
        ''' Reuses the schema objects of the item being cloned rather than looking them up from the
        ''' new parent. No defaults and no values are copied here; Merge fills the values afterwards
        ''' through AddChild.
        ''' </summary>
        Public Sub New(parentIn As LinkFlowSet, itemToClone As LinkFlowsAdvanced)
            _parent = parentIn
            _schema = itemToClone.Schema
            _Detectors = New MetaCSV(Me, itemToClone._Detectors.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Builds a copy attached to a different parent in two steps: the clone constructor creates
        ''' empty items on the same schemas, then AddChild copies each value across. Passing an
        ''' object that is not a LinkFlowSet throws InvalidCastException.
        ''' </summary>
        Public Function Merge(parentItem As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As LinkFlowSet = DirectCast(parentItem, LinkFlowSet)
            Dim result As New LinkFlowsAdvanced(newParent, Me)
            result.AddChild(Me)
            Return result
        End Function

        ''' <summary>
        ''' Despite its name, this overwrites this node's value with the source's value instead of
        ''' adding anything. The source must be a LinkFlowsAdvanced.
        ''' </summary>
        Public Sub AddChild(node As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim source As LinkFlowsAdvanced = DirectCast(node, LinkFlowsAdvanced)
            _Detectors.CopyFrom(source._Detectors)
        End Sub

        ''' <summary>
        ''' Loads rather than writes: it reads the Detectors child element of the given node. If
        ''' that element is absent, the current value is kept instead of being reset.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            Dim detectorsNode As XmlNode = node.SelectSingleNode("Detectors")
            If detectorsNode IsNot Nothing Then
                _Detectors.ReadXml(detectorsNode)
            End If
        End Sub

        ''' <summary>
        ''' If the schema is not permitted, nothing at all is written, including the enclosing tag.
        ''' Only the opening and closing tags end with a newline, so the inner element stays on the
        ''' same line as the closing tag.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Advanced>")
                Dim value As String = _Detectors.WriteXml()
                ' An empty serialised value gives a self-closing element. For example, "" gives
                ' <Detectors/>, while "x" gives <Detectors>x</Detectors>.
                If value = "" Then
                    writer.Write("<Detectors/>")
                Else
                    writer.Write("<Detectors>" & value & "</Detectors>")
                End If
                writer.WriteLine("</Advanced>")
            End If
        End Sub

#Region "Setup Change Notifications"
        ''' <summary>
        ''' Passes on the child's own sender, so listeners on this node see which field item changed
        ''' rather than this node.
        ''' </summary>
        Private Sub ChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _Detectors.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The guard makes repeated Dispose calls harmless: children are disposed once, and the
            ' second call only sets the flag again.
            If Not Me.disposedValue Then
                If disposing Then
#Region "Dispose Data Members"
                    ' After this the field is Nothing, so Detectors, AddChild, WriteXml and
                    ' WriteText can no longer be used on this instance; callers can check
                    ' IsDisposed first.
                    _Detectors.Dispose() : _Detectors = Nothing
#End Region
                    _parent = Nothing
                End If
            End If
            ' The flag is set even when disposing is False, so a later Dispose(True) call would
            ' skip releasing the children.
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            ' No finalizer is declared in this class, so this only matters for a subclass that
            ' adds one.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class


    ''' <summary>
    ''' Holds a link's "Signals" group: two phase strings, the controller stream, and the flag that
    ''' enables the second phase. The four items follow the same construct, merge, load, write and
    ''' dispose path as the Advanced class above.
    ''' </summary>
    Public Class LinkSignals
        Implements IDisposable
        Implements IModelObject
        Implements ISignalSettings

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly, so that Dispose can drop the reference to the owning Link.
        ''' </summary>
        Private _parent As Link
        Private ReadOnly _schema As SchemaElement
        Private WithEvents _ControllerStream As MetaString
        Private WithEvents _Phase As MetaString
        ''' <summary>
        ''' The flag is stored separately from Phase2, and nothing in this class makes Phase2 depend
        ''' on it; both are copied, loaded and written on their own.
        ''' </summary>
        Private WithEvents _Phase2Enabled As BoolDataItem
        Private WithEvents _Phase2 As MetaString

        Public ReadOnly Property Parent As Link
            Get
                Return _parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ControllerStream As MetaString Implements ISignalSettings.ControllerStream
            Get
                Return _ControllerStream
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Phase As MetaString Implements ISignalSettings.Phase
            Get
                Return _Phase
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Phase2Enabled As BoolDataItem Implements ISignalSettings.Phase2Enabled
            Get
                Return _Phase2Enabled
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Phase2 As MetaString Implements ISignalSettings.Phase2
            Get
                Return _Phase2
            End Get
        End Property

        Public Sub New(parentIn As Link)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(parentIn As Link, SetDefaults As Boolean)
            _parent = parentIn
            ' Requires a "Signals" child under the parent Link's schema. All four items are
            ' created before any of them is initialised, and only when SetDefaults is True.
            _schema = _parent.Schema.Children("Signals")
            _ControllerStream = New MetaString(Me, "ControllerStream")
            _Phase = New MetaString(Me, "Phase")
            _Phase2Enabled = New BoolDataItem(Me, "Phase2Enabled")
            _Phase2 = New MetaString(Me, "Phase2")
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStream)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2Enabled)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2)
            End If
        End Sub

        ''' <summary>
        ''' Builds new items on the schemas of the source object's items without copying any values.
        ''' Merge relies on AddChild to copy the values afterwards.
        ''' </summary>
        Public Sub New(parentIn As Link, itemToClone As LinkSignals)
            _parent = parentIn
            _schema = itemToClone.Schema
            _ControllerStream = New MetaString(Me, itemToClone._ControllerStream.Schema)
            _Phase = New MetaString(Me, itemToClone._Phase.Schema)
            _Phase2Enabled = New BoolDataItem(Me, itemToClone._Phase2Enabled.Schema)
            _Phase2 = New MetaString(Me, itemToClone._Phase2.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Clone-then-copy, as in the Advanced class. The parent must be a Link, or the cast
        ''' throws.
        ''' </summary>
        Public Function Merge(parentItem As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As Link = DirectCast(parentItem, Link)
            Dim result As New LinkSignals(newParent, Me)
            result.AddChild(Me)
            Return result
        End Function

        ''' <summary>
        ''' Copies all four values from the source. The order has no effect, because each item
        ''' copies only its own value.
        ''' </summary>
        Public Sub AddChild(node As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim source As LinkSignals = DirectCast(node, LinkSignals)
            _ControllerStream.CopyFrom(source._ControllerStream)
            _Phase.CopyFrom(source._Phase)
            _Phase2Enabled.CopyFrom(source._Phase2Enabled)
            _Phase2.CopyFrom(source._Phase2)
        End Sub

        ''' <summary>
        ''' Each child element is optional and is read on its own, so a partial node updates only
        ''' the items it names and leaves the rest unchanged.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            Dim controllerStreamNode As XmlNode = node.SelectSingleNode("ControllerStream")
            If controllerStreamNode IsNot Nothing Then
                _ControllerStream.ReadXml(controllerStreamNode)
            End If
            Dim phaseNode As XmlNode = node.SelectSingleNode("Phase")
            If phaseNode IsNot Nothing Then
                _Phase.ReadXml(phaseNode)
            End If
            Dim phase2EnabledNode As XmlNode = node.SelectSingleNode("Phase2Enabled")
            If phase2EnabledNode IsNot Nothing Then
                _Phase2Enabled.ReadXml(phase2EnabledNode)
            End If
            Dim phase2Node As XmlNode = node.SelectSingleNode("Phase2")
            If phase2Node IsNot Nothing Then
                _Phase2.ReadXml(phase2Node)
            End If
        End Sub

        ''' <summary>
        ''' Writes the four elements in a fixed order inside &lt;Signals&gt;, and each empty value
        ''' gives a self-closing element.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Signals>")
                ' The string items are serialised with GetXmlText.
                Dim value As String = _ControllerStream.GetXmlText()
                If value = "" Then
                    writer.Write("<ControllerStream/>")
                Else
                    writer.Write("<ControllerStream>" & value & "</ControllerStream>")
                End If
                value = _Phase.GetXmlText()
                If value = "" Then
                    writer.Write("<Phase/>")
                Else
                    writer.Write("<Phase>" & value & "</Phase>")
                End If
                ' The boolean item is serialised with WriteXml, unlike the three string items.
                value = _Phase2Enabled.WriteXml()
                If value = "" Then
                    writer.Write("<Phase2Enabled/>")
                Else
                    writer.Write("<Phase2Enabled>" & value & "</Phase2Enabled>")
                End If
                value = _Phase2.GetXmlText()
                If value = "" Then
                    writer.Write("<Phase2/>")
                Else
                    writer.Write("<Phase2>" & value & "</Phase2>")
                End If
                writer.WriteLine("</Signals>")
            End If
        End Sub

#Region "Setup Change Notifications"
        ''' <summary>
        ''' One handler serves all four items, and the original sender is kept so that listeners can
        ''' tell which field changed.
        ''' </summary>
        Private Sub ChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _ControllerStream.DataChangedEvent, _Phase.DataChangedEvent, _Phase2Enabled.DataChangedEvent, _Phase2.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
#Region "Dispose Data Members"
                    ' Each item is disposed and then set to Nothing; because the fields are
                    ' WithEvents, this also detaches them from ChildDataChanged.
                    _ControllerStream.Dispose() : _ControllerStream = Nothing
                    _Phase.Dispose() : _Phase = Nothing
                    _Phase2Enabled.Dispose() : _Phase2Enabled = Nothing
                    _Phase2.Dispose() : _Phase2 = Nothing
#End Region
                    _parent = Nothing
                End If
            End If
            ' Set whatever the value of disposing, so any later call does nothing.
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
