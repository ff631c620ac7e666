' Holds one side's vehicle summary results as twelve field objects under a SideResults parent, and
' moves their values to and from XML. A new instance either builds fresh fields by name and can
' give them initial values, or rebuilds them from another instance's schemas; Merge pairs the
' second route with AddChild to give a value copy under a new parent. WriteXml loads values from
' child elements and WriteText emits them as a VehicleSummary element, using the same element
' names. A change in any field is re-raised through this object's DataChangedEvent, and Dispose
' releases the fields and the parent link.
Namespace TransytResults
    ''' <summary>
    ''' Each interface property returns the field object itself, not a copy of its value, so callers
    ''' read and set values on that object and its change events reach this object.
    ''' </summary>
    Public Class SideVehicleSummary
        Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary


#Region " IParent Interface "
        ''' <summary>
        ''' Raised only by onDataChanged, which forwards a child field's change with that field as
        ''' sender; the class raises no change of its own.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set once in each constructor and cleared only by Dispose(True); Merge gives the copy a
        ''' different parent from the source's.
        ''' </summary>
        Private m_Parent As TRANSYTDataModel.TRANSYTData.SideResults
        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.SideResults
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent through IHierarchyNode, typed as IModelObject, so hierarchy code
        ''' need not know SideResults; it returns Nothing after Dispose(True).
        ''' </summary>
        Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property
#End Region

#Region " Schema Def "
        ''' <summary>
        ''' ReadOnly, so fixed at construction: either the parent schema's "VehicleSummary" child or
        ''' the schema of the item being cloned. WriteText checks it before writing anything.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property
#End Region

#Region " Data conts "
        ''' <summary>
        ''' Each field is created by a constructor with Me as owner, and WithEvents wires its
        ''' DataChangedEvent to onDataChanged; Dispose disposes it and sets it to Nothing, which
        ''' also unhooks that handler.
        ''' </summary>
        Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString
        Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
        Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField
        Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode
        Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode
        Private WithEvents _ActualGreen As DataTypes.DoubleField
        Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem
        Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
        Private WithEvents _UtilisedStorage As DataTypes.DoubleField
        Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField
        Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField
        Private WithEvents _PerformanceIndex As DataTypes.DoubleField

        <Core.CollectionItem(True, False)> Public ReadOnly Property SignalledLoS() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.SignalledLoS
            Get
                Return _SignalledLoS
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PracticalReserveCapacity
            Get
                Return _PracticalReserveCapacity
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedFlowEnteringLTS
            Get
                Return _CalculatedFlowEnteringLTS
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedSatFlow
            Get
                Return _CalculatedSatFlow
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.ActualGreen
            Get
                Return _ActualGreen
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property UtilisedStorage() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.UtilisedStorage
            Get
                Return _UtilisedStorage
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfStops
            Get
                Return _WeightedCostOfStops
            End Get
        End Property
        <Core.CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property
#End Region

#Region " New "
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideResults)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Fields are all created before any is initialised, and InitializeFieldValue runs only
        ''' when SetDefaults is True; with False each field is left as its own constructor made it.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideResults, ByVal SetDefaults As Boolean)
            m_Parent = parentIn
            ' parentIn must not be Nothing, since its Schema is read here, and that schema must
            ' have a child named "VehicleSummary".
            m_Schema = m_Parent.Schema.Children.Item("VehicleSummary")

            Me._SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")
            Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
            Me._PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")
            Me._CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
            Me._CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
            Me._ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
            Me._MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
            Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
            Me._UtilisedStorage = New DataTypes.DoubleField(Me, "UtilisedStorage")
            Me._WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
            Me._WeightedCostOfStops = New DataTypes.DoubleField(Me, "WeightedCostOfStops")
            Me._PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")

            ' These twelve calls mirror the twelve constructions above; a new field needs a line
            ' here and in the cloning constructor, Dispose, AddChild, WriteXml, WriteText and the
            ' Handles list of onDataChanged.
            If SetDefaults = True Then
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
        ''' Builds a structural twin: the new fields share the source fields' schema objects and
        ''' this object takes the source's Schema. No values are copied and no defaults are set, so
        ''' the fields hold only what their constructors give them until AddChild runs, as Merge
        ''' does. parentIn is stored without being read.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideResults, ByVal itemToClone As SideVehicleSummary)
            m_Parent = parentIn
            m_Schema = itemToClone.Schema

            Me._SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
            Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            Me._PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
            Me._CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
            Me._CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
            Me._ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
            Me._MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
            Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            Me._UtilisedStorage = New DataTypes.DoubleField(Me, itemToClone._UtilisedStorage.Schema)
            Me._WeightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
            Me._WeightedCostOfStops = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
            Me._PerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._PerformanceIndex.Schema)
        End Sub
#End Region

#Region " IDisposable Support "
        Private m_IsDisposed As Boolean = False ' To detect redundant calls

        ''' <summary>
        ''' Reports the flag even when disposal ran with disposing False, in which case the fields
        ''' were not released.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return m_IsDisposed
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second call skips the whole release, so fields already set to Nothing are never
            ' disposed again.
            If m_IsDisposed = False Then
                ' With disposing False only the flag changes below; the fields and the parent link
                ' stay as they were.
                If disposing Then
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

                    ' Cleared after the fields are disposed; from here on both Parent properties
                    ' return Nothing, as do all the field properties.
                    m_Parent = Nothing
                End If
            End If
            ' Set on every path, including disposing False, so any later call skips the release
            ' above.
            m_IsDisposed = True
        End Sub

#Region " IDisposable Support "
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Runs the managed release first, then tells the garbage collector not to finalise
            ' this object.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region

#Region " ICloneable " '/ Core.IModelObject
        ''' <summary>
        ''' Gives a value copy under parentIn in two steps: the cloning constructor rebuilds the
        ''' fields with this object's schemas, then newItem.AddChild(Me) copies each value across.
        ''' DirectCast throws InvalidCastException unless parentIn is a SideResults; Nothing passes
        ''' the cast and yields an item with no parent.
        ''' </summary>
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim newItem As SideVehicleSummary = New SideVehicleSummary(DirectCast(parentIn, TRANSYTDataModel.TRANSYTData.SideResults), Me)
            newItem.AddChild(Me)
            Return newItem
        End Function
        ''' <summary>
        ''' Copies every field's value from another SideVehicleSummary into the matching field
        ''' here. Any other IHierarchyNode type makes DirectCast throw. It replaces existing values
        ''' and adds no child node, whatever the interface name suggests.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCloneFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' Passing Nothing gets through the cast and fails with NullReferenceException at the
            ' first field access, before any value here changes.
            Dim itemToCloneFrom1 As SideVehicleSummary = DirectCast(itemToCloneFrom, SideVehicleSummary)
            ' Values are copied one field at a time in declaration order, so an exception partway
            ' leaves earlier fields updated and later ones unchanged.
            Me._SignalledLoS.CopyFrom(itemToCloneFrom1._SignalledLoS)
            Me._DegreeOfSaturation.CopyFrom(itemToCloneFrom1._DegreeOfSaturation)
            Me._PracticalReserveCapacity.CopyFrom(itemToCloneFrom1._PracticalReserveCapacity)
            Me._CalculatedFlowEnteringLTS.CopyFrom(itemToCloneFrom1._CalculatedFlowEnteringLTS)
            Me._CalculatedSatFlow.CopyFrom(itemToCloneFrom1._CalculatedSatFlow)
            Me._ActualGreen.CopyFrom(itemToCloneFrom1._ActualGreen)
            Me._MeanDelayPerPCU.CopyFrom(itemToCloneFrom1._MeanDelayPerPCU)
            Me._MeanMaxQueue.CopyFrom(itemToCloneFrom1._MeanMaxQueue)
            Me._UtilisedStorage.CopyFrom(itemToCloneFrom1._UtilisedStorage)
            Me._WeightedCostOfDelay.CopyFrom(itemToCloneFrom1._WeightedCostOfDelay)
            Me._WeightedCostOfStops.CopyFrom(itemToCloneFrom1._WeightedCostOfStops)
            Me._PerformanceIndex.CopyFrom(itemToCloneFrom1._PerformanceIndex)
        End Sub
#End Region

#Region " Serialise "
        ''' <summary>
        ''' Reads rather than writes: each field loads from the child element of the same name,
        ''' found with SelectSingleNode, so element order does not matter and a missing element
        ''' leaves that field's current value in place.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim internalNode As System.Xml.XmlNode

            internalNode = xmlNode.SelectSingleNode("SignalledLoS")
            ' "Is Nothing = False" is a not-Nothing test, so only elements that exist are passed
            ' on.
            If internalNode Is Nothing = False Then
                ' SignalledLoS loads through ReadXml while every other field uses LoadFromXml,
                ' matching its GetXmlText call in WriteText.
                Me._SignalledLoS.ReadXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
            If internalNode Is Nothing = False Then
                Me._DegreeOfSaturation.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
            If internalNode Is Nothing = False Then
                Me._PracticalReserveCapacity.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
            If internalNode Is Nothing = False Then
                Me._CalculatedFlowEnteringLTS.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
            If internalNode Is Nothing = False Then
                Me._CalculatedSatFlow.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("ActualGreen")
            If internalNode Is Nothing = False Then
                Me._ActualGreen.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("MeanDelayPerPCU")
            If internalNode Is Nothing = False Then
                Me._MeanDelayPerPCU.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("MeanMaxQueue")
            If internalNode Is Nothing = False Then
                Me._MeanMaxQueue.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("UtilisedStorage")
            If internalNode Is Nothing = False Then
                Me._UtilisedStorage.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("WeightedCostOfDelay")
            If internalNode Is Nothing = False Then
                Me._WeightedCostOfDelay.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("WeightedCostOfStops")
            If internalNode Is Nothing = False Then
                Me._WeightedCostOfStops.LoadFromXml(internalNode)
            End If

            internalNode = xmlNode.SelectSingleNode("PerformanceIndex")
            If internalNode Is Nothing = False Then
                Me._PerformanceIndex.LoadFromXml(internalNode)
            End If

        End Sub
        ''' <summary>
        ''' Emits the element only when PermittedTrafficChecker accepts this object with its schema;
        ''' otherwise nothing is written, not even an empty element. The child names match those
        ''' WriteXml looks for, so this output can be loaded back by it.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            Dim serData As String

            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) = True Then
                ' The opening and closing tags end with WriteLine, but the children use Write, so
                ' all twelve child elements land on one line between them.
                streamWriter.WriteLine("<VehicleSummary>")

                serData = Me._SignalledLoS.GetXmlText()
                ' VB string comparison treats Nothing as equal to "", so a Nothing result also
                ' gives the self-closing form.
                If serData = "" Then
                    streamWriter.Write("<SignalledLoS/>")
                Else
                    streamWriter.Write("<SignalledLoS>" & serData & "</SignalledLoS>")
                End If

                ' Example: a value text of "92.5" writes
                ' <DegreeOfSaturation>92.5</DegreeOfSaturation>; an empty string writes
                ' <DegreeOfSaturation/>, which WriteXml still finds and hands to LoadFromXml.
                serData = Me._DegreeOfSaturation.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<DegreeOfSaturation/>")
                Else
                    streamWriter.Write("<DegreeOfSaturation>" & serData & "</DegreeOfSaturation>")
                End If

                serData = Me._PracticalReserveCapacity.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<PracticalReserveCapacity/>")
                Else
                    streamWriter.Write("<PracticalReserveCapacity>" & serData & "</PracticalReserveCapacity>")
                End If

                serData = Me._CalculatedFlowEnteringLTS.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    streamWriter.Write("<CalculatedFlowEnteringLTS>" & serData & "</CalculatedFlowEnteringLTS>")
                End If

                serData = Me._CalculatedSatFlow.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<CalculatedSatFlow/>")
                Else
                    streamWriter.Write("<CalculatedSatFlow>" & serData & "</CalculatedSatFlow>")
                End If

                serData = Me._ActualGreen.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<ActualGreen/>")
                Else
                    streamWriter.Write("<ActualGreen>" & serData & "</ActualGreen>")
                End If

                serData = Me._MeanDelayPerPCU.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<MeanDelayPerPCU/>")
                Else
                    streamWriter.Write("<MeanDelayPerPCU>" & serData & "</MeanDelayPerPCU>")
                End If

                serData = Me._MeanMaxQueue.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<MeanMaxQueue/>")
                Else
                    streamWriter.Write("<MeanMaxQueue>" & serData & "</MeanMaxQueue>")
                End If

                serData = Me._UtilisedStorage.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<UtilisedStorage/>")
                Else
                    streamWriter.Write("<UtilisedStorage>" & serData & "</UtilisedStorage>")
                End If

                serData = Me._WeightedCostOfDelay.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<WeightedCostOfDelay/>")
                Else
                    streamWriter.Write("<WeightedCostOfDelay>" & serData & "</WeightedCostOfDelay>")
                End If

                serData = Me._WeightedCostOfStops.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<WeightedCostOfStops/>")
                Else
                    streamWriter.Write("<WeightedCostOfStops>" & serData & "</WeightedCostOfStops>")
                End If

                serData = Me._PerformanceIndex.ToXmlValue()
                If serData = "" Then
                    streamWriter.Write("<PerformanceIndex/>")
                Else
                    streamWriter.Write("<PerformanceIndex>" & serData & "</PerformanceIndex>")
                End If

                ' Both tags sit inside the permission check, so the writer gets a whole
                ' VehicleSummary element or nothing, barring an exception partway.
                streamWriter.WriteLine("</VehicleSummary>")
            End If
        End Sub
#End Region

#Region " Standard code for write-able running properties. "
        ''' <summary>
        ''' One handler serves all twelve fields through the Handles list and passes sender and args
        ''' through unchanged, so a listener on this object can tell which field changed. A field
        ''' left out of this list would not pass its changes on.
        ''' </summary>
        Private Sub onDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

    End Class
End Namespace
