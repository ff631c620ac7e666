Imports System.Xml
Imports System.IO

Imports TRANSYTDataModel.TRANSYTData
Imports DataTypes

Namespace TransytResults
''' <summary>
''' Calculated results for one stream, held as seventeen data items, each bound to a schema element
''' under the parent's "FlowsAndSignals" schema. This object owns its items: it creates them in its
''' constructors and disposes them in Dispose. Values move between instances only through the Merge
''' and AddChild pair.
''' </summary>
Public Class TramFlowsAndSignals
    Implements Core.IModelObject, _
               Core.IHierarchyNode, _
               IResultsFlowsAndSignals, _
               IDisposable

    ''' <summary>
    ''' Raised by OnItemDataChanged whenever any of the seventeen items raises its own
    ''' DataChangedEvent. The sender passed on is the item that changed, not this object.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements _
                                     Core.IHierarchyNode.DataChangedEvent

    '## Entity Logic Start [_Header_il]
    Private m_Parent As TramResults
    ''' <summary>
    ''' Returns Nothing after Dispose has run with disposing True.
    ''' </summary>
    Public ReadOnly Property Parent() As TramResults
        Get
            Return m_Parent
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent through IHierarchyNode, typed as IModelObject; like Parent, it
    ''' returns Nothing once the object has been disposed.
    ''' </summary>
    Private ReadOnly Property HierarchyParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    ' Provides access to the properties of the Schema object associated 
    ' with this object. Each item in the Data Model that has user defined 
    ' properties is represented by an instance of the SchemaModel.SchemaElement class.
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Set once in a constructor and never changed; a clone shares the same schema element as its
    ''' source.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property
    '## Entity Logic End

    ' Provides access to the properties of the Schema object associated 
    ' with the property CalculatedFlowEnteringLTS
    ' Current flow entering (pcu/h)
    '## Data Class Start [Property_il CalculatedFlowEnteringLTS]
    ' Provides access to the properties of the Schema object associated 
    ' with the property CalculatedFlowEnteringLTS
    ' Current flow entering (pcu/h)
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedFlowEnteringLTS() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property
    '## Data Class End [Property_il CalculatedFlowEnteringLTS]

    ' Provides access to the properties of the Schema object associated 
    ' with the property CalculatedFlowOutOfLTS
    ' Current flow leaving (pcu/h)
    '## Data Class Start [Property_il CalculatedFlowOutOfLTS]
    ' Provides access to the properties of the Schema object associated 
    ' with the property CalculatedFlowOutOfLTS
    ' Current flow leaving (pcu/h)
    Private WithEvents _CalculatedFlowOutOfLTS As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedFlowOutOfLTS() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
        Get
            Return _CalculatedFlowOutOfLTS
        End Get
    End Property
    '## Data Class End [Property_il CalculatedFlowOutOfLTS]

    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDiscrepancy
    ' Discrepancy between inbound and outbound flows (pcu/h)
    '## Data Class Start [Property_il FlowDiscrepancy]
    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDiscrepancy
    ' Discrepancy between inbound and outbound flows (pcu/h)
    Private WithEvents _FlowDiscrepancy As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlowDiscrepancy() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDiscrepancy
        Get
            Return _FlowDiscrepancy
        End Get
    End Property
    '## Data Class End [Property_il FlowDiscrepancy]

    ' Provides access to the properties of the Schema object associated 
    ' with the property AdjustedFlowWarning
    ' Warning that discrepancies between inbound and outbound flows exceeds threshold defined by FLOW_DISCREPANCY_MULT_FACTOR and FLOW_DISCREPANCY_ADDN_FACTOR
    '## Data Class Start [Property_il AdjustedFlowWarning]
    ' Provides access to the properties of the Schema object associated 
    ' with the property AdjustedFlowWarning
    ' Warning that discrepancies between inbound and outbound flows exceeds threshold defined by FLOW_DISCREPANCY_MULT_FACTOR and FLOW_DISCREPANCY_ADDN_FACTOR
    Private WithEvents _AdjustedFlowWarning As BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AdjustedFlowWarning() _
           As BoolDataItem Implements IResultsFlowsAndSignals.AdjustedFlowWarning
        Get
            Return _AdjustedFlowWarning
        End Get
    End Property
    '## Data Class End [Property_il AdjustedFlowWarning]

    ' Provides access to the properties of the Schema object associated 
    ' with the property CalculatedSatFlow
    ' Calculated saturation flow (pcu/hg)
    '## Data Class Start [Property_il CalculatedSatFlow]
    ' Provides access to the properties of the Schema object associated 
    ' with the property CalculatedSatFlow
    ' Calculated saturation flow (pcu/hg)
    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedSatFlow() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property
    '## Data Class End [Property_il CalculatedSatFlow]

    ' Provides access to the properties of the Schema object associated 
    ' with the property CalculatedCapacity
    ' Calculated capacity of traffic lane group (pcu/h)
    '## Data Class Start [Property_il CalculatedCapacity]
    ' Provides access to the properties of the Schema object associated 
    ' with the property CalculatedCapacity
    ' Calculated capacity of traffic lane group (pcu/h)
    Private WithEvents _CalculatedCapacity As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedCapacity() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property
    '## Data Class End [Property_il CalculatedCapacity]

    ' Provides access to the properties of the Schema object associated 
    ' with the property DegreeOfSaturation
    ' Degree of saturation (%)
    '## Data Class Start [Property_il DegreeOfSaturation]
    ' Provides access to the properties of the Schema object associated 
    ' with the property DegreeOfSaturation
    ' Degree of saturation (%)
    Private WithEvents _DegreeOfSaturation As DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DegreeOfSaturation() _
           As DoubleField Implements IResultsFlowsAndSignals.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property
    '## Data Class End [Property_il DegreeOfSaturation]

    ' Provides access to the properties of the Schema object associated 
    ' with the property DOSThresholdExceeded
    ' Warning of excess degree of saturation
    '## Data Class Start [Property_il DOSThresholdExceeded]
    ' Provides access to the properties of the Schema object associated 
    ' with the property DOSThresholdExceeded
    ' Warning of excess degree of saturation
    Private WithEvents _DOSThresholdExceeded As BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DOSThresholdExceeded() _
           As BoolDataItem Implements IResultsFlowsAndSignals.DOSThresholdExceeded
        Get
            Return _DOSThresholdExceeded
        End Get
    End Property
    '## Data Class End [Property_il DOSThresholdExceeded]

    ' Provides access to the properties of the Schema object associated 
    ' with the property PracticalReserveCapacity
    ' Practical reserve capacity (%)
    '## Data Class Start [Property_il PracticalReserveCapacity]
    ' Provides access to the properties of the Schema object associated 
    ' with the property PracticalReserveCapacity
    ' Practical reserve capacity (%)
    Private WithEvents _PracticalReserveCapacity As DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property PracticalReserveCapacity() _
           As DoubleField Implements IResultsFlowsAndSignals.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property
    '## Data Class End [Property_il PracticalReserveCapacity]

    ' Provides access to the properties of the Schema object associated 
    ' with the property MeanModulusOfError
    ' Mean modulus of (flow - demand) statistic
    '## Data Class Start [Property_il MeanModulusOfError]
    ' Provides access to the properties of the Schema object associated 
    ' with the property MeanModulusOfError
    ' Mean modulus of (flow - demand) statistic
    Private WithEvents _MeanModulusOfError As DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MeanModulusOfError() _
           As DoubleField Implements IResultsFlowsAndSignals.MeanModulusOfError
        Get
            Return _MeanModulusOfError
        End Get
    End Property
    '## Data Class End [Property_il MeanModulusOfError]

    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowOnRed
    ' Flow arriving during red aspects (pcu/h)
    '## Data Class Start [Property_il FlowOnRed]
    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowOnRed
    ' Flow arriving during red aspects (pcu/h)
    Private WithEvents _FlowOnRed As ScalarNode
    ''' <summary>
    ''' Unlike the other flow items, this one is a ScalarNode rather than a FlowPcuNode. It is still
    ''' read with LoadFromXml and written with ToXmlValue.
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlowOnRed() _
           As ScalarNode Implements IResultsFlowsAndSignals.FlowOnRed
        Get
            Return _FlowOnRed
        End Get
    End Property
    '## Data Class End [Property_il FlowOnRed]

    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDuringGreen
    ' Traffic flow through during green phase (pcu/h)
    '## Data Class Start [Property_il FlowDuringGreen]
    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDuringGreen
    ' Traffic flow through during green phase (pcu/h)
    Private WithEvents _FlowDuringGreen As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlowDuringGreen() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGreen
        Get
            Return _FlowDuringGreen
        End Get
    End Property
    '## Data Class End [Property_il FlowDuringGreen]

    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDuringAfterGreen
    ' Traffic flow through during amber phrase to end of interstage (pcu/h)
    '## Data Class Start [Property_il FlowDuringAfterGreen]
    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDuringAfterGreen
    ' Traffic flow through during amber phrase to end of interstage (pcu/h)
    Private WithEvents _FlowDuringAfterGreen As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlowDuringAfterGreen() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringAfterGreen
        Get
            Return _FlowDuringAfterGreen
        End Get
    End Property
    '## Data Class End [Property_il FlowDuringAfterGreen]

    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDuringGapAccepting
    ' Traffic flow through during the gap accepting only part of green phase (pcu/h)
    '## Data Class Start [Property_il FlowDuringGapAccepting]
    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDuringGapAccepting
    ' Traffic flow through during the gap accepting only part of green phase (pcu/h)
    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlowDuringGapAccepting() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property
    '## Data Class End [Property_il FlowDuringGapAccepting]

    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDuringBeforeGreen
    ' Traffic flow through during red phase until the start of green (pcu/h)
    '## Data Class Start [Property_il FlowDuringBeforeGreen]
    ' Provides access to the properties of the Schema object associated 
    ' with the property FlowDuringBeforeGreen
    ' Traffic flow through during red phase until the start of green (pcu/h)
    Private WithEvents _FlowDuringBeforeGreen As FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlowDuringBeforeGreen() _
           As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringBeforeGreen
        Get
            Return _FlowDuringBeforeGreen
        End Get
    End Property
    '## Data Class End [Property_il FlowDuringBeforeGreen]

    ' Provides access to the properties of the Schema object associated 
    ' with the property ActualGreen
    ' Optimised green phase later adjusted to be an integer multiple of the cycle time (s)
    '## Data Class Start [Property_il ActualGreen]
    ' Provides access to the properties of the Schema object associated 
    ' with the property ActualGreen
    ' Optimised green phase later adjusted to be an integer multiple of the cycle time (s)
    Private WithEvents _ActualGreen As DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ActualGreen() _
           As DoubleField Implements IResultsFlowsAndSignals.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property
    '## Data Class End [Property_il ActualGreen]

    ' Provides access to the properties of the Schema object associated 
    ' with the property EffectiveGreen
    ' Effective green initially set to be the same as the optimized green (ACTUAL_GREEN) but later adjusted to include LOST TIME (s)
    '## Data Class Start [Property_il EffectiveGreen]
    ' Provides access to the properties of the Schema object associated 
    ' with the property EffectiveGreen
    ' Effective green initially set to be the same as the optimized green (ACTUAL_GREEN) but later adjusted to include LOST TIME (s)
    Private WithEvents _EffectiveGreen As DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property EffectiveGreen() _
           As DoubleField Implements IResultsFlowsAndSignals.EffectiveGreen
        Get
            Return _EffectiveGreen
        End Get
    End Property
    '## Data Class End [Property_il EffectiveGreen]

    '## Entity Logic Start [_Constructor_il_1]
    '' Initialises a new instance of the <see cref="TramFlowsAndSignals" /> class.
    '' </summary>
    '' <param name="parentIn">The TramResults to which this <see cref="TramFlowsAndSignals" /> belongs.</param>
    Public Sub New(ByVal parentIn As TramResults)
        ' Every item receives its schema default.
        Me.New(parentIn, True)
    End Sub

    '' <summary>
    '' Initialises a new instance of the <see cref="TramFlowsAndSignals" /> class.
    '' </summary>
    '' <param name="parentIn">The TramResults to which this <see cref="TramFlowsAndSignals" /> belongs.</param>
    '' <param name="SetDefaults">Set to <c>true</c> to initialise the
    '' default values for properties bound to the Data Model that have defaults.
    '' If <c>false</c>, all properties bound to the Data Model will have
    '' a null value, just as if they had been deleted.</param>
    Public Sub New(ByVal parentIn As TramResults, ByVal SetDefaults As Boolean)
        MyBase.New()

        ' m_Parent must be set first because the schema lookup on the next line reads it; passing
        ' Nothing as parentIn therefore throws NullReferenceException there. Each item is then
        ' created with the same name that WriteXml and WriteText use for its element.
        m_Parent = parentIn

        ' Get the schema object representing this class of object. 
        m_Schema = m_Parent.Schema.Children("FlowsAndSignals")
        ' Create item.
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        ' Create item.
        _CalculatedFlowOutOfLTS = New FlowPcuNode(Me, "CalculatedFlowOutOfLTS")
        ' Create item.
        _FlowDiscrepancy = New FlowPcuNode(Me, "FlowDiscrepancy")
        ' Create item.
        _AdjustedFlowWarning = New BoolDataItem(Me, "AdjustedFlowWarning")
        ' Create item.
        _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
        ' Create item.
        _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
        ' Create item.
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        ' Create item.
        _DOSThresholdExceeded = New BoolDataItem(Me, "DOSThresholdExceeded")
        ' Create item.
        _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")
        ' Create item.
        _MeanModulusOfError = New DoubleField(Me, "MeanModulusOfError")
        ' Create item.
        _FlowOnRed = New ScalarNode(Me, "FlowOnRed")
        ' Create item.
        _FlowDuringGreen = New FlowPcuNode(Me, "FlowDuringGreen")
        ' Create item.
        _FlowDuringAfterGreen = New FlowPcuNode(Me, "FlowDuringAfterGreen")
        ' Create item.
        _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
        ' Create item.
        _FlowDuringBeforeGreen = New FlowPcuNode(Me, "FlowDuringBeforeGreen")
        ' Create item.
        _ActualGreen = New DoubleField(Me, "ActualGreen")
        ' Create item.
        _EffectiveGreen = New DoubleField(Me, "EffectiveGreen")
        ' With SetDefaults False no defaults are applied and every item keeps a null value, as if
        ' deleted. The clone constructor never applies defaults either.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowOutOfLTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDiscrepancy)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdjustedFlowWarning)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThresholdExceeded)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanModulusOfError)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowOnRed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringAfterGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringBeforeGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveGreen)
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty twin of itemToClone. Each item reuses the source item's schema element, but
    ''' no values are copied and no defaults are applied. Merge fills in the values afterwards
    ''' through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TramResults, ByVal itemToClone As TramFlowsAndSignals)
        MyBase.New()

        ' The parent is the new owner passed in, not itemToClone's parent. The schema comes from
        ' itemToClone, so no lookup under parentIn is made and parentIn is not dereferenced here.
        m_Parent = parentIn

        ' Get the schema object representing this class of object. 
        m_Schema = itemToClone.Schema
        ' Create item.
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        ' Create item.
        _CalculatedFlowOutOfLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
        ' Create item.
        _FlowDiscrepancy = New FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)
        ' Create item.
        _AdjustedFlowWarning = New BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)
        ' Create item.
        _CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        ' Create item.
        _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        ' Create item.
        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        ' Create item.
        _DOSThresholdExceeded = New BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)
        ' Create item.
        _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        ' Create item.
        _MeanModulusOfError = New DoubleField(Me, itemToClone._MeanModulusOfError.Schema)
        ' Create item.
        _FlowOnRed = New ScalarNode(Me, itemToClone._FlowOnRed.Schema)
        ' Create item.
        _FlowDuringGreen = New FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)
        ' Create item.
        _FlowDuringAfterGreen = New FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)
        ' Create item.
        _FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        ' Create item.
        _FlowDuringBeforeGreen = New FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)
        ' Create item.
        _ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
        ' Create item.
        _EffectiveGreen = New DoubleField(Me, itemToClone._EffectiveGreen.Schema)
    End Sub
    '## Entity Logic End

    '## Dispose Start [Entity_il]
    Private m_Disposed As Boolean = False

    ' Gets a value indicating whether this instance has been disposed.
    '  <returns><c>true</c> if this instance is disposed; otherwise, <c>false</c>.</returns>
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_Disposed
        End Get
    End Property

    ' Releases the data items held by this TramFlowsAndSignals.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        'This method can be called multiple times
        If Not m_Disposed Then
            ' When called with disposing False nothing is released, yet the instance is still
            ' marked disposed below, so a later Dispose() call will not release the items either.
            If disposing Then
                ' dispose managed resources
                _CalculatedFlowEnteringLTS.Dispose()
                ' Assigning Nothing to a WithEvents field also detaches OnItemDataChanged from the
                ' released item, so it can no longer raise DataChangedEvent through this object.
                ' After this the public item properties return Nothing, and WriteXml, WriteText
                ' and AddChild throw NullReferenceException.
                _CalculatedFlowEnteringLTS = Nothing
                _CalculatedFlowOutOfLTS.Dispose()
                _CalculatedFlowOutOfLTS = Nothing
                _FlowDiscrepancy.Dispose()
                _FlowDiscrepancy = Nothing
                _AdjustedFlowWarning.Dispose()
                _AdjustedFlowWarning = Nothing
                _CalculatedSatFlow.Dispose()
                _CalculatedSatFlow = Nothing
                _CalculatedCapacity.Dispose()
                _CalculatedCapacity = Nothing
                _DegreeOfSaturation.Dispose()
                _DegreeOfSaturation = Nothing
                _DOSThresholdExceeded.Dispose()
                _DOSThresholdExceeded = Nothing
                _PracticalReserveCapacity.Dispose()
                _PracticalReserveCapacity = Nothing
                _MeanModulusOfError.Dispose()
                _MeanModulusOfError = Nothing
                _FlowOnRed.Dispose()
                _FlowOnRed = Nothing
                _FlowDuringGreen.Dispose()
                _FlowDuringGreen = Nothing
                _FlowDuringAfterGreen.Dispose()
                _FlowDuringAfterGreen = Nothing
                _FlowDuringGapAccepting.Dispose()
                _FlowDuringGapAccepting = Nothing
                _FlowDuringBeforeGreen.Dispose()
                _FlowDuringBeforeGreen = Nothing
                _ActualGreen.Dispose()
                _ActualGreen = Nothing
                _EffectiveGreen.Dispose()
                _EffectiveGreen = Nothing

                ' Set the references to the parent to be null.
                m_Parent = Nothing
            End If
        End If
        ' Set outside both checks, so repeated calls do nothing further, and even a call with
        ' disposing False counts as disposal.
        m_Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the garbage collector that no finalization is needed once the items have been
        ' released.
        System.GC.SuppressFinalize(Me)
    End Sub
    '## Dispose End

    '## Create Copy Start [Entity_clone_il]
    Public Function Merge(ByVal parentItem As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' DirectCast throws InvalidCastException if parentItem is not a TramResults, before any
        ' copy is made.
        Dim parentIn As TramResults = DirectCast(parentItem, TramResults)
        ' Perform shallow copy.
        Dim copy As TramFlowsAndSignals = New TramFlowsAndSignals(parentIn, Me)
        ' Perform deep copy.
        Dim node As Core.IHierarchyNode = copy
        ' Despite its name, AddChild here copies every item's value from Me into the new copy;
        ' nothing is added as a child. The copy is a separate object under parentIn, and Me is
        ' left unchanged.
        node.AddChild(Me)
        ' The returned object is new and is not referenced by Me, so whoever receives it owns it
        ' and its Dispose.
        Return copy
    End Function

    ' Copies the data related information from another TramFlowsAndSignals object to 'Me'
    ' </summary>
    ' <param name="source">The TramFlowsAndSignals from which to copy</param>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Call the clone methods. 
        Dim other As TramFlowsAndSignals = DirectCast(source, TramFlowsAndSignals)
        ' DirectCast throws InvalidCastException if source is not a TramFlowsAndSignals. Values are
        ' copied item by item in this order, so an exception part-way leaves the earlier items
        ' already overwritten. Any DataChangedEvent an item raises while copying is passed on by
        ' this object.
        _CalculatedFlowEnteringLTS.CopyFrom(other._CalculatedFlowEnteringLTS)
        _CalculatedFlowOutOfLTS.CopyFrom(other._CalculatedFlowOutOfLTS)
        _FlowDiscrepancy.CopyFrom(other._FlowDiscrepancy)
        _AdjustedFlowWarning.CopyFrom(other._AdjustedFlowWarning)
        _CalculatedSatFlow.CopyFrom(other._CalculatedSatFlow)
        _CalculatedCapacity.CopyFrom(other._CalculatedCapacity)
        _DegreeOfSaturation.CopyFrom(other._DegreeOfSaturation)
        _DOSThresholdExceeded.CopyFrom(other._DOSThresholdExceeded)
        _PracticalReserveCapacity.CopyFrom(other._PracticalReserveCapacity)
        _MeanModulusOfError.CopyFrom(other._MeanModulusOfError)
        _FlowOnRed.CopyFrom(other._FlowOnRed)
        _FlowDuringGreen.CopyFrom(other._FlowDuringGreen)
        _FlowDuringAfterGreen.CopyFrom(other._FlowDuringAfterGreen)
        _FlowDuringGapAccepting.CopyFrom(other._FlowDuringGapAccepting)
        _FlowDuringBeforeGreen.CopyFrom(other._FlowDuringBeforeGreen)
        _ActualGreen.CopyFrom(other._ActualGreen)
        _EffectiveGreen.CopyFrom(other._EffectiveGreen)
    End Sub
    '## Create Copy End

    '## Entity ReadData Start [Entity_ReadData_il]
    ' Reads data from an existing data file into this
    ' entity.
    ' </summary>
    ' <param name="node">The XML node containing the data to be read.</param>
    Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
        ' Despite its name, this reads values out of the XML node into the items; WriteText is the
        ' writer. Each element is looked up as a direct child by the same name WriteText writes,
        ' so the two stay in step only while those names match.
        Dim calculatedFlowEnteringLTSNode As XmlNode = node.SelectSingleNode("CalculatedFlowEnteringLTS")
        ' A missing element leaves that item's current value as it is rather than clearing it, so
        ' reading a partial node over a filled object mixes old and new values.
        If Not calculatedFlowEnteringLTSNode Is Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(calculatedFlowEnteringLTSNode)
        End If
        Dim calculatedFlowOutOfLTSNode As XmlNode = node.SelectSingleNode("CalculatedFlowOutOfLTS")
        If Not calculatedFlowOutOfLTSNode Is Nothing Then
            _CalculatedFlowOutOfLTS.LoadFromXml(calculatedFlowOutOfLTSNode)
        End If
        Dim flowDiscrepancyNode As XmlNode = node.SelectSingleNode("FlowDiscrepancy")
        If Not flowDiscrepancyNode Is Nothing Then
            _FlowDiscrepancy.LoadFromXml(flowDiscrepancyNode)
        End If
        Dim adjustedFlowWarningNode As XmlNode = node.SelectSingleNode("AdjustedFlowWarning")
        If Not adjustedFlowWarningNode Is Nothing Then
            ' The two flag items are read with ReadXml, while every other item uses LoadFromXml;
            ' the call must follow the item's type.
            _AdjustedFlowWarning.ReadXml(adjustedFlowWarningNode)
        End If
        Dim calculatedSatFlowNode As XmlNode = node.SelectSingleNode("CalculatedSatFlow")
        If Not calculatedSatFlowNode Is Nothing Then
            _CalculatedSatFlow.LoadFromXml(calculatedSatFlowNode)
        End If
        Dim calculatedCapacityNode As XmlNode = node.SelectSingleNode("CalculatedCapacity")
        If Not calculatedCapacityNode Is Nothing Then
            _CalculatedCapacity.LoadFromXml(calculatedCapacityNode)
        End If
        Dim degreeOfSaturationNode As XmlNode = node.SelectSingleNode("DegreeOfSaturation")
        If Not degreeOfSaturationNode Is Nothing Then
            _DegreeOfSaturation.LoadFromXml(degreeOfSaturationNode)
        End If
        Dim dosThresholdExceededNode As XmlNode = node.SelectSingleNode("DOSThresholdExceeded")
        If Not dosThresholdExceededNode Is Nothing Then
            _DOSThresholdExceeded.ReadXml(dosThresholdExceededNode)
        End If
        Dim practicalReserveCapacityNode As XmlNode = node.SelectSingleNode("PracticalReserveCapacity")
        If Not practicalReserveCapacityNode Is Nothing Then
            _PracticalReserveCapacity.LoadFromXml(practicalReserveCapacityNode)
        End If
        Dim meanModulusOfErrorNode As XmlNode = node.SelectSingleNode("MeanModulusOfError")
        If Not meanModulusOfErrorNode Is Nothing Then
            _MeanModulusOfError.LoadFromXml(meanModulusOfErrorNode)
        End If
        Dim flowOnRedNode As XmlNode = node.SelectSingleNode("FlowOnRed")
        If Not flowOnRedNode Is Nothing Then
            _FlowOnRed.LoadFromXml(flowOnRedNode)
        End If
        Dim flowDuringGreenNode As XmlNode = node.SelectSingleNode("FlowDuringGreen")
        If Not flowDuringGreenNode Is Nothing Then
            _FlowDuringGreen.LoadFromXml(flowDuringGreenNode)
        End If
        Dim flowDuringAfterGreenNode As XmlNode = node.SelectSingleNode("FlowDuringAfterGreen")
        If Not flowDuringAfterGreenNode Is Nothing Then
            _FlowDuringAfterGreen.LoadFromXml(flowDuringAfterGreenNode)
        End If
        Dim flowDuringGapAcceptingNode As XmlNode = node.SelectSingleNode("FlowDuringGapAccepting")
        If Not flowDuringGapAcceptingNode Is Nothing Then
            _FlowDuringGapAccepting.LoadFromXml(flowDuringGapAcceptingNode)
        End If
        Dim flowDuringBeforeGreenNode As XmlNode = node.SelectSingleNode("FlowDuringBeforeGreen")
        If Not flowDuringBeforeGreenNode Is Nothing Then
            _FlowDuringBeforeGreen.LoadFromXml(flowDuringBeforeGreenNode)
        End If
        Dim actualGreenNode As XmlNode = node.SelectSingleNode("ActualGreen")
        If Not actualGreenNode Is Nothing Then
            _ActualGreen.LoadFromXml(actualGreenNode)
        End If
        Dim effectiveGreenNode As XmlNode = node.SelectSingleNode("EffectiveGreen")
        If Not effectiveGreenNode Is Nothing Then
            _EffectiveGreen.LoadFromXml(effectiveGreenNode)
        End If
    End Sub
    '## Entity ReadData End

    '## Entity WriteData Start [Entity_WriteData_il]
    Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
        ' If the column is required, as required in the Schema.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            ' First write the start tag.
            writer.WriteLine("<" & "FlowsAndSignals" & ">")
            ' Each item is written as one element named after the item. Write adds no line break,
            ' so all items share the line after the start tag. Example: a ToXmlValue of "85" for
            ' DegreeOfSaturation gives <DegreeOfSaturation>85</DegreeOfSaturation>, and an empty
            ' string gives <DegreeOfSaturation/>.
            Dim data As String = _CalculatedFlowEnteringLTS.ToXmlValue()
            If data = "" Then
                ' An empty value is still written as a self-closing element. On reading, the
                ' element is then present, and WriteXml passes it to the item instead of skipping
                ' it.
                writer.Write("<CalculatedFlowEnteringLTS/>")
            Else
                writer.Write("<CalculatedFlowEnteringLTS>" & data & "</CalculatedFlowEnteringLTS>")
            End If
            data = _CalculatedFlowOutOfLTS.ToXmlValue()
            If data = "" Then
                writer.Write("<CalculatedFlowOutOfLTS/>")
            Else
                writer.Write("<CalculatedFlowOutOfLTS>" & data & "</CalculatedFlowOutOfLTS>")
            End If
            data = _FlowDiscrepancy.ToXmlValue()
            If data = "" Then
                writer.Write("<FlowDiscrepancy/>")
            Else
                writer.Write("<FlowDiscrepancy>" & data & "</FlowDiscrepancy>")
            End If
            ' The flag items produce their text through WriteXml() rather than ToXmlValue,
            ' matching the ReadXml call used when reading them back.
            data = _AdjustedFlowWarning.WriteXml()
            If data = "" Then
                writer.Write("<AdjustedFlowWarning/>")
            Else
                writer.Write("<AdjustedFlowWarning>" & data & "</AdjustedFlowWarning>")
            End If
            data = _CalculatedSatFlow.ToXmlValue()
            If data = "" Then
                writer.Write("<CalculatedSatFlow/>")
            Else
                writer.Write("<CalculatedSatFlow>" & data & "</CalculatedSatFlow>")
            End If
            data = _CalculatedCapacity.ToXmlValue()
            If data = "" Then
                writer.Write("<CalculatedCapacity/>")
            Else
                writer.Write("<CalculatedCapacity>" & data & "</CalculatedCapacity>")
            End If
            data = _DegreeOfSaturation.ToXmlValue()
            If data = "" Then
                writer.Write("<DegreeOfSaturation/>")
            Else
                writer.Write("<DegreeOfSaturation>" & data & "</DegreeOfSaturation>")
            End If
            data = _DOSThresholdExceeded.WriteXml()
            If data = "" Then
                writer.Write("<DOSThresholdExceeded/>")
            Else
                writer.Write("<DOSThresholdExceeded>" & data & "</DOSThresholdExceeded>")
            End If
            data = _PracticalReserveCapacity.ToXmlValue()
            If data = "" Then
                writer.Write("<PracticalReserveCapacity/>")
            Else
                writer.Write("<PracticalReserveCapacity>" & data & "</PracticalReserveCapacity>")
            End If
            data = _MeanModulusOfError.ToXmlValue()
            If data = "" Then
                writer.Write("<MeanModulusOfError/>")
            Else
                writer.Write("<MeanModulusOfError>" & data & "</MeanModulusOfError>")
            End If
            data = _FlowOnRed.ToXmlValue()
            If data = "" Then
                writer.Write("<FlowOnRed/>")
            Else
                writer.Write("<FlowOnRed>" & data & "</FlowOnRed>")
            End If
            data = _FlowDuringGreen.ToXmlValue()
            If data = "" Then
                writer.Write("<FlowDuringGreen/>")
            Else
                writer.Write("<FlowDuringGreen>" & data & "</FlowDuringGreen>")
            End If
            data = _FlowDuringAfterGreen.ToXmlValue()
            If data = "" Then
                writer.Write("<FlowDuringAfterGreen/>")
            Else
                writer.Write("<FlowDuringAfterGreen>" & data & "</FlowDuringAfterGreen>")
            End If
            data = _FlowDuringGapAccepting.ToXmlValue()
            If data = "" Then
                writer.Write("<FlowDuringGapAccepting/>")
            Else
                writer.Write("<FlowDuringGapAccepting>" & data & "</FlowDuringGapAccepting>")
            End If
            data = _FlowDuringBeforeGreen.ToXmlValue()
            If data = "" Then
                writer.Write("<FlowDuringBeforeGreen/>")
            Else
                writer.Write("<FlowDuringBeforeGreen>" & data & "</FlowDuringBeforeGreen>")
            End If
            data = _ActualGreen.ToXmlValue()
            If data = "" Then
                writer.Write("<ActualGreen/>")
            Else
                writer.Write("<ActualGreen>" & data & "</ActualGreen>")
            End If
            data = _EffectiveGreen.ToXmlValue()
            If data = "" Then
                writer.Write("<EffectiveGreen/>")
            Else
                writer.Write("<EffectiveGreen>" & data & "</EffectiveGreen>")
            End If
            ' This closes the element on the same line as the last item. The whole block, start
            ' and end tags included, is skipped when the schema check above fails, so nothing at
            ' all is written for this object.
            writer.WriteLine("</" & "FlowsAndSignals" & ">")
        End If
    End Sub
    '## Entity WriteData End

    '## Event Support Start [Event_Support_il]
    Private Sub OnItemDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _
                _CalculatedFlowEnteringLTS.DataChangedEvent, _
                _CalculatedFlowOutOfLTS.DataChangedEvent, _
                _FlowDiscrepancy.DataChangedEvent, _
                _AdjustedFlowWarning.DataChangedEvent, _
                _CalculatedSatFlow.DataChangedEvent, _
                _CalculatedCapacity.DataChangedEvent, _
                _DegreeOfSaturation.DataChangedEvent, _
                _DOSThresholdExceeded.DataChangedEvent, _
                _PracticalReserveCapacity.DataChangedEvent, _
                _MeanModulusOfError.DataChangedEvent, _
                _FlowOnRed.DataChangedEvent, _
                _FlowDuringGreen.DataChangedEvent, _
                _FlowDuringAfterGreen.DataChangedEvent, _
                _FlowDuringGapAccepting.DataChangedEvent, _
                _FlowDuringBeforeGreen.DataChangedEvent, _
                _ActualGreen.DataChangedEvent, _
                _EffectiveGreen.DataChangedEvent
        ' *** Propagate the event up the object hierarchy ***
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
    '## Event Support End

End Class
End Namespace
