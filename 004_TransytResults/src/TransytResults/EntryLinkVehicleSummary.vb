' Holds one entry link's vehicle results summary as twelve typed field objects owned by an
' EntryLinkResults parent. Its schema is the parent's "VehicleSummary" child schema. A constructor
' builds the fields and can set their initial values; they can then be filled from an XML node,
' copied from another summary during Merge, or written to a text stream as a <VehicleSummary>
' fragment. Every field is held WithEvents, so a change in any of them is raised again as this
' object's DataChangedEvent for listeners higher in the hierarchy. Dispose releases all fields and
' detaches the parent, after which the field properties return Nothing.
Imports Framework.DataModel.Types

Namespace TransytResults
  Public Class EntryLinkVehicleSummary : Implements System.IDisposable
    Implements Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary

#Region " IHierarchyNode "
    ''' <summary>
    ''' Typed view of the owning results object; it becomes Nothing once Dispose has run.
    ''' </summary>
    Public ReadOnly Property Parent() As EntryLinkResults
      Get
        Return _Parent
      End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
      Get
        ' Hands the same parent back through the hierarchy interface, so callers walking upward
        ' get Nothing for a detached or disposed summary rather than an exception.
        Return If(Me.Parent Is Nothing, Nothing, Me.Parent)
      End Get
    End Property
#End Region 'IHierarchyNode

    ''' <summary>
    ''' Set once by each constructor and cleared only by Dispose; there is no setter, so a summary
    ''' never moves to another parent.
    ''' </summary>
    Private _Parent As EntryLinkResults

#Region " Schema "
    ''' <summary>
    ''' ReadOnly, so the schema chosen in the constructor is fixed for the object's life; clones
    ''' share the source's schema object rather than looking it up again.
    ''' </summary>
    Private ReadOnly _ObjectXmlSchema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
      Get
        Return _ObjectXmlSchema
      End Get
    End Property
#End Region 'Schema

#Region " DataChangedEvent "

    ''' <summary>
    ''' Listeners on the summary receive the field-level change notifications forwarded by
    ''' DataChangedEventHandler.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' One handler serves all twelve WithEvents fields. It passes the original caller through
    ''' unchanged, so a listener can tell which field changed. Setting a field to Nothing in Dispose
    ''' detaches it from this handler.
    ''' </summary>
    Private Sub DataChangedEventHandler(ByVal caller As Core.IHierarchyNode, ByVal eventData As Core.IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
      RaiseEvent DataChangedEvent(caller, eventData)
    End Sub

#End Region 'DataChangedEvent

#Region " New "
    ''' <summary>
    ''' Shortcut for a fully defaulted summary: same as New(parentIn, True).
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkResults)
      Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, because the schema is looked up through it on the next lines.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkResults, ByVal SetDefaults As Boolean)
      _Parent = parentIn
      ' The schema is resolved before any field is constructed with Me as owner, so Schema already
      ' has a value if a field constructor reads it.
      _ObjectXmlSchema = Parent.Schema.Children("VehicleSummary")

      ' Fields are created by name against this owner. Each one is a separate object, so changing
      ' one summary's field never touches another summary.
      _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")
      _DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
      _PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")
      _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
      _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
      _ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
      _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
      _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
      _UtilisedStorage = New DataTypes.DoubleField(Me, "UtilisedStorage")
      _WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
      _WeightedCostOfStops = New DataTypes.DoubleField(Me, "WeightedCostOfStops")
      _PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")

      ' With SetDefaults False the fields exist but keep whatever state their constructors leave.
      ' This suits callers that load or copy values straight afterwards.
      If SetDefaults Then
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
        Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)

      End If
    End Sub
    ''' <summary>
    ''' Builds empty fields that reuse the schema objects of itemToClone's fields; no values are
    ''' copied here. Merge follows this with AddChild to copy the values.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkResults, ByVal itemToClone As EntryLinkVehicleSummary)
      _Parent = parentIn
      ' Takes the schema from the source summary instead of from parentIn, so parentIn may be
      ' Nothing here without failing.
      _ObjectXmlSchema = itemToClone.Schema

      _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
      _DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
      _PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
      _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
      _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
      _ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
      _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
      _MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
      _UtilisedStorage = New DataTypes.DoubleField(Me, itemToClone._UtilisedStorage.Schema)
      _WeightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
      _WeightedCostOfStops = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
      _PerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._PerformanceIndex.Schema)
    End Sub
#End Region 'New

#Region " IDisposable Support "
    ''' <summary>
    ''' Guards Dispose so that a second call skips the field clean-up. The fields are Nothing by
    ''' then and would otherwise throw.
    ''' </summary>
    Private _IsDisposed As Boolean ' To detect redundant calls

    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
      Get
        Return _IsDisposed
      End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' The whole clean-up is skipped on repeat calls, so calling Dispose more than once is
      ' harmless.
      If Not Me._IsDisposed Then
        ' Fields are disposed only on the explicit path (disposing True). Each reference is then
        ' cleared so the WithEvents handlers detach and later property reads return Nothing.
        If disposing Then
          _SignalledLoS.Dispose()
          _SignalledLoS = Nothing
          _DegreeOfSaturation.Dispose()
          _DegreeOfSaturation = Nothing
          _PracticalReserveCapacity.Dispose()
          _PracticalReserveCapacity = Nothing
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
          _UtilisedStorage.Dispose()
          _UtilisedStorage = Nothing
          _WeightedCostOfDelay.Dispose()
          _WeightedCostOfDelay = Nothing
          _WeightedCostOfStops.Dispose()
          _WeightedCostOfStops = Nothing
          _PerformanceIndex.Dispose()
          _PerformanceIndex = Nothing

          ' Breaks the upward link so the parent is no longer reachable from this disposed node.
          _Parent = Nothing
        End If
      End If
      ' Set even when disposing is False, so IsDisposed reports True after either path.
      Me._IsDisposed = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Runs the managed clean-up; SuppressFinalize then tells the runtime that no finaliser pass
      ' is needed for this object.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

#Region " Cloning "
    ''' <summary>
    ''' Produces a copy under parentIn in two steps: the cloning constructor builds schema-matched
    ''' empty fields, then AddChild(Me) copies every value across. parentIn must be an
    ''' EntryLinkResults or Nothing, or DirectCast throws.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      Dim newVehicleSummary As New EntryLinkVehicleSummary(DirectCast(parentIn, EntryLinkResults), Me)
      ' Without this call the copy would have fields but no values from this summary.
      Call newVehicleSummary.AddChild(Me)
      Return newVehicleSummary
    End Function
    Public Sub AddChild(ByVal itemIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      ' Throws InvalidCastException unless itemIn is a EntryLinkVehicleSummary. Every field is overwritten
      ' from objIn, so this replaces values rather than adding to them.
      Dim objIn As EntryLinkVehicleSummary = DirectCast(itemIn, EntryLinkVehicleSummary)

      ' Each field copies from the field of the same name, so both summaries must have live
      ' (undisposed) fields when this runs.
      Call _SignalledLoS.CopyFrom(objIn._SignalledLoS)
      Call _DegreeOfSaturation.CopyFrom(objIn._DegreeOfSaturation)
      Call _PracticalReserveCapacity.CopyFrom(objIn._PracticalReserveCapacity)
      Call _CalculatedFlowEnteringLTS.CopyFrom(objIn._CalculatedFlowEnteringLTS)
      Call _CalculatedSatFlow.CopyFrom(objIn._CalculatedSatFlow)
      Call _ActualGreen.CopyFrom(objIn._ActualGreen)
      Call _MeanDelayPerPCU.CopyFrom(objIn._MeanDelayPerPCU)
      Call _MeanMaxQueue.CopyFrom(objIn._MeanMaxQueue)
      Call _UtilisedStorage.CopyFrom(objIn._UtilisedStorage)
      Call _WeightedCostOfDelay.CopyFrom(objIn._WeightedCostOfDelay)
      Call _WeightedCostOfStops.CopyFrom(objIn._WeightedCostOfStops)
      Call _PerformanceIndex.CopyFrom(objIn._PerformanceIndex)
    End Sub
#End Region

#Region " Serialisation "
    ''' <summary>
    ''' Fills fields from the matching child elements of xmlNodeIn, looked up by element name
    ''' relative to that node. A missing child leaves that field's current value alone, so a partial
    ''' node updates only the fields it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNodeIn As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
      Dim ChildNode As System.Xml.XmlNode

      ChildNode = xmlNodeIn.SelectSingleNode("SignalledLoS")
      ' SignalledLoS is a MetaString and is read with ReadXml; the other eleven fields use
      ' LoadFromXml.
      If ChildNode IsNot Nothing Then _SignalledLoS.ReadXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("DegreeOfSaturation")
      If ChildNode IsNot Nothing Then _DegreeOfSaturation.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("PracticalReserveCapacity")
      If ChildNode IsNot Nothing Then _PracticalReserveCapacity.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("CalculatedFlowEnteringLTS")
      If ChildNode IsNot Nothing Then _CalculatedFlowEnteringLTS.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("CalculatedSatFlow")
      If ChildNode IsNot Nothing Then _CalculatedSatFlow.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("ActualGreen")
      If ChildNode IsNot Nothing Then _ActualGreen.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("MeanDelayPerPCU")
      If ChildNode IsNot Nothing Then _MeanDelayPerPCU.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("MeanMaxQueue")
      If ChildNode IsNot Nothing Then _MeanMaxQueue.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("UtilisedStorage")
      If ChildNode IsNot Nothing Then _UtilisedStorage.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("WeightedCostOfDelay")
      If ChildNode IsNot Nothing Then _WeightedCostOfDelay.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("WeightedCostOfStops")
      If ChildNode IsNot Nothing Then _WeightedCostOfStops.LoadFromXml(ChildNode)
      ChildNode = xmlNodeIn.SelectSingleNode("PerformanceIndex")
      If ChildNode IsNot Nothing Then _PerformanceIndex.LoadFromXml(ChildNode)
    End Sub
    ''' <summary>
    ''' Emits a &lt;VehicleSummary&gt; element holding all twelve fields in a fixed order. When
    ''' PermittedTrafficChecker refuses this object's schema, nothing at all is written, not even an
    ''' empty element.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
      Dim tempString As String

      If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then

        ' The opening tag ends with a line break. The field elements use Write, so they all land
        ' on one line, and the closing tag ends that line.
        streamWriterIn.WriteLine("<VehicleSummary>")

        ' SignalledLoS text comes from GetXmlText; every other field uses ToXmlValue.
        tempString = _SignalledLoS.GetXmlText
        ' In Visual Basic a Nothing string also equals "", so a missing value gives a self-closing
        ' element. For example, empty text writes <SignalledLoS/>, while "A" writes
        ' <SignalledLoS>A</SignalledLoS>.
        If tempString = "" Then
          streamWriterIn.Write("<SignalledLoS/>")
        Else
          streamWriterIn.Write("<SignalledLoS>" & tempString & "</SignalledLoS>")
        End If
        ' The same empty-or-wrapped pattern repeats for each field. For example, a
        ' DegreeOfSaturation value text of "0.85" becomes
        ' <DegreeOfSaturation>0.85</DegreeOfSaturation>.
        tempString = _DegreeOfSaturation.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<DegreeOfSaturation/>")
        Else
          streamWriterIn.Write("<DegreeOfSaturation>" & tempString & "</DegreeOfSaturation>")
        End If
        tempString = _PracticalReserveCapacity.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<PracticalReserveCapacity/>")
        Else
          streamWriterIn.Write("<PracticalReserveCapacity>" & tempString & "</PracticalReserveCapacity>")
        End If
        tempString = _CalculatedFlowEnteringLTS.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<CalculatedFlowEnteringLTS/>")
        Else
          streamWriterIn.Write("<CalculatedFlowEnteringLTS>" & tempString & "</CalculatedFlowEnteringLTS>")
        End If
        tempString = _CalculatedSatFlow.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<CalculatedSatFlow/>")
        Else
          streamWriterIn.Write("<CalculatedSatFlow>" & tempString & "</CalculatedSatFlow>")
        End If
        tempString = _ActualGreen.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<ActualGreen/>")
        Else
          streamWriterIn.Write("<ActualGreen>" & tempString & "</ActualGreen>")
        End If
        tempString = _MeanDelayPerPCU.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<MeanDelayPerPCU/>")
        Else
          streamWriterIn.Write("<MeanDelayPerPCU>" & tempString & "</MeanDelayPerPCU>")
        End If
        tempString = _MeanMaxQueue.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<MeanMaxQueue/>")
        Else
          streamWriterIn.Write("<MeanMaxQueue>" & tempString & "</MeanMaxQueue>")
        End If
        tempString = _UtilisedStorage.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<UtilisedStorage/>")
        Else
          streamWriterIn.Write("<UtilisedStorage>" & tempString & "</UtilisedStorage>")
        End If
        tempString = _WeightedCostOfDelay.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<WeightedCostOfDelay/>")
        Else
          streamWriterIn.Write("<WeightedCostOfDelay>" & tempString & "</WeightedCostOfDelay>")
        End If
        tempString = _WeightedCostOfStops.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<WeightedCostOfStops/>")
        Else
          streamWriterIn.Write("<WeightedCostOfStops>" & tempString & "</WeightedCostOfStops>")
        End If
        tempString = _PerformanceIndex.ToXmlValue
        If tempString = "" Then
          streamWriterIn.Write("<PerformanceIndex/>")
        Else
          streamWriterIn.Write("<PerformanceIndex>" & tempString & "</PerformanceIndex>")
        End If

        ' WriteLine ends the single line of field elements and closes the wrapper element.
        streamWriterIn.WriteLine("</VehicleSummary>")
      End If

    End Sub
#End Region

#Region " Properties"

    ''' <summary>
    ''' WithEvents wires this field into DataChangedEventHandler. Its initial Nothing is replaced in
    ''' every constructor before any use.
    ''' </summary>
    Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString = Nothing
    ''' <summary>
    ''' Each property below is read-only: callers change values through the returned field object,
    ''' never by swapping it, so event wiring stays intact.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SignalledLoS As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.SignalledLoS
      Get
        Return _SignalledLoS
      End Get
    End Property
    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.DegreeOfSaturation
      Get
        Return _DegreeOfSaturation
      End Get
    End Property
    Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PracticalReserveCapacity As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PracticalReserveCapacity
      Get
        Return _PracticalReserveCapacity
      End Get
    End Property
    Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedFlowEnteringLTS
      Get
        Return _CalculatedFlowEnteringLTS
      End Get
    End Property
    Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedSatFlow
      Get
        Return _CalculatedSatFlow
      End Get
    End Property
    Private WithEvents _ActualGreen As DataTypes.DoubleField = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.ActualGreen
      Get
        Return _ActualGreen
      End Get
    End Property
    Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanDelayPerPCU
      Get
        Return _MeanDelayPerPCU
      End Get
    End Property
    ''' <summary>
    ''' MeanMaxQueue is held as a ScalarNode rather than a DoubleField, but it follows the same
    ''' create, copy, read and write steps as the others.
    ''' </summary>
    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueue As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanMaxQueue
      Get
        Return _MeanMaxQueue
      End Get
    End Property
    Private WithEvents _UtilisedStorage As DataTypes.DoubleField = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UtilisedStorage As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.UtilisedStorage
      Get
        Return _UtilisedStorage
      End Get
    End Property
    Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfDelay
      Get
        Return _WeightedCostOfDelay
      End Get
    End Property
    Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfStops As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfStops
      Get
        Return _WeightedCostOfStops
      End Get
    End Property
    ''' <summary>
    ''' Last of the twelve fields. Any new field needs matching lines in the event Handles list, all
    ''' three constructors, Dispose, AddChild, the XML reader and WriteText.
    ''' </summary>
    Private WithEvents _PerformanceIndex As DataTypes.DoubleField = Nothing
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PerformanceIndex As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PerformanceIndex
      Get
        Return _PerformanceIndex
      End Get
    End Property

#End Region

  End Class
End Namespace
