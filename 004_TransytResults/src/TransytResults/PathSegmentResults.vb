' Represents the results held under one path segment: a TimeSegment attribute plus nine result
' sections, each exposed both as a concrete type and through the ILTSResults interface. The
' constructors build every section with this object as its parent, either fresh (optionally with
' defaults) or from the schemas of an existing item; AddChild then copies values across section by
' section, and Merge chains the clone constructor with AddChild. WriteXml takes values from a
' given XML node, while WriteText emits a Results element with each section nested in a fixed
' order. Change events from every section and the attribute are re-raised as this object's own
' DataChangedEvent, and Dispose releases all of them and drops the parent link.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    ''' <summary>
    ''' Each section has a public property typed to its concrete class and a private property typed
    ''' to the ILTSResults interface; both return the same field, so changes made through either
    ''' view are visible through the other.
    ''' </summary>
    Public Class PathSegmentResults
        Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem
        Implements ILTSResults

        ''' <summary>
        ''' Assigned in both constructors and set to Nothing by Dispose, which is why it is not
        ''' ReadOnly; Parent returns Nothing after disposal.
        ''' </summary>
        Private parentValue As PathSegmentsPathSegment
        ''' <summary>
        ''' The default constructor looks this up as the parent schema's "Results" child; the clone
        ''' constructor reuses the source item's schema instead.
        ''' </summary>
        Private ReadOnly schemaValue As SchemaElement

        ''' <summary>
        ''' Raised only from OnDataChanged, passing the original sender and args through unchanged,
        ''' so a listener sees which child node actually changed rather than this object.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent() As PathSegmentsPathSegment
            Get
                Return parentValue
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent as an IModelObject for IHierarchyNode, while the public Parent
        ''' keeps the concrete PathSegmentsPathSegment type.
        ''' </summary>
        Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return parentValue
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return schemaValue
            End Get
        End Property

        ''' <summary>
        ''' Written by whatever collection holds this item; nothing else in this class reads the
        ''' flag or changes behaviour on it.
        ''' </summary>
        Private isInCollectionValue As Boolean = False
        ''' <summary>
        '''  Indicates whether this item is a member of a collection.
        ''' </summary>
        ''' <value>  <c>True</c> if the object is a member of a collection.</value>
        ''' <remarks>  Internal use only.</remarks>
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return isInCollectionValue
            End Get
            Set(ByVal value As Boolean)
                isInCollectionValue = value
            End Set
        End Property

        ''' <summary>
        ''' Declared WithEvents so OnDataChanged can handle its DataChangedEvent; reassigning the
        ''' field, including to Nothing in Dispose, detaches that handler from the old instance.
        ''' </summary>
        Private WithEvents _AttTimeSegment As DataTypes.ReportedIntField


        ''' <summary>
        ''' TimeSegment Attribute
        ''' </summary>
        ''' <value>Time segment</value>
        <CollectionItem(True, False)>
        Public ReadOnly Property AttTimesegment() As DataTypes.ReportedIntField Implements ITimeSegmentItem.AttTimesegment, ILTSResults.AttTimesegment
            Get
                Return _AttTimeSegment
            End Get
        End Property


        Private WithEvents _VehicleSummary As PathSegmentVehicleSummary

        ''' <summary>
        ''' Returns the same field as the public VehicleSummary property; the same pairing is
        ''' repeated for each section below.
        ''' </summary>
        Private ReadOnly Property IResultsVehicleSummary_VehicleSummary() As TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary Implements ILTSResults.VehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property VehicleSummary() As PathSegmentVehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property


        Private WithEvents _PedestrianSummary As PathSegmentPedestrianSummary

        Private ReadOnly Property IResultsPedestrianSummary_PedestrianSummary() As TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary Implements ILTSResults.PedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PedestrianSummary() As PathSegmentPedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property


        Private WithEvents _FlowsAndSignals As FlowsAndSignalsData

        Private ReadOnly Property IResultsFlowsAndSignals_FlowsAndSignals() As TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals Implements ILTSResults.FlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property FlowsAndSignals() As FlowsAndSignalsData
            Get
                Return _FlowsAndSignals
            End Get
        End Property


        Private WithEvents _StopsAndDelays As PathSegmentStopsAndDelays

        Private ReadOnly Property IResultsStopsAndDelays_StopsAndDelays() As TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays Implements ILTSResults.StopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property StopsAndDelays() As PathSegmentStopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property


        Private WithEvents _QueuesAndBlocking As QueuesAndBlockingData

        Private ReadOnly Property IResultsQueuesAndBlocking_QueuesAndBlocking() As TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking Implements ILTSResults.QueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property QueuesAndBlocking() As QueuesAndBlockingData
            Get
                Return _QueuesAndBlocking
            End Get
        End Property


        Private WithEvents _FuelConsumption As FuelConsumptionResults

        Private ReadOnly Property IResultsFuelConsumption_FuelConsumption() As TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption Implements ILTSResults.FuelConsumption
            Get
                Return _FuelConsumption
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumption() As FuelConsumptionResults
            Get
                Return _FuelConsumption
            End Get
        End Property


        Private WithEvents _JourneyTimes As ResultsJourneyTimes

        Private ReadOnly Property IResultsJourneyTimes_JourneyTimes() As TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes Implements ILTSResults.JourneyTimes
            Get
                Return _JourneyTimes
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property JourneyTimes() As ResultsJourneyTimes
            Get
                Return _JourneyTimes
            End Get
        End Property


        Private WithEvents _Flare As ResultsFlare

        Private ReadOnly Property IResultsFlare_Flare() As TRANSYTDataModel.TRANSYTData.IResultsFlare Implements ILTSResults.Flare
            Get
                Return _Flare
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Flare() As ResultsFlare
            Get
                Return _Flare
            End Get
        End Property


        Private WithEvents _Advanced As PathSegmentAdvancedResults

        Private ReadOnly Property IResultsAdvanced_Advanced() As TRANSYTDataModel.TRANSYTData.IResultsAdvanced Implements ILTSResults.Advanced
            Get
                Return _Advanced
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Advanced() As PathSegmentAdvancedResults
            Get
                Return _Advanced
            End Get
        End Property

        ''' <summary>
        ''' Shorthand for the two-argument constructor with SetDefaults True, so a new item always
        ''' gets its time segment initialised.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentsPathSegment)

            Me.New(parentIn, True)

        End Sub

        ''' <summary>
        ''' Requires a non-Nothing parent whose schema has a "Results" child, because the schema
        ''' lookup below dereferences both.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentsPathSegment, ByVal SetDefaults As Boolean)

            'set collection reference
            parentValue = parentIn
            ' A parent of Nothing fails here with a NullReferenceException before any field is
            ' created.
            schemaValue = parentValue.Schema.Children("Results")

            'create new attributes with appropriate names and custom default values
            'NB _attTimeSegment is special
            _AttTimeSegment = New DataTypes.ReportedIntField(Me, "TimeSegment")

            'constructor bypassing the add member methods.  That is for performance and so that the Undo names are nice.
            _VehicleSummary = New PathSegmentVehicleSummary(Me, SetDefaults)
            ' Every section is given Me as its parent and the same SetDefaults flag, in the same
            ' order used by AddChild, WriteXml, WriteText and Dispose.
            _PedestrianSummary = New PathSegmentPedestrianSummary(Me, SetDefaults)
            _FlowsAndSignals = New FlowsAndSignalsData(Me, SetDefaults)
            _StopsAndDelays = New PathSegmentStopsAndDelays(Me, SetDefaults)
            _QueuesAndBlocking = New QueuesAndBlockingData(Me, SetDefaults)
            _FuelConsumption = New FuelConsumptionResults(Me, SetDefaults)
            _JourneyTimes = New ResultsJourneyTimes(Me, SetDefaults)
            _Flare = New ResultsFlare(Me, SetDefaults)
            _Advanced = New PathSegmentAdvancedResults(Me, SetDefaults)

            ' Only the time segment is initialised here; the nine sections already received
            ' SetDefaults through their constructors.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
            End If

        End Sub

        ''' <summary>
        ''' Builds the same structure as itemToClone under a new parent: the attribute is created
        ''' from the source's schema only, with no value copied here, which is why Merge follows
        ''' this with AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentsPathSegment, ByVal itemToClone As PathSegmentResults)

            'set collection reference
            parentValue = parentIn
            ' Taken from the source item rather than from parentIn's schema, so a clone keeps the
            ' source's schema even when placed under a different parent.
            schemaValue = itemToClone.Schema

            'clone all member attributes and children
            _AttTimeSegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
            _VehicleSummary = New PathSegmentVehicleSummary(Me, itemToClone._VehicleSummary)
            _PedestrianSummary = New PathSegmentPedestrianSummary(Me, itemToClone._PedestrianSummary)
            _FlowsAndSignals = New FlowsAndSignalsData(Me, itemToClone._FlowsAndSignals)
            _StopsAndDelays = New PathSegmentStopsAndDelays(Me, itemToClone._StopsAndDelays)
            _QueuesAndBlocking = New QueuesAndBlockingData(Me, itemToClone._QueuesAndBlocking)
            _FuelConsumption = New FuelConsumptionResults(Me, itemToClone._FuelConsumption)
            _JourneyTimes = New ResultsJourneyTimes(Me, itemToClone._JourneyTimes)
            _Flare = New ResultsFlare(Me, itemToClone._Flare)
            _Advanced = New PathSegmentAdvancedResults(Me, itemToClone._Advanced)

        End Sub

        ''' <summary>
        ''' Guards Dispose so a second call does nothing instead of dereferencing fields already set
        ''' to Nothing.
        ''' </summary>
        Private disposedValue As Boolean = False

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Marks the object as destroyed
        ''' </summary>
        '''<remarks>
        ''' This should free all managed and unmanaged resources
        ''' </remarks>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Without this early return a repeat call would throw, because every child field is
            ' Nothing after the first disposal.
            If disposedValue Then
                Return
            End If

            ' Only the public Dispose calls this, always with True; a call with False would leave
            ' every child in place and only set the flag.
            If disposing Then
                'Do disposal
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


                ' Cleared after the children so each child's Dispose still runs while this object
                ' is fully linked.
                parentValue = Nothing

            End If
            ' Set on both paths, so IsDisposed reports True even when disposing was False.
            disposedValue = True
        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True) 'actual disposal called, and IDisposable contract adhered to
            System.GC.SuppressFinalize(Me) 'ensure that finalizer not called on gc.
        End Sub

        ''' <summary>
        ''' The parent argument must convert to PathSegmentsPathSegment; any other type throws
        ''' InvalidCastException at the assignment. The result is a new object and Me stays attached
        ''' to its own parent, unchanged.
        ''' </summary>
        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim p2 As PathSegmentsPathSegment = parent
            Dim newClass As New PathSegmentResults(p2, Me)

            ' Copies this item's values into the freshly built clone, which until now held only
            ' structure.
            newClass.AddChild(Me)
            Return newClass
        End Function

        ''' <summary>
        ''' Copies the attribute with CopyFrom, then hands each section's counterpart to that
        ''' section's own AddChild, so the depth of the copy is decided by each section.
        ''' </summary>
        Public Sub AddChild(ByVal sourceIn As IHierarchyNode) Implements IHierarchyNode.AddChild

            ' sourceIn must be a PathSegmentResults. Any other type fails this conversion, and
            ' Nothing fails on the first member access below.
            Dim itemToCopy As PathSegmentResults = sourceIn

            'Set the Att Values
            _AttTimeSegment.CopyFrom(itemToCopy._AttTimeSegment)

            'Set the children values

            _VehicleSummary.AddChild(itemToCopy._VehicleSummary)
            _PedestrianSummary.AddChild(itemToCopy._PedestrianSummary)
            _FlowsAndSignals.AddChild(itemToCopy._FlowsAndSignals)
            _StopsAndDelays.AddChild(itemToCopy._StopsAndDelays)
            _QueuesAndBlocking.AddChild(itemToCopy._QueuesAndBlocking)
            _FuelConsumption.AddChild(itemToCopy._FuelConsumption)
            _JourneyTimes.AddChild(itemToCopy._JourneyTimes)
            _Flare.AddChild(itemToCopy._Flare)
            _Advanced.AddChild(itemToCopy._Advanced)

        End Sub

        ''' <summary>
        ''' Reads into the existing fields rather than writing to the node: the TimeSegment
        ''' attribute and each named child element are looked up relative to xmlNode and passed down
        ''' when found.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

            Dim attnode As XmlNode

            ' The XPath "@TimeSegment" selects an attribute of xmlNode itself; if it is missing,
            ' the current time segment value is kept as it is.
            attnode = xmlNode.SelectSingleNode("@TimeSegment")
            If Not attnode Is Nothing Then
                _AttTimeSegment.LoadFromXml(attnode)
            End If

            ' A missing section element is skipped, leaving that section untouched; if several
            ' elements share a name, SelectSingleNode returns only the first.
            attnode = xmlNode.SelectSingleNode("VehicleSummary")
            If Not attnode Is Nothing Then
                _VehicleSummary.WriteXml(attnode)
            End If
            attnode = xmlNode.SelectSingleNode("PedestrianSummary")
            If Not attnode Is Nothing Then
                _PedestrianSummary.WriteXml(attnode)
            End If
            attnode = xmlNode.SelectSingleNode("FlowsAndSignals")
            If Not attnode Is Nothing Then
                _FlowsAndSignals.WriteXml(attnode)
            End If
            attnode = xmlNode.SelectSingleNode("StopsAndDelays")
            If Not attnode Is Nothing Then
                _StopsAndDelays.WriteXml(attnode)
            End If
            attnode = xmlNode.SelectSingleNode("QueuesAndBlocking")
            If Not attnode Is Nothing Then
                _QueuesAndBlocking.WriteXml(attnode)
            End If
            attnode = xmlNode.SelectSingleNode("FuelConsumption")
            If Not attnode Is Nothing Then
                _FuelConsumption.WriteXml(attnode)
            End If
            attnode = xmlNode.SelectSingleNode("JourneyTimes")
            If Not attnode Is Nothing Then
                _JourneyTimes.WriteXml(attnode)
            End If
            attnode = xmlNode.SelectSingleNode("Flare")
            If Not attnode Is Nothing Then
                _Flare.WriteXml(attnode)
            End If
            attnode = xmlNode.SelectSingleNode("Advanced")
            If Not attnode Is Nothing Then
                _Advanced.WriteXml(attnode)
            End If

        End Sub

        ''' <summary>
        ''' Writes a hand-built XML fragment; the attribute value is placed between quotes exactly
        ''' as ToXmlValue returns it.
        ''' </summary>
        Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted, nothing at all is written, including every child
            ' section, so the whole branch is absent from the output.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, schemaValue) Then 'check it is not a default branch
                Return
            End If

            ' For a time segment whose ToXmlValue is 3, the opening line becomes <Results
            ' TimeSegment="3"> followed by a line break.
            writer.Write("<Results")

            'Write the Att values
            writer.Write(" TimeSegment=""")
            writer.Write(_AttTimeSegment.ToXmlValue)
            writer.Write("""")

            writer.WriteLine(">")

            'Write the children values
            _VehicleSummary.WriteText(writer)
            ' Sections are written in constructor order, each deciding for itself whether it
            ' writes anything.
            _PedestrianSummary.WriteText(writer)
            _FlowsAndSignals.WriteText(writer)
            _StopsAndDelays.WriteText(writer)
            _QueuesAndBlocking.WriteText(writer)
            _FuelConsumption.WriteText(writer)
            _JourneyTimes.WriteText(writer)
            _Flare.WriteText(writer)
            _Advanced.WriteText(writer)
            ' The closing tag is always written once the opening tag was, even if every section
            ' wrote nothing.
            writer.WriteLine("</Results>")

        End Sub


        ''' <summary>
        ''' One handler serves the attribute and all nine sections through their WithEvents fields,
        ''' so adding a new section means adding its field to this Handles list too, or its changes
        ''' will not propagate upward.
        ''' </summary>
        Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent

            'Run the standard code
            RaiseEvent DataChangedEvent(sender, args)

        End Sub

    End Class

End Namespace
