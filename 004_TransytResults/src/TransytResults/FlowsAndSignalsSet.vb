' Holds one traffic stream's flows-and-signals results as seventeen child value nodes: nine
' FlowPcuNode flows, five DoubleField values, two BoolDataItem flags and one ScalarNode. The
' constructors build each child against a schema element, which is either looked up by name under
' the parent's schema or reused from an existing set. OnChildDataChanged catches every child's
' DataChangedEvent and raises it again from this object. Values come in through AddChild, which
' copies from another set, and WriteXml, which loads from an XML node. WriteText emits them as an
' XML-shaped text block, and Merge chains the cloning constructor with AddChild.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports DataTypes
Imports Core
Imports Utilities
Imports SchemaModel
Imports System.IO

Namespace TransytResults
''' <summary>
''' TRANSYTData FlowsAndSignals
''' </summary>
Public Class FlowsAndSignalsSet
    Implements IDisposable, IModelObject, IResultsFlowsAndSignals

    ''' <summary>
    ''' Delegates to the two-argument constructor with SetDefaults True, so every child starts from
    ''' its initialised value.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStreamResults)
        Me.new(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, and its schema must have a child named "FlowsAndSignals",
    ''' because the next line dereferences both. Each child is created from its own element name.
    ''' These names are the same strings that WriteXml selects and WriteText writes, so renaming one
    ''' means changing it in all three places.
    ''' </summary>
    Public Sub New(parentIn As TrafficStreamResults, SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = _Parent.Schema.Children("FlowsAndSignals")
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        _CalculatedFlowOutOfLTS = New FlowPcuNode(Me, "CalculatedFlowOutOfLTS")
        _FlowDiscrepancy = New FlowPcuNode(Me, "FlowDiscrepancy")
        _AdjustedFlowWarning = New BoolDataItem(Me, "AdjustedFlowWarning")
        _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
        _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        _DOSThresholdExceeded = New BoolDataItem(Me, "DOSThresholdExceeded")
        _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")
        _MeanModulusOfError = New DoubleField(Me, "MeanModulusOfError")
        _FlowOnRed = New ScalarNode(Me, "FlowOnRed")
        _FlowDuringGreen = New FlowPcuNode(Me, "FlowDuringGreen")
        _FlowDuringAfterGreen = New FlowPcuNode(Me, "FlowDuringAfterGreen")
        _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
        _FlowDuringBeforeGreen = New FlowPcuNode(Me, "FlowDuringBeforeGreen")
        _ActualGreen = New DoubleField(Me, "ActualGreen")
        _EffectiveGreen = New DoubleField(Me, "EffectiveGreen")

        ' With SetDefaults False the children keep whatever state their constructors gave them.
        ' This suits a caller that fills them straight away, for example from XML through
        ' WriteXml.
        If SetDefaults Then
            ' InitializeFieldValue is called once per child, in the same order the children were
            ' created. A new child added to this class needs a matching call here.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowOutOfLTS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDiscrepancy)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdjustedFlowWarning)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThresholdExceeded)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanModulusOfError)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowOnRed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringAfterGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringBeforeGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveGreen)
        End If
    End Sub

    ''' <summary>
    ''' Reuses the schema element of itemToClone and of each of its children instead of looking them
    ''' up under parentIn, so the clone keeps those schemas whatever parentIn's schema holds. Only
    ''' schemas are passed here; Merge copies the values afterwards through AddChild. parentIn is
    ''' stored without being dereferenced.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStreamResults, ByVal itemToClone As FlowsAndSignalsSet)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        _CalculatedFlowOutOfLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
        _FlowDiscrepancy = New FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)
        _AdjustedFlowWarning = New BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)
        _CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _DOSThresholdExceeded = New BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)
        _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        _MeanModulusOfError = New DoubleField(Me, itemToClone._MeanModulusOfError.Schema)
        _FlowOnRed = New ScalarNode(Me, itemToClone._FlowOnRed.Schema)
        _FlowDuringGreen = New FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)
        _FlowDuringAfterGreen = New FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)
        _FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        _FlowDuringBeforeGreen = New FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)
        _ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
        _EffectiveGreen = New DoubleField(Me, itemToClone._EffectiveGreen.Schema)
    End Sub

    ''' <summary>
    ''' Raised only by OnChildDataChanged, which passes on the child node and change arguments it
    ''' received, so one subscription here covers all seventeen children.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _Parent As TrafficStreamResults
    Public ReadOnly Property Parent As TrafficStreamResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Explicit interface implementation that returns the same _Parent under the IModelObject type
    ''' that IHierarchyNode requires.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Set once in a constructor and never reassigned. The Schema property and the cloning
    ''' constructor both read it.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Each child field is declared WithEvents so that the Handles clause on OnChildDataChanged can
    ''' subscribe to it. Assigning another object or Nothing to the field moves or removes that
    ''' subscription.
    ''' </summary>
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    ''' <summary>
    ''' Every child property carries this same attribute and only exposes its field. The fields are
    ''' private and assigned only in the constructors and in Dispose, so each child object stays the
    ''' same for the life of the set.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property
    Private WithEvents _CalculatedFlowOutOfLTS As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowOutOfLTS As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
        Get
            Return _CalculatedFlowOutOfLTS
        End Get
    End Property
    Private WithEvents _FlowDiscrepancy As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDiscrepancy As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDiscrepancy
        Get
            Return _FlowDiscrepancy
        End Get
    End Property
    Private WithEvents _AdjustedFlowWarning As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property AdjustedFlowWarning As BoolDataItem Implements IResultsFlowsAndSignals.AdjustedFlowWarning
        Get
            Return _AdjustedFlowWarning
        End Get
    End Property
    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property
    Private WithEvents _CalculatedCapacity As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedCapacity As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property
    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsFlowsAndSignals.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property
    Private WithEvents _DOSThresholdExceeded As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property DOSThresholdExceeded As BoolDataItem Implements IResultsFlowsAndSignals.DOSThresholdExceeded
        Get
            Return _DOSThresholdExceeded
        End Get
    End Property
    Private WithEvents _PracticalReserveCapacity As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements IResultsFlowsAndSignals.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property
    Private WithEvents _MeanModulusOfError As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property MeanModulusOfError As DoubleField Implements IResultsFlowsAndSignals.MeanModulusOfError
        Get
            Return _MeanModulusOfError
        End Get
    End Property
    ''' <summary>
    ''' FlowOnRed is the only ScalarNode child. It goes through the same LoadFromXml, ToXmlValue and
    ''' CopyFrom calls as the flow nodes.
    ''' </summary>
    Private WithEvents _FlowOnRed As ScalarNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowOnRed As ScalarNode Implements IResultsFlowsAndSignals.FlowOnRed
        Get
            Return _FlowOnRed
        End Get
    End Property
    Private WithEvents _FlowDuringGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGreen
        Get
            Return _FlowDuringGreen
        End Get
    End Property
    Private WithEvents _FlowDuringAfterGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringAfterGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringAfterGreen
        Get
            Return _FlowDuringAfterGreen
        End Get
    End Property
    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property
    Private WithEvents _FlowDuringBeforeGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringBeforeGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringBeforeGreen
        Get
            Return _FlowDuringBeforeGreen
        End Get
    End Property
    Private WithEvents _ActualGreen As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen As DoubleField Implements IResultsFlowsAndSignals.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property
    Private WithEvents _EffectiveGreen As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property EffectiveGreen As DoubleField Implements IResultsFlowsAndSignals.EffectiveGreen
        Get
            Return _EffectiveGreen
        End Get
    End Property

#Region " IDisposable Support "
    ''' <summary>
    ''' Becomes True on the first Dispose call and stays True. The children are released at that
    ''' point, so callers can check IsDisposed before using the child properties.
    ''' </summary>
    Private bIsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return bIsDisposed
        End Get
    End Property

    ''' <summary>
    ''' The outer guard makes repeated calls do nothing. Children are disposed only when disposing
    ''' is True, which is what the public Dispose passes.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.bIsDisposed Then
            If disposing Then
                ' Because the field is WithEvents, setting it to Nothing after disposing the child
                ' also detaches OnChildDataChanged from that child. After this block the child
                ' properties return Nothing, so WriteText, AddChild and WriteXml would throw a
                ' NullReferenceException on a disposed set.
                _CalculatedFlowEnteringLTS.Dispose() : _CalculatedFlowEnteringLTS = Nothing
                _CalculatedFlowOutOfLTS.Dispose() : _CalculatedFlowOutOfLTS = Nothing
                _FlowDiscrepancy.Dispose() : _FlowDiscrepancy = Nothing
                _AdjustedFlowWarning.Dispose() : _AdjustedFlowWarning = Nothing
                _CalculatedSatFlow.Dispose() : _CalculatedSatFlow = Nothing
                _CalculatedCapacity.Dispose() : _CalculatedCapacity = Nothing
                _DegreeOfSaturation.Dispose() : _DegreeOfSaturation = Nothing
                _DOSThresholdExceeded.Dispose() : _DOSThresholdExceeded = Nothing
                _PracticalReserveCapacity.Dispose() : _PracticalReserveCapacity = Nothing
                _MeanModulusOfError.Dispose() : _MeanModulusOfError = Nothing
                _FlowOnRed.Dispose() : _FlowOnRed = Nothing
                _FlowDuringGreen.Dispose() : _FlowDuringGreen = Nothing
                _FlowDuringAfterGreen.Dispose() : _FlowDuringAfterGreen = Nothing
                _FlowDuringGapAccepting.Dispose() : _FlowDuringGapAccepting = Nothing
                _FlowDuringBeforeGreen.Dispose() : _FlowDuringBeforeGreen = Nothing
                _ActualGreen.Dispose() : _ActualGreen = Nothing
                _EffectiveGreen.Dispose() : _EffectiveGreen = Nothing
                ' Clearing the parent reference means a disposed set no longer keeps its
                ' TrafficStreamResults reachable through this object.
                _Parent = Nothing
            End If
        End If
        ' This is set outside the disposing check, so a call with disposing False also marks the
        ' object disposed, and later calls skip all work.
        Me.bIsDisposed = True
    End Sub
    ''' <summary>
    ''' IDisposable
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Passes True so that the children are released, then tells the runtime that no finalizer
        ' needs to run for this object.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' Returns a new set attached to parentIn with this set's schemas and values. The cloning
    ''' constructor builds children with matching schemas, then AddChild copies every child value
    ''' from Me into them. This object's own parent reference is not changed.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' CType throws InvalidCastException if parentIn is some other IModelObject. A Nothing
        ' parentIn passes the cast and leaves the clone with no parent.
        Dim castParent As TrafficStreamResults = CType(parentIn, TrafficStreamResults)
        Dim myClone As FlowsAndSignalsSet = New FlowsAndSignalsSet(castParent, Me)
        myClone.AddChild(Me) ' you dont want to lose any customizations made outside the schema.
        Return myClone
    End Function

    ''' <summary>
    ''' Replaces this set's values with those of itemToCopy rather than adding a node: each of the
    ''' seventeen children calls CopyFrom with its counterpart. itemToCopy must be a
    ''' FlowsAndSignalsSet, or the cast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim castItem As FlowsAndSignalsSet = CType(itemToCopy, FlowsAndSignalsSet)
        _CalculatedFlowEnteringLTS.CopyFrom(castItem._CalculatedFlowEnteringLTS)
        _CalculatedFlowOutOfLTS.CopyFrom(castItem._CalculatedFlowOutOfLTS)
        _FlowDiscrepancy.CopyFrom(castItem._FlowDiscrepancy)
        _AdjustedFlowWarning.CopyFrom(castItem._AdjustedFlowWarning)
        _CalculatedSatFlow.CopyFrom(castItem._CalculatedSatFlow)
        _CalculatedCapacity.CopyFrom(castItem._CalculatedCapacity)
        _DegreeOfSaturation.CopyFrom(castItem._DegreeOfSaturation)
        _DOSThresholdExceeded.CopyFrom(castItem._DOSThresholdExceeded)
        _PracticalReserveCapacity.CopyFrom(castItem._PracticalReserveCapacity)
        _MeanModulusOfError.CopyFrom(castItem._MeanModulusOfError)
        _FlowOnRed.CopyFrom(castItem._FlowOnRed)
        _FlowDuringGreen.CopyFrom(castItem._FlowDuringGreen)
        _FlowDuringAfterGreen.CopyFrom(castItem._FlowDuringAfterGreen)
        _FlowDuringGapAccepting.CopyFrom(castItem._FlowDuringGapAccepting)
        _FlowDuringBeforeGreen.CopyFrom(castItem._FlowDuringBeforeGreen)
        _ActualGreen.CopyFrom(castItem._ActualGreen)
        _EffectiveGreen.CopyFrom(castItem._EffectiveGreen)
    End Sub

    ''' <summary>
    ''' Reads into this set: for each child it looks for an element with the matching name under
    ''' node and loads the child from it. A missing element leaves that child's current value
    ''' untouched, so a partial node updates only the children it names. Elements with other names
    ''' are ignored.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements IModelObject.WriteXml
        Dim xmlChildNode As System.Xml.XmlNode
        ' SelectSingleNode with a bare name is an XPath child-element query. It returns the first
        ' direct child element with that name, or Nothing if there is none.
        xmlChildNode = node.SelectSingleNode("CalculatedFlowEnteringLTS")
        If Not xmlChildNode Is Nothing Then _CalculatedFlowEnteringLTS.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("CalculatedFlowOutOfLTS")
        If Not xmlChildNode Is Nothing Then _CalculatedFlowOutOfLTS.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("FlowDiscrepancy")
        If Not xmlChildNode Is Nothing Then _FlowDiscrepancy.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("AdjustedFlowWarning")
        ' The two BoolDataItem children load through ReadXml, while the flow, double and scalar
        ' children use LoadFromXml.
        If Not xmlChildNode Is Nothing Then _AdjustedFlowWarning.ReadXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("CalculatedSatFlow")
        If Not xmlChildNode Is Nothing Then _CalculatedSatFlow.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("CalculatedCapacity")
        If Not xmlChildNode Is Nothing Then _CalculatedCapacity.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("DegreeOfSaturation")
        If Not xmlChildNode Is Nothing Then _DegreeOfSaturation.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("DOSThresholdExceeded")
        If Not xmlChildNode Is Nothing Then _DOSThresholdExceeded.ReadXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("PracticalReserveCapacity")
        If Not xmlChildNode Is Nothing Then _PracticalReserveCapacity.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("MeanModulusOfError")
        If Not xmlChildNode Is Nothing Then _MeanModulusOfError.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("FlowOnRed")
        If Not xmlChildNode Is Nothing Then _FlowOnRed.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("FlowDuringGreen")
        If Not xmlChildNode Is Nothing Then _FlowDuringGreen.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("FlowDuringAfterGreen")
        If Not xmlChildNode Is Nothing Then _FlowDuringAfterGreen.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("FlowDuringGapAccepting")
        If Not xmlChildNode Is Nothing Then _FlowDuringGapAccepting.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("FlowDuringBeforeGreen")
        If Not xmlChildNode Is Nothing Then _FlowDuringBeforeGreen.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("ActualGreen")
        If Not xmlChildNode Is Nothing Then _ActualGreen.LoadFromXml(xmlChildNode)
        xmlChildNode = node.SelectSingleNode("EffectiveGreen")
        If Not xmlChildNode Is Nothing Then _EffectiveGreen.LoadFromXml(xmlChildNode)
    End Sub

    ''' <summary>
    ''' Writes nothing, not even an empty FlowsAndSignals element, when PermittedTrafficChecker
    ''' rejects this set's schema. Otherwise the opening tag goes on its own line. The seventeen
    ''' child elements then follow on one line, with no separators, in constructor order, and the
    ''' closing tag ends that line.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            writer.WriteLine("<FlowsAndSignals>")
            ' ToXmlValue gives the child's value as text, and that text is placed between the tags
            ' as is, without escaping. An empty string becomes a self-closing tag: "" writes
            ' <CalculatedFlowEnteringLTS/>, while "12.5" writes
            ' <CalculatedFlowEnteringLTS>12.5</CalculatedFlowEnteringLTS>. The same rule repeats
            ' for every child below.
            Dim XmlSnippet As String = _CalculatedFlowEnteringLTS.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<CalculatedFlowEnteringLTS/>")
            Else
                writer.Write("<CalculatedFlowEnteringLTS>" & XmlSnippet & "</CalculatedFlowEnteringLTS>")
            End If

            XmlSnippet = _CalculatedFlowOutOfLTS.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<CalculatedFlowOutOfLTS/>")
            Else
                writer.Write("<CalculatedFlowOutOfLTS>" & XmlSnippet & "</CalculatedFlowOutOfLTS>")
            End If

            XmlSnippet = _FlowDiscrepancy.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<FlowDiscrepancy/>")
            Else
                writer.Write("<FlowDiscrepancy>" & XmlSnippet & "</FlowDiscrepancy>")
            End If

            ' BoolDataItem children produce their text through WriteXml() instead of ToXmlValue(),
            ' but the empty-string rule is the same.
            XmlSnippet = _AdjustedFlowWarning.WriteXml()
            If XmlSnippet = "" Then
                writer.Write("<AdjustedFlowWarning/>")
            Else
                writer.Write("<AdjustedFlowWarning>" & XmlSnippet & "</AdjustedFlowWarning>")
            End If

            XmlSnippet = _CalculatedSatFlow.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<CalculatedSatFlow/>")
            Else
                writer.Write("<CalculatedSatFlow>" & XmlSnippet & "</CalculatedSatFlow>")
            End If

            XmlSnippet = _CalculatedCapacity.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<CalculatedCapacity/>")
            Else
                writer.Write("<CalculatedCapacity>" & XmlSnippet & "</CalculatedCapacity>")
            End If

            XmlSnippet = _DegreeOfSaturation.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<DegreeOfSaturation/>")
            Else
                writer.Write("<DegreeOfSaturation>" & XmlSnippet & "</DegreeOfSaturation>")
            End If

            XmlSnippet = _DOSThresholdExceeded.WriteXml()
            If XmlSnippet = "" Then
                writer.Write("<DOSThresholdExceeded/>")
            Else
                writer.Write("<DOSThresholdExceeded>" & XmlSnippet & "</DOSThresholdExceeded>")
            End If

            XmlSnippet = _PracticalReserveCapacity.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<PracticalReserveCapacity/>")
            Else
                writer.Write("<PracticalReserveCapacity>" & XmlSnippet & "</PracticalReserveCapacity>")
            End If

            XmlSnippet = _MeanModulusOfError.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<MeanModulusOfError/>")
            Else
                writer.Write("<MeanModulusOfError>" & XmlSnippet & "</MeanModulusOfError>")
            End If

            ' The scalar child follows the same empty-or-wrapped rule as the flow and double
            ' children around it.
            XmlSnippet = _FlowOnRed.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<FlowOnRed/>")
            Else
                writer.Write("<FlowOnRed>" & XmlSnippet & "</FlowOnRed>")
            End If

            XmlSnippet = _FlowDuringGreen.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<FlowDuringGreen/>")
            Else
                writer.Write("<FlowDuringGreen>" & XmlSnippet & "</FlowDuringGreen>")
            End If

            XmlSnippet = _FlowDuringAfterGreen.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<FlowDuringAfterGreen/>")
            Else
                writer.Write("<FlowDuringAfterGreen>" & XmlSnippet & "</FlowDuringAfterGreen>")
            End If

            XmlSnippet = _FlowDuringGapAccepting.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<FlowDuringGapAccepting/>")
            Else
                writer.Write("<FlowDuringGapAccepting>" & XmlSnippet & "</FlowDuringGapAccepting>")
            End If

            XmlSnippet = _FlowDuringBeforeGreen.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<FlowDuringBeforeGreen/>")
            Else
                writer.Write("<FlowDuringBeforeGreen>" & XmlSnippet & "</FlowDuringBeforeGreen>")
            End If

            XmlSnippet = _ActualGreen.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<ActualGreen/>")
            Else
                writer.Write("<ActualGreen>" & XmlSnippet & "</ActualGreen>")
            End If

            ' EffectiveGreen is written last. The tag names used throughout this method match the
            ' names WriteXml looks up.
            XmlSnippet = _EffectiveGreen.ToXmlValue()
            If XmlSnippet = "" Then
                writer.Write("<EffectiveGreen/>")
            Else
                writer.Write("<EffectiveGreen>" & XmlSnippet & "</EffectiveGreen>")
            End If

            ' WriteLine here both closes the block and ends the line of child elements. When no
            ' child text holds a line break, each permitted set therefore takes exactly two lines
            ' of output.
            writer.WriteLine("</FlowsAndSignals>")
        End If
    End Sub

    ''' <summary>
    ''' The Handles clause lists all seventeen WithEvents children. A child added to this class must
    ''' also be listed here, or its changes will not reach listeners of this set.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal changedItem As IHierarchyNode, ByVal changes As IDataChangeArgs) Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _EffectiveGreen.DataChangedEvent
        ' changedItem is passed on unchanged, so subscribers see the child that changed as the
        ' source, not this set.
        RaiseEvent DataChangedEvent(changedItem, changes)
    End Sub
End Class
End Namespace
