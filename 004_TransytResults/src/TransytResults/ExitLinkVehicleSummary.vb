' Holds twelve vehicle result values for an exit link as child field objects under an
' ExitLinkResults parent, with the schema taken from the parent's "VehicleSummary" child. The
' constructors build every field bound to this object and can seed defaults. Merge clones the
' field structure under a new parent, and AddChild then copies the values across. WriteXml loads
' values from an XML node and WriteText emits them as XML text, skipping everything when the
' schema is not permitted. Change events from every field are re-raised through this object's
' DataChangedEvent, and Dispose tears the fields down.
Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Framework.DataModel.Types

Namespace TransytResults
''' <summary>
''' Each instance owns its twelve field objects. They are assigned only in the constructors and set
''' to Nothing in Dispose, so AddChild, WriteXml and WriteText all dereference them without checks
''' and expect an undisposed object.
''' </summary>
Public Class ExitLinkVehicleSummary
  Implements IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary

  ''' <summary>
  ''' Not ReadOnly because Dispose clears it; a clone takes the parent passed to the clone
  ''' constructor rather than the source's parent.
  ''' </summary>
  Private _Parent As ExitLinkResults
  ''' <summary>
  ''' Looked up from the parent's schema in the normal constructors, and shared with the source in
  ''' the clone constructor; WriteText checks it before writing anything.
  ''' </summary>
  Private ReadOnly _Schema As SchemaElement
  ''' <summary>
  ''' Set by Dispose(Boolean) on every call whatever the disposing flag, and guards the field
  ''' teardown against running twice.
  ''' </summary>
  Private _IsDisposed As Boolean

  Public ReadOnly Property Parent() As ExitLinkResults
    Get
      Return _Parent
    End Get
  End Property

  ''' <summary>
  ''' Explicit implementation exposing the typed parent as a plain IModelObject for hierarchy
  ''' navigation; it returns Nothing once Dispose has cleared the parent.
  ''' </summary>
  Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
    Get
      Return _Parent
    End Get
  End Property

  Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
    Get
      Return _Schema
    End Get
  End Property

  ''' <summary>
  ''' Declared WithEvents so Data_DataChgEvent is wired to the field's DataChangedEvent; assigning a
  ''' new object rewires the handler and assigning Nothing in Dispose unhooks it.
  ''' </summary>
  Private WithEvents _SignalledLoS As MetaString
  <CollectionItem(True, False)> Public ReadOnly Property SignalledLoS As MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.SignalledLoS
    Get
      Return _SignalledLoS
    End Get
  End Property

  Private WithEvents _DegreeOfSaturation As DoubleField
  <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.DegreeOfSaturation
    Get
      Return _DegreeOfSaturation
    End Get
  End Property

  Private WithEvents _PracticalReserveCapacity As DoubleField
  <CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PracticalReserveCapacity
    Get
      Return _PracticalReserveCapacity
    End Get
  End Property

  Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
  <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedFlowEnteringLTS
    Get
      Return _CalculatedFlowEnteringLTS
    End Get
  End Property

  Private WithEvents _CalculatedSatFlow As FlowPcuNode
  <CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedSatFlow
    Get
      Return _CalculatedSatFlow
    End Get
  End Property

  Private WithEvents _ActualGreen As DoubleField
  <CollectionItem(True, False)> Public ReadOnly Property ActualGreen As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.ActualGreen
    Get
      Return _ActualGreen
    End Get
  End Property

  Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
  <CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanDelayPerPCU
    Get
      Return _MeanDelayPerPCU
    End Get
  End Property

  Private WithEvents _MeanMaxQueue As ScalarNode
  <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanMaxQueue
    Get
      Return _MeanMaxQueue
    End Get
  End Property

  Private WithEvents _UtilisedStorage As DoubleField
  <CollectionItem(True, False)> Public ReadOnly Property UtilisedStorage As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.UtilisedStorage
    Get
      Return _UtilisedStorage
    End Get
  End Property

  Private WithEvents _WeightedCostOfDelay As DoubleField
  <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfDelay
    Get
      Return _WeightedCostOfDelay
    End Get
  End Property

  Private WithEvents _WeightedCostOfStops As DoubleField
  <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfStops
    Get
      Return _WeightedCostOfStops
    End Get
  End Property

  Private WithEvents _PerformanceIndex As DoubleField
  <CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PerformanceIndex
    Get
      Return _PerformanceIndex
    End Get
  End Property

  ''' <summary>
  ''' Convenience overload that always runs the default initialization of every field.
  ''' </summary>
  Public Sub New(
      ByVal parentIn As ExitLinkResults)
    Me.New(parentIn, True)
  End Sub

  ''' <summary>
  ''' parentIn must be non-null because its schema is read at once to find the VehicleSummary child;
  ''' each field is then created under this object by its own element name.
  ''' </summary>
  Public Sub New(
      ByVal parentIn As ExitLinkResults,
      ByVal SetDefaults As Boolean)

    Me._Parent = parentIn
    Me._Schema = Me._Parent.Schema.Children("VehicleSummary")

    Me._SignalledLoS = New MetaString(Me, "SignalledLoS")
    Me._DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
    Me._PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")
    Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
    Me._CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
    Me._ActualGreen = New DoubleField(Me, "ActualGreen")
    Me._MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
    Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
    Me._UtilisedStorage = New DoubleField(Me, "UtilisedStorage")
    Me._WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
    Me._WeightedCostOfStops = New DoubleField(Me, "WeightedCostOfStops")
    Me._PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

    ' With SetDefaults False the fields keep whatever state their constructors give them; with
    ' True, InitializeFieldValue runs on each of the twelve fields in declaration order.
    If SetDefaults Then
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SignalledLoS)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedFlowEnteringLTS)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedSatFlow)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ActualGreen)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanDelayPerPCU)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UtilisedStorage)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfDelay)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfStops)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)
    End If
  End Sub

  ''' <summary>
  ''' Clone constructor: builds fresh fields bound to this new object but reusing each source
  ''' field's schema, and copies no values. Merge follows it with AddChild to bring the data across.
  ''' itemToClone must be undisposed, since its fields are read here.
  ''' </summary>
  Public Sub New(
    ByVal parentIn As ExitLinkResults,
    ByVal itemToClone As ExitLinkVehicleSummary)

    Me._Parent = parentIn
    ' Takes the source's schema instead of looking it up through parentIn, so parentIn's schema is
    ' not consulted here.
    Me._Schema = itemToClone.Schema

    Me._SignalledLoS = New MetaString(Me, itemToClone._SignalledLoS.Schema)
    Me._DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
    Me._PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
    Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
    Me._CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
    Me._ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
    Me._MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
    Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
    Me._UtilisedStorage = New DoubleField(Me, itemToClone._UtilisedStorage.Schema)
    Me._WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
    Me._WeightedCostOfStops = New DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
    Me._PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)
  End Sub

  Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
    Get
      Return _IsDisposed
    End Get
  End Property

  ''' <summary>
  ''' Only a call with disposing True releases the child fields; the disposed flag is set in both
  ''' cases.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me._IsDisposed Then
      If disposing Then
        ' Each field is disposed before its WithEvents variable is cleared; clearing it also
        ' detaches this object's change handler from that field.
        Me._SignalledLoS.Dispose()
        Me._SignalledLoS = Nothing
        Me._DegreeOfSaturation.Dispose()
        Me._DegreeOfSaturation = Nothing
        Me._PracticalReserveCapacity.Dispose()
        Me._PracticalReserveCapacity = Nothing
        Me._CalculatedFlowEnteringLTS.Dispose()
        Me._CalculatedFlowEnteringLTS = Nothing
        Me._CalculatedSatFlow.Dispose()
        Me._CalculatedSatFlow = Nothing
        Me._ActualGreen.Dispose()
        Me._ActualGreen = Nothing
        Me._MeanDelayPerPCU.Dispose()
        Me._MeanDelayPerPCU = Nothing
        Me._MeanMaxQueue.Dispose()
        Me._MeanMaxQueue = Nothing
        Me._UtilisedStorage.Dispose()
        Me._UtilisedStorage = Nothing
        Me._WeightedCostOfDelay.Dispose()
        Me._WeightedCostOfDelay = Nothing
        Me._WeightedCostOfStops.Dispose()
        Me._WeightedCostOfStops = Nothing
        Me._PerformanceIndex.Dispose()
        Me._PerformanceIndex = Nothing
        ' After this, Parent and the interface parent both return Nothing.
        Me._Parent = Nothing
      End If
    End If
    ' Outside both tests, so it is set on every call, including one with disposing False.
    Me._IsDisposed = True
  End Sub

  ''' <summary>
  ''' Public entry point of the dispose pattern; a second call skips the teardown and only sets the
  ''' flag again.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    Me.Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#Region " Interface: IModelObject "

  ''' <summary>
  ''' Produces a copy of this object under newParent: the clone constructor creates matching new
  ''' field objects, then AddChild(Me) fills each one through CopyFrom. This object is not modified
  ''' and keeps its old parent.
  ''' </summary>
  Public Function Merge(
    ByVal newParent As IModelObject) _
    As IModelObject _
    Implements IModelObject.Merge

    ' CType throws InvalidCastException if newParent is not a ExitLinkResults, so this object can
    ' only be merged under that parent type.
    Dim parentNode As ExitLinkResults = CType(newParent, ExitLinkResults)
    Dim copy As ExitLinkVehicleSummary = New ExitLinkVehicleSummary(parentNode, Me)
    ' Must follow construction, because the clone constructor creates the fields that CopyFrom
    ' writes into.
    copy.AddChild(Me)
    Return copy
  End Function

  ''' <summary>
  ''' Despite the interface name, nothing is added as a child: each field of the source summary is
  ''' passed to CopyFrom on the matching field here, in declaration order.
  ''' </summary>
  Public Sub AddChild(
    ByVal sourceElement As IHierarchyNode) _
    Implements IHierarchyNode.AddChild

    ' The source must be a ExitLinkVehicleSummary, or the cast throws; its private fields are read
    ' directly, so both objects must be undisposed.
    With CType(sourceElement, ExitLinkVehicleSummary)
      Me._SignalledLoS.CopyFrom(._SignalledLoS)
      Me._DegreeOfSaturation.CopyFrom(._DegreeOfSaturation)
      Me._PracticalReserveCapacity.CopyFrom(._PracticalReserveCapacity)
      Me._CalculatedFlowEnteringLTS.CopyFrom(._CalculatedFlowEnteringLTS)
      Me._CalculatedSatFlow.CopyFrom(._CalculatedSatFlow)
      Me._ActualGreen.CopyFrom(._ActualGreen)
      Me._MeanDelayPerPCU.CopyFrom(._MeanDelayPerPCU)
      Me._MeanMaxQueue.CopyFrom(._MeanMaxQueue)
      Me._UtilisedStorage.CopyFrom(._UtilisedStorage)
      Me._WeightedCostOfDelay.CopyFrom(._WeightedCostOfDelay)
      Me._WeightedCostOfStops.CopyFrom(._WeightedCostOfStops)
      Me._PerformanceIndex.CopyFrom(._PerformanceIndex)
    End With
  End Sub

  ''' <summary>
  ''' Loads values from xmlIn rather than writing to it. Each field's element is found by name among
  ''' xmlIn's direct children and, when present, handed to that field to parse. An absent element
  ''' leaves that field's current value untouched, so partial XML updates only the fields it
  ''' contains.
  ''' </summary>
  Public Sub WriteXml(
    ByVal xmlIn As XmlNode) _
    Implements IModelObject.WriteXml

    Dim childNode As XmlNode

    ' The level-of-service string is parsed with ReadXml, while the numeric and flow fields below
    ' use LoadFromXml.
    childNode = xmlIn.SelectSingleNode("SignalledLoS")
    If Not (childNode Is Nothing) Then _
      Me._SignalledLoS.ReadXml(childNode)

    childNode = xmlIn.SelectSingleNode("DegreeOfSaturation")
    If Not (childNode Is Nothing) Then _
      Me._DegreeOfSaturation.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("PracticalReserveCapacity")
    If Not (childNode Is Nothing) Then _
      Me._PracticalReserveCapacity.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("CalculatedFlowEnteringLTS")
    If Not (childNode Is Nothing) Then _
      Me._CalculatedFlowEnteringLTS.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("CalculatedSatFlow")
    If Not (childNode Is Nothing) Then _
      Me._CalculatedSatFlow.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("ActualGreen")
    If Not (childNode Is Nothing) Then _
      Me._ActualGreen.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("MeanDelayPerPCU")
    If Not (childNode Is Nothing) Then _
      Me._MeanDelayPerPCU.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("MeanMaxQueue")
    If Not (childNode Is Nothing) Then _
      Me._MeanMaxQueue.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("UtilisedStorage")
    If Not (childNode Is Nothing) Then _
      Me._UtilisedStorage.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("WeightedCostOfDelay")
    If Not (childNode Is Nothing) Then _
      Me._WeightedCostOfDelay.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("WeightedCostOfStops")
    If Not (childNode Is Nothing) Then _
      Me._WeightedCostOfStops.LoadFromXml(childNode)

    childNode = xmlIn.SelectSingleNode("PerformanceIndex")
    If Not (childNode Is Nothing) Then _
      Me._PerformanceIndex.LoadFromXml(childNode)

  End Sub

  ''' <summary>
  ''' Writes an opening tag on its own line, then all twelve elements on one line in declaration
  ''' order, then the closing tag. An empty value text gives a self-closing element, so an empty
  ''' DegreeOfSaturation gives &lt;DegreeOfSaturation/&gt;, while a value text of 0.85 gives
  ''' &lt;DegreeOfSaturation&gt;0.85&lt;/DegreeOfSaturation&gt;.
  ''' </summary>
  Public Sub WriteText(
    ByVal tw As System.IO.StreamWriter) _
    Implements IModelObject.WriteText

    ' When the checker rejects this schema, nothing at all is written, not even the VehicleSummary
    ' tags.
    If Not PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then Return

    tw.WriteLine("<VehicleSummary>")

    ' The level-of-service text comes from GetXmlText and the other fields use ToXmlValue; each
    ' text is placed between the tags exactly as returned.
    Dim text As String = Me._SignalledLoS.GetXmlText()
    If text = "" Then
      tw.Write("<SignalledLoS/>")
    Else
      tw.Write("<SignalledLoS>" & text & "</SignalledLoS>")
    End If

    text = Me._DegreeOfSaturation.ToXmlValue()
    If text = "" Then
      tw.Write("<DegreeOfSaturation/>")
    Else
      tw.Write("<DegreeOfSaturation>" & text & "</DegreeOfSaturation>")
    End If

    text = Me._PracticalReserveCapacity.ToXmlValue()
    If text = "" Then
      tw.Write("<PracticalReserveCapacity/>")
    Else
      tw.Write("<PracticalReserveCapacity>" & text & "</PracticalReserveCapacity>")
    End If

    text = Me._CalculatedFlowEnteringLTS.ToXmlValue()
    If text = "" Then
      tw.Write("<CalculatedFlowEnteringLTS/>")
    Else
      tw.Write("<CalculatedFlowEnteringLTS>" & text & "</CalculatedFlowEnteringLTS>")
    End If

    text = Me._CalculatedSatFlow.ToXmlValue()
    If text = "" Then
      tw.Write("<CalculatedSatFlow/>")
    Else
      tw.Write("<CalculatedSatFlow>" & text & "</CalculatedSatFlow>")
    End If

    text = Me._ActualGreen.ToXmlValue()
    If text = "" Then
      tw.Write("<ActualGreen/>")
    Else
      tw.Write("<ActualGreen>" & text & "</ActualGreen>")
    End If

    text = Me._MeanDelayPerPCU.ToXmlValue()
    If text = "" Then
      tw.Write("<MeanDelayPerPCU/>")
    Else
      tw.Write("<MeanDelayPerPCU>" & text & "</MeanDelayPerPCU>")
    End If

    text = Me._MeanMaxQueue.ToXmlValue()
    If text = "" Then
      tw.Write("<MeanMaxQueue/>")
    Else
      tw.Write("<MeanMaxQueue>" & text & "</MeanMaxQueue>")
    End If

    text = Me._UtilisedStorage.ToXmlValue()
    If text = "" Then
      tw.Write("<UtilisedStorage/>")
    Else
      tw.Write("<UtilisedStorage>" & text & "</UtilisedStorage>")
    End If

    text = Me._WeightedCostOfDelay.ToXmlValue()
    If text = "" Then
      tw.Write("<WeightedCostOfDelay/>")
    Else
      tw.Write("<WeightedCostOfDelay>" & text & "</WeightedCostOfDelay>")
    End If

    text = Me._WeightedCostOfStops.ToXmlValue()
    If text = "" Then
      tw.Write("<WeightedCostOfStops/>")
    Else
      tw.Write("<WeightedCostOfStops>" & text & "</WeightedCostOfStops>")
    End If

    text = Me._PerformanceIndex.ToXmlValue()
    If text = "" Then
      tw.Write("<PerformanceIndex/>")
    Else
      tw.Write("<PerformanceIndex>" & text & "</PerformanceIndex>")
    End If

    ' Write adds no line breaks, so this closing tag lands on the same line as the twelve field
    ' elements, and WriteLine ends that line.
    tw.WriteLine("</VehicleSummary>")

  End Sub

#End Region

#Region " IEventUpdate Area "

  ''' <summary>
  ''' Raised for a change in any of the twelve fields; the subject passed on is the field that
  ''' changed, not this object.
  ''' </summary>
  Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

  ''' <summary>
  ''' A single handler serves every field through the Handles list, so a field added to the class
  ''' must also be listed here, or its changes will not be re-raised.
  ''' </summary>
  Private Sub Data_DataChgEvent(
ByVal subject As IHierarchyNode,
ByVal e As IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent,
_DegreeOfSaturation.DataChangedEvent,
_PracticalReserveCapacity.DataChangedEvent,
_CalculatedFlowEnteringLTS.DataChangedEvent,
_CalculatedSatFlow.DataChangedEvent,
_ActualGreen.DataChangedEvent,
_MeanDelayPerPCU.DataChangedEvent,
_MeanMaxQueue.DataChangedEvent,
_UtilisedStorage.DataChangedEvent,
_WeightedCostOfDelay.DataChangedEvent,
_WeightedCostOfStops.DataChangedEvent,
_PerformanceIndex.DataChangedEvent

    ' Passes the original subject and arguments through unchanged, so listeners can tell which
    ' field changed.
    RaiseEvent DataChangedEvent(subject, e)
  End Sub

#End Region

End Class
End Namespace
