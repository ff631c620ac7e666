' Holds the flow and signal results of one bus results record as seventeen child value objects,
' all owned by this instance and reached through read-only properties. WriteXml fills the children
' from the matching child elements of a given XML node, and WriteText writes them back out as one
' element block to a stream. Every child's DataChangedEvent is relayed upward unchanged through
' this object's own event. Merge builds an empty copy with the clone constructor and then fills it
' through AddChild, and Dispose releases all children and the parent link.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
  ''' <summary>
  ''' The seventeen values are listed separately in the constructors, WriteXml, WriteText, the
  ''' Handles clause, Dispose and AddChild, so adding or removing a value means changing every one
  ''' of those lists in step.
  ''' </summary>
  Public Class BusFlowsAndSignals
    Implements IDisposable
    Implements IModelObject
    Implements IResultsFlowsAndSignals

#Region "Constructors"
    ''' <summary>
    ''' Passes True for SetDefaults, so every child is run through InitializeFieldValue before the
    ''' record is used.
    ''' </summary>
    Public Sub New(parentIn As BusResults)
      MyClass.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read straight away to find the
    ''' "FlowsAndSignals" child that becomes this record's schema.
    ''' </summary>
    Public Sub New(parentIn As BusResults, SetDefaults As Boolean)
      MyBase.New()

      ' The parent is stored first because the very next line reads its schema.
      _Parent = parentIn
      _Schema = _Parent.Schema.Children("FlowsAndSignals")
      ' Each child gets this record as its owner plus a name. Assigning it to a WithEvents field
      ' also attaches On_DataChanged to that child's change event.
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

      ' With SetDefaults False the children are left exactly as their constructors made them, and
      ' no InitializeFieldValue call is made.
      If SetDefaults Then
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
    ''' Copies structure, not data. Each new child is built from the schema of the matching child of
    ''' itemToClone, and no values are copied here. Merge follows this with AddChild to bring the
    ''' values across.
    ''' </summary>
    Public Sub New(parentIn As BusResults, itemToClone As BusFlowsAndSignals)
      MyBase.New()

      _Parent = parentIn
      ' The schema is taken from itemToClone rather than looked up through parentIn, so parentIn's
      ' schema is never read on this path.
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
#End Region

#Region "Properties"
    ''' <summary>
    ''' Because this is a WithEvents field, assigning a new object moves the On_DataChanged
    ''' subscription to it, and setting it to Nothing removes the subscription.
    ''' </summary>
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    ''' <summary>
    ''' The property is read-only, so callers change values through the returned object and never
    ''' replace it. That keeps the change-event wiring in place.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
      Get
        Return _CalculatedFlowEnteringLTS
      End Get
    End Property

    Private WithEvents _CalculatedFlowOutOfLTS As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowOutOfLTS As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
      Get
        Return _CalculatedFlowOutOfLTS
      End Get
    End Property

    Private WithEvents _FlowDiscrepancy As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property FlowDiscrepancy As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDiscrepancy
      Get
        Return _FlowDiscrepancy
      End Get
    End Property

    ''' <summary>
    ''' The boolean items are read with ReadXml and written with a WriteXml that returns a string,
    ''' while the other value types use LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _AdjustedFlowWarning As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property AdjustedFlowWarning As BoolDataItem Implements IResultsFlowsAndSignals.AdjustedFlowWarning
      Get
        Return _AdjustedFlowWarning
      End Get
    End Property

    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedSatFlow
      Get
        Return _CalculatedSatFlow
      End Get
    End Property

    Private WithEvents _CalculatedCapacity As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedCapacity As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedCapacity
      Get
        Return _CalculatedCapacity
      End Get
    End Property

    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsFlowsAndSignals.DegreeOfSaturation
      Get
        Return _DegreeOfSaturation
      End Get
    End Property

    Private WithEvents _DOSThresholdExceeded As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DOSThresholdExceeded As BoolDataItem Implements IResultsFlowsAndSignals.DOSThresholdExceeded
      Get
        Return _DOSThresholdExceeded
      End Get
    End Property

    Private WithEvents _PracticalReserveCapacity As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements IResultsFlowsAndSignals.PracticalReserveCapacity
      Get
        Return _PracticalReserveCapacity
      End Get
    End Property

    Private WithEvents _MeanModulusOfError As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property MeanModulusOfError As DoubleField Implements IResultsFlowsAndSignals.MeanModulusOfError
      Get
        Return _MeanModulusOfError
      End Get
    End Property

    ''' <summary>
    ''' FlowOnRed is a ScalarNode, while the other flow values here are FlowPcuNode.
    ''' </summary>
    Private WithEvents _FlowOnRed As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property FlowOnRed As ScalarNode Implements IResultsFlowsAndSignals.FlowOnRed
      Get
        Return _FlowOnRed
      End Get
    End Property

    Private WithEvents _FlowDuringGreen As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGreen
      Get
        Return _FlowDuringGreen
      End Get
    End Property

    Private WithEvents _FlowDuringAfterGreen As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringAfterGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringAfterGreen
      Get
        Return _FlowDuringAfterGreen
      End Get
    End Property

    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGapAccepting
      Get
        Return _FlowDuringGapAccepting
      End Get
    End Property

    Private WithEvents _FlowDuringBeforeGreen As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringBeforeGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringBeforeGreen
      Get
        Return _FlowDuringBeforeGreen
      End Get
    End Property

    Private WithEvents _ActualGreen As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property ActualGreen As DoubleField Implements IResultsFlowsAndSignals.ActualGreen
      Get
        Return _ActualGreen
      End Get
    End Property

    Private WithEvents _EffectiveGreen As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property EffectiveGreen As DoubleField Implements IResultsFlowsAndSignals.EffectiveGreen
      Get
        Return _EffectiveGreen
      End Get
    End Property

#End Region

#Region "Reading/Writing"
    ''' <summary>
    ''' Despite its name, this reads. SelectSingleNode with a bare name matches only a direct child
    ''' element of xmlNode with that name. A missing element is skipped and that value keeps its
    ''' current content. For example, a node holding only a DegreeOfSaturation element updates that
    ''' single field and leaves the other sixteen unchanged.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
      Dim tmpXMLNode As XmlNode

      ' tmpXMLNode is reused for every lookup, and each result is tested for Nothing before use.
      tmpXMLNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
      If tmpXMLNode IsNot Nothing Then _CalculatedFlowEnteringLTS.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("CalculatedFlowOutOfLTS")
      If tmpXMLNode IsNot Nothing Then _CalculatedFlowOutOfLTS.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("FlowDiscrepancy")
      If tmpXMLNode IsNot Nothing Then _FlowDiscrepancy.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("AdjustedFlowWarning")
      ' The boolean item loads through ReadXml rather than LoadFromXml.
      If tmpXMLNode IsNot Nothing Then _AdjustedFlowWarning.ReadXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
      If tmpXMLNode IsNot Nothing Then _CalculatedSatFlow.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("CalculatedCapacity")
      If tmpXMLNode IsNot Nothing Then _CalculatedCapacity.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
      If tmpXMLNode IsNot Nothing Then _DegreeOfSaturation.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("DOSThresholdExceeded")
      If tmpXMLNode IsNot Nothing Then _DOSThresholdExceeded.ReadXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
      If tmpXMLNode IsNot Nothing Then _PracticalReserveCapacity.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("MeanModulusOfError")
      If tmpXMLNode IsNot Nothing Then _MeanModulusOfError.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("FlowOnRed")
      If tmpXMLNode IsNot Nothing Then _FlowOnRed.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("FlowDuringGreen")
      If tmpXMLNode IsNot Nothing Then _FlowDuringGreen.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("FlowDuringAfterGreen")
      If tmpXMLNode IsNot Nothing Then _FlowDuringAfterGreen.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
      If tmpXMLNode IsNot Nothing Then _FlowDuringGapAccepting.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("FlowDuringBeforeGreen")
      If tmpXMLNode IsNot Nothing Then _FlowDuringBeforeGreen.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("ActualGreen")
      If tmpXMLNode IsNot Nothing Then _ActualGreen.LoadFromXml(tmpXMLNode)
      tmpXMLNode = xmlNode.SelectSingleNode("EffectiveGreen")
      If tmpXMLNode IsNot Nothing Then _EffectiveGreen.LoadFromXml(tmpXMLNode)
    End Sub

    ''' <summary>
    ''' Nothing at all is written unless PermittedTrafficChecker.IsSchemaPermitted accepts this
    ''' record and its schema, not even the wrapper element. When it is accepted, all seventeen
    ''' value elements are always written, in the same order as WriteXml reads them.
    ''' </summary>
    Public Sub WriteText(streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
      Dim tmpStr As String

      If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
        ' The wrapper tags use WriteLine, but the values use Write, so all value elements end up
        ' on a single line between the opening and closing tags.
        streamWriter.WriteLine("<FlowsAndSignals>")
        ' ToXmlValue's result is placed between the tags exactly as returned, so its format is
        ' what appears in the output.
        tmpStr = _CalculatedFlowEnteringLTS.ToXmlValue
        ' An empty value produces a self-closing element instead of being left out. For example, a
        ' DegreeOfSaturation value of "0.85" writes <DegreeOfSaturation>0.85</DegreeOfSaturation>,
        ' while "" writes <DegreeOfSaturation/>.
        If tmpStr = "" Then
          streamWriter.Write("<CalculatedFlowEnteringLTS/>")
        Else
          streamWriter.Write("<CalculatedFlowEnteringLTS>" & tmpStr & "</CalculatedFlowEnteringLTS>")
        End If
        tmpStr = _CalculatedFlowOutOfLTS.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<CalculatedFlowOutOfLTS/>")
        Else
          streamWriter.Write("<CalculatedFlowOutOfLTS>" & tmpStr & "</CalculatedFlowOutOfLTS>")
        End If
        tmpStr = _FlowDiscrepancy.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<FlowDiscrepancy/>")
        Else
          streamWriter.Write("<FlowDiscrepancy>" & tmpStr & "</FlowDiscrepancy>")
        End If
        ' For the boolean items the string comes from WriteXml, not ToXmlValue, and the same
        ' empty-versus-filled rule then applies.
        tmpStr = _AdjustedFlowWarning.WriteXml
        If tmpStr = "" Then
          streamWriter.Write("<AdjustedFlowWarning/>")
        Else
          streamWriter.Write("<AdjustedFlowWarning>" & tmpStr & "</AdjustedFlowWarning>")
        End If
        tmpStr = _CalculatedSatFlow.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<CalculatedSatFlow/>")
        Else
          streamWriter.Write("<CalculatedSatFlow>" & tmpStr & "</CalculatedSatFlow>")
        End If
        tmpStr = _CalculatedCapacity.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<CalculatedCapacity/>")
        Else
          streamWriter.Write("<CalculatedCapacity>" & tmpStr & "</CalculatedCapacity>")
        End If
        tmpStr = _DegreeOfSaturation.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<DegreeOfSaturation/>")
        Else
          streamWriter.Write("<DegreeOfSaturation>" & tmpStr & "</DegreeOfSaturation>")
        End If
        ' Same boolean path as AdjustedFlowWarning, with an empty result written as a self-closing
        ' element.
        tmpStr = _DOSThresholdExceeded.WriteXml
        If tmpStr = "" Then
          streamWriter.Write("<DOSThresholdExceeded/>")
        Else
          streamWriter.Write("<DOSThresholdExceeded>" & tmpStr & "</DOSThresholdExceeded>")
        End If
        tmpStr = _PracticalReserveCapacity.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<PracticalReserveCapacity/>")
        Else
          streamWriter.Write("<PracticalReserveCapacity>" & tmpStr & "</PracticalReserveCapacity>")
        End If
        tmpStr = _MeanModulusOfError.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<MeanModulusOfError/>")
        Else
          streamWriter.Write("<MeanModulusOfError>" & tmpStr & "</MeanModulusOfError>")
        End If
        ' FlowOnRed's string comes from ScalarNode.ToXmlValue and is wrapped by the same rule as
        ' the FlowPcuNode values.
        tmpStr = _FlowOnRed.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<FlowOnRed/>")
        Else
          streamWriter.Write("<FlowOnRed>" & tmpStr & "</FlowOnRed>")
        End If
        tmpStr = _FlowDuringGreen.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<FlowDuringGreen/>")
        Else
          streamWriter.Write("<FlowDuringGreen>" & tmpStr & "</FlowDuringGreen>")
        End If
        tmpStr = _FlowDuringAfterGreen.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<FlowDuringAfterGreen/>")
        Else
          streamWriter.Write("<FlowDuringAfterGreen>" & tmpStr & "</FlowDuringAfterGreen>")
        End If
        tmpStr = _FlowDuringGapAccepting.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<FlowDuringGapAccepting/>")
        Else
          streamWriter.Write("<FlowDuringGapAccepting>" & tmpStr & "</FlowDuringGapAccepting>")
        End If
        tmpStr = _FlowDuringBeforeGreen.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<FlowDuringBeforeGreen/>")
        Else
          streamWriter.Write("<FlowDuringBeforeGreen>" & tmpStr & "</FlowDuringBeforeGreen>")
        End If
        tmpStr = _ActualGreen.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<ActualGreen/>")
        Else
          streamWriter.Write("<ActualGreen>" & tmpStr & "</ActualGreen>")
        End If
        tmpStr = _EffectiveGreen.ToXmlValue
        If tmpStr = "" Then
          streamWriter.Write("<EffectiveGreen/>")
        Else
          streamWriter.Write("<EffectiveGreen>" & tmpStr & "</EffectiveGreen>")
        End If
        ' Closes the wrapper only inside the permission check, so output is either the whole block
        ' or nothing.
        streamWriter.WriteLine("</FlowsAndSignals>")
      End If
    End Sub
#End Region

#Region "Change propagation"
    ''' <summary>
    ''' This is the single event listeners attach to in order to hear about a change to any of the
    ''' seventeen values.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' The original sender and arguments are forwarded as they are, not replaced with Me, so a
    ''' listener higher up can tell which child changed. The handler only works while the fields are
    ''' non-Nothing, because WithEvents subscriptions are dropped when a field is cleared.
    ''' </summary>
    Private Sub On_DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _EffectiveGreen.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by Dispose(Boolean) and exposed through IsDisposed.
    ''' </summary>
    Private _disposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
      Get
        Return _disposed
      End Get
    End Property

    ''' <summary>
    ''' The _disposed check makes a second call do nothing. Children are disposed and cleared only
    ''' when disposing is True, but the record is marked disposed either way.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
      If Not Me._disposed Then
        If disposing Then
          ' Each child is disposed and then set to Nothing, which also detaches its WithEvents
          ' handler. After this, the properties return Nothing and any method that touches a child
          ' will throw NullReferenceException.
          _CalculatedFlowEnteringLTS.Dispose()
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

          ' After disposal, Parent and the interface Parent both return Nothing.
          _Parent = Nothing
        End If
      End If
      ' Assigned outside both checks, so it ends True on every path through this method.
      Me._disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "ICloneable Support"
    ''' <summary>
    ''' newParent must be a BusResults, or CType throws InvalidCastException. The result takes its
    ''' structure from Me through the clone constructor and its values from Me through AddChild, and
    ''' Me is not changed. The new record has its own child objects and reports newParent as its
    ''' parent.
    ''' </summary>
    Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim tmp As New BusFlowsAndSignals(CType(newParent, BusResults), Me)

      tmp.AddChild(Me)
      Return tmp
    End Function

    ''' <summary>
    ''' The source must be a BusFlowsAndSignals, or CType throws InvalidCastException. Values are
    ''' copied into the existing fields rather than the fields being replaced, so the WithEvents
    ''' handlers stay attached and copying raises change notifications through this record.
    ''' </summary>
    Public Sub AddChild(itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
      ' tmpItem is read only. Only this record's children are written to.
      Dim tmpItem As BusFlowsAndSignals = CType(itemToCloneFrom, BusFlowsAndSignals)

      ' Each CopyFrom pairs the same field on both sides, so the order of these calls only affects
      ' the order in which change events are relayed.
      _CalculatedFlowEnteringLTS.CopyFrom(tmpItem._CalculatedFlowEnteringLTS)
      _CalculatedFlowOutOfLTS.CopyFrom(tmpItem._CalculatedFlowOutOfLTS)
      _FlowDiscrepancy.CopyFrom(tmpItem._FlowDiscrepancy)
      _AdjustedFlowWarning.CopyFrom(tmpItem._AdjustedFlowWarning)
      _CalculatedSatFlow.CopyFrom(tmpItem._CalculatedSatFlow)
      _CalculatedCapacity.CopyFrom(tmpItem._CalculatedCapacity)
      _DegreeOfSaturation.CopyFrom(tmpItem._DegreeOfSaturation)
      _DOSThresholdExceeded.CopyFrom(tmpItem._DOSThresholdExceeded)
      _PracticalReserveCapacity.CopyFrom(tmpItem._PracticalReserveCapacity)
      _MeanModulusOfError.CopyFrom(tmpItem._MeanModulusOfError)
      _FlowOnRed.CopyFrom(tmpItem._FlowOnRed)
      _FlowDuringGreen.CopyFrom(tmpItem._FlowDuringGreen)
      _FlowDuringAfterGreen.CopyFrom(tmpItem._FlowDuringAfterGreen)
      _FlowDuringGapAccepting.CopyFrom(tmpItem._FlowDuringGapAccepting)
      _FlowDuringBeforeGreen.CopyFrom(tmpItem._FlowDuringBeforeGreen)
      _ActualGreen.CopyFrom(tmpItem._ActualGreen)
      _EffectiveGreen.CopyFrom(tmpItem._EffectiveGreen)
    End Sub
#End Region

#Region "Variables"
    ''' <summary>
    ''' Set only by the constructors and cleared by Dispose, so it is Nothing after disposal.
    ''' </summary>
    Private _Parent As BusResults
    Public ReadOnly Property Parent As BusResults
      Get
        Return _Parent
      End Get
    End Property
    ''' <summary>
    ''' An explicit interface implementation that returns the same parent typed as IModelObject.
    ''' Because it is Private, it is reached only through IHierarchyNode.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
      Get
        Return _Parent
      End Get
    End Property

    ''' <summary>
    ''' ReadOnly, so it is set only in the constructors: from the parent's "FlowsAndSignals" child
    ''' in the normal path, or from the source record's schema when cloning. WriteText passes it to
    ''' the permission check.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IResultsFlowsAndSignals.Schema
      Get
        Return _Schema
      End Get
    End Property
#End Region

  End Class
End Namespace
