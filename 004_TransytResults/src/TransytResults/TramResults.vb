' Holds one time segment's tram results for a TrafficStream: a reported time-segment integer plus
' nine result sections, each created with this object as its owner. The constructors either build
' fresh sections, optionally filling defaults, or copy-construct each section from another
' instance, and Merge pairs the copy constructor with AddChild. Data changes raised by any member
' are relayed outward through the single DataChangedEvent. WriteXml pulls matching nodes out of an
' XML node and hands each to its member, WriteText streams the whole block as XML text, and
' Dispose releases every member and the parent link.
Imports Core
Imports SchemaModel
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
''' <summary>
''' Every section field is created in both constructors and only cleared by Dispose, so outside of
''' disposal the section properties never return Nothing.
''' </summary>
Public Class TramResults
    Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem
    Implements TRANSYTDataModel.TRANSYTData.ILTSResults

    ''' <summary>
    ''' Raised only by theItem_DataChanged, which forwards the original sender and arguments from
    ''' whichever member changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by every constructor and cleared by Dispose; Parent and the IHierarchyNode.Parent view
    ''' both read it.
    ''' </summary>
    Private parentStream As TrafficStream
    ''' <summary>
    ''' Comes from the parent's schema child named "TramResults", or is reused from the source
    ''' object when cloning; WriteText checks it before writing anything.
    ''' </summary>
    Private ReadOnly schemaElement As SchemaElement
    ''' <summary>
    ''' Starts False and changes only through IsInCollection; nothing else in this class reads it.
    ''' </summary>
    Private isInCollectionValue As Boolean = False

    Public ReadOnly Property Parent() As TrafficStream
        Get
            Return parentStream
        End Get
    End Property
    ''' <summary>
    ''' Private so the hierarchy sees the parent as a plain IModelObject while callers of this class
    ''' get the typed Parent.
    ''' </summary>
    Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return parentStream
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaElement
        End Get
    End Property

    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return isInCollectionValue
        End Get
        Set(ByVal value As Boolean)
            isInCollectionValue = value
        End Set
    End Property

    ''' <summary>
    ''' Same as passing SetDefaults = True, so the time segment and all sections get their initial
    ''' values.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing and its Schema must have a "TramResults" child, otherwise the
    ''' lookup below fails before any member exists.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal SetDefaults As Boolean)
        parentStream = parentIn
        schemaElement = parentStream.Schema.Children("TramResults")

        ' Create all member variables
        _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
        _VehicleSummary = New TramVehicleSummary(Me, SetDefaults)
        _PedestrianSummary = New TramPedestrianSummary(Me, SetDefaults)
        _FlowsAndSignals = New TramFlowsAndSignals(Me, SetDefaults)
        _StopsAndDelays = New TramStopsAndDelays(Me, SetDefaults)
        _QueuesAndBlocking = New TramQueuesAndBlocking(Me, SetDefaults)
        _FuelConsumption = New FuelResultsModel(Me, SetDefaults)
        _JourneyTimes = New TramJourneyTimesResults(Me, SetDefaults)
        _Flare = New TramFlareResults(Me, SetDefaults)
        _Advanced = New TramAdvancedResults(Me, SetDefaults)

        ' Only the time-segment field is initialised here; each section receives SetDefaults and
        ' decides for itself.
        If SetDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
    End Sub


    ''' <summary>
    ''' The time-segment field receives only the source's schema, not its value; Merge follows this
    ''' constructor with AddChild, which copies the value across.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal itemToClone As TramResults)
        parentStream = parentIn
        schemaElement = itemToClone.Schema

        ' Create all member variables
        _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
        _VehicleSummary = New TramVehicleSummary(Me, itemToClone._VehicleSummary)
        _PedestrianSummary = New TramPedestrianSummary(Me, itemToClone._PedestrianSummary)
        _FlowsAndSignals = New TramFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
        _StopsAndDelays = New TramStopsAndDelays(Me, itemToClone._StopsAndDelays)
        _QueuesAndBlocking = New TramQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
        _FuelConsumption = New FuelResultsModel(Me, itemToClone._FuelConsumption)
        _JourneyTimes = New TramJourneyTimesResults(Me, itemToClone._JourneyTimes)
        _Flare = New TramFlareResults(Me, itemToClone._Flare)
        _Advanced = New TramAdvancedResults(Me, itemToClone._Advanced)
    End Sub


#Region "IDisposable Support"
    ''' <summary>
    ''' Once True it stays True; IsDisposed exposes it.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Guards against a second call, which then does nothing because every field below is
        ' already Nothing.
        If Not Me.disposedValue Then
            If disposing Then
                ' Each member is disposed and then set to Nothing; because the fields are
                ' WithEvents, clearing them also detaches theItem_DataChanged. After this the
                ' object must not be used, since WriteText, AddChild and the property getters
                ' would meet Nothing.
                _AttTimeSegment.Dispose()
                _AttTimeSegment = Nothing

                _VehicleSummary.Dispose()
                _VehicleSummary = Nothing

                _PedestrianSummary.Dispose()
                _PedestrianSummary = Nothing

                _FlowsAndSignals.Dispose()
                _FlowsAndSignals = Nothing

                _StopsAndDelays.Dispose()
                _StopsAndDelays = Nothing

                _QueuesAndBlocking.Dispose()
                _QueuesAndBlocking = Nothing

                _FuelConsumption.Dispose()
                _FuelConsumption = Nothing

                _JourneyTimes.Dispose()
                _JourneyTimes = Nothing

                _Flare.Dispose()
                _Flare = Nothing

                _Advanced.Dispose()
                _Advanced = Nothing

                ' Drops the link to the owning stream so this object no longer holds it.
                parentStream = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) skips releasing the members.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already released everything, so no finalizer work is needed.
        GC.SuppressFinalize(Me)
    End Sub

    Public ReadOnly Property IsDisposed As Boolean Implements ILTSResults.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

#End Region

    ''' <summary>
    ''' objParent must be a TrafficStream, or CType throws InvalidCastException. The copy
    ''' constructor builds the section structure under the new parent, then AddChild(Me) copies the
    ''' time-segment value and lets each section take over its own data, and the new object is
    ''' returned.
    ''' </summary>
    Public Function Merge(ByVal objParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newItem As TrafficStream = CType(objParent, TrafficStream)
        Dim retVal As New TramResults(newItem, Me)
        retVal.AddChild(Me)
        Return retVal
    End Function

    ''' <summary>
    ''' itemToAssign must be a TramResults or the cast throws. The time segment is copied directly
    ''' with CopyFrom, while each section delegates to its own AddChild, in the same order the
    ''' constructors create them.
    ''' </summary>
    Public Sub AddChild(ByVal itemToAssign As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim obj As TramResults = CType(itemToAssign, TramResults)
        _AttTimeSegment.CopyFrom(obj._AttTimeSegment)
        _VehicleSummary.AddChild(obj._VehicleSummary)
        _PedestrianSummary.AddChild(obj._PedestrianSummary)
        _FlowsAndSignals.AddChild(obj._FlowsAndSignals)
        _StopsAndDelays.AddChild(obj._StopsAndDelays)
        _QueuesAndBlocking.AddChild(obj._QueuesAndBlocking)
        _FuelConsumption.AddChild(obj._FuelConsumption)
        _JourneyTimes.AddChild(obj._JourneyTimes)
        _Flare.AddChild(obj._Flare)
        _Advanced.AddChild(obj._Advanced)
    End Sub

    ''' <summary>
    ''' Each lookup is optional: a missing attribute or element leaves that member as it was. For
    ''' example, a node containing only a Flare element updates _Flare and nothing else.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

        Dim node As System.Xml.XmlNode

        ' "@TimeSegment" is an XPath attribute selector, while the other names select child
        ' elements of sourceNode.
        node = sourceNode.SelectSingleNode("@TimeSegment")
        If node IsNot Nothing Then _AttTimeSegment.LoadFromXml(node)

        node = sourceNode.SelectSingleNode("VehicleSummary")
        If node IsNot Nothing Then _VehicleSummary.WriteXml(node)

        node = sourceNode.SelectSingleNode("PedestrianSummary")
        If node IsNot Nothing Then _PedestrianSummary.WriteXml(node)

        node = sourceNode.SelectSingleNode("FlowsAndSignals")
        If node IsNot Nothing Then _FlowsAndSignals.WriteXml(node)

        node = sourceNode.SelectSingleNode("StopsAndDelays")
        If node IsNot Nothing Then _StopsAndDelays.WriteXml(node)

        node = sourceNode.SelectSingleNode("QueuesAndBlocking")
        If node IsNot Nothing Then _QueuesAndBlocking.WriteXml(node)

        node = sourceNode.SelectSingleNode("FuelConsumption")
        If node IsNot Nothing Then _FuelConsumption.WriteXml(node)

        node = sourceNode.SelectSingleNode("JourneyTimes")
        If node IsNot Nothing Then _JourneyTimes.WriteXml(node)

        node = sourceNode.SelectSingleNode("Flare")
        If node IsNot Nothing Then _Flare.WriteXml(node)

        node = sourceNode.SelectSingleNode("Advanced")
        If node IsNot Nothing Then _Advanced.WriteXml(node)

    End Sub

    ''' <summary>
    ''' Writes nothing at all, not even an empty element, when the schema is not permitted.
    ''' Otherwise the output is an opening element carrying the TimeSegment attribute, then each
    ''' section's own text, then the closing tag.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) = False Then Return

        writer.Write("<TramResults")

        writer.Write(" TimeSegment=""")
        ' ToXmlValue supplies the text placed between the quotes, e.g. TimeSegment="3" followed by
        ' ">" on the same line.
        writer.Write(_AttTimeSegment.ToXmlValue())
        writer.Write("""")
        writer.WriteLine(">")

        ' Section order here matches the order WriteXml reads them and the constructors create
        ' them.
        _VehicleSummary.WriteText(writer)
        _PedestrianSummary.WriteText(writer)
        _FlowsAndSignals.WriteText(writer)
        _StopsAndDelays.WriteText(writer)
        _QueuesAndBlocking.WriteText(writer)
        _FuelConsumption.WriteText(writer)
        _JourneyTimes.WriteText(writer)
        _Flare.WriteText(writer)
        _Advanced.WriteText(writer)

        writer.WriteLine("</TramResults>")
    End Sub

    ''' <summary>
    ''' One handler covers all ten members; senderItem stays the member that changed rather than
    ''' this object, so listeners can tell which part was edited.
    ''' </summary>
    Private Sub theItem_DataChanged(ByVal senderItem As IHierarchyNode, ByVal PropertyChanged As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent
        RaiseEvent DataChangedEvent(senderItem, PropertyChanged)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on theItem_DataChanged attaches to whatever
    ''' instance is stored here.
    ''' </summary>
    Private WithEvents _AttTimeSegment As ReportedIntField

    ''' <summary>
    ''' One property satisfies both ITimeSegmentItem and ILTSResults, so both interfaces see the
    ''' same field.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment, TRANSYTDataModel.TRANSYTData.ILTSResults.AttTimesegment
        Get
            Return _AttTimeSegment
        End Get
    End Property


    Private WithEvents _VehicleSummary As TramVehicleSummary
    ''' <summary>
    ''' Each section has a private interface view and a public typed property, both returning the
    ''' same field.
    ''' </summary>
    Private ReadOnly Property ILTSResults_VehicleSummary() As TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary Implements ILTSResults.VehicleSummary
        Get
            Return _VehicleSummary
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property VehicleSummary() As TramVehicleSummary
        Get
            Return _VehicleSummary
        End Get
    End Property

    Private WithEvents _PedestrianSummary As TramPedestrianSummary
    Private ReadOnly Property ILTSResults_PedestrianSummary() As TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary Implements ILTSResults.PedestrianSummary
        Get
            Return _PedestrianSummary
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property PedestrianSummary() As TramPedestrianSummary
        Get
            Return _PedestrianSummary
        End Get
    End Property

    Private WithEvents _FlowsAndSignals As TramFlowsAndSignals
    Private ReadOnly Property ILTSResults_FlowsAndSignals() As TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals Implements ILTSResults.FlowsAndSignals
        Get
            Return _FlowsAndSignals
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowsAndSignals() As TramFlowsAndSignals
        Get
            Return _FlowsAndSignals
        End Get
    End Property

    Private WithEvents _StopsAndDelays As TramStopsAndDelays
    Private ReadOnly Property ILTSResults_StopsAndDelays() As TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays Implements ILTSResults.StopsAndDelays
        Get
            Return _StopsAndDelays
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property StopsAndDelays() As TramStopsAndDelays
        Get
            Return _StopsAndDelays
        End Get
    End Property

    Private WithEvents _QueuesAndBlocking As TramQueuesAndBlocking
    Private ReadOnly Property ILTSResults_QueuesAndBlocking() As TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking Implements ILTSResults.QueuesAndBlocking
        Get
            Return _QueuesAndBlocking
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property QueuesAndBlocking() As TramQueuesAndBlocking
        Get
            Return _QueuesAndBlocking
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other sections this field is a FuelResultsModel, yet it is built, merged, read,
    ''' written and disposed through the same calls.
    ''' </summary>
    Private WithEvents _FuelConsumption As FuelResultsModel
    Private ReadOnly Property ILTSResults_FuelConsumption() As TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption Implements ILTSResults.FuelConsumption
        Get
            Return _FuelConsumption
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumption() As FuelResultsModel
        Get
            Return _FuelConsumption
        End Get
    End Property

    Private WithEvents _JourneyTimes As TramJourneyTimesResults
    Private ReadOnly Property ILTSResults_JourneyTimes() As TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes Implements ILTSResults.JourneyTimes
        Get
            Return _JourneyTimes
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property JourneyTimes() As TramJourneyTimesResults
        Get
            Return _JourneyTimes
        End Get
    End Property

    Private WithEvents _Flare As TramFlareResults
    Private ReadOnly Property ILTSResults_Flare() As TRANSYTDataModel.TRANSYTData.IResultsFlare Implements ILTSResults.Flare
        Get
            Return _Flare
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property Flare() As TramFlareResults
        Get
            Return _Flare
        End Get
    End Property

    ''' <summary>
    ''' The last section everywhere: created last, disposed last, read and written last.
    ''' </summary>
    Private WithEvents _Advanced As TramAdvancedResults
    Private ReadOnly Property ILTSResults_Advanced() As TRANSYTDataModel.TRANSYTData.IResultsAdvanced Implements ILTSResults.Advanced
        Get
            Return _Advanced
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property Advanced() As TramAdvancedResults
        Get
            Return _Advanced
        End Get
    End Property
End Class
End Namespace
