' Holds a network-wide vehicle results summary as a set of child field objects owned by one node,
' and moves their values between XML input, text output and other instances. The constructors
' create every field against this node, either with defaults or (when cloning) bare with copied
' schemas. Merge pairs the cloning constructor with AddChild to produce a copy under a new parent.
' WriteXml loads values from an XML node, and WriteText emits them as element text behind a
' permission check. Dispose releases every field and the parent link once, and each method visits
' the fields in the same order.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.IO

Imports Framework
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData

    ''' <summary>
    ''' Network-wide vehicle results summary holding twelve result fields. Each field is built under
    ''' this node with the schema child of the same name, and change events from all of them surface
    ''' through DataChangedEvent.
    ''' </summary>
    Public Class NetworkResultsVehicleSummary
        Implements IDisposable, IModelObject, IResultsVehicleSummary


#Region "private variables"

        ''' <summary>
        ''' Not ReadOnly because Dispose clears it; until then it is the node whose schema the
        ''' two-argument constructor searched.
        ''' </summary>
        Private _Parent As NetworkResults
        ''' <summary>
        ''' Set once in a constructor and never cleared, so Schema still answers after Dispose even
        ''' though the fields and Parent are Nothing.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Each field is WithEvents, so the Handles clause on DataChanged follows whatever object
        ''' the field holds: assigning a new object moves the handler to it. SignalledLoS is the
        ''' only field of a different kind, and it uses ReadXml and GetXmlText where the others use
        ''' LoadFromXml and ToXmlValue. Adding a field means touching the declaration, a property,
        ''' both constructors, the defaults block, Dispose, AddChild, WriteXml, WriteText and the
        ''' Handles list.
        ''' </summary>
        Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString
        Private WithEvents _DegreeOfSaturation As DoubleField
        Private WithEvents _PracticalReserveCapacity As DoubleField
        Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
        Private WithEvents _CalculatedSatFlow As FlowPcuNode
        Private WithEvents _ActualGreen As DoubleField
        Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
        Private WithEvents _MeanMaxQueue As ScalarNode
        Private WithEvents _UtilisedStorage As DoubleField
        Private WithEvents _WeightedCostOfDelay As DoubleField
        Private WithEvents _WeightedCostOfStops As DoubleField
        Private WithEvents _PerformanceIndex As DoubleField

#End Region

#Region "events"

        ''' <summary>
        ''' Nothing in this class raises this except DataChanged, so it fires only when one of the
        ''' owned fields raises its own event.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region "properties"

        ''' <summary>
        ''' Returns Nothing once Dispose(True) has run.
        ''' </summary>
        Public ReadOnly Property Parent() As NetworkResults
            Get
                Return Me._Parent
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface member, so IHierarchyNode callers get the same parent typed as
        ''' IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return Me._Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return Me._Schema
            End Get
        End Property

        ''' <summary>
        ''' Each property hands back the field object itself rather than its value, so anything done
        ''' to the returned object acts on this summary's field and on what WriteText later emits.
        ''' All twelve properties carry the same attribute arguments.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property SignalledLoS() As Framework.DataModel.Types.MetaString Implements IResultsVehicleSummary.SignalledLoS
            Get
                Return Me._SignalledLoS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsVehicleSummary.DegreeOfSaturation
            Get
                Return Me._DegreeOfSaturation
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsVehicleSummary.PracticalReserveCapacity
            Get
                Return Me._PracticalReserveCapacity
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements IResultsVehicleSummary.CalculatedFlowEnteringLTS
            Get
                Return Me._CalculatedFlowEnteringLTS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements IResultsVehicleSummary.CalculatedSatFlow
            Get
                Return Me._CalculatedSatFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ActualGreen() As DoubleField Implements IResultsVehicleSummary.ActualGreen
            Get
                Return Me._ActualGreen
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements IResultsVehicleSummary.MeanDelayPerPCU
            Get
                Return Me._MeanDelayPerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsVehicleSummary.MeanMaxQueue
            Get
                Return Me._MeanMaxQueue
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UtilisedStorage() As DoubleField Implements IResultsVehicleSummary.UtilisedStorage
            Get
                Return Me._UtilisedStorage
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements IResultsVehicleSummary.WeightedCostOfDelay
            Get
                Return Me._WeightedCostOfDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfStops() As DoubleField Implements IResultsVehicleSummary.WeightedCostOfStops
            Get
                Return Me._WeightedCostOfStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PerformanceIndex() As DoubleField Implements IResultsVehicleSummary.PerformanceIndex
            Get
                Return Me._PerformanceIndex
            End Get
        End Property

#End Region

#Region "constructors / disposers"


        ''' <summary>
        ''' Same as the two-argument constructor with defaults applied.
        ''' </summary>
        Public Sub New(parentIn As NetworkResults)
            ' Passing True means a summary made this way always has every field run through
            ' InitializeFieldValue before the caller sees it.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The field name strings here must stay identical to the element names WriteXml selects
        ''' and WriteText writes, or values will not round-trip between the two.
        ''' </summary>
        Public Sub New(parentIn As NetworkResults, SetDefaults As Boolean)
            MyBase.New()
            Me._Parent = parentIn
            ' The schema is looked up by name under the parent's schema, so parentIn must not be
            ' Nothing.
            Me._Schema = Me._Parent.Schema.Children("VehicleSummary")

            ' The fields are created only after _Schema is assigned, so a field constructor that
            ' inspects its owner's Schema finds it already set.
            Me._SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")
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
            ' With SetDefaults False the fields are left as their constructors make them.
            If SetDefaults Then
                ' Each field is passed to InitializeFieldValue separately, in the same order in
                ' which the fields were created.
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SignalledLoS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedFlowEnteringLTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedSatFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ActualGreen)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanDelayPerPCU)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UtilisedStorage)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfDelay)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfStops)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)
            End If
        End Sub


        ''' <summary>
        ''' Copies only the schemas, not the values, and applies no defaults; Merge follows this
        ''' with AddChild to fill in the values.
        ''' </summary>
        Public Sub New(parentIn As NetworkResults, itemToClone As NetworkResultsVehicleSummary)
            ' parentIn is only stored, never dereferenced, because the schema comes from
            ' itemToClone instead of a lookup under the parent.
            MyBase.New()
            Me._Parent = parentIn
            ' itemToClone must not be disposed: its fields would be Nothing and reading their
            ' Schema would throw NullReferenceException.
            Me._Schema = itemToClone.Schema

            ' Each new field takes the schema object of the matching field in itemToClone, so the
            ' clone mirrors that instance's schemas even if they differ from what a lookup under
            ' parentIn would give.
            Me._SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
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


#Region "Dispose"

        ''' <summary>
        ''' Backs IsDisposed, and it is the guard that makes a repeat Dispose call do nothing.
        ''' </summary>
        Private _IsDisposed As Boolean = False
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me._IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The disposed flag is set whether or not disposing is True, so any second call does
        ''' nothing. After a call with True, every field and the parent are Nothing and the
        ''' properties return Nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            ' A second call skips this whole block, so fields already set to Nothing are never
            ' dereferenced again.
            If Me._IsDisposed = False Then
                ' With disposing False, as from a finalizer path, the fields are left alone and
                ' only the flag is set below.
                If disposing = True Then
                    ' Setting a WithEvents field to Nothing also detaches the DataChanged handler
                    ' from it.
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
                    ' The parent link is dropped last, after every field has been released.
                    Me._Parent = Nothing
                End If
            End If
            ' Placed outside both Ifs so the object is marked disposed even when disposing is
            ' False.
            Me._IsDisposed = True
        End Sub


        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Passing True releases the fields; a subclass overriding the Overridable
            ' Dispose(Boolean) would receive this call.
            Dispose(True)
            ' Tells the runtime not to finalize this object, since Dispose(True) has already
            ' released everything.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#End Region

#Region "shared constructors / disposers /factories"

        ''' <summary>
        ''' Builds a fresh summary under parentIn that shares this instance's schemas, then copies
        ''' this instance's values into it. parentIn must be a NetworkResults, or DirectCast throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' For example, summary A under network N1 calling A.Merge(N2) gives B with Parent N2,
            ' A's schemas and A's field values, while A itself is unchanged.
            Dim p As NetworkResults = DirectCast(parentIn, NetworkResults)
            ' The cloning constructor leaves the values unset, which is why AddChild must follow
            ' before the result is returned.
            Dim result As New NetworkResultsVehicleSummary(p, Me)
            ' Passing Me as source makes the new instance pull its values from this one; the copy
            ' goes from this summary to result.
            result.AddChild(Me)

            Return result
        End Function

        ''' <summary>
        ''' This replaces rather than appends: every value here is overwritten from source. Source
        ''' must be a NetworkResultsVehicleSummary, or DirectCast throws InvalidCastException.
        ''' Neither object may be disposed, since their fields would then be Nothing.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' A source of Nothing passes DirectCast unchanged and then fails with
            ' NullReferenceException at the first field access.
            Dim c As NetworkResultsVehicleSummary = DirectCast(source, NetworkResultsVehicleSummary)

            ' Fields are overwritten one at a time in declaration order, so if a CopyFrom throws
            ' partway, the earlier fields already hold the source's values and the later ones keep
            ' their old ones.
            Me._SignalledLoS.CopyFrom(c._SignalledLoS)
            Me._DegreeOfSaturation.CopyFrom(c._DegreeOfSaturation)
            Me._PracticalReserveCapacity.CopyFrom(c._PracticalReserveCapacity)
            Me._CalculatedFlowEnteringLTS.CopyFrom(c._CalculatedFlowEnteringLTS)
            Me._CalculatedSatFlow.CopyFrom(c._CalculatedSatFlow)
            Me._ActualGreen.CopyFrom(c._ActualGreen)
            Me._MeanDelayPerPCU.CopyFrom(c._MeanDelayPerPCU)
            Me._MeanMaxQueue.CopyFrom(c._MeanMaxQueue)
            Me._UtilisedStorage.CopyFrom(c._UtilisedStorage)
            Me._WeightedCostOfDelay.CopyFrom(c._WeightedCostOfDelay)
            Me._WeightedCostOfStops.CopyFrom(c._WeightedCostOfStops)
            Me._PerformanceIndex.CopyFrom(c._PerformanceIndex)
        End Sub

#End Region

#Region "read/write"

        ''' <summary>
        ''' Despite its name, this reads values in: each field loads from the child element of the
        ''' same name. A missing element leaves that field as it was, so values from defaults or an
        ''' earlier load survive a partial document.
        ''' </summary>
        Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml

            ' A bare name in SelectSingleNode is an XPath step that matches only direct child
            ' elements of xmlNode and returns the first match, so a duplicated element loads only
            ' its first occurrence.
            Dim xmlChild As XmlNode = xmlNode.SelectSingleNode("SignalledLoS")

            If Not xmlChild Is Nothing Then
                ' SignalledLoS is read through ReadXml, its own type's loader, which pairs with
                ' GetXmlText in WriteText.
                Me._SignalledLoS.ReadXml(xmlChild)
            End If

            ' The same variable is reused for every lookup; each assignment replaces the previous
            ' result before it is tested.
            xmlChild = xmlNode.SelectSingleNode("DegreeOfSaturation")

            If Not xmlChild Is Nothing Then
                Me._DegreeOfSaturation.LoadFromXml(xmlChild)
            End If

            ' Because each element is found by name, the order of the children in the input does
            ' not matter, unlike the fixed order WriteText produces.
            xmlChild = xmlNode.SelectSingleNode("PracticalReserveCapacity")

            If Not xmlChild Is Nothing Then
                Me._PracticalReserveCapacity.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")

            If Not xmlChild Is Nothing Then
                Me._CalculatedFlowEnteringLTS.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("CalculatedSatFlow")

            If Not xmlChild Is Nothing Then
                Me._CalculatedSatFlow.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("ActualGreen")

            If Not xmlChild Is Nothing Then
                Me._ActualGreen.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("MeanDelayPerPCU")

            If Not xmlChild Is Nothing Then
                Me._MeanDelayPerPCU.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("MeanMaxQueue")

            If Not xmlChild Is Nothing Then
                Me._MeanMaxQueue.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("UtilisedStorage")

            If Not xmlChild Is Nothing Then
                Me._UtilisedStorage.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("WeightedCostOfDelay")

            If Not xmlChild Is Nothing Then
                Me._WeightedCostOfDelay.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("WeightedCostOfStops")

            If Not xmlChild Is Nothing Then
                Me._WeightedCostOfStops.LoadFromXml(xmlChild)
            End If

            xmlChild = xmlNode.SelectSingleNode("PerformanceIndex")

            If Not xmlChild Is Nothing Then
                Me._PerformanceIndex.LoadFromXml(xmlChild)
            End If

        End Sub

        ''' <summary>
        ''' A permitted summary is written as three lines: the opening VehicleSummary tag, then all
        ''' twelve child elements side by side, then the closing tag. With every value empty, the
        ''' middle line is just the twelve self-closing tags in field order.
        ''' </summary>
        Public Sub WriteText(streamWriter As StreamWriter) Implements IModelObject.WriteText

            ' When the schema is not permitted for this object nothing is written, not even the
            ' VehicleSummary wrapper.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then
                ' The wrapper name matches the schema child the two-argument constructor looks up
                ' under the parent.
                streamWriter.WriteLine("<VehicleSummary>")
                ' Child elements are written with Write, not WriteLine, so they all land on one
                ' line between the opening and closing VehicleSummary lines.
                Dim strXML As String
                ' The returned text is placed between the tags exactly as given; no escaping is
                ' done in this method.
                strXML = Me._SignalledLoS.GetXmlText()
                ' An empty value is still written, as a self-closing element, so every element is
                ' present when the text is read back.
                If strXML = "" Then
                    streamWriter.Write("<SignalledLoS/>")
                Else
                    streamWriter.Write("<SignalledLoS>" & strXML & "</SignalledLoS>")
                End If
                ' Numeric and node fields go through ToXmlValue, while only SignalledLoS uses
                ' GetXmlText; each result is tested against the empty string in the same way.
                strXML = Me._DegreeOfSaturation.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<DegreeOfSaturation/>")
                Else
                    streamWriter.Write("<DegreeOfSaturation>" & strXML & "</DegreeOfSaturation>")
                End If
                strXML = Me._PracticalReserveCapacity.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<PracticalReserveCapacity/>")
                Else
                    streamWriter.Write("<PracticalReserveCapacity>" & strXML & "</PracticalReserveCapacity>")
                End If
                strXML = Me._CalculatedFlowEnteringLTS.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    streamWriter.Write("<CalculatedFlowEnteringLTS>" & strXML & "</CalculatedFlowEnteringLTS>")
                End If
                strXML = Me._CalculatedSatFlow.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<CalculatedSatFlow/>")
                Else
                    streamWriter.Write("<CalculatedSatFlow>" & strXML & "</CalculatedSatFlow>")
                End If
                strXML = Me._ActualGreen.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<ActualGreen/>")
                Else
                    streamWriter.Write("<ActualGreen>" & strXML & "</ActualGreen>")
                End If
                strXML = Me._MeanDelayPerPCU.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<MeanDelayPerPCU/>")
                Else
                    streamWriter.Write("<MeanDelayPerPCU>" & strXML & "</MeanDelayPerPCU>")
                End If
                ' MeanMaxQueue is a different node type from the DoubleFields but follows the same
                ' empty-or-wrapped rule.
                strXML = Me._MeanMaxQueue.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<MeanMaxQueue/>")
                Else
                    streamWriter.Write("<MeanMaxQueue>" & strXML & "</MeanMaxQueue>")
                End If
                strXML = Me._UtilisedStorage.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<UtilisedStorage/>")
                Else
                    streamWriter.Write("<UtilisedStorage>" & strXML & "</UtilisedStorage>")
                End If
                strXML = Me._WeightedCostOfDelay.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<WeightedCostOfDelay/>")
                Else
                    streamWriter.Write("<WeightedCostOfDelay>" & strXML & "</WeightedCostOfDelay>")
                End If
                strXML = Me._WeightedCostOfStops.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<WeightedCostOfStops/>")
                Else
                    streamWriter.Write("<WeightedCostOfStops>" & strXML & "</WeightedCostOfStops>")
                End If
                ' The fields are written in the same order they are declared and read, so output
                ' order is fixed even though WriteXml does not depend on it.
                strXML = Me._PerformanceIndex.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<PerformanceIndex/>")
                Else
                    streamWriter.Write("<PerformanceIndex>" & strXML & "</PerformanceIndex>")
                End If
                ' WriteLine here ends the line of child elements and then puts the closing tag on
                ' its own line.
                streamWriter.WriteLine("</VehicleSummary>")
            End If

        End Sub

#End Region

        ''' <summary>
        ''' One handler serves all twelve fields. It re-raises with the original sender, so
        ''' listeners see the field that changed, not this summary.
        ''' </summary>
        Private Sub DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            ' Passing sender through unchanged means a listener higher in the tree gets the field
            ' itself and can tell which of the twelve results changed.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
    End Class

End Namespace
