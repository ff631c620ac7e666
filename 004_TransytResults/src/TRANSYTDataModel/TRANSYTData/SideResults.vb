' SideResults holds the Results node of a Side: one TimeSegment attribute plus nine result
' sections, from vehicle summary to advanced results. The constructors build every section in one
' fixed order, either fresh from the parent's "Results" schema or by cloning another instance.
' Merge and AddChild use that clone path first and then copy values. WriteXml pulls values out of
' an existing XML node into the fields, while WriteText streams them back out as a Results
' element. Change events from the attribute and from every section are funnelled through one
' handler and re-raised from this object. Dispose tears the sections down in the same order.
Imports System.IO
Imports System.Xml

Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TransytResults


Namespace TRANSYTDataModel.TRANSYTData

    Public Class SideResults
        Implements IModelObject
        Implements IMembershipItem
        Implements ILTSResults
        Implements ITimeSegmentItem
        Implements IDisposable


#Region " ModelItem events "

        ''' <summary>
        ''' Raised only by HandleModelItemDataChangedEvent, so it fires whenever the TimeSegment
        ''' field or any of the nine sections reports a change.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


#End Region ' ModelItem events

#Region " ModelItem member variables "

        ''' <summary>
        ''' Set once by whichever constructor runs and cleared by Dispose, so Parent returns Nothing
        ''' once the object has been disposed.
        ''' </summary>
        Private m_Parent As Side

        ''' <summary>
        ''' Either looked up from the parent's schema or shared by reference with the clone source;
        ''' WriteText passes it to the permission check.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement
        ''' <summary>
        ''' Only stored and returned here; nothing in this class reads it.
        ''' </summary>
        Private m_IsInCollection As Boolean = False

#End Region ' ModelItem member variables

#Region " ModelItem properties "

        Public ReadOnly Property Parent() As Side
            Get
                Return m_Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property

        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return m_IsInCollection
            End Get
            Set(ByVal value As Boolean)
                m_IsInCollection = value
            End Set
        End Property

#End Region ' ModelItem properties

#Region " Attributes "

        ''' <summary>
        ''' Declared WithEvents so its DataChangedEvent reaches HandleModelItemDataChangedEvent; a
        ''' replacement instance assigned here is rewired automatically.
        ''' </summary>
        Private WithEvents m_AttTimeSegment As ReportedIntField
        <CollectionItem(True, False)> _
        Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ILTSResults.AttTimesegment, ITimeSegmentItem.AttTimesegment
            Get
                Return m_AttTimeSegment
            End Get
        End Property

#End Region ' Attributes

#Region " Elements "

        ''' <exclude/> Private 
        Private WithEvents m_VehicleSummary As SideVehicleSummary
        ''' <exclude/> ILTSResults.VehicleSummary
        Private ReadOnly Property ILTSResults_VehicleSummary() As IResultsVehicleSummary Implements ILTSResults.VehicleSummary
            Get
                ' The interface view returns the very same instance as the public VehicleSummary
                ' property, just typed as the interface, so both routes see one shared object.
                Return m_VehicleSummary
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property VehicleSummary() As SideVehicleSummary
            Get
                ' The typed accessor exposes the concrete section, giving callers members beyond
                ' what IResultsVehicleSummary offers.
                Return m_VehicleSummary
            End Get
        End Property

        ''' <exclude/> Private 
        Private WithEvents m_PedestrianSummary As SidePedestrianSummary
        ''' <exclude/> ILTSResults.PedestrianSummary
        Private ReadOnly Property ILTSResults_PedestrianSummary() As IResultsPedestrianSummary Implements ILTSResults.PedestrianSummary
            Get
                ' Same instance as PedestrianSummary, exposed through the results interface.
                Return m_PedestrianSummary
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianSummary() As SidePedestrianSummary
            Get
                Return m_PedestrianSummary
            End Get
        End Property

        ''' <exclude/> Private 
        Private WithEvents m_FlowsAndSignals As FlowsAndSignalsModel
        ''' <exclude/> ILTSResults.FlowsAndSignals
        Private ReadOnly Property ILTSResults_FlowsAndSignals() As IResultsFlowsAndSignals Implements ILTSResults.FlowsAndSignals
            Get
                ' Same instance as FlowsAndSignals, exposed through the results interface.
                Return m_FlowsAndSignals
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property FlowsAndSignals() As FlowsAndSignalsModel
            Get
                Return m_FlowsAndSignals
            End Get
        End Property

        ''' <exclude/> Private 
        Private WithEvents m_StopsAndDelays As SideStopsAndDelays
        ''' <exclude/> ILTSResults.StopsAndDelays
        Private ReadOnly Property ILTSResults_StopsAndDelays() As IResultsStopsAndDelays Implements ILTSResults.StopsAndDelays
            Get
                ' Same instance as StopsAndDelays, exposed through the results interface.
                Return m_StopsAndDelays
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property StopsAndDelays() As SideStopsAndDelays
            Get
                Return m_StopsAndDelays
            End Get
        End Property

        ''' <exclude/> Private 
        Private WithEvents m_QueuesAndBlocking As SideQueuesAndBlocking
        ''' <exclude/> ILTSResults.QueuesAndBlocking
        Private ReadOnly Property ILTSResults_QueuesAndBlocking() As IResultsQueuesAndBlocking Implements ILTSResults.QueuesAndBlocking
            Get
                ' Same instance as QueuesAndBlocking, exposed through the results interface.
                Return m_QueuesAndBlocking
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property QueuesAndBlocking() As SideQueuesAndBlocking
            Get
                Return m_QueuesAndBlocking
            End Get
        End Property

        ''' <exclude/> Private 
        Private WithEvents m_FuelConsumption As SideFuelResults
        ''' <exclude/> ILTSResults.FuelConsumption
        Private ReadOnly Property ILTSResults_FuelConsumption() As IResultsFuelConsumption Implements ILTSResults.FuelConsumption
            Get
                ' Same instance as FuelConsumption, exposed through the results interface.
                Return m_FuelConsumption
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumption() As SideFuelResults
            Get
                Return m_FuelConsumption
            End Get
        End Property

        ''' <exclude/> Private 
        Private WithEvents m_JourneyTimes As SideJourneyTimesResults
        ''' <exclude/> ILTSResults.JourneyTimes
        Private ReadOnly Property ILTSResults_JourneyTimes() As IResultsJourneyTimes Implements ILTSResults.JourneyTimes
            Get
                ' Same instance as JourneyTimes, exposed through the results interface.
                Return m_JourneyTimes
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property JourneyTimes() As SideJourneyTimesResults
            Get
                Return m_JourneyTimes
            End Get
        End Property

        ''' <exclude/> Private 
        Private WithEvents m_Flare As SideFlareResults
        ''' <exclude/> ILTSResults.Flare
        Private ReadOnly Property ILTSResults_Flare() As IResultsFlare Implements ILTSResults.Flare
            Get
                ' Same instance as Flare, exposed through the results interface.
                Return m_Flare
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property Flare() As SideFlareResults
            Get
                Return m_Flare
            End Get
        End Property

        ''' <exclude/> Private 
        Private WithEvents m_Advanced As SideAdvancedResults
        ''' <exclude/> ILTSResults.Advanced
        Private ReadOnly Property ILTSResults_Advanced() As IResultsAdvanced Implements ILTSResults.Advanced
            Get
                ' Same instance as Advanced, exposed through the results interface.
                Return m_Advanced
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property Advanced() As SideAdvancedResults
            Get
                Return m_Advanced
            End Get
        End Property

#End Region ' Elements

#Region " Ctors "

        ''' <summary>
        ''' Convenience overload that always asks for default values to be applied.
        ''' </summary>
        Public Sub New(ByVal parentIn As Side)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' m_Parent must be assigned first, because the schema lookup on the next line reads
        ''' m_Parent.Schema; a Nothing parent fails there with a NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal parentIn As Side, ByVal SetDefaults As Boolean)
            m_Parent = parentIn

            m_Schema = m_Parent.Schema.Children("Results")

            ' The field is bound by the attribute name "TimeSegment", the same name WriteXml
            ' selects and WriteText emits.
            m_AttTimeSegment = New ReportedIntField(Me, "TimeSegment")

            ' Each section receives Me as its parent and the same SetDefaults flag, so each one
            ' decides for itself whether to initialise its own values.
            m_VehicleSummary = New SideVehicleSummary(Me, SetDefaults)
            m_PedestrianSummary = New SidePedestrianSummary(Me, SetDefaults)
            m_FlowsAndSignals = New FlowsAndSignalsModel(Me, SetDefaults)
            m_StopsAndDelays = New SideStopsAndDelays(Me, SetDefaults)
            m_QueuesAndBlocking = New SideQueuesAndBlocking(Me, SetDefaults)
            m_FuelConsumption = New SideFuelResults(Me, SetDefaults)
            m_JourneyTimes = New SideJourneyTimesResults(Me, SetDefaults)
            m_Flare = New SideFlareResults(Me, SetDefaults)
            m_Advanced = New SideAdvancedResults(Me, SetDefaults)

            ' Only the TimeSegment attribute is initialised here; the sections were already handed
            ' the flag above.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(m_AttTimeSegment)

            End If
        End Sub

        ''' <summary>
        ''' Builds a structural copy: the schema object is shared with itemToClone and every section
        ''' is built through its own clone constructor.
        ''' </summary>
        Public Sub New(ByVal parentIn As Side, ByVal itemToClone As SideResults)
            m_Parent = parentIn

            m_Schema = itemToClone.Schema

            ' Only the schema is taken from the source field, not its value; Merge supplies the
            ' value afterwards through AddChild.
            m_AttTimeSegment = New ReportedIntField(Me, itemToClone.m_AttTimeSegment.Schema)

            m_VehicleSummary = New SideVehicleSummary(Me, itemToClone.m_VehicleSummary)
            m_PedestrianSummary = New SidePedestrianSummary(Me, itemToClone.m_PedestrianSummary)
            m_FlowsAndSignals = New FlowsAndSignalsModel(Me, itemToClone.m_FlowsAndSignals)
            m_StopsAndDelays = New SideStopsAndDelays(Me, itemToClone.m_StopsAndDelays)
            m_QueuesAndBlocking = New SideQueuesAndBlocking(Me, itemToClone.m_QueuesAndBlocking)
            m_FuelConsumption = New SideFuelResults(Me, itemToClone.m_FuelConsumption)
            m_JourneyTimes = New SideJourneyTimesResults(Me, itemToClone.m_JourneyTimes)
            m_Flare = New SideFlareResults(Me, itemToClone.m_Flare)
            m_Advanced = New SideAdvancedResults(Me, itemToClone.m_Advanced)

        End Sub

#End Region ' Ctors

#Region " IDisposable "

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_disposed
            End Get
        End Property

        Private m_disposed As Boolean

        ''' <summary>
        ''' The m_disposed guard turns repeat calls into no-ops. When disposing is False the
        ''' sections are left alone, but the flag is still set.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Me.m_disposed Then
                Return
            End If
            If disposing Then

                ' Each section is disposed and then nulled. After this any call that touches a
                ' section, such as WriteText or AddChild, throws a NullReferenceException.
                m_AttTimeSegment.Dispose()
                m_AttTimeSegment = Nothing

                m_VehicleSummary.Dispose()
                m_VehicleSummary = Nothing
                m_PedestrianSummary.Dispose()
                m_PedestrianSummary = Nothing
                m_FlowsAndSignals.Dispose()
                m_FlowsAndSignals = Nothing
                m_StopsAndDelays.Dispose()
                m_StopsAndDelays = Nothing
                m_QueuesAndBlocking.Dispose()
                m_QueuesAndBlocking = Nothing
                m_FuelConsumption.Dispose()
                m_FuelConsumption = Nothing
                m_JourneyTimes.Dispose()
                m_JourneyTimes = Nothing
                m_Flare.Dispose()
                m_Flare = Nothing
                m_Advanced.Dispose()
                m_Advanced = Nothing

                ' Dropping the parent reference means the disposed node no longer keeps its Side
                ' reachable.
                m_Parent = Nothing
            End If
            ' Set the m_Disposed flag.
            Me.m_disposed = True

        End Sub

        ''' <summary>
        ''' Public entry point of the usual dispose pattern; it runs the full teardown and then
        ''' tells the garbage collector not to finalise this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region ' IDisposable

#Region " ModelItem methods "

        ''' <summary>
        ''' The DirectCast throws an InvalidCastException unless parentIn is a Side. The clone
        ''' constructor creates the section structure first, because AddChild then copies values
        ''' into sections that must already exist. The result is a new node under newParent, and Me
        ''' is left unchanged.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As Side = DirectCast(parentIn, Side)
            Dim newItem As New SideResults(newParent, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Copies values from another SideResults into this one. The TimeSegment value is copied
        ''' directly, and each section merges its matching counterpart in the same order the
        ''' constructors use. Passing any other IHierarchyNode type throws an InvalidCastException
        ''' at the cast.
        ''' </summary>
        Public Sub AddChild(ByVal originalBase As IHierarchyNode) Implements IHierarchyNode.AddChild

            Dim original As SideResults = DirectCast(originalBase, SideResults)

            m_AttTimeSegment.CopyFrom(original.m_AttTimeSegment)

            m_VehicleSummary.AddChild(original.m_VehicleSummary)
            m_PedestrianSummary.AddChild(original.m_PedestrianSummary)
            m_FlowsAndSignals.AddChild(original.m_FlowsAndSignals)
            m_StopsAndDelays.AddChild(original.m_StopsAndDelays)
            m_QueuesAndBlocking.AddChild(original.m_QueuesAndBlocking)
            m_FuelConsumption.AddChild(original.m_FuelConsumption)
            m_JourneyTimes.AddChild(original.m_JourneyTimes)
            m_Flare.AddChild(original.m_Flare)
            m_Advanced.AddChild(original.m_Advanced)

        End Sub

        ''' <summary>
        ''' Despite its name, this reads from the XML: each value found in xmlNode is loaded into
        ''' this object. A missing attribute or element leaves the current value untouched. For
        ''' example, a node holding only a Flare child updates m_Flare and nothing else.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

            Dim xmlChildNode As XmlNode

            ' "@TimeSegment" is an XPath selector for the attribute on xmlNode itself, whereas the
            ' later selectors name direct child elements.
            xmlChildNode = xmlNode.SelectSingleNode("@TimeSegment")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_AttTimeSegment.LoadFromXml(xmlChildNode)
            End If


            ' SelectSingleNode returns only the first matching child, so any duplicate
            ' VehicleSummary elements after the first are ignored; the same holds for every
            ' section below.
            xmlChildNode = xmlNode.SelectSingleNode("VehicleSummary")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_VehicleSummary.WriteXml(xmlChildNode)
            End If
            xmlChildNode = xmlNode.SelectSingleNode("PedestrianSummary")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_PedestrianSummary.WriteXml(xmlChildNode)
            End If
            xmlChildNode = xmlNode.SelectSingleNode("FlowsAndSignals")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_FlowsAndSignals.WriteXml(xmlChildNode)
            End If
            xmlChildNode = xmlNode.SelectSingleNode("StopsAndDelays")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_StopsAndDelays.WriteXml(xmlChildNode)
            End If
            xmlChildNode = xmlNode.SelectSingleNode("QueuesAndBlocking")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_QueuesAndBlocking.WriteXml(xmlChildNode)
            End If
            xmlChildNode = xmlNode.SelectSingleNode("FuelConsumption")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_FuelConsumption.WriteXml(xmlChildNode)
            End If
            xmlChildNode = xmlNode.SelectSingleNode("JourneyTimes")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_JourneyTimes.WriteXml(xmlChildNode)
            End If
            xmlChildNode = xmlNode.SelectSingleNode("Flare")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_Flare.WriteXml(xmlChildNode)
            End If
            xmlChildNode = xmlNode.SelectSingleNode("Advanced")
            If (Not xmlChildNode Is Nothing) Then
                Me.m_Advanced.WriteXml(xmlChildNode)
            End If

        End Sub

        ''' <summary>
        ''' Writes nothing at all, not even the sections, unless PermittedTrafficChecker allows this
        ''' schema. When allowed, the output is an opening Results tag carrying the TimeSegment
        ''' attribute, then each section's text, then the closing tag, each on its own line.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

            If (PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema)) Then
                streamWriter.Write("<Results")
                ' The value from ToXmlValue is placed between the quotes exactly as returned; no
                ' escaping is applied here.
                streamWriter.Write(" TimeSegment=""" & Me.m_AttTimeSegment.ToXmlValue() & """")
                streamWriter.WriteLine(">")

                ' The call order fixes the element order in the output, and it matches the
                ' construction order.
                Me.m_VehicleSummary.WriteText(streamWriter)
                Me.m_PedestrianSummary.WriteText(streamWriter)
                Me.m_FlowsAndSignals.WriteText(streamWriter)
                Me.m_StopsAndDelays.WriteText(streamWriter)
                Me.m_QueuesAndBlocking.WriteText(streamWriter)
                Me.m_FuelConsumption.WriteText(streamWriter)
                Me.m_JourneyTimes.WriteText(streamWriter)
                Me.m_Flare.WriteText(streamWriter)
                Me.m_Advanced.WriteText(streamWriter)

                streamWriter.WriteLine("</Results>")
            End If
        End Sub

#End Region ' ModelItem methods

#Region " Event handlers "

        ''' <summary>
        ''' The original source is passed on unchanged, so listeners above see which field or
        ''' section actually changed rather than this node.
        ''' </summary>
        Private Sub HandleModelItemDataChangedEvent(ByVal source As IHierarchyNode, ByVal args As IDataChangeArgs) Handles m_AttTimeSegment.DataChangedEvent, m_VehicleSummary.DataChangedEvent, m_PedestrianSummary.DataChangedEvent, m_FlowsAndSignals.DataChangedEvent, m_StopsAndDelays.DataChangedEvent, m_QueuesAndBlocking.DataChangedEvent, m_FuelConsumption.DataChangedEvent, m_JourneyTimes.DataChangedEvent, m_Flare.DataChangedEvent, m_Advanced.DataChangedEvent

            RaiseEvent DataChangedEvent(source, args)

        End Sub

#End Region 'Event handlers
    End Class

End Namespace
