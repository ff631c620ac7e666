' Models two sections of a traffic model tree: an "Advanced" section under an EntryLinkFlowSet
' that holds a detector list, and a "Signals" section under an EntryLink that holds a controller
' stream, a phase, an optional second phase and its flag. Each class takes its schema from the
' parent's schema by section name, creates its child data items against that schema, and re-raises
' every child's DataChangedEvent as its own. Merge builds an empty-valued clone with the clone
' constructor and then fills it through AddChild, so the two calls must stay in that order. The
' method named WriteXml loads values from an XmlNode, while WriteText emits the section as XML
' text only when the schema is permitted.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel

Namespace TransytResults

#Region "Advanced"

    ''' <summary>
    ''' Advanced section of a EntryLinkFlowSet. It holds one MetaCSV of detectors and passes the item's
    ''' change events up to its own listeners.
    ''' </summary>
    Public Class DetectorSettings
        Implements IDisposable, IModelObject, IAdvancedSettings

        ''' <summary>
        ''' Raised whenever the detector item reports a change; the sender passed on is the child
        ''' item, not this section.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Cleared in Dispose, so Parent returns Nothing after disposal.
        ''' </summary>
        Private _parent As EntryLinkFlowSet
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' WithEvents lets the Handles clause on OnChildDataChanged subscribe to this item; setting
        ''' it to Nothing in Dispose also detaches that handler.
        ''' </summary>
        Private WithEvents _Detectors As MetaCSV
        Private _disposed As Boolean

        Public ReadOnly Property Parent As EntryLinkFlowSet
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface member that exposes the same parent through the IHierarchyNode
        ''' contract.
        ''' </summary>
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

        Public Sub New(parentIn As EntryLinkFlowSet)
            ' Default construction also initialises the detector value.
            Me.New(parentIn, True)
        End Sub

        Public Sub New(parentIn As EntryLinkFlowSet, SetDefaults As Boolean)
            _parent = parentIn
            ' _parent must be assigned before this lookup, because the section schema is the child
            ' named "Advanced" of the parent's schema.
            _schema = _parent.Schema.Children("Advanced")
            _Detectors = New MetaCSV(Me, "Detectors")
            If SetDefaults Then
                ' Skipped when the caller will load values itself, for example from XML, so
                ' defaults are not written first and then overwritten.
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Detectors)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor: reuses the source's schemas but copies no values and sets no
        ''' defaults; Merge fills the values afterwards through AddChild.
        ''' </summary>
        Public Sub New(parentIn As EntryLinkFlowSet, itemToClone As DetectorSettings)
            _parent = parentIn
            _schema = itemToClone.Schema
            _Detectors = New MetaCSV(Me, itemToClone._Detectors.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' A second call does nothing because of the _disposed guard; with disposing False only the
        ''' flag is set and the child is left alone.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _Detectors.Dispose()
                    _Detectors = Nothing
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' newParent must be a EntryLinkFlowSet, or CType throws InvalidCastException. The copy takes
        ''' this section's schema instead of looking it up under the new parent.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentSet As EntryLinkFlowSet = CType(newParent, EntryLinkFlowSet)
            ' Schema and item structure come from this instance; the detector value is still empty
            ' here.
            Dim copy As New DetectorSettings(parentSet, Me)
            ' Copies the current detector value into the clone, so the clone ends up equal to this
            ' section under a different parent.
            copy.AddChild(Me)
            Return copy
        End Function

        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As DetectorSettings = CType(source, DetectorSettings)
            ' Replaces this section's detector value with the source's; source must be a
            ' DetectorSettings or CType throws.
            _Detectors.CopyFrom(other._Detectors)
        End Sub

        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            ' A missing Detectors child leaves the current value untouched, which is either the
            ' default or an earlier loaded value.
            Dim detectorsNode As XmlNode = node.SelectSingleNode("Detectors")
            If detectorsNode IsNot Nothing Then
                _Detectors.ReadXml(detectorsNode)
            End If
        End Sub

        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted, nothing is written at all, not even empty tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Advanced>")
                Dim value As String = _Detectors.WriteXml()
                ' An empty value gives a self-closing element; a value such as "1,2" becomes
                ' "<Detectors>1,2</Detectors>".
                If value = "" Then
                    writer.Write("<Detectors/>")
                Else
                    writer.Write("<Detectors>" & value & "</Detectors>")
                End If
                writer.WriteLine("</Advanced>")
            End If
        End Sub

        ''' <summary>
        ''' Forwards the child's change notification upward unchanged, so listeners see the original
        ''' sender and arguments.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _Detectors.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

#End Region ' Advanced

#Region "Signals"

    ''' <summary>
    ''' Signals section of an EntryLink, built the same way as DetectorSettings but with four child
    ''' items that are copied, loaded and written in a fixed order.
    ''' </summary>
    Public Class EntryLinkSignalSettings
        Implements IDisposable, IModelObject, ISignalSettings

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Private _parent As EntryLink
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' All four items are WithEvents so the single handler at the end can forward their
        ''' changes.
        ''' </summary>
        Private WithEvents _ControllerStream As MetaString
        Private WithEvents _Phase As MetaString
        Private WithEvents _Phase2Enabled As BoolDataItem
        Private WithEvents _Phase2 As MetaString
        Private _disposed As Boolean

        Public ReadOnly Property Parent As EntryLink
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

        Public Sub New(parentIn As EntryLink)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(parentIn As EntryLink, SetDefaults As Boolean)
            _parent = parentIn
            ' The schema is the child named "Signals" of the parent's schema, so _parent must be
            ' set first.
            _schema = _parent.Schema.Children("Signals")
            _ControllerStream = New MetaString(Me, "ControllerStream")
            _Phase = New MetaString(Me, "Phase")
            _Phase2Enabled = New BoolDataItem(Me, "Phase2Enabled")
            _Phase2 = New MetaString(Me, "Phase2")
            ' Each of the four items gets its default only when SetDefaults is True; otherwise
            ' they start uninitialised until loaded.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStream)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2Enabled)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2)
            End If
        End Sub

        ''' <summary>
        ''' Creates the four items against the source's schemas without copying values; Merge relies
        ''' on AddChild to fill them.
        ''' </summary>
        Public Sub New(parentIn As EntryLink, itemToClone As EntryLinkSignalSettings)
            _parent = parentIn
            _schema = itemToClone.Schema
            _ControllerStream = New MetaString(Me, itemToClone._ControllerStream.Schema)
            _Phase = New MetaString(Me, itemToClone._Phase.Schema)
            _Phase2Enabled = New BoolDataItem(Me, itemToClone._Phase2Enabled.Schema)
            _Phase2 = New MetaString(Me, itemToClone._Phase2.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes and detaches each child; a second call does nothing, and disposing False only
        ''' sets the flag.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _ControllerStream.Dispose()
                    _ControllerStream = Nothing
                    _Phase.Dispose()
                    _Phase = Nothing
                    _Phase2Enabled.Dispose()
                    _Phase2Enabled = Nothing
                    _Phase2.Dispose()
                    _Phase2 = Nothing
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' Throws InvalidCastException when newParent is not an EntryLink.
            Dim parentLink As EntryLink = CType(newParent, EntryLink)
            Dim copy As New EntryLinkSignalSettings(parentLink, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Copies all four values, including Phase2 whether Phase2Enabled is set or not. source
        ''' must be a EntryLinkSignalSettings.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As EntryLinkSignalSettings = CType(source, EntryLinkSignalSettings)
            _ControllerStream.CopyFrom(other._ControllerStream)
            _Phase.CopyFrom(other._Phase)
            _Phase2Enabled.CopyFrom(other._Phase2Enabled)
            _Phase2.CopyFrom(other._Phase2)
        End Sub

        ''' <summary>
        ''' Each child node is looked up independently, so a node missing from the XML leaves that
        ''' item's current value in place while the others load.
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

        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Signals>")
                ' The three string items are written from GetXmlText, while the flag below uses
                ' its WriteXml result.
                Dim value As String = _ControllerStream.GetXmlText()
                ' Empty text gives a self-closing tag; a phase of "A" gives "<Phase>A</Phase>",
                ' written without line breaks between items.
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
                ' Phase2Enabled is written in the same way as the others, between Phase and
                ' Phase2.
                value = _Phase2Enabled.WriteXml()
                If value = "" Then
                    writer.Write("<Phase2Enabled/>")
                Else
                    writer.Write("<Phase2Enabled>" & value & "</Phase2Enabled>")
                End If
                ' Phase2 is written even when Phase2Enabled is false.
                value = _Phase2.GetXmlText()
                If value = "" Then
                    writer.Write("<Phase2/>")
                Else
                    writer.Write("<Phase2>" & value & "</Phase2>")
                End If
                writer.WriteLine("</Signals>")
            End If
        End Sub

        ''' <summary>
        ''' One handler serves all four items and passes each sender through unchanged.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _ControllerStream.DataChangedEvent, _Phase.DataChangedEvent, _Phase2Enabled.DataChangedEvent, _Phase2.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

#End Region ' Signals

End Namespace
