' Holds one controller stream in the data model as a tree node that owns its scalar fields (name,
' chosen sequence, cycle-time settings) and its composite children (phases, stages, matrices,
' offsets, optimisation, results and others). Every child is built with this object as its owner,
' and any child's DataChangedEvent is re-raised here so that changes bubble up toward the
' container. Data comes in through WriteXml, which reads a parsed XML element into the children,
' and goes out through WriteText, which streams the same element names back as XML text. Merge
' copies a stream in two steps: the cloning constructor builds an empty shape that reuses the
' source's schemas, then AddChild copies values and rebuilds the results list. Dispose tears down
' every child and clears the parent link.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports BendContracts
Imports DataTypes
Imports TransytResults
Imports SchemaModel
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

''' <summary>
''' Implements IIntersection by exposing each composite child twice: once through a private property
''' typed to the contract interface and once through a public property typed to the concrete class,
''' with both returning the same field.
''' </summary>
Public Class ControllerStream
    Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified
    Implements IIntersection


    ''' <summary>
    ''' Owning container, set in each constructor and cleared only by Dispose; after disposal Parent
    ''' returns Nothing.
    ''' </summary>
    Private _parent As ControllerStreamContainer
    ''' <summary>
    ''' Schema node for this element, either looked up under the parent's schema or copied from a
    ''' clone source; WriteText checks it before writing anything.
    ''' </summary>
    Private ReadOnly _MetaSchema As SchemaElement

    ''' <summary>
    ''' Raised only by the handler at the end of the class, which passes each child's root and
    ''' change arguments through unchanged.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As ControllerStreamContainer
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Returns the same field as Parent, widened to IModelObject for the IHierarchyNode contract.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _MetaSchema
        End Get
    End Property

    ''' <summary>
    ''' Auto-implemented flag with no logic in this class; whatever holds the stream is left to set
    ''' it.
    ''' </summary>
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection

    ''' <summary>
    ''' Declared WithEvents, so the change handler at the end of the class attaches when the
    ''' constructor assigns the field and detaches when Dispose sets it to Nothing; every WithEvents
    ''' field below behaves the same way.
    ''' </summary>
    Private WithEvents _ID As MetaUniqueID

    <CollectionItem(True, False)> _
    Public ReadOnly Property UniqueID() As MetaUniqueID Implements IUniquelyIdentified.UniqueID
        Get
            Return _ID
        End Get
    End Property

    Private WithEvents _Name As MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property Name() As MetaString Implements INamedItem.Name, IIntersection.Name
        Get
            Return _Name
        End Get
    End Property

    Private WithEvents _Description As MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property Description() As MetaString Implements IIntersection.Description
        Get
            Return _Description
        End Get
    End Property

    Private WithEvents _UseSequence As MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property UseSequence() As MetaString Implements IIntersection.UseSequence
        Get
            Return _UseSequence
        End Get
    End Property

    ''' <summary>
    ''' Uses the current UseSequence text as a key into StageSequences, with a fresh lookup on each
    ''' read. What an empty or unknown key returns depends on that collection's indexer.
    ''' </summary>
    Public ReadOnly Property UseSequenceObj() As StageSequence
        Get
            Return getStageSequenceObjByID(UseSequence.Value)
        End Get
    End Property

    Private WithEvents _CycleTimeSource As CycleTimeSetting

    <CollectionItem(True, False)> _
    Public ReadOnly Property CycleTimeSource() As CycleTimeSetting Implements IIntersection.CycleTimeSource
        Get
            Return _CycleTimeSource
        End Get
    End Property

    Private WithEvents _CycleTimeControllerStream As MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property CycleTimeControllerStream() As MetaString Implements IIntersection.CycleTimeControllerStream
        Get
            Return _CycleTimeControllerStream
        End Get
    End Property

    Private WithEvents _CycleTime As IntNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property CycleTime() As IntNode Implements IIntersection.CycleTime
        Get
            Return _CycleTime
        End Get
    End Property

    Private WithEvents _UseMinimumCycleSequence As BoolDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property UseMinimumCycleSequence() As BoolDataItem
        Get
            Return _UseMinimumCycleSequence
        End Get
    End Property

    Private WithEvents _MinimumPossibleCycleTime As IntNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property MinimumPossibleCycleTime() As IntNode
        Get
            Return _MinimumPossibleCycleTime
        End Get
    End Property

    Private WithEvents _SequenceWithShortestMinimumPossibleCycleTime As MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property SequenceWithShortestMinimumPossibleCycleTime() As MetaString
        Get
            Return _SequenceWithShortestMinimumPossibleCycleTime
        End Get
    End Property

    Private WithEvents _Properties As Properties
    ''' <summary>
    ''' Private interface-typed view of the same Properties object; the same pairing repeats for
    ''' each composite child below.
    ''' </summary>
    Private ReadOnly Property PropertiesInterface() As IControllerDetails Implements IIntersection.Properties
        Get
            Return _Properties
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Properties() As Properties
        Get
            Return _Properties
        End Get
    End Property

    Private WithEvents _Offsets As OffsetSettings
    Private ReadOnly Property OffsetsInterface() As IOffsets Implements IIntersection.Offsets
        Get
            Return _Offsets
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Offsets() As OffsetSettings
        Get
            Return _Offsets
        End Get
    End Property

    Private WithEvents _Optimisation As Optimisation
    Private ReadOnly Property OptimisationInterface() As IOptimisation Implements IIntersection.Optimisation
        Get
            Return _Optimisation
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Optimisation() As Optimisation
        Get
            Return _Optimisation
        End Get
    End Property

    Private WithEvents _Advanced As ControllerStreamAdvanced
    Private ReadOnly Property AdvancedInterface() As BendContracts.IAdvancedSettings Implements IIntersection.Advanced
        Get
            Return _Advanced
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Advanced() As ControllerStreamAdvanced
        Get
            Return _Advanced
        End Get
    End Property

    Private WithEvents _Phases As ControllerPhases
    Private ReadOnly Property PhasesInterface() As IPhases Implements IIntersection.Phases
        Get
            Return _Phases
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Phases() As ControllerPhases
        Get
            Return _Phases
        End Get
    End Property

    Private WithEvents _Delays As PhaseDelayCollection
    Private ReadOnly Property DelaysInterface() As IDelays Implements IIntersection.Delays
        Get
            Return _Delays
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Delays() As PhaseDelayCollection
        Get
            Return _Delays
        End Get
    End Property

    Private WithEvents _StageLibrary As StageLibraryCollection
    Private ReadOnly Property StageLibraryInterface() As ILibraryStages Implements IIntersection.StageLibrary
        Get
            Return _StageLibrary
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property StageLibrary() As StageLibraryCollection
        Get
            Return _StageLibrary
        End Get
    End Property

    Private WithEvents _StageSequences As StageSequenceSet
    Private ReadOnly Property StageSequencesInterface() As IStageSequences Implements IIntersection.StageSequences
        Get
            Return _StageSequences
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property StageSequences() As StageSequenceSet
        Get
            Return _StageSequences
        End Get
    End Property

    Private WithEvents _Stages As StageGroup
    Private ReadOnly Property StagesInterface() As IStages Implements IIntersection.Stages
        Get
            Return _Stages
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Stages() As StageGroup
        Get
            Return _Stages
        End Get
    End Property

    Private WithEvents _IntergreenMatrix As IgPhaseRecord
    Private ReadOnly Property IntergreenMatrixInterface() As IIntergreenMatrix Implements IIntersection.IntergreenMatrix
        Get
            Return _IntergreenMatrix
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property IntergreenMatrix() As IgPhaseRecord
        Get
            Return _IntergreenMatrix
        End Get
    End Property

    Private WithEvents _InterstageMatrix As InterstageMatrixTable
    Private ReadOnly Property InterstageMatrixInterface() As IInterstageMatrix Implements IIntersection.InterstageMatrix
        Get
            Return _InterstageMatrix
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property InterstageMatrix() As InterstageMatrixTable
        Get
            Return _InterstageMatrix
        End Get
    End Property

    Private WithEvents _Netcon As NetconTable
    Private ReadOnly Property NetconInterface() As INetcon Implements IIntersection.Netcon
        Get
            Return _Netcon
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Netcon() As NetconTable
        Get
            Return _Netcon
        End Get
    End Property

    Private WithEvents _TimingWheel As TimingWheelData
    Private ReadOnly Property TimingWheelInterface() As ITimingWheel Implements IIntersection.TimingWheel
        Get
            Return _TimingWheel
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property TimingWheel() As TimingWheelData
        Get
            Return _TimingWheel
        End Get
    End Property

    ''' <summary>
    ''' The only list-valued child; AddChild and WriteXml replace its entries wholesale rather than
    ''' merging them.
    ''' </summary>
    Private WithEvents _Resultss As TimeSegmentCollection(Of ControllerStreamResults)
    ''' <summary>
    ''' Hands the results list to IIntersection as ISchemaEnumerable(Of IResult), so
    ''' TimeSegmentCollection must be assignable to that type.
    ''' </summary>
    Private ReadOnly Property ResultsInterface() As ISchemaEnumerable(Of IResult) Implements IIntersection.Results
        Get
            Return _Resultss
        End Get
    End Property

    ''' <summary>
    ''' The only member marked CollectionItem(True, True) rather than (True, False), and also the
    ''' only one holding a list instead of a single object.
    ''' </summary>
    <CollectionItem(True, True)> _
    Public ReadOnly Property Resultss() As ITimeSegmentList(Of ControllerStreamResults)
        Get
            Return _Resultss
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IIntersection.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

    Private WithEvents _ResultSetDataGroup As ResultSetField

    <CollectionItem(True, False)> _
    Public ReadOnly Property ResultSetDataGroup() As ResultSetField Implements IIntersection.ResultSetDataGroup
        Get
            Return _ResultSetDataGroup
        End Get
    End Property

#Region "Constructors"

    ''' <summary>
    ''' Shorthand that always asks for defaults, so the new stream starts with one results entry and
    ''' initialised scalar fields.
    ''' </summary>
    Public Sub New(ByVal parentIn As ControllerStreamContainer)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Constructor for a controller stream object
    ''' </summary>
    Public Sub New(ByVal parentIn As ControllerStreamContainer, ByVal SetDefaults As Boolean)
        ' Parent and schema are assigned before any child is created, so a child that is handed Me
        ' and reads them during its own construction finds them already set. A Nothing parentIn
        ' throws on the next line, because its Schema is read at once.
        _parent = parentIn
        ' Each scalar child below is then bound by its own element name, and these names must
        ' match the ones WriteXml searches for and WriteText emits, or values will not round-trip.
        _MetaSchema = _parent.Schema.Children("ControllerStream")
        _ID = New MetaUniqueID(Me, "ID")
        _Name = New MetaString(Me, "Name")
        _Description = New MetaString(Me, "Description")
        _UseSequence = New MetaString(Me, "UseSequence")
        _CycleTimeSource = New CycleTimeSetting(Me, "CycleTimeSource")
        _CycleTimeControllerStream = New MetaString(Me, "CycleTimeControllerStream")
        _CycleTime = New IntNode(Me, "CycleTime")
        _UseMinimumCycleSequence = New BoolDataItem(Me, "UseMinimumCycleSequence")
        _MinimumPossibleCycleTime = New IntNode(Me, "MinimumPossibleCycleTime")
        _SequenceWithShortestMinimumPossibleCycleTime = New MetaString(Me, "SequenceWithShortestMinimumPossibleCycleTime")
        ' Composite children receive the SetDefaults flag and decide their own defaults; only the
        ' scalar fields and the results list are defaulted in this constructor.
        _Properties = New Properties(Me, SetDefaults)
        _Offsets = New OffsetSettings(Me, SetDefaults)
        _Optimisation = New Optimisation(Me, SetDefaults)
        _Advanced = New ControllerStreamAdvanced(Me, SetDefaults)
        _Phases = New ControllerPhases(Me, SetDefaults)
        _Delays = New PhaseDelayCollection(Me, SetDefaults)
        _StageLibrary = New StageLibraryCollection(Me, SetDefaults)
        _StageSequences = New StageSequenceSet(Me, SetDefaults)
        _Stages = New StageGroup(Me, SetDefaults)
        _IntergreenMatrix = New IgPhaseRecord(Me, SetDefaults)
        _InterstageMatrix = New InterstageMatrixTable(Me, SetDefaults)
        _Netcon = New NetconTable(Me, SetDefaults)
        _TimingWheel = New TimingWheelData(Me, SetDefaults)
        ' The results list always starts empty; only the SetDefaults branch below seeds it.
        _Resultss = New TimeSegmentCollection(Of ControllerStreamResults)(Me, "Results")
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
        _ResultSetDataGroup = New ResultSetField(Me, "ResultSetDataGroup")
        ' With True the stream gets exactly one results entry and its ten scalar fields are
        ' initialised; with False they stay as constructed. AnalysisSetDataGroup and
        ' ResultSetDataGroup are not initialised in either case.
        If SetDefaults Then
            _Resultss.Add(New ControllerStreamResults(Me, SetDefaults))
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseSequence)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTimeSource)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTimeControllerStream)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseMinimumCycleSequence)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MinimumPossibleCycleTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_SequenceWithShortestMinimumPossibleCycleTime)
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty copy of itemToClone's shape. Scalar fields are bound to the source fields'
    ''' schema objects but given no values, composites are passed their source counterpart through
    ''' their own two-argument constructors, and the results list stays empty. Merge follows this
    ''' with AddChild to copy the values.
    ''' </summary>
    Public Sub New(ByVal parentIn As ControllerStreamContainer, ByVal itemToClone As ControllerStream)
        _parent = parentIn
        ' Reuses the source's schema rather than looking it up under parentIn, so the copy keeps
        ' the same schema node even when placed under another container.
        _MetaSchema = itemToClone.Schema
        _ID = New MetaUniqueID(Me, itemToClone._ID.Schema)
        _Name = New MetaString(Me, itemToClone._Name.Schema)
        _Description = New MetaString(Me, itemToClone._Description.Schema)
        _UseSequence = New MetaString(Me, itemToClone._UseSequence.Schema)
        _CycleTimeSource = New CycleTimeSetting(Me, itemToClone._CycleTimeSource.Schema)
        _CycleTimeControllerStream = New MetaString(Me, itemToClone._CycleTimeControllerStream.Schema)
        _CycleTime = New IntNode(Me, itemToClone._CycleTime.Schema)
        _UseMinimumCycleSequence = New BoolDataItem(Me, itemToClone._UseMinimumCycleSequence.Schema)
        _MinimumPossibleCycleTime = New IntNode(Me, itemToClone._MinimumPossibleCycleTime.Schema)
        _SequenceWithShortestMinimumPossibleCycleTime = New MetaString(Me, itemToClone._SequenceWithShortestMinimumPossibleCycleTime.Schema)
        _Properties = New Properties(Me, itemToClone._Properties)
        _Offsets = New OffsetSettings(Me, itemToClone._Offsets)
        _Optimisation = New Optimisation(Me, itemToClone._Optimisation)
        _Advanced = New ControllerStreamAdvanced(Me, itemToClone._Advanced)
        _Phases = New ControllerPhases(Me, itemToClone._Phases)
        _Delays = New PhaseDelayCollection(Me, itemToClone._Delays)
        _StageLibrary = New StageLibraryCollection(Me, itemToClone._StageLibrary)
        _StageSequences = New StageSequenceSet(Me, itemToClone._StageSequences)
        _Stages = New StageGroup(Me, itemToClone._Stages)
        _IntergreenMatrix = New IgPhaseRecord(Me, itemToClone._IntergreenMatrix)
        _InterstageMatrix = New InterstageMatrixTable(Me, itemToClone._InterstageMatrix)
        _Netcon = New NetconTable(Me, itemToClone._Netcon)
        _TimingWheel = New TimingWheelData(Me, itemToClone._TimingWheel)
        ' Only the schema is taken from the source list; its entries are copied later by AddChild.
        _Resultss = New TimeSegmentCollection(Of ControllerStreamResults)(Me, itemToClone._Resultss.Schema)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _ResultSetDataGroup = New ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
    End Sub

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set at the end of Dispose(Boolean) whatever the disposing argument, and never reset.
    ''' </summary>
    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' The guard makes repeated calls do nothing. Each child is disposed and then set to Nothing,
    ''' which also unhooks its change handler through WithEvents. After this the public properties
    ''' return Nothing, so callers must check IsDisposed before using them.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._IsDisposed Then
            If disposing Then
                Me._ID.Dispose()
                Me._ID = Nothing
                Me._Name.Dispose()
                Me._Name = Nothing
                Me._Description.Dispose()
                Me._Description = Nothing
                Me._UseSequence.Dispose()
                Me._UseSequence = Nothing
                Me._CycleTimeSource.Dispose()
                Me._CycleTimeSource = Nothing
                Me._CycleTimeControllerStream.Dispose()
                Me._CycleTimeControllerStream = Nothing
                Me._CycleTime.Dispose()
                Me._CycleTime = Nothing
                Me._UseMinimumCycleSequence.Dispose()
                Me._UseMinimumCycleSequence = Nothing
                Me._MinimumPossibleCycleTime.Dispose()
                Me._MinimumPossibleCycleTime = Nothing
                Me._SequenceWithShortestMinimumPossibleCycleTime.Dispose()
                Me._SequenceWithShortestMinimumPossibleCycleTime = Nothing
                Me._Properties.Dispose()
                Me._Properties = Nothing
                Me._Offsets.Dispose()
                Me._Offsets = Nothing
                Me._Optimisation.Dispose()
                Me._Optimisation = Nothing
                Me._Advanced.Dispose()
                Me._Advanced = Nothing
                Me._Phases.Dispose()
                Me._Phases = Nothing
                Me._Delays.Dispose()
                Me._Delays = Nothing
                Me._StageLibrary.Dispose()
                Me._StageLibrary = Nothing
                Me._StageSequences.Dispose()
                Me._StageSequences = Nothing
                Me._Stages.Dispose()
                Me._Stages = Nothing
                Me._IntergreenMatrix.Dispose()
                Me._IntergreenMatrix = Nothing
                Me._InterstageMatrix.Dispose()
                Me._InterstageMatrix = Nothing
                Me._Netcon.Dispose()
                Me._Netcon = Nothing
                Me._TimingWheel.Dispose()
                Me._TimingWheel = Nothing
                ' Results entries are disposed one by one, then the list is emptied and released;
                ' the list object itself gets no Dispose call here.
                For Each item As ControllerStreamResults In Me._Resultss
                    item.Dispose()
                Next
                Me._Resultss.Clear()
                Me._Resultss = Nothing
                Me._AnalysisSetDataGroup.Dispose()
                Me._AnalysisSetDataGroup = Nothing
                Me._ResultSetDataGroup.Dispose()
                Me._ResultSetDataGroup = Nothing
                ' Dropping the parent breaks the link back up the tree, so Parent returns Nothing
                ' from now on.
                Me._parent = Nothing
            End If
        End If
        ' Because this sits outside the disposing branch, a first call with False marks the stream
        ' disposed and a later call with True then skips all child cleanup.
        Me._IsDisposed = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose ' - disposes all objects in the data model
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Returns a new, detached stream under the given parent: the cloning constructor builds the
    ''' structure with this stream's schemas, then AddChild(Me) copies every value into it. If
    ''' parent is not a ControllerStreamContainer, DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim item As New ControllerStream(DirectCast(parent, ControllerStreamContainer), Me)
        item.AddChild(Me)
        Return item
    End Function

    ''' <summary>
    ''' Copies state from the argument into this stream, whatever the method name suggests. Scalar
    ''' fields go through CopyFrom and composite children through their own AddChild, so the copy
    ''' recurses down the tree. The argument must be a ControllerStream, or DirectCast throws.
    ''' </summary>
    Public Sub AddChild(ByVal itemToBecomeClone As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim item As ControllerStream = DirectCast(itemToBecomeClone, ControllerStream)

        Me._ID.CopyFrom(item._ID)
        Me._Name.CopyFrom(item._Name)
        Me._Description.CopyFrom(item._Description)
        Me._UseSequence.CopyFrom(item._UseSequence)
        Me._CycleTimeSource.CopyFrom(item._CycleTimeSource)
        Me._CycleTimeControllerStream.CopyFrom(item._CycleTimeControllerStream)
        Me._CycleTime.CopyFrom(item._CycleTime)
        Me._UseMinimumCycleSequence.CopyFrom(item._UseMinimumCycleSequence)
        Me._MinimumPossibleCycleTime.CopyFrom(item._MinimumPossibleCycleTime)
        Me._SequenceWithShortestMinimumPossibleCycleTime.CopyFrom(item._SequenceWithShortestMinimumPossibleCycleTime)
        Me._Properties.AddChild(item._Properties)
        Me._Offsets.AddChild(item._Offsets)
        Me._Optimisation.AddChild(item._Optimisation)
        Me._Advanced.AddChild(item._Advanced)
        Me._Phases.AddChild(item._Phases)
        Me._Delays.AddChild(item._Delays)
        Me._StageLibrary.AddChild(item._StageLibrary)
        Me._StageSequences.AddChild(item._StageSequences)
        Me._Stages.AddChild(item._Stages)
        Me._IntergreenMatrix.AddChild(item._IntergreenMatrix)
        Me._InterstageMatrix.AddChild(item._InterstageMatrix)
        Me._Netcon.AddChild(item._Netcon)
        Me._TimingWheel.AddChild(item._TimingWheel)
        ' Results are replaced, not combined: the list is emptied, then each source entry is
        ' merged with this stream as its new parent. A source with three entries therefore leaves
        ' exactly three here, whatever was present before.
        Me._Resultss.Clear()
        For Each listItem As ControllerStreamResults In item._Resultss
            Me._Resultss.Add(DirectCast(listItem.Merge(Me), ControllerStreamResults))
        Next
        Me._AnalysisSetDataGroup.AddChild(item._AnalysisSetDataGroup)
        Me._ResultSetDataGroup.AddChild(item._ResultSetDataGroup)
    End Sub


    ''' <summary>
    ''' Loads this stream from a parsed XML element, whatever the method name suggests. Each child
    ''' element is looked up by name; when one is missing its field keeps its current value, so
    ''' loading a partial element over a defaulted stream keeps the defaults for the absent fields.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim childNode As XmlNode
        ' SelectSingleNode treats the name as an XPath, so only a direct child element named ID
        ' matches, and if several exist the first one wins.
        childNode = xmlNode.SelectSingleNode("ID")
        If childNode IsNot Nothing Then
            Me._ID.ReadXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Name")
        If childNode IsNot Nothing Then
            Me._Name.ReadXml(childNode)
        End If


        childNode = xmlNode.SelectSingleNode("Description")
        If childNode IsNot Nothing Then
            Me._Description.ReadXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("UseSequence")
        If childNode IsNot Nothing Then
            Me._UseSequence.ReadXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("CycleTimeSource")
        If childNode IsNot Nothing Then
            ' CycleTimeSource, CycleTime and MinimumPossibleCycleTime load through LoadFromXml
            ' rather than ReadXml; WriteText pairs them with SaveToXml.
            Me._CycleTimeSource.LoadFromXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("CycleTimeControllerStream")
        If childNode IsNot Nothing Then
            Me._CycleTimeControllerStream.ReadXml(childNode)
        End If


        childNode = xmlNode.SelectSingleNode("CycleTime")
        If childNode IsNot Nothing Then
            Me._CycleTime.LoadFromXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("UseMinimumCycleSequence")
        If childNode IsNot Nothing Then
            Me._UseMinimumCycleSequence.ReadXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("MinimumPossibleCycleTime")
        If childNode IsNot Nothing Then
            Me._MinimumPossibleCycleTime.LoadFromXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("SequenceWithShortestMinimumPossibleCycleTime")
        If childNode IsNot Nothing Then
            Me._SequenceWithShortestMinimumPossibleCycleTime.ReadXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Properties")
        If childNode IsNot Nothing Then
            ' Composite children are handed their own element and load it through their WriteXml
            ' method.
            Me._Properties.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Offsets")
        If childNode IsNot Nothing Then
            Me._Offsets.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Optimisation")
        If childNode IsNot Nothing Then
            Me._Optimisation.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Advanced")
        If childNode IsNot Nothing Then
            Me._Advanced.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Phases")
        If childNode IsNot Nothing Then
            Me._Phases.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Delays")
        If childNode IsNot Nothing Then
            Me._Delays.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("StageLibrary")
        If childNode IsNot Nothing Then
            Me._StageLibrary.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("StageSequences")
        If childNode IsNot Nothing Then
            Me._StageSequences.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Stages")
        If childNode IsNot Nothing Then
            Me._Stages.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("IntergreenMatrix")
        If childNode IsNot Nothing Then
            Me._IntergreenMatrix.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("InterstageMatrix")
        If childNode IsNot Nothing Then
            Me._InterstageMatrix.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("Netcon")
        If childNode IsNot Nothing Then
            Me._Netcon.WriteXml(childNode)
        End If

        childNode = xmlNode.SelectSingleNode("TimingWheel")
        If childNode IsNot Nothing Then
            Me._TimingWheel.WriteXml(childNode)
        End If


        ' Results are always rebuilt. The list is cleared even when the element has no Results
        ' children, so loading such an element leaves it empty and discards any default entry.
        Me._Resultss.Clear()

        ' SelectNodes returns every direct Results child in document order, and each becomes a new
        ' entry built without defaults so that its contents come only from the XML; two Results
        ' elements give two entries in the same order.
        For Each childNode3 As XmlNode In xmlNode.SelectNodes("Results")
            Dim itemToAdd As New ControllerStreamResults(Me, False)
            itemToAdd.WriteXml(childNode3)
            Me._Resultss.Add(itemToAdd)
        Next

        childNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If childNode IsNot Nothing Then
            Me._AnalysisSetDataGroup.ReadXml(childNode)
        End If


        childNode = xmlNode.SelectSingleNode("ResultSetDataGroup")
        If childNode IsNot Nothing Then
            Me._ResultSetDataGroup.ReadXml(childNode)
        End If
    End Sub

    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the permission check on this schema fails, nothing is written at all, not even the
        ' enclosing tags.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _MetaSchema) Then
            ' Only the enclosing tags use WriteLine; the scalar fields use Write, so they run
            ' together on one line.
            streamWriter.WriteLine("<ControllerStream>")

            ' Every scalar field follows the same rule: an empty text value is written as a
            ' self-closing tag such as <ID/>, and any other value is wrapped in an opening and
            ' closing tag. The text is joined in exactly as returned, with no further escaping in
            ' this method.
            Dim SavingValue As String = Me._ID.GetXmlText()
            If SavingValue = "" Then
                streamWriter.Write("<ID/>")
            Else
                streamWriter.Write("<ID>" & SavingValue & "</ID>")
            End If

            SavingValue = Me._Name.GetXmlText()
            If SavingValue = "" Then
                streamWriter.Write("<Name/>")
            Else
                streamWriter.Write("<Name>" & SavingValue & "</Name>")
            End If


            SavingValue = Me._Description.GetXmlText()
            If SavingValue = "" Then
                streamWriter.Write("<Description/>")
            Else
                streamWriter.Write("<Description>" & SavingValue & "</Description>")
            End If

            SavingValue = Me._UseSequence.GetXmlText()
            If SavingValue = "" Then
                streamWriter.Write("<UseSequence/>")
            Else
                streamWriter.Write("<UseSequence>" & SavingValue & "</UseSequence>")
            End If

            ' CycleTimeSource, CycleTime and MinimumPossibleCycleTime use SaveToXml, and
            ' UseMinimumCycleSequence uses its WriteXml function; these match the loaders WriteXml
            ' calls for the same fields.
            SavingValue = Me._CycleTimeSource.SaveToXml()
            If SavingValue = "" Then
                streamWriter.Write("<CycleTimeSource/>")
            Else
                streamWriter.Write("<CycleTimeSource>" & SavingValue & "</CycleTimeSource>")
            End If

            SavingValue = Me._CycleTimeControllerStream.GetXmlText()
            If SavingValue = "" Then
                streamWriter.Write("<CycleTimeControllerStream/>")
            Else
                streamWriter.Write("<CycleTimeControllerStream>" & SavingValue & "</CycleTimeControllerStream>")
            End If

            SavingValue = Me._CycleTime.SaveToXml()
            If SavingValue = "" Then
                streamWriter.Write("<CycleTime/>")
            Else
                streamWriter.Write("<CycleTime>" & SavingValue & "</CycleTime>")
            End If

            SavingValue = Me._UseMinimumCycleSequence.WriteXml()
            If SavingValue = "" Then
                streamWriter.Write("<UseMinimumCycleSequence/>")
            Else
                streamWriter.Write("<UseMinimumCycleSequence>" & SavingValue & "</UseMinimumCycleSequence>")
            End If

            SavingValue = Me._MinimumPossibleCycleTime.SaveToXml()
            If SavingValue = "" Then
                streamWriter.Write("<MinimumPossibleCycleTime/>")
            Else
                streamWriter.Write("<MinimumPossibleCycleTime>" & SavingValue & "</MinimumPossibleCycleTime>")
            End If

            SavingValue = Me._SequenceWithShortestMinimumPossibleCycleTime.GetXmlText()
            If SavingValue = "" Then
                streamWriter.Write("<SequenceWithShortestMinimumPossibleCycleTime/>")
            Else
                streamWriter.Write("<SequenceWithShortestMinimumPossibleCycleTime>" & SavingValue & "</SequenceWithShortestMinimumPossibleCycleTime>")
            End If

            ' Composite children write their own tags in a fixed order. The results come after
            ' TimingWheel and before the two data-group fields, which matches the order WriteXml
            ' reads them in.
            Me._Properties.WriteText(streamWriter)
            Me._Offsets.WriteText(streamWriter)
            Me._Optimisation.WriteText(streamWriter)
            Me._Advanced.WriteText(streamWriter)
            Me._Phases.WriteText(streamWriter)
            Me._Delays.WriteText(streamWriter)
            Me._StageLibrary.WriteText(streamWriter)
            Me._StageSequences.WriteText(streamWriter)
            Me._Stages.WriteText(streamWriter)
            Me._IntergreenMatrix.WriteText(streamWriter)
            Me._InterstageMatrix.WriteText(streamWriter)
            Me._Netcon.WriteText(streamWriter)
            Me._TimingWheel.WriteText(streamWriter)

            ' An empty results list writes no Results element at all, and reading that output back
            ' through WriteXml again gives an empty list.
            For Each item As ControllerStreamResults In Me._Resultss
                item.WriteText(streamWriter)
            Next

            SavingValue = Me._AnalysisSetDataGroup.GetXmlText()
            If SavingValue = "" Then
                streamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter.Write("<AnalysisSetDataGroup>" & SavingValue & "</AnalysisSetDataGroup>")
            End If

            SavingValue = Me._ResultSetDataGroup.GetXmlText()
            If SavingValue = "" Then
                streamWriter.Write("<ResultSetDataGroup/>")
            Else
                streamWriter.Write("<ResultSetDataGroup>" & SavingValue & "</ResultSetDataGroup>")
            End If

            streamWriter.WriteLine("</ControllerStream>")
        End If
    End Sub

    ''' <summary>
    ''' Declared as a parameterised property rather than a function; the id goes straight to the
    ''' StageSequences indexer, which decides what a missing key does.
    ''' </summary>
    Public ReadOnly Property getStageSequenceObjByID(id As String) As StageSequence
        Get
            Return StageSequences.StageSequences(id)
        End Get
    End Property


    ''' <summary>
    ''' Marked Default, so indexing the stream itself, as in stream(phaseID), returns that phase
    ''' from Phases.
    ''' </summary>
    Default Public ReadOnly Property getPhaseObj(signalPhaseID As String) As SignalPhase
        Get
            Return Phases.Phases(signalPhaseID)
        End Get
    End Property

    ''' <summary>
    ''' Looks up by stage ID in the stage library, not in the resultant stages used by
    ''' getResultantStageObjByIndex.
    ''' </summary>
    Public ReadOnly Property getLibraryStageObjByID(stageID As String) As LibraryStage
        Get
            Return StageLibrary.LibraryStages(stageID)
        End Get
    End Property

    ''' <summary>
    ''' Looks up by position, not by ID, in the resultant stages collection.
    ''' </summary>
    Public ReadOnly Property getResultantStageObjByIndex(index As Integer) As ResultantStage
        Get
            Return Stages.Stages(index)
        End Get
    End Property

    ''' <summary>
    ''' Looks up a delay by position in the delay collection.
    ''' </summary>
    Public ReadOnly Property getDelayObjByIndex(index As Integer) As PhaseDelay
        Get
            Return Delays.Delays(index)
        End Get
    End Property

    ''' <summary>
    ''' Flattens the green periods of all phases into one new array, phase by phase in collection
    ''' order. For example, phases holding one and three periods give a four-element array with the
    ''' first phase's period first. Each read builds a fresh array, so the result reflects which
    ''' periods exist at that moment.
    ''' </summary>
    Public ReadOnly Property getGreenPeriodsObj() As ICollection(Of GreenPeriod)
        Get
            Return (From signalPhaseObj In Phases.Phases
                    From greenPeriodObj In signalPhaseObj.GreenPeriods.GreenPeriods
                    Select greenPeriodObj).ToArray
        End Get
    End Property

    ''' <summary>
    ''' Keeps only the resultant stages whose IsBaseStage value is True, in their original order.
    ''' For example, five stages of which two are base stages give a two-element array, and when
    ''' none qualify the array is empty.
    ''' </summary>
    Public ReadOnly Property getBaseStagesObj() As ICollection(Of ResultantStage)
        Get
            Return (From resultantStageObj In Stages.Stages
                    Select resultantStageObj Where resultantStageObj.IsBaseStage.Value).ToArray
        End Get
    End Property

    ''' <summary>
    ''' Indexes the results list by position; after default construction, position 0 is the single
    ''' seeded entry.
    ''' </summary>
    Public ReadOnly Property getResultObj(index As Integer) As ControllerStreamResults
        Get
            Return Resultss(index)
        End Get
    End Property


    ''' <summary>
    ''' One handler serves every child's change event and forwards Root and the change arguments
    ''' unchanged, so listeners on this stream see changes from any depth below it. Because the
    ''' fields are WithEvents, assigning a new child hooks it automatically and setting a field to
    ''' Nothing unhooks it.
    ''' </summary>
    Private Sub _metaversion_Changed(ByVal Root As IHierarchyNode, ByVal changedMethods As IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _UseSequence.DataChangedEvent, _CycleTimeSource.DataChangedEvent, _CycleTimeControllerStream.DataChangedEvent, _CycleTime.DataChangedEvent, _UseMinimumCycleSequence.DataChangedEvent, _MinimumPossibleCycleTime.DataChangedEvent, _SequenceWithShortestMinimumPossibleCycleTime.DataChangedEvent, _Properties.DataChangedEvent, _Offsets.DataChangedEvent, _Optimisation.DataChangedEvent, _Advanced.DataChangedEvent, _Phases.DataChangedEvent, _Delays.DataChangedEvent, _StageLibrary.DataChangedEvent, _StageSequences.DataChangedEvent, _Stages.DataChangedEvent, _IntergreenMatrix.DataChangedEvent, _InterstageMatrix.DataChangedEvent, _Netcon.DataChangedEvent, _TimingWheel.DataChangedEvent, _Resultss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(Root, changedMethods)
    End Sub

End Class

End Namespace
