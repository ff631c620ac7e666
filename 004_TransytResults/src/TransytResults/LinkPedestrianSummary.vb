' Holds the pedestrian summary results of one link as nine child value nodes under a LinkResults
' parent, and moves their values between XML, text output and other instances. The constructors
' create each child with this object as owner, either by looking up schema names under the
' parent's "PedestrianSummary" schema or by reusing another instance's child schemas. Merge pairs
' the schema-copying constructor with AddChild to produce a filled copy under a new parent. Each
' child's DataChangedEvent is raised again from this object, so listeners on the summary hear
' about any field change. After Dispose the children and parent are set to Nothing, so the other
' members should no longer be called.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO
Imports DataTypes
Imports Core
Imports Utilities
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' The class keeps no values itself; every result lives in one of its child nodes, and the
''' properties hand out those same child objects, so callers edit values on the fields directly
''' rather than through setters here.
''' </summary>
Public Class LinkPedestrianSummary
    Implements IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary  ' implements common data object interface

    ' events
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ' variables
    Private _Parent As TRANSYTDataModel.TRANSYTData.LinkResults
    ''' <summary>
    ''' Set once in a constructor; the clone constructor copies this reference from the source
    ''' instead of looking it up again.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnChildDataChanged attaches to whatever object
    ''' is assigned here; assigning a new object, or Nothing in Dispose, moves or drops that
    ''' handler. The same holds for the eight fields below.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DoubleField
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    Private WithEvents _ActualGreen As DoubleField
    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    Private WithEvents _MeanMaxQueue As ScalarNode
    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    Private WithEvents _WeightedCostOfDelay As DoubleField
    Private WithEvents _PerformanceIndex As DoubleField
    ' properties

    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.LinkResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Returns the same reference as Parent but is reachable only through IHierarchyNode, where
    ''' code walking the tree sees the parent as a generic IModelObject.
    ''' </summary>
    Private ReadOnly Property ParentNode As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Returns the live child node, not a copy, so changes made through it raise this object's
    ''' DataChangedEvent.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property ActualGreen As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property


    ' constructors
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults)
        ' Delegates with SetDefaults True, so a summary built this way starts with every field
        ' initialised.
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, since its schema is read before any field exists. Each field
    ''' gets this object as owner and its own element name, the same names WriteXml selects and
    ''' WriteText emits.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = _Parent.Schema.Children("PedestrianSummary")
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
        _ActualGreen = New DoubleField(Me, "ActualGreen")
        _MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
        _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
        _WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
        _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

        ' With SetDefaults False the fields stay as their constructors made them, which suits
        ' callers that will load or copy values over them straight away.
        If SetDefaults = True Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
        End If


    End Sub

    ''' <summary>
    ''' Copies only the schemas, not the values: fields start as their constructors leave them and
    ''' no defaults are applied, so Merge calls AddChild afterwards to bring the values over. The
    ''' new object owns its own field instances, so later edits to either object do not reach the
    ''' other.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults, ByVal itemToClone As LinkPedestrianSummary)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        _CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        _ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
        _MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        _WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        _PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)

    End Sub

    ' implements IDisposable
    Private disposedValue As Boolean
    ''' <summary>
    ''' Becomes True after the first Dispose call, whichever argument that call had.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' The flag is set on every path, so a second call does nothing whatever its argument. With
    ''' disposing True, each field is disposed before its reference is dropped.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not disposedValue Then
            If Not disposing Then
            Else
                ' Dispose managed resources.
                _DegreeOfSaturation.Dispose()
                _DegreeOfSaturation = Nothing
                _CalculatedFlowEnteringLTS.Dispose()
                _CalculatedFlowEnteringLTS = Nothing
                _CalculatedSatFlow.Dispose()
                _CalculatedSatFlow = Nothing
                _ActualGreen.Dispose()
                _ActualGreen = Nothing
                _MeanDelayPerPCU.Dispose()
                _MeanDelayPerPCU = Nothing
                _MeanMaxQueue.Dispose()
                _MeanMaxQueue = Nothing
                _FlowDuringGapAccepting.Dispose()
                _FlowDuringGapAccepting = Nothing
                _WeightedCostOfDelay.Dispose()
                _WeightedCostOfDelay = Nothing
                _PerformanceIndex.Dispose()
                _PerformanceIndex = Nothing

                ' Clearing the parent means Parent and ParentNode return Nothing after disposal.
                _Parent = Nothing
            End If

        End If
        disposedValue = True
    End Sub
#Region " IDisposable Support "
    'Do not change or add Overridable to these methods.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object, since cleanup has already been
        ' done.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ' class functions
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' newParent must be a LinkResults or convertible to one; otherwise CType throws
        ' InvalidCastException before anything is built.
        Dim parentResults As TRANSYTDataModel.TRANSYTData.LinkResults = CType(newParent, TRANSYTDataModel.TRANSYTData.LinkResults)
        ' The copy gets fresh fields with the same schemas as this one, then AddChild copies the
        ' values across; Me itself is neither changed nor re-parented, and the new item, not Me,
        ' is what the caller should attach.
        Dim newItem As LinkPedestrianSummary = New LinkPedestrianSummary(parentResults, Me)
        newItem.AddChild(Me)
        Return newItem
    End Function
    ' copies data from the given node to this node
    Public Sub AddChild(ByVal sourceNode As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' The source must be a LinkPedestrianSummary, or CType throws. This only copies field values
        ' into the existing fields; no node is attached.
        Dim source As LinkPedestrianSummary = CType(sourceNode, LinkPedestrianSummary)

        ' Each CopyFrom goes field to matching field, which works because both constructors give
        ' every instance the same nine field types.
        _DegreeOfSaturation.CopyFrom(source._DegreeOfSaturation)
        _CalculatedFlowEnteringLTS.CopyFrom(source._CalculatedFlowEnteringLTS)
        _CalculatedSatFlow.CopyFrom(source._CalculatedSatFlow)
        _ActualGreen.CopyFrom(source._ActualGreen)
        _MeanDelayPerPCU.CopyFrom(source._MeanDelayPerPCU)
        _MeanMaxQueue.CopyFrom(source._MeanMaxQueue)
        _FlowDuringGapAccepting.CopyFrom(source._FlowDuringGapAccepting)
        _WeightedCostOfDelay.CopyFrom(source._WeightedCostOfDelay)
        _PerformanceIndex.CopyFrom(source._PerformanceIndex)

    End Sub

    ''' <summary>
    ''' Despite its name this reads: it looks up each field's element by name among the direct
    ''' children of xmlNode and loads it. A missing element is skipped, leaving that field's current
    ''' value unchanged, so a partial node updates only the fields it contains. Only the first
    ''' matching element is used.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        ' get data from the XmlNode into my variables
        Dim myXMLNode As XmlNode
        myXMLNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
        If myXMLNode IsNot Nothing Then
            _DegreeOfSaturation.LoadFromXml(myXMLNode)
        End If
        myXMLNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If myXMLNode IsNot Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(myXMLNode)
        End If
        myXMLNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
        If myXMLNode IsNot Nothing Then
            _CalculatedSatFlow.LoadFromXml(myXMLNode)
        End If
        myXMLNode = xmlNode.SelectSingleNode("ActualGreen")
        If myXMLNode IsNot Nothing Then
            _ActualGreen.LoadFromXml(myXMLNode)
        End If
        myXMLNode = xmlNode.SelectSingleNode("MeanDelayPerPCU")
        If myXMLNode IsNot Nothing Then
            _MeanDelayPerPCU.LoadFromXml(myXMLNode)
        End If
        myXMLNode = xmlNode.SelectSingleNode("MeanMaxQueue")
        If myXMLNode IsNot Nothing Then
            _MeanMaxQueue.LoadFromXml(myXMLNode)
        End If
        myXMLNode = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
        If myXMLNode IsNot Nothing Then
            _FlowDuringGapAccepting.LoadFromXml(myXMLNode)
        End If
        myXMLNode = xmlNode.SelectSingleNode("WeightedCostOfDelay")
        If myXMLNode IsNot Nothing Then
            _WeightedCostOfDelay.LoadFromXml(myXMLNode)
        End If
        myXMLNode = xmlNode.SelectSingleNode("PerformanceIndex")
        If myXMLNode IsNot Nothing Then
            _PerformanceIndex.LoadFromXml(myXMLNode)
        End If

    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        Dim value As String

        ' When the checker rejects this summary's schema the method returns before writing
        ' anything, so the output holds no PedestrianSummary element at all, not even an empty
        ' one.
        If Not PermittedTrafficChecker.IsSchemaPermitted _
            (Me, Me._Schema) Then
            Exit Sub
        End If

        ' The opening tag ends with a line break, but the fields are written with Write, so all
        ' nine field elements and the closing tag share one line that the final WriteLine ends.
        writer.WriteLine("<PedestrianSummary>")

        ' Each value is placed between its tags exactly as ToXmlValue returns it. For example, a
        ' value of "0.85" gives <DegreeOfSaturation>0.85</DegreeOfSaturation>, while an empty
        ' string gives the self-closing <DegreeOfSaturation/>, so an empty field still appears in
        ' the output.
        value = _DegreeOfSaturation.ToXmlValue()
        If value = "" Then
            writer.Write("<DegreeOfSaturation/>") ' write blank object
        Else
            writer.Write("<DegreeOfSaturation>" & value & "</DegreeOfSaturation>")
        End If
        value = _CalculatedFlowEnteringLTS.ToXmlValue()
        If value = "" Then
            writer.Write("<CalculatedFlowEnteringLTS/>") ' write blank object
        Else
            writer.Write("<CalculatedFlowEnteringLTS>" & value & "</CalculatedFlowEnteringLTS>")
        End If
        value = _CalculatedSatFlow.ToXmlValue()
        If value = "" Then
            writer.Write("<CalculatedSatFlow/>") ' write blank object
        Else
            writer.Write("<CalculatedSatFlow>" & value & "</CalculatedSatFlow>")
        End If
        value = _ActualGreen.ToXmlValue()
        If value = "" Then
            writer.Write("<ActualGreen/>") ' write blank object
        Else
            writer.Write("<ActualGreen>" & value & "</ActualGreen>")
        End If
        value = _MeanDelayPerPCU.ToXmlValue()
        If value = "" Then
            writer.Write("<MeanDelayPerPCU/>") ' write blank object
        Else
            writer.Write("<MeanDelayPerPCU>" & value & "</MeanDelayPerPCU>")
        End If
        value = _MeanMaxQueue.ToXmlValue()
        If value = "" Then
            writer.Write("<MeanMaxQueue/>") ' write blank object
        Else
            writer.Write("<MeanMaxQueue>" & value & "</MeanMaxQueue>")
        End If
        value = _FlowDuringGapAccepting.ToXmlValue()
        If value = "" Then
            writer.Write("<FlowDuringGapAccepting/>") ' write blank object
        Else
            writer.Write("<FlowDuringGapAccepting>" & value & "</FlowDuringGapAccepting>")
        End If
        value = _WeightedCostOfDelay.ToXmlValue()
        If value = "" Then
            writer.Write("<WeightedCostOfDelay/>") ' write blank object
        Else
            writer.Write("<WeightedCostOfDelay>" & value & "</WeightedCostOfDelay>")
        End If
        value = _PerformanceIndex.ToXmlValue()
        If value = "" Then
            writer.Write("<PerformanceIndex/>") ' write blank object
        Else
            writer.Write("<PerformanceIndex>" & value & "</PerformanceIndex>")
        End If

        writer.WriteLine("</PedestrianSummary>")
    End Sub

    ''' <summary>
    ''' Passes sender and reason through unchanged, so listeners see the field that changed rather
    ''' than this summary. A new field must be added to this Handles list as well as to the
    ''' constructors, Dispose, AddChild, WriteXml and WriteText, or its changes and values will be
    ''' missed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal reason As IDataChangeArgs) _
        Handles _DegreeOfSaturation.DataChangedEvent, _
        _CalculatedFlowEnteringLTS.DataChangedEvent, _
        _CalculatedSatFlow.DataChangedEvent, _
        _ActualGreen.DataChangedEvent, _
        _MeanDelayPerPCU.DataChangedEvent, _
        _MeanMaxQueue.DataChangedEvent, _
        _FlowDuringGapAccepting.DataChangedEvent, _
        _WeightedCostOfDelay.DataChangedEvent, _
        _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, reason)
    End Sub
End Class
End Namespace
