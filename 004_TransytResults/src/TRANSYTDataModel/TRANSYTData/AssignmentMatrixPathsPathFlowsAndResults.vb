' Holds one time segment's calculated results for a single assignment-matrix path. These are the
' vehicle and PCU flows for normal traffic, buses and trams, a pedestrian flow, per-mode journey
' times, distances and costs, and overall totals and averages. Each value lives in its own field
' node created with this object as owner, and every node's change event is passed upward through
' this object's own DataChangedEvent. Values arrive in one of three ways: defaults applied at
' construction, WriteXml (which loads them from an XML node), or Merge (which builds a copy under
' a new parent and then calls AddChild to copy each value across). WriteText emits the same
' element names that WriteXml reads, so written output can be loaded back, and Dispose releases
' every node and the parent link exactly once.
#Region "Imports statements"

Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports Utilities
Imports SchemaModel
Imports TransytResults

#End Region

Namespace TRANSYTDataModel.TRANSYTData
#Region "Class AssignmentMatrixPathsPathFlowsAndResults"

''' <summary>
''' The time segment is exposed through ITimeSegmentItem. IFlowAndResult maps only the six per-mode
''' flows, the three per-mode costs, the two total flows and the total cost. The pedestrian flow,
''' the journey times and distances, and the two averages are reachable only through this concrete
''' type.
''' </summary>
Public Class AssignmentMatrixPathsPathFlowsAndResults
    Implements IDisposable
    Implements IModelObject
    Implements IMembershipItem
    Implements ITimeSegmentItem
    Implements IFlowAndResult


#Region "Member Variables"

    ''' <summary>
    ''' Set by every constructor and cleared only by Dispose(True). Both the typed Parent property
    ''' and IHierarchyNode.Parent return it, so after disposal both return Nothing.
    ''' </summary>
    Private m_Parent As AssignmentMatrixPathsPath
    ''' <summary>
    ''' ReadOnly, so it is fixed once in a constructor. The normal constructors look it up under the
    ''' parent's schema; the clone constructor reuses the source object's schema. WriteText passes
    ''' it to the permission check before writing anything.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaElement
    ''' <summary>
    ''' Starts False. This class only stores the flag through IsInCollection and never reads it
    ''' itself, so keeping it accurate is up to whatever collection adds or removes the item.
    ''' </summary>
    Private m_IsInCollection As Boolean = False

#End Region

    ''' <summary>
    ''' Raised by modelObject_DataChanged whenever any of the field nodes reports a change. It
    ''' passes on the node's own sender and arguments rather than this object, so a listener can
    ''' tell which value changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Class Attributes"

#Region "Attribute TimeSegment"

    '''<summary>TimeSegment</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
        Get
            ' The time segment is the only value written and read as an XML attribute; every other
            ' value is a child element.
            Return Me._AttTimeSegment
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so that its DataChangedEvent is wired to modelObject_DataChanged;
    ''' assigning Nothing to it in Dispose also unhooks that handler.
    ''' </summary>
    Private WithEvents _AttTimeSegment As ReportedIntField

#End Region

    '''<summary>Normal</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property NormalCalculatedFlowPCU() As FlowPcuNode Implements IFlowAndResult.NormalCalculatedFlowPCU
        Get
            Return Me._NormalCalculatedFlowPCU
        End Get
    End Property
    ''' <summary>
    ''' Like every result node in this class, it is created once in a constructor and not reassigned
    ''' before Dispose, so the read-only property keeps returning the same node object. Callers
    ''' change the value held inside the node, not the node itself.
    ''' </summary>
    Private WithEvents _NormalCalculatedFlowPCU As FlowPcuNode


    '''<summary>Normal</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property NormalCalculatedFlowVeh() As FlowNode Implements IFlowAndResult.NormalCalculatedFlowVeh
        Get
            Return Me._NormalCalculatedFlowVeh
        End Get
    End Property
    Private WithEvents _NormalCalculatedFlowVeh As FlowNode


    '''<summary>Bus</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property BusCalculatedFlowPCU() As FlowPcuNode Implements IFlowAndResult.BusCalculatedFlowPCU
        Get
            Return Me._BusCalculatedFlowPCU
        End Get
    End Property
    Private WithEvents _BusCalculatedFlowPCU As FlowPcuNode


    '''<summary>Bus</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property BusCalculatedFlowVeh() As FlowNode Implements IFlowAndResult.BusCalculatedFlowVeh
        Get
            Return Me._BusCalculatedFlowVeh
        End Get
    End Property
    Private WithEvents _BusCalculatedFlowVeh As FlowNode


    '''<summary>Tram</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property TramCalculatedFlowPCU() As FlowPcuNode Implements IFlowAndResult.TramCalculatedFlowPCU
        Get
            Return Me._TramCalculatedFlowPCU
        End Get
    End Property
    Private WithEvents _TramCalculatedFlowPCU As FlowPcuNode


    '''<summary>Tram</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property TramCalculatedFlowVeh() As FlowNode Implements IFlowAndResult.TramCalculatedFlowVeh
        Get
            Return Me._TramCalculatedFlowVeh
        End Get
    End Property
    Private WithEvents _TramCalculatedFlowVeh As FlowNode

    '''<summary>Ped</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property PedestrianCalculatedFlow() As FlowPcuNode
        Get
            Return Me._PedestrianCalculatedFlow
        End Get
    End Property
    ''' <summary>
    ''' Typed as a FlowPcuNode like the PCU flows, but there is no vehicle-count counterpart for
    ''' pedestrians and it is not an IFlowAndResult member.
    ''' </summary>
    Private WithEvents _PedestrianCalculatedFlow As FlowPcuNode


    '''<summary>Normal</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property NormalJourneyTime() As SecondMetricItemB
        Get
            Return Me._NormalJourneyTime
        End Get
    End Property
    ''' <summary>
    ''' The per-mode journey times all use SecondMetricItemB, and none of the four is mapped to an
    ''' interface member.
    ''' </summary>
    Private WithEvents _NormalJourneyTime As SecondMetricItemB



    '''<summary>Bus</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property BusJourneyTime() As SecondMetricItemB
        Get
            Return Me._BusJourneyTime
        End Get
    End Property
    Private WithEvents _BusJourneyTime As SecondMetricItemB


    '''<summary>Tram</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property TramJourneyTime() As SecondMetricItemB
        Get
            Return Me._TramJourneyTime
        End Get
    End Property
    Private WithEvents _TramJourneyTime As SecondMetricItemB

    '''<summary>Ped</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property PedestrianJourneyTime() As SecondMetricItemB
        Get
            Return Me._PedestrianJourneyTime
        End Get
    End Property
    Private WithEvents _PedestrianJourneyTime As SecondMetricItemB



    '''<summary>Normal</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property NormalJourneyDist() As DistanceNode
        Get
            Return Me._NormalJourneyDist
        End Get
    End Property
    ''' <summary>
    ''' Per-mode distances use DistanceNode. The bus member below is spelled BusJourneydist with a
    ''' lower-case d, and WriteXml and WriteText use exactly that spelling, so renaming it in only
    ''' one of those places would stop the value from loading back.
    ''' </summary>
    Private WithEvents _NormalJourneyDist As DistanceNode

    '''<summary>Bus</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property BusJourneydist() As DistanceNode
        Get
            Return Me._BusJourneydist
        End Get
    End Property
    Private WithEvents _BusJourneydist As DistanceNode

    '''<summary>Tram</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property TramJourneyDist() As DistanceNode
        Get
            Return Me._TramJourneyDist
        End Get
    End Property
    Private WithEvents _TramJourneyDist As DistanceNode

    '''<summary>Ped</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property PedestrianJourneyDist() As DistanceNode
        Get
            Return Me._PedestrianJourneyDist
        End Get
    End Property
    Private WithEvents _PedestrianJourneyDist As DistanceNode


    '''<summary>CalcCost</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property NormalCalculatedCost() As DoubleField Implements IFlowAndResult.NormalCalculatedCost
        Get
            Return Me._NormalCalculatedCost
        End Get
    End Property
    ''' <summary>
    ''' The three per-mode costs are plain DoubleFields, and each is mapped to its IFlowAndResult
    ''' member.
    ''' </summary>
    Private WithEvents _NormalCalculatedCost As DoubleField


    '''<summary>CalcCost</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property BusCalculatedCost() As DoubleField Implements IFlowAndResult.BusCalculatedCost
        Get
            Return Me._BusCalculatedCost
        End Get
    End Property
    Private WithEvents _BusCalculatedCost As DoubleField


    '''<summary>CalcCost</summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property TramCalculatedCost() As DoubleField Implements IFlowAndResult.TramCalculatedCost
        Get
            Return Me._TramCalculatedCost
        End Get
    End Property
    Private WithEvents _TramCalculatedCost As DoubleField

    ''' <summary>
    ''' The five combined values below carry no summaries. The two totals and the total cost are
    ''' IFlowAndResult members; the two averages are not.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedTotalFlowPCU() As FlowPcuNode Implements IFlowAndResult.CalculatedTotalFlowPCU
        Get
            Return Me._CalculatedTotalFlowPCU
        End Get
    End Property
    Private WithEvents _CalculatedTotalFlowPCU As FlowPcuNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedTotalFlowVeh() As FlowNode Implements IFlowAndResult.CalculatedTotalFlowVeh
        Get
            Return Me._CalculatedTotalFlowVeh
        End Get
    End Property
    Private WithEvents _CalculatedTotalFlowVeh As FlowNode

    ''' <summary>
    ''' Uses the same SecondMetricItemB type as the per-mode journey times, so it is loaded, written
    ''' and copied the same way.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property AvgJourneyTime() As SecondMetricItemB
        Get
            Return Me._AvgJourneyTime
        End Get
    End Property
    Private WithEvents _AvgJourneyTime As SecondMetricItemB


    ''' <summary>
    ''' Uses the same DistanceNode type as the per-mode distances.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property AvgJourneyDist() As DistanceNode
        Get
            Return Me._AvgJourneyDist
        End Get
    End Property
    Private WithEvents _AvgJourneyDist As DistanceNode


    ''' <summary>
    ''' Last of the 24 nodes in every list in this class: created, initialised, loaded, written,
    ''' copied and disposed last.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedTotalCost() As DoubleField Implements IFlowAndResult.CalculatedTotalCost
        Get
            Return Me._CalculatedTotalCost
        End Get
    End Property
    Private WithEvents _CalculatedTotalCost As DoubleField

#End Region

#Region "Constructors and Initialisation"


    ''' <summary>
    ''' Creates a new instance of the AssignmentMatrixPathsPathFlowsAndResults class, given its parent.
    ''' </summary>
    ''' <param name="parentIn">The assignmentmatrixpathspath class that is the parent of this assignmentmatrixpathspathflowsandresults.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentIn As AssignmentMatrixPathsPath)
        ' Delegates with SetDefaults True, so an object built this way has every node initialised.
        ' Code that is about to load all values anyway can call the two-argument form with False.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the AssignmentMatrixPathsPathFlowsAndResults class, given its parent.
    ''' </summary>
    ''' <param name="parentIn">The assignmentmatrixpathspath class that is the parent of this assignmentmatrixpathspathflowsandresults.</param>
    ''' <param name="SetDefaults">Set attributes to their defaults?</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentIn As AssignmentMatrixPathsPath, ByVal SetDefaults As Boolean)

        ' The parent must be stored first, because the schema lookup on the next line goes through
        ' it; a Nothing parent fails there with a NullReferenceException.
        Me.m_Parent = parentIn
        ' Children is looked up by element name, and "FlowsAndResults" is the same name WriteText
        ' uses for the element it writes.
        Me.m_Schema = Me.m_Parent.Schema.Children("FlowsAndResults")

        'attributes
        _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
        ' Each node gets this object as owner and the element name it stands for; the names match
        ' those that WriteXml selects and WriteText emits.
        _NormalCalculatedFlowPCU = New FlowPcuNode(Me, "NormalCalculatedFlowPCU")
        _NormalCalculatedFlowVeh = New FlowNode(Me, "NormalCalculatedFlowVeh")
        _BusCalculatedFlowPCU = New FlowPcuNode(Me, "BusCalculatedFlowPCU")
        _BusCalculatedFlowVeh = New FlowNode(Me, "BusCalculatedFlowVeh")
        _TramCalculatedFlowPCU = New FlowPcuNode(Me, "TramCalculatedFlowPCU")
        _TramCalculatedFlowVeh = New FlowNode(Me, "TramCalculatedFlowVeh")
        _PedestrianCalculatedFlow = New FlowPcuNode(Me, "PedestrianCalculatedFlow")
        _NormalJourneyTime = New SecondMetricItemB(Me, "NormalJourneyTime")
        _BusJourneyTime = New SecondMetricItemB(Me, "BusJourneyTime")
        _TramJourneyTime = New SecondMetricItemB(Me, "TramJourneyTime")
        _PedestrianJourneyTime = New SecondMetricItemB(Me, "PedestrianJourneyTime")
        _NormalJourneyDist = New DistanceNode(Me, "NormalJourneyDist")
        _BusJourneydist = New DistanceNode(Me, "BusJourneydist")
        _TramJourneyDist = New DistanceNode(Me, "TramJourneyDist")
        _PedestrianJourneyDist = New DistanceNode(Me, "PedestrianJourneyDist")
        _NormalCalculatedCost = New DoubleField(Me, "NormalCalculatedCost")
        _BusCalculatedCost = New DoubleField(Me, "BusCalculatedCost")
        _TramCalculatedCost = New DoubleField(Me, "TramCalculatedCost")
        _CalculatedTotalFlowPCU = New FlowPcuNode(Me, "CalculatedTotalFlowPCU")
        _CalculatedTotalFlowVeh = New FlowNode(Me, "CalculatedTotalFlowVeh")
        _AvgJourneyTime = New SecondMetricItemB(Me, "AvgJourneyTime")
        _AvgJourneyDist = New DistanceNode(Me, "AvgJourneyDist")
        _CalculatedTotalCost = New DoubleField(Me, "CalculatedTotalCost")

        ' When False, the nodes keep whatever state their own constructors gave them. WriteXml
        ' then overwrites only values whose elements are present, so missing elements leave that
        ' state in place.
        If SetDefaults Then

            ' Attributes
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
            ' InitializeFieldValue is applied to all 24 nodes in creation order. Adding a field
            ' needs matching lines here and in the creation list, the clone constructor, AddChild,
            ' WriteXml, WriteText, the Handles clause and Dispose.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalCalculatedFlowPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalCalculatedFlowVeh)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusCalculatedFlowPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusCalculatedFlowVeh)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramCalculatedFlowPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramCalculatedFlowVeh)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCalculatedFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalJourneyTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusJourneyTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramJourneyTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianJourneyTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalJourneyDist)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusJourneydist)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramJourneyDist)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianJourneyDist)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalCalculatedCost)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusCalculatedCost)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramCalculatedCost)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedTotalFlowPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedTotalFlowVeh)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AvgJourneyTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AvgJourneyDist)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedTotalCost)

        End If

    End Sub

    ''' <summary>
    ''' Initialises a new instance of the AssignmentMatrixPathsPathFlowsAndResults class, given its parent and an existing instance to clone.
    ''' </summary>
    ''' <param name="parentIn">The parent assignmentmatrixpathspath of this assignmentmatrixpathspathflowsandresults.</param>
    ''' <param name="itemToClone">The assignmentmatrixpathspathflowsandresults model object to clone.</param>
    ''' <remarks></remarks>

    Public Sub New(ByVal parentIn As AssignmentMatrixPathsPath, ByVal itemToClone As AssignmentMatrixPathsPathFlowsAndResults)
        ' Used by Merge. It builds nodes that share the source's schemas but copies no values and
        ' applies no defaults; AddChild must be called afterwards to bring the values across.
        Me.m_Parent = parentIn
        ' The schema is taken from the source instead of being looked up under parentIn, so the
        ' copy keeps the source's schema whatever the new parent holds.
        Me.m_Schema = itemToClone.Schema

        'attributes
        _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
        ' Each node is built from the matching source node's schema object rather than from an
        ' element name.
        _NormalCalculatedFlowPCU = New FlowPcuNode(Me, itemToClone._NormalCalculatedFlowPCU.Schema)
        _NormalCalculatedFlowVeh = New FlowNode(Me, itemToClone._NormalCalculatedFlowVeh.Schema)
        _BusCalculatedFlowPCU = New FlowPcuNode(Me, itemToClone._BusCalculatedFlowPCU.Schema)
        _BusCalculatedFlowVeh = New FlowNode(Me, itemToClone._BusCalculatedFlowVeh.Schema)
        _TramCalculatedFlowPCU = New FlowPcuNode(Me, itemToClone._TramCalculatedFlowPCU.Schema)
        _TramCalculatedFlowVeh = New FlowNode(Me, itemToClone._TramCalculatedFlowVeh.Schema)
        _PedestrianCalculatedFlow = New FlowPcuNode(Me, itemToClone._PedestrianCalculatedFlow.Schema)
        _NormalJourneyTime = New SecondMetricItemB(Me, itemToClone._NormalJourneyTime.Schema)
        _BusJourneyTime = New SecondMetricItemB(Me, itemToClone._BusJourneyTime.Schema)
        _TramJourneyTime = New SecondMetricItemB(Me, itemToClone._TramJourneyTime.Schema)
        _PedestrianJourneyTime = New SecondMetricItemB(Me, itemToClone._PedestrianJourneyTime.Schema)
        _NormalJourneyDist = New DistanceNode(Me, itemToClone._NormalJourneyDist.Schema)
        _BusJourneydist = New DistanceNode(Me, itemToClone._BusJourneydist.Schema)
        _TramJourneyDist = New DistanceNode(Me, itemToClone._TramJourneyDist.Schema)
        _PedestrianJourneyDist = New DistanceNode(Me, itemToClone._PedestrianJourneyDist.Schema)
        _NormalCalculatedCost = New DoubleField(Me, itemToClone._NormalCalculatedCost.Schema)
        _BusCalculatedCost = New DoubleField(Me, itemToClone._BusCalculatedCost.Schema)
        _TramCalculatedCost = New DoubleField(Me, itemToClone._TramCalculatedCost.Schema)
        _CalculatedTotalFlowPCU = New FlowPcuNode(Me, itemToClone._CalculatedTotalFlowPCU.Schema)
        _CalculatedTotalFlowVeh = New FlowNode(Me, itemToClone._CalculatedTotalFlowVeh.Schema)
        _AvgJourneyTime = New SecondMetricItemB(Me, itemToClone._AvgJourneyTime.Schema)
        _AvgJourneyDist = New DistanceNode(Me, itemToClone._AvgJourneyDist.Schema)
        _CalculatedTotalCost = New DoubleField(Me, itemToClone._CalculatedTotalCost.Schema)

    End Sub

#End Region

#Region "IModelObject Implementation"

    ''' <summary>
    ''' Typed access to the owning path; returns Nothing once Dispose(True) has run.
    ''' </summary>
    Public ReadOnly Property Parent() As AssignmentMatrixPathsPath
        Get
            Return Me.m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Private, so the public surface shows the typed Parent, while code that holds this object as
    ''' an IHierarchyNode still gets the owner as an IModelObject.
    ''' </summary>
    Private ReadOnly Property ParentModelObject() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me.m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Returns the schema fixed at construction, which is the one WriteText checks before
    ''' serialising.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return Me.m_Schema
        End Get
    End Property

    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return Me.m_IsInCollection
        End Get
        Set(ByVal value As Boolean)
            ' Stored without validation and without raising DataChangedEvent, so a membership
            ' change is not reported to listeners.
            Me.m_IsInCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Produces a copy of this object under parentIn. parentIn must be an
    ''' AssignmentMatrixPathsPath; otherwise DirectCast throws an InvalidCastException before
    ''' anything is built.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' The clone constructor copies only schemas; the values follow in AddChild on the next
        ' line.
        Dim clonedAssignmentMatrixPathsPathFlowsAndResults As New AssignmentMatrixPathsPathFlowsAndResults(DirectCast(parentIn, AssignmentMatrixPathsPath), Me)
        ' Passing Me makes this object the source, so the new instance's nodes take their values
        ' from this one's. The original is neither changed nor detached from its own parent.
        clonedAssignmentMatrixPathsPathFlowsAndResults.AddChild(Me)
        Return clonedAssignmentMatrixPathsPathFlowsAndResults
    End Function

    ''' <summary>
    ''' Clones children recursively.
    ''' </summary>
    ''' <param name="modelObjectToClone">The modelObjectToClone.</param>
    ''' <remarks></remarks>
    Public Sub AddChild(ByVal modelObjectToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' CType on an object of another class throws an InvalidCastException. A Nothing argument
        ' casts to Nothing and then fails at the first CopyFrom with a NullReferenceException.
        Dim sourceFlowsAndResults As AssignmentMatrixPathsPathFlowsAndResults = CType(modelObjectToClone, AssignmentMatrixPathsPathFlowsAndResults)

        'call the overloaded clone method
        _AttTimeSegment.CopyFrom(sourceFlowsAndResults._AttTimeSegment)
        ' Each node copies from the same-named node in the source. If CopyFrom raises a change
        ' event, it reaches this object's listeners through modelObject_DataChanged, because the
        ' nodes are already wired by WithEvents.
        _NormalCalculatedFlowPCU.CopyFrom(sourceFlowsAndResults._NormalCalculatedFlowPCU)
        _NormalCalculatedFlowVeh.CopyFrom(sourceFlowsAndResults._NormalCalculatedFlowVeh)
        _BusCalculatedFlowPCU.CopyFrom(sourceFlowsAndResults._BusCalculatedFlowPCU)
        _BusCalculatedFlowVeh.CopyFrom(sourceFlowsAndResults._BusCalculatedFlowVeh)
        _TramCalculatedFlowPCU.CopyFrom(sourceFlowsAndResults._TramCalculatedFlowPCU)
        _TramCalculatedFlowVeh.CopyFrom(sourceFlowsAndResults._TramCalculatedFlowVeh)
        _PedestrianCalculatedFlow.CopyFrom(sourceFlowsAndResults._PedestrianCalculatedFlow)
        _NormalJourneyTime.CopyFrom(sourceFlowsAndResults._NormalJourneyTime)
        _BusJourneyTime.CopyFrom(sourceFlowsAndResults._BusJourneyTime)
        _TramJourneyTime.CopyFrom(sourceFlowsAndResults._TramJourneyTime)
        _PedestrianJourneyTime.CopyFrom(sourceFlowsAndResults._PedestrianJourneyTime)
        _NormalJourneyDist.CopyFrom(sourceFlowsAndResults._NormalJourneyDist)
        _BusJourneydist.CopyFrom(sourceFlowsAndResults._BusJourneydist)
        _TramJourneyDist.CopyFrom(sourceFlowsAndResults._TramJourneyDist)
        _PedestrianJourneyDist.CopyFrom(sourceFlowsAndResults._PedestrianJourneyDist)
        _NormalCalculatedCost.CopyFrom(sourceFlowsAndResults._NormalCalculatedCost)
        _BusCalculatedCost.CopyFrom(sourceFlowsAndResults._BusCalculatedCost)
        _TramCalculatedCost.CopyFrom(sourceFlowsAndResults._TramCalculatedCost)
        _CalculatedTotalFlowPCU.CopyFrom(sourceFlowsAndResults._CalculatedTotalFlowPCU)
        _CalculatedTotalFlowVeh.CopyFrom(sourceFlowsAndResults._CalculatedTotalFlowVeh)
        _AvgJourneyTime.CopyFrom(sourceFlowsAndResults._AvgJourneyTime)
        _AvgJourneyDist.CopyFrom(sourceFlowsAndResults._AvgJourneyDist)
        _CalculatedTotalCost.CopyFrom(sourceFlowsAndResults._CalculatedTotalCost)

    End Sub

#Region "Readers and Writers"

    ''' <summary>
    ''' Populates the member variables from the Xml Node.
    ''' </summary>
    ''' <param name="xmlNode">The node from which to populate the attributes of this object.</param>
    ''' <remarks></remarks>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

        ' Despite its name, this method reads: it fills the nodes from xmlNode. The time segment
        ' is selected with the XPath "@TimeSegment", an attribute of xmlNode itself; every other
        ' value is a direct child element with the node's name.
        Dim tmpNode As XmlNode

        'Attributes

        tmpNode = xmlNode.SelectSingleNode("@TimeSegment")
        ' A missing attribute or element is skipped, leaving that node's current value in place.
        ' For example, a node holding only NormalCalculatedFlowPCU updates that one value and
        ' keeps the other 23 as they were.
        If Not (tmpNode Is Nothing) Then
            _AttTimeSegment.LoadFromXml(tmpNode)
        End If

        'Items

        tmpNode = xmlNode.SelectSingleNode("NormalCalculatedFlowPCU")
        ' SelectSingleNode returns only the first matching child element, so any later duplicate
        ' with the same name is ignored.
        If Not (tmpNode Is Nothing) Then
            _NormalCalculatedFlowPCU.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("NormalCalculatedFlowVeh")
        If Not (tmpNode Is Nothing) Then
            _NormalCalculatedFlowVeh.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("BusCalculatedFlowPCU")
        If Not (tmpNode Is Nothing) Then
            _BusCalculatedFlowPCU.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("BusCalculatedFlowVeh")
        If Not (tmpNode Is Nothing) Then
            _BusCalculatedFlowVeh.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("TramCalculatedFlowPCU")
        If Not (tmpNode Is Nothing) Then
            _TramCalculatedFlowPCU.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("TramCalculatedFlowVeh")
        If Not (tmpNode Is Nothing) Then
            _TramCalculatedFlowVeh.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("PedestrianCalculatedFlow")
        If Not (tmpNode Is Nothing) Then
            _PedestrianCalculatedFlow.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("NormalJourneyTime")
        If Not (tmpNode Is Nothing) Then
            _NormalJourneyTime.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("BusJourneyTime")
        If Not (tmpNode Is Nothing) Then
            _BusJourneyTime.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("TramJourneyTime")
        If Not (tmpNode Is Nothing) Then
            _TramJourneyTime.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("PedestrianJourneyTime")
        If Not (tmpNode Is Nothing) Then
            _PedestrianJourneyTime.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("NormalJourneyDist")
        If Not (tmpNode Is Nothing) Then
            _NormalJourneyDist.LoadFromXml(tmpNode)
        End If

        ' XPath names are case-sensitive, so this matches only the lower-case-d spelling that
        ' WriteText emits; "BusJourneyDist" would not be found.
        tmpNode = xmlNode.SelectSingleNode("BusJourneydist")
        If Not (tmpNode Is Nothing) Then
            _BusJourneydist.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("TramJourneyDist")
        If Not (tmpNode Is Nothing) Then
            _TramJourneyDist.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("PedestrianJourneyDist")
        If Not (tmpNode Is Nothing) Then
            _PedestrianJourneyDist.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("NormalCalculatedCost")
        If Not (tmpNode Is Nothing) Then
            _NormalCalculatedCost.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("BusCalculatedCost")
        If Not (tmpNode Is Nothing) Then
            _BusCalculatedCost.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("TramCalculatedCost")
        If Not (tmpNode Is Nothing) Then
            _TramCalculatedCost.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("CalculatedTotalFlowPCU")
        If Not (tmpNode Is Nothing) Then
            _CalculatedTotalFlowPCU.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("CalculatedTotalFlowVeh")
        If Not (tmpNode Is Nothing) Then
            _CalculatedTotalFlowVeh.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("AvgJourneyTime")
        If Not (tmpNode Is Nothing) Then
            _AvgJourneyTime.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("AvgJourneyDist")
        If Not (tmpNode Is Nothing) Then
            _AvgJourneyDist.LoadFromXml(tmpNode)
        End If

        tmpNode = xmlNode.SelectSingleNode("CalculatedTotalCost")
        If Not (tmpNode Is Nothing) Then
            ' As with every value above, nothing is reset or validated after loading.
            _CalculatedTotalCost.LoadFromXml(tmpNode)
        End If

    End Sub


    ''' <summary>
    ''' Serializes this class to a stream.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

        'Dont serialise if out of date
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then Exit Sub

        ' If the permission check above fails, the method returns before this line, so the
        ' parent's output contains no FlowsAndResults element at all for this object.
        streamWriter.Write("<FlowsAndResults")
        ' Write attributes

        streamWriter.Write(" TimeSegment=""")
        ' The value is placed between double quotes exactly as ToXmlValue returns it. If it
        ' returns "3", the first line reads <FlowsAndResults TimeSegment="3">.
        streamWriter.Write(_AttTimeSegment.ToXmlValue())
        streamWriter.Write("""")

        ' Only the opening tag ends with a line break; all 23 child elements after it are written
        ' on one line, which the closing tag then ends.
        streamWriter.WriteLine(">")

        ' Reused for each value in turn. Elements are written in the same order in which WriteXml
        ' reads them, although WriteXml selects them by name and does not depend on that order.
        Dim XmlString As String

        XmlString = _NormalCalculatedFlowPCU.ToXmlValue()
        ' An empty value string becomes a self-closing element such as <NormalCalculatedFlowPCU/>,
        ' while "12.5" gives <NormalCalculatedFlowPCU>12.5</NormalCalculatedFlowPCU>. Either way
        ' the element exists, so WriteXml finds it and hands it to LoadFromXml.
        If XmlString = "" Then
            streamWriter.Write("<NormalCalculatedFlowPCU/>")
        Else
            streamWriter.Write("<NormalCalculatedFlowPCU>" & XmlString & "</NormalCalculatedFlowPCU>")
        End If

        XmlString = _NormalCalculatedFlowVeh.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<NormalCalculatedFlowVeh/>")
        Else
            streamWriter.Write("<NormalCalculatedFlowVeh>" & XmlString & "</NormalCalculatedFlowVeh>")
        End If

        XmlString = _BusCalculatedFlowPCU.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<BusCalculatedFlowPCU/>")
        Else
            streamWriter.Write("<BusCalculatedFlowPCU>" & XmlString & "</BusCalculatedFlowPCU>")
        End If

        XmlString = _BusCalculatedFlowVeh.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<BusCalculatedFlowVeh/>")
        Else
            streamWriter.Write("<BusCalculatedFlowVeh>" & XmlString & "</BusCalculatedFlowVeh>")
        End If

        XmlString = _TramCalculatedFlowPCU.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<TramCalculatedFlowPCU/>")
        Else
            streamWriter.Write("<TramCalculatedFlowPCU>" & XmlString & "</TramCalculatedFlowPCU>")
        End If

        XmlString = _TramCalculatedFlowVeh.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<TramCalculatedFlowVeh/>")
        Else
            streamWriter.Write("<TramCalculatedFlowVeh>" & XmlString & "</TramCalculatedFlowVeh>")
        End If

        XmlString = _PedestrianCalculatedFlow.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<PedestrianCalculatedFlow/>")
        Else
            streamWriter.Write("<PedestrianCalculatedFlow>" & XmlString & "</PedestrianCalculatedFlow>")
        End If

        XmlString = _NormalJourneyTime.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<NormalJourneyTime/>")
        Else
            streamWriter.Write("<NormalJourneyTime>" & XmlString & "</NormalJourneyTime>")
        End If

        XmlString = _BusJourneyTime.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<BusJourneyTime/>")
        Else
            streamWriter.Write("<BusJourneyTime>" & XmlString & "</BusJourneyTime>")
        End If

        XmlString = _TramJourneyTime.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<TramJourneyTime/>")
        Else
            streamWriter.Write("<TramJourneyTime>" & XmlString & "</TramJourneyTime>")
        End If

        XmlString = _PedestrianJourneyTime.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<PedestrianJourneyTime/>")
        Else
            streamWriter.Write("<PedestrianJourneyTime>" & XmlString & "</PedestrianJourneyTime>")
        End If


        XmlString = _NormalJourneyDist.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<NormalJourneyDist/>")
        Else
            streamWriter.Write("<NormalJourneyDist>" & XmlString & "</NormalJourneyDist>")
        End If

        ' Emitted with the lower-case d that WriteXml selects on; both spellings must change
        ' together.
        XmlString = _BusJourneydist.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<BusJourneydist/>")
        Else
            streamWriter.Write("<BusJourneydist>" & XmlString & "</BusJourneydist>")
        End If

        XmlString = _TramJourneyDist.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<TramJourneyDist/>")
        Else
            streamWriter.Write("<TramJourneyDist>" & XmlString & "</TramJourneyDist>")
        End If

        XmlString = _PedestrianJourneyDist.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<PedestrianJourneyDist/>")
        Else
            streamWriter.Write("<PedestrianJourneyDist>" & XmlString & "</PedestrianJourneyDist>")
        End If

        XmlString = _NormalCalculatedCost.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<NormalCalculatedCost/>")
        Else
            streamWriter.Write("<NormalCalculatedCost>" & XmlString & "</NormalCalculatedCost>")
        End If

        XmlString = _BusCalculatedCost.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<BusCalculatedCost/>")
        Else
            streamWriter.Write("<BusCalculatedCost>" & XmlString & "</BusCalculatedCost>")
        End If

        XmlString = _TramCalculatedCost.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<TramCalculatedCost/>")
        Else
            streamWriter.Write("<TramCalculatedCost>" & XmlString & "</TramCalculatedCost>")
        End If

        XmlString = _CalculatedTotalFlowPCU.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<CalculatedTotalFlowPCU/>")
        Else
            streamWriter.Write("<CalculatedTotalFlowPCU>" & XmlString & "</CalculatedTotalFlowPCU>")
        End If

        XmlString = _CalculatedTotalFlowVeh.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<CalculatedTotalFlowVeh/>")
        Else
            streamWriter.Write("<CalculatedTotalFlowVeh>" & XmlString & "</CalculatedTotalFlowVeh>")
        End If

        XmlString = _AvgJourneyTime.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<AvgJourneyTime/>")
        Else
            streamWriter.Write("<AvgJourneyTime>" & XmlString & "</AvgJourneyTime>")
        End If

        XmlString = _AvgJourneyDist.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<AvgJourneyDist/>")
        Else
            streamWriter.Write("<AvgJourneyDist>" & XmlString & "</AvgJourneyDist>")
        End If

        XmlString = _CalculatedTotalCost.ToXmlValue()
        If XmlString = "" Then
            streamWriter.Write("<CalculatedTotalCost/>")
        Else
            streamWriter.Write("<CalculatedTotalCost>" & XmlString & "</CalculatedTotalCost>")
        End If


        ' Ends the single line of child elements and closes the element that was opened with the
        ' TimeSegment attribute.
        streamWriter.WriteLine("</FlowsAndResults>")
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' One handler serves all 24 nodes through the Handles clause. A node left out of this list
    ''' would still hold its value, but its changes would not reach this object's listeners.
    ''' </summary>
    Private Sub modelObject_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _
        _AttTimeSegment.DataChangedEvent, _NormalCalculatedFlowPCU.DataChangedEvent, _NormalCalculatedFlowVeh.DataChangedEvent, _
        _BusCalculatedFlowPCU.DataChangedEvent, _BusCalculatedFlowVeh.DataChangedEvent, _TramCalculatedFlowPCU.DataChangedEvent, _
        _TramCalculatedFlowVeh.DataChangedEvent, _PedestrianCalculatedFlow.DataChangedEvent, _NormalJourneyTime.DataChangedEvent, _
        _BusJourneyTime.DataChangedEvent, _TramJourneyTime.DataChangedEvent, _PedestrianJourneyTime.DataChangedEvent, _
        _NormalJourneyDist.DataChangedEvent, _BusJourneydist.DataChangedEvent, _TramJourneyDist.DataChangedEvent, _
        _PedestrianJourneyDist.DataChangedEvent, _NormalCalculatedCost.DataChangedEvent, _BusCalculatedCost.DataChangedEvent, _
        _TramCalculatedCost.DataChangedEvent, _CalculatedTotalFlowPCU.DataChangedEvent, _CalculatedTotalFlowVeh.DataChangedEvent, _
        _AvgJourneyTime.DataChangedEvent, _AvgJourneyDist.DataChangedEvent, _CalculatedTotalCost.DataChangedEvent

        ' The sender stays the node that changed, not this object.
        RaiseEvent DataChangedEvent(sender, e)

    End Sub

#Region "IDisposable Implementation"
    ''' <summary>True once the instance has been disposed.</summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            ' True after either Dispose overload has run, including Dispose(False).
            Return m_DisposeHasBeenRun
        End Get
    End Property

    ''' <summary>Ensures each instance can only be disposed once.</summary>
    Private m_DisposeHasBeenRun As Boolean

    ''' <summary>Dispose Method.</summary>
    ''' <param name="disposing">True if disposing.</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes every later call a no-op, so no node is disposed twice.
        If Not Me.m_DisposeHasBeenRun Then
            ' Only a managed dispose, which the public Dispose requests, releases the nodes and
            ' the parent link; with False the object is only marked as disposed.
            If disposing Then

                _AttTimeSegment.Dispose()
                ' Setting a WithEvents field to Nothing also removes its handler. Afterwards the
                ' property returns Nothing, so WriteText, WriteXml, AddChild or Merge called on a
                ' disposed object fail with a NullReferenceException on the first node they touch.
                _AttTimeSegment = Nothing

                _NormalCalculatedFlowPCU.Dispose()
                _NormalCalculatedFlowPCU = Nothing

                _NormalCalculatedFlowVeh.Dispose()
                _NormalCalculatedFlowVeh = Nothing

                _BusCalculatedFlowPCU.Dispose()
                _BusCalculatedFlowPCU = Nothing

                _BusCalculatedFlowVeh.Dispose()
                _BusCalculatedFlowVeh = Nothing

                _TramCalculatedFlowPCU.Dispose()
                _TramCalculatedFlowPCU = Nothing

                _TramCalculatedFlowVeh.Dispose()
                _TramCalculatedFlowVeh = Nothing

                _PedestrianCalculatedFlow.Dispose()
                _PedestrianCalculatedFlow = Nothing

                _NormalJourneyTime.Dispose()
                _NormalJourneyTime = Nothing

                _BusJourneyTime.Dispose()
                _BusJourneyTime = Nothing

                _TramJourneyTime.Dispose()
                _TramJourneyTime = Nothing

                _PedestrianJourneyTime.Dispose()
                _PedestrianJourneyTime = Nothing

                _NormalJourneyDist.Dispose()
                _NormalJourneyDist = Nothing

                _BusJourneydist.Dispose()
                _BusJourneydist = Nothing

                _TramJourneyDist.Dispose()
                _TramJourneyDist = Nothing

                _PedestrianJourneyDist.Dispose()
                _PedestrianJourneyDist = Nothing

                _NormalCalculatedCost.Dispose()
                _NormalCalculatedCost = Nothing

                _BusCalculatedCost.Dispose()
                _BusCalculatedCost = Nothing

                _TramCalculatedCost.Dispose()
                _TramCalculatedCost = Nothing

                _CalculatedTotalFlowPCU.Dispose()
                _CalculatedTotalFlowPCU = Nothing

                _CalculatedTotalFlowVeh.Dispose()
                _CalculatedTotalFlowVeh = Nothing

                _AvgJourneyTime.Dispose()
                _AvgJourneyTime = Nothing

                _AvgJourneyDist.Dispose()
                _AvgJourneyDist = Nothing

                _CalculatedTotalCost.Dispose()
                _CalculatedTotalCost = Nothing


                ' The parent link is cleared last, after all 24 nodes, so Parent returns Nothing
                ' from here on.
                Me.m_Parent = Nothing

            End If
        End If
        ' Set outside both checks so that the call is recorded for either overload.
        Me.m_DisposeHasBeenRun = True
    End Sub

    ''' <summary>Dispose method.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passes True so that the nodes and the parent link are released, not just flagged.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object, since cleanup has already been
        ' done.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
#End Region ' Class: AssignmentMatrixPathsPathFlowsAndResults


End Namespace
