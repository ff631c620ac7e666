' Holds the twelve vehicle summary result values for one results collection, each as its own child
' field node owned by this object, and moves them between memory, XML nodes and a text stream.
' Constructors build the fields against the VehicleSummary schema, optionally filling default
' values. Merge builds a blank twin under a new parent with the clone constructor and then fills
' it through AddChild. WriteXml loads values from child elements of an XML node, and WriteText
' writes elements with the same names back out. Change events from any field are re-raised from
' this node, and Dispose releases every field and the parent link.
Imports TRANSYTDataModel.TRANSYTData
Namespace TRANSYTDataModel.TRANSYTData
Public Class CollectionResultsVehicleSummary
    Implements IDisposable, Core.IModelObject, IResultsVehicleSummary


    ''' <summary>
    ''' Raised whenever any of the twelve fields raises its own change event; DataChanged forwards
    ''' the original sender and arguments unchanged.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent


    ''' <summary>
    ''' Set by every constructor and cleared to Nothing by Dispose, so Parent and ImpParent both
    ''' return Nothing after disposal.
    ''' </summary>
    Private mcolParent As CollectionResults
    Public ReadOnly Property Parent() As CollectionResults
        Get
            Return mcolParent
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent object through the hierarchy interface, typed as a model object
    ''' rather than as a results collection.
    ''' </summary>
    ReadOnly Property ImpParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return mcolParent
        End Get
    End Property

    ''' <summary>
    ''' Looked up by name from the parent's schema in the normal constructor, or shared with the
    ''' source item when cloning; WriteText passes it to the permission check that decides whether
    ''' anything is written.
    ''' </summary>
    Private ReadOnly mschSchema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return mschSchema
        End Get
    End Property

    ''' <summary>
    ''' Each field below is declared WithEvents so DataChanged can handle it; reassigning one, as
    ''' Dispose does, detaches that handler from the old object. SignalledLoS is a MetaString while
    ''' the others are numeric or flow node types, which is why it reads and writes through
    ''' different calls.
    ''' </summary>
    Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SignalledLoS() As Framework.DataModel.Types.MetaString Implements IResultsVehicleSummary.SignalledLoS
        Get
            Return _SignalledLoS
        End Get
    End Property


    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements IResultsVehicleSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property


    Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements IResultsVehicleSummary.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property


    Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements IResultsVehicleSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property


    Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements IResultsVehicleSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property


    Private WithEvents _ActualGreen As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements IResultsVehicleSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property


    Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements IResultsVehicleSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property


    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements IResultsVehicleSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property


    Private WithEvents _UtilisedStorage As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UtilisedStorage() As DataTypes.DoubleField Implements IResultsVehicleSummary.UtilisedStorage
        Get
            Return _UtilisedStorage
        End Get
    End Property


    Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements IResultsVehicleSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property


    Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfStops() As DataTypes.DoubleField Implements IResultsVehicleSummary.WeightedCostOfStops
        Get
            Return _WeightedCostOfStops
        End Get
    End Property


    Private WithEvents _PerformanceIndex As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements IResultsVehicleSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property


    ''' <summary>
    ''' Convenience constructor that always initializes every field to its default value.
    ''' </summary>
    Public Sub New(ByVal parentIn As CollectionResults)
        MyClass.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Requires parentIn to be non-null and its schema to hold a VehicleSummary child, because the
    ''' schema is read from it before any field exists.
    ''' </summary>
    Public Sub New(ByVal parentIn As CollectionResults, ByVal SetDefaults As Boolean)
        mcolParent = parentIn

        mschSchema = mcolParent.Schema.Children("VehicleSummary")

        ' Each field gets this object as its owner and the same name that WriteXml looks up and
        ' WriteText writes, so renaming a field means changing all three places together.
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

        ' Passing False skips the twelve InitializeFieldValue calls and leaves each field as its
        ' own constructor left it.
        If SetDefaults Then

            ' What counts as a default for each field type is decided inside the shared utility,
            ' not in this class.
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)

        End If
    End Sub

    ''' <summary>
    ''' Builds an empty twin under parentIn that reuses the source's schema objects instead of
    ''' looking them up by name; no values are copied here, which is why Merge follows it with
    ''' AddChild. itemToClone must not be disposed, since its fields are read for their schemas.
    ''' </summary>
    Public Sub New(ByVal parentIn As CollectionResults, ByVal itemToClone As CollectionResultsVehicleSummary)
        mcolParent = parentIn
        mschSchema = itemToClone.Schema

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


    ''' <summary>
    ''' Set at the end of Dispose(Boolean) even when blnDisposing is False, so any later Dispose
    ''' call skips the field cleanup.
    ''' </summary>
    Private mblnDisposed As Boolean
    ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return mblnDisposed
        End Get
    End Property
    ''' <summary>
    ''' Disposes each field and then sets it to Nothing so its WithEvents handler is detached; the
    ''' guard makes repeated calls harmless, because fields already cleared are never touched again.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal blnDisposing As Boolean)
        If Not Me.mblnDisposed Then
            If blnDisposing Then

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

                ' Clearing the parent breaks the link up the tree, so Parent returns Nothing from
                ' here on.
                mcolParent = Nothing

            End If
        End If
        mblnDisposed = True
    End Sub
    ''' <summary>
    ''' Public entry point: runs the full cleanup and tells the garbage collector not to finalize
    ''' this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Produces a copy of this node attached to a new parent in two steps: the clone constructor
    ''' creates fields with matching schemas, then AddChild copies each value across. newParentIn
    ''' must be a CollectionResults or Nothing; any other object makes the implicit conversion throw
    ''' InvalidCastException. Nothing passes the conversion and yields a copy with no parent. This
    ''' node itself is left unchanged.
    ''' </summary>
    Public Function Merge(ByVal newParentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentIn As CollectionResults = newParentIn

        Dim newNode As New CollectionResultsVehicleSummary(parentIn, Me)

        newNode.AddChild(Me)

        Return newNode

    End Function

    ''' <summary>
    ''' Despite its name, adds nothing to a collection: it overwrites each of this node's twelve
    ''' values with the matching value from itemToCloneIn through CopyFrom. The argument must be an
    ''' undisposed CollectionResultsVehicleSummary, or the conversion or a field access fails.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim itemToClone As CollectionResultsVehicleSummary = itemToCloneIn

        _SignalledLoS.CopyFrom(itemToClone._SignalledLoS)
        _DegreeOfSaturation.CopyFrom(itemToClone._DegreeOfSaturation)
        _PracticalReserveCapacity.CopyFrom(itemToClone._PracticalReserveCapacity)
        _CalculatedFlowEnteringLTS.CopyFrom(itemToClone._CalculatedFlowEnteringLTS)
        _CalculatedSatFlow.CopyFrom(itemToClone._CalculatedSatFlow)
        _ActualGreen.CopyFrom(itemToClone._ActualGreen)
        _MeanDelayPerPCU.CopyFrom(itemToClone._MeanDelayPerPCU)
        _MeanMaxQueue.CopyFrom(itemToClone._MeanMaxQueue)
        _UtilisedStorage.CopyFrom(itemToClone._UtilisedStorage)
        _WeightedCostOfDelay.CopyFrom(itemToClone._WeightedCostOfDelay)
        _WeightedCostOfStops.CopyFrom(itemToClone._WeightedCostOfStops)
        _PerformanceIndex.CopyFrom(itemToClone._PerformanceIndex)

    End Sub

    ''' <summary>
    ''' Despite its name, reads rather than writes: each child element of xmlNodeIn whose name
    ''' matches a field is loaded into that field. A missing element is skipped and leaves that
    ''' field's current value untouched, for example the default set by the constructor.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNodeIn As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode = Nothing

        xmlNode = xmlNodeIn.SelectSingleNode("SignalledLoS")
        If xmlNode IsNot Nothing Then
            ' SignalledLoS loads through ReadXml; the other eleven fields use LoadFromXml.
            Me._SignalledLoS.ReadXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("DegreeOfSaturation")
        If xmlNode IsNot Nothing Then
            Me._DegreeOfSaturation.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("PracticalReserveCapacity")
        If xmlNode IsNot Nothing Then
            Me._PracticalReserveCapacity.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("CalculatedFlowEnteringLTS")
        If xmlNode IsNot Nothing Then
            Me._CalculatedFlowEnteringLTS.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("CalculatedSatFlow")
        If xmlNode IsNot Nothing Then
            Me._CalculatedSatFlow.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("ActualGreen")
        If xmlNode IsNot Nothing Then
            Me._ActualGreen.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("MeanDelayPerPCU")
        If xmlNode IsNot Nothing Then
            Me._MeanDelayPerPCU.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("MeanMaxQueue")
        If xmlNode IsNot Nothing Then
            Me._MeanMaxQueue.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("UtilisedStorage")
        If xmlNode IsNot Nothing Then
            Me._UtilisedStorage.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("WeightedCostOfDelay")
        If xmlNode IsNot Nothing Then
            Me._WeightedCostOfDelay.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("WeightedCostOfStops")
        If xmlNode IsNot Nothing Then
            Me._WeightedCostOfStops.LoadFromXml(xmlNode)
        End If

        xmlNode = xmlNodeIn.SelectSingleNode("PerformanceIndex")
        If xmlNode IsNot Nothing Then
            Me._PerformanceIndex.LoadFromXml(xmlNode)
        End If

    End Sub

    ''' <summary>
    ''' Writes this node as XML text straight to the stream, but only when the permission check
    ''' accepts this node's schema; otherwise nothing at all is written for it.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        Dim blnSaveToTrnx As Boolean

        ' If this node is outside the selection criteria for a limited save
        ' then skip it to move to the next item

        blnSaveToTrnx = TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, mschSchema)

        If blnSaveToTrnx Then

            ' The opening and closing tags use WriteLine while each field uses Write, so all
            ' twelve field elements land together on one line between them.
            streamWriterIn.WriteLine("<" & "VehicleSummary" & ">")

            Dim strValue As String
            strValue = _SignalledLoS.GetXmlText
            ' An empty value becomes a self-closing element, so an empty SignalledLoS gives
            ' <SignalledLoS/>, while a text of LOS gives <SignalledLoS>LOS</SignalledLoS>.
            If strValue = "" Then
                streamWriterIn.Write("<" & "SignalledLoS" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "SignalledLoS" & ">" & strValue & "</" & "SignalledLoS" & ">")
            End If
            ' Numeric fields render through ToXmlValue; a DegreeOfSaturation rendered as 0.92 is
            ' written as <DegreeOfSaturation>0.92</DegreeOfSaturation>, the same element name
            ' WriteXml later looks up.
            strValue = _DegreeOfSaturation.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "DegreeOfSaturation" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "DegreeOfSaturation" & ">" & strValue & "</" & "DegreeOfSaturation" & ">")
            End If
            strValue = _PracticalReserveCapacity.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "PracticalReserveCapacity" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "PracticalReserveCapacity" & ">" & strValue & "</" & "PracticalReserveCapacity" & ">")
            End If
            strValue = _CalculatedFlowEnteringLTS.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "CalculatedFlowEnteringLTS" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "CalculatedFlowEnteringLTS" & ">" & strValue & "</" & "CalculatedFlowEnteringLTS" & ">")
            End If
            strValue = _CalculatedSatFlow.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "CalculatedSatFlow" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "CalculatedSatFlow" & ">" & strValue & "</" & "CalculatedSatFlow" & ">")
            End If
            strValue = _ActualGreen.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "ActualGreen" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "ActualGreen" & ">" & strValue & "</" & "ActualGreen" & ">")
            End If
            strValue = _MeanDelayPerPCU.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "MeanDelayPerPCU" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "MeanDelayPerPCU" & ">" & strValue & "</" & "MeanDelayPerPCU" & ">")
            End If
            strValue = _MeanMaxQueue.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "MeanMaxQueue" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "MeanMaxQueue" & ">" & strValue & "</" & "MeanMaxQueue" & ">")
            End If
            strValue = _UtilisedStorage.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "UtilisedStorage" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "UtilisedStorage" & ">" & strValue & "</" & "UtilisedStorage" & ">")
            End If
            strValue = _WeightedCostOfDelay.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "WeightedCostOfDelay" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "WeightedCostOfDelay" & ">" & strValue & "</" & "WeightedCostOfDelay" & ">")
            End If
            strValue = _WeightedCostOfStops.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "WeightedCostOfStops" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "WeightedCostOfStops" & ">" & strValue & "</" & "WeightedCostOfStops" & ">")
            End If
            strValue = _PerformanceIndex.ToXmlValue
            If strValue = "" Then
                streamWriterIn.Write("<" & "PerformanceIndex" & "/" & ">")
            Else
                streamWriterIn.Write("<" & "PerformanceIndex" & ">" & strValue & "</" & "PerformanceIndex" & ">")
            End If

            ' The closing tag ends the line, so whatever is written to the stream next starts on a
            ' fresh line.
            streamWriterIn.WriteLine("</" & "VehicleSummary" & ">")

        End If

    End Sub


    ''' <summary>
    ''' Single handler for the change events of all twelve fields; it re-raises them from this node
    ''' with the original arguments, so listeners above see changes from any field without
    ''' subscribing to each one.
    ''' </summary>
    Private Sub DataChanged(ByVal objChanged As Core.IHierarchyNode, ByVal objChildChanged As Core.IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(objChanged, objChildChanged)
    End Sub

End Class
End Namespace
