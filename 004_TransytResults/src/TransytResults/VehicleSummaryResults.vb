' Holds the vehicle summary results of one link as twelve result fields, each a typed field object
' created with this object as owner and named after its element. A new instance finds its schema
' under the parent's "VehicleSummary" child and may give each field its default value. Merge makes
' a copy: it builds an empty instance from the original's field schemas, then pulls the values
' across with AddChild. WriteXml reads field values from child elements of an XML node, and
' WriteText writes them out as a VehicleSummary element with the same child names. Change events
' raised by any field are passed on through this object's own DataChangedEvent until Dispose
' releases the fields and clears the parent.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData
Namespace TransytResults
    ''' <summary>
    ''' Every field property below is read-only and returns the instance made in a constructor, so
    ''' callers change values through the field objects rather than by replacing them. After Dispose
    ''' each of those properties returns Nothing.
    ''' </summary>
    Public Class VehicleSummaryResults
        Implements System.IDisposable
        Implements IModelObject
        Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary
#Region "Private Member Vars"
        ''' <summary>
        ''' Not ReadOnly because Dispose clears it. Both constructors set it from their parentIn
        ''' argument, and the IHierarchyNode.Parent implementation returns this same reference typed
        ''' as IModelObject.
        ''' </summary>
        Private _Parent As TRANSYTDataModel.TRANSYTData.LinkResults
        ''' <summary>
        ''' Set once in a constructor. The first constructor looks it up by name under the parent's
        ''' schema, while the clone constructor reuses the schema object of the item being cloned.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.LinkResults
            Get
                Return Me._Parent
            End Get
        End Property

        ''' <summary>
        ''' Private name, so the parent is reachable as IModelObject only through the interface; the
        ''' typed Parent property above returns the same reference.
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
        ''' Declared WithEvents so that OnChildDataChanged can handle its DataChangedEvent, as is
        ''' every field below. Unlike the rest it is a MetaString, which is read with ReadXml and
        ''' written with GetXmlText.
        ''' </summary>
        Private WithEvents _SignalledLoS As MetaString
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property SignalledLoS() As MetaString Implements IResultsVehicleSummary.SignalledLoS
            Get
                Return Me._SignalledLoS
            End Get
        End Property

        Private WithEvents _DegreeOfSaturation As DoubleField
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsVehicleSummary.DegreeOfSaturation
            Get
                Return Me._DegreeOfSaturation
            End Get
        End Property

        Private WithEvents _PracticalReserveCapacity As DoubleField
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsVehicleSummary.PracticalReserveCapacity
            Get
                Return Me._PracticalReserveCapacity
            End Get
        End Property

        ''' <summary>
        ''' Two fields use FlowPcuNode, MeanDelayPerPCU uses VehicleFlowItem, MeanMaxQueue uses
        ''' ScalarNode and the other seven are DoubleField. Every method here treats them alike,
        ''' each through its own type's calls.
        ''' </summary>
        Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements IResultsVehicleSummary.CalculatedFlowEnteringLTS
            Get
                Return Me._CalculatedFlowEnteringLTS
            End Get
        End Property

        Private WithEvents _CalculatedSatFlow As FlowPcuNode
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements IResultsVehicleSummary.CalculatedSatFlow
            Get
                Return Me._CalculatedSatFlow
            End Get
        End Property

        Private WithEvents _ActualGreen As DoubleField
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property ActualGreen() As DoubleField Implements IResultsVehicleSummary.ActualGreen
            Get
                Return Me._ActualGreen
            End Get
        End Property

        Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements IResultsVehicleSummary.MeanDelayPerPCU
            Get
                Return Me._MeanDelayPerPCU
            End Get
        End Property

        Private WithEvents _MeanMaxQueue As ScalarNode
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsVehicleSummary.MeanMaxQueue
            Get
                Return Me._MeanMaxQueue
            End Get
        End Property

        Private WithEvents _UtilisedStorage As DoubleField
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property UtilisedStorage() As DoubleField Implements IResultsVehicleSummary.UtilisedStorage
            Get
                Return Me._UtilisedStorage
            End Get
        End Property

        Private WithEvents _WeightedCostOfDelay As DoubleField
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements IResultsVehicleSummary.WeightedCostOfDelay
            Get
                Return Me._WeightedCostOfDelay
            End Get
        End Property

        Private WithEvents _WeightedCostOfStops As DoubleField
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property WeightedCostOfStops() As DoubleField Implements IResultsVehicleSummary.WeightedCostOfStops
            Get
                Return Me._WeightedCostOfStops
            End Get
        End Property

        Private WithEvents _PerformanceIndex As DoubleField
        <CollectionItemAttribute(True, False)>
        Public ReadOnly Property PerformanceIndex() As DoubleField Implements IResultsVehicleSummary.PerformanceIndex
            Get
                Return Me._PerformanceIndex
            End Get
        End Property

#End Region 'Private Member Vars

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="VehicleSummaryResults"/> class.
        ''' </summary>
        ''' <param name="parentIn">The parent in.</param>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults)
            ' Delegates with SetDefaults True, so building with a parent alone always runs
            ' InitializeFieldValue on every field.
            MyClass.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Throws NullReferenceException if parentIn is Nothing, because the schema lookup reads
        ''' parentIn.Schema.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults, ByVal SetDefaults As Boolean)
            Me._Parent = parentIn
            ' The schema is assigned before any field is built, so it is already set if a field
            ' created with Me as its owner reads it.
            Me._Schema = Me._Parent.Schema.Children("VehicleSummary")
            ' Each field gets this object as owner and its element name. These names match the
            ' ones WriteXml looks up and WriteText writes.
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
            ' With SetDefaults False no InitializeFieldValue call is made, and the fields stay
            ' exactly as their constructors left them.
            If SetDefaults Then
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
        ''' Clones the specified item to clone.
        ''' </summary>
        ''' <param name="parentIn">The parent in.</param>
        ''' <param name="itemToClone">The item to clone.</param>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults, ByVal itemToClone As VehicleSummaryResults)
            ' Copies structure, not values: each field is rebuilt from the schema object of the
            ' matching field in itemToClone, with no defaults set, and Merge fills in the values
            ' afterwards through AddChild. The schema is taken from itemToClone rather than looked
            ' up, so parentIn.Schema is not read here. parentIn may differ from itemToClone's
            ' parent, which is how Merge places the copy under a new parent.
            Me._Parent = parentIn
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
#End Region 'Constructors
#Region "Events and Event Handlers"
        ''' <summary>
        ''' Raised with the sender and arguments of the field that changed, not with this object, so
        ''' a listener can tell which field changed.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' One handler serves all twelve fields through its Handles list. A field added to this
        ''' class must also be listed here, or its changes will not reach listeners of this object.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region 'Events and Event Handlers
#Region "IDisposable Support"
        ''' <summary>
        ''' Set at the end of Dispose(Boolean). While it is True, later calls skip releasing the
        ''' fields.
        ''' </summary>
        Private _IsDisposed As Boolean 'to detect redundant calls
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Releases unmanaged and - optionally - managed resources.
        ''' </summary>
        ''' <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The guard keeps repeated Dispose calls from touching the fields again; they are
            ' Nothing by then, so calling Dispose on them would throw NullReferenceException.
            If Not Me._IsDisposed Then
                If disposing Then
                    'dispose managed state (managed objects).
                    Me._SignalledLoS.Dispose()
                    ' Setting a WithEvents field to Nothing also unhooks OnChildDataChanged from
                    ' it, so a disposed field no longer raises events through this object. The
                    ' same holds for each field cleared below.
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
                    ' Drops this object's reference to its parent. Afterwards AddChild, Merge and
                    ' the XML methods would throw NullReferenceException on the cleared fields if
                    ' called.
                    Me._Parent = Nothing
                End If
            End If
            Me._IsDisposed = True
        End Sub
        ''' <summary>
        ''' Disposes this instance.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            'Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Tells the runtime not to run a finalizer for this object, since cleanup has already
            ' been done.
            GC.SuppressFinalize(Me)
        End Sub
#End Region 'IDisposable Support
#Region "Public Methods"
        ''' <summary>
        ''' Copies this instance.
        ''' </summary>
        ''' <returns></returns>
        Public Function Merge(ByVal parent_In As IModelObject) As IModelObject Implements IModelObject.Merge
            ' CType throws InvalidCastException if parent_In is not a LinkResults.
            Dim parentTyped As TRANSYTDataModel.TRANSYTData.LinkResults = CType(parent_In, TRANSYTDataModel.TRANSYTData.LinkResults)
            ' Builds an empty copy under the new parent, reusing this object's field schemas.
            Dim result As New VehicleSummaryResults(parentTyped, Me)
            ' Then the copy takes each field's value from this object, so the returned object
            ' carries this instance's values under parent_In.
            result.AddChild(Me)
            Return result
        End Function

        ''' <summary>
        ''' Performs the deep copy.
        ''' </summary>
        ''' <param name="NewObject">The new object.</param>
        Public Sub AddChild(ByVal NewObject As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Copies values into this object from NewObject, one field at a time. NewObject must
            ' be a VehicleSummaryResults or CType throws InvalidCastException, and Nothing leads
            ' to NullReferenceException at the first field access.
            Dim NewTyped As VehicleSummaryResults = CType(NewObject, VehicleSummaryResults)
            Me._SignalledLoS.CopyFrom(NewTyped._SignalledLoS)
            Me._DegreeOfSaturation.CopyFrom(NewTyped._DegreeOfSaturation)
            Me._PracticalReserveCapacity.CopyFrom(NewTyped._PracticalReserveCapacity)
            Me._CalculatedFlowEnteringLTS.CopyFrom(NewTyped._CalculatedFlowEnteringLTS)
            Me._CalculatedSatFlow.CopyFrom(NewTyped._CalculatedSatFlow)
            Me._ActualGreen.CopyFrom(NewTyped._ActualGreen)
            Me._MeanDelayPerPCU.CopyFrom(NewTyped._MeanDelayPerPCU)
            Me._MeanMaxQueue.CopyFrom(NewTyped._MeanMaxQueue)
            Me._UtilisedStorage.CopyFrom(NewTyped._UtilisedStorage)
            Me._WeightedCostOfDelay.CopyFrom(NewTyped._WeightedCostOfDelay)
            Me._WeightedCostOfStops.CopyFrom(NewTyped._WeightedCostOfStops)
            Me._PerformanceIndex.CopyFrom(NewTyped._PerformanceIndex)
        End Sub

        ''' <summary>
        ''' Updates from extended data.
        ''' </summary>
        ''' <param name="xmlNode">The XML node.</param>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            ' Reads values into the fields from child elements of xmlNode. SelectSingleNode
            ' returns the first child with each name, and a missing element leaves that field's
            ' current value untouched. For example, a node holding only a DegreeOfSaturation child
            ' updates that one field and leaves the other eleven as they were.
            Dim sltypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("SignalledLoS")
            If sltypeNode IsNot Nothing Then
                ' SignalledLoS, a MetaString, is loaded with ReadXml; every other field is loaded
                ' with LoadFromXml.
                Me._SignalledLoS.ReadXml(sltypeNode)
            End If
            Dim dltypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
            If dltypeNode IsNot Nothing Then
                Me._DegreeOfSaturation.LoadFromXml(dltypeNode)
            End If
            Dim fltypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
            If fltypeNode IsNot Nothing Then
                Me._PracticalReserveCapacity.LoadFromXml(fltypeNode)
            End If
            ' Each lookup is separate, so the order of the child elements in the XML does not
            ' matter, only their names.
            Dim aLtypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
            If aLtypeNode IsNot Nothing Then
                Me._CalculatedFlowEnteringLTS.LoadFromXml(aLtypeNode)
            End If
            Dim cStypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
            If cStypeNode IsNot Nothing Then
                Me._CalculatedSatFlow.LoadFromXml(cStypeNode)
            End If
            Dim txtypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("ActualGreen")
            If txtypeNode IsNot Nothing Then
                Me._ActualGreen.LoadFromXml(txtypeNode)
            End If
            Dim mDtypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("MeanDelayPerPCU")
            If mDtypeNode IsNot Nothing Then
                Me._MeanDelayPerPCU.LoadFromXml(mDtypeNode)
            End If
            Dim mQtypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("MeanMaxQueue")
            If mQtypeNode IsNot Nothing Then
                Me._MeanMaxQueue.LoadFromXml(mQtypeNode)
            End If
            Dim usTypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("UtilisedStorage")
            If usTypeNode IsNot Nothing Then
                Me._UtilisedStorage.LoadFromXml(usTypeNode)
            End If
            Dim wDtypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("WeightedCostOfDelay")
            If wDtypeNode IsNot Nothing Then
                Me._WeightedCostOfDelay.LoadFromXml(wDtypeNode)
            End If
            Dim wStypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("WeightedCostOfStops")
            If wStypeNode IsNot Nothing Then
                Me._WeightedCostOfStops.LoadFromXml(wStypeNode)
            End If
            Dim pitypeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("PerformanceIndex")
            If pitypeNode IsNot Nothing Then
                Me._PerformanceIndex.LoadFromXml(pitypeNode)
            End If
        End Sub
        ''' <summary>
        ''' Writes the XML.
        ''' </summary>
        ''' <param name="xmlWriter">The XML writer.</param>
        Public Sub WriteText(ByVal xmlWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' Nothing is written at all, not even an empty VehicleSummary element, unless
            ' PermittedTrafficChecker.IsSchemaPermitted accepts this object and its schema.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then
                ' The opening and closing tags end with a line break, but the twelve child
                ' elements are written with Write, so they all end up on one line between the two
                ' tags.
                xmlWriter.WriteLine("<VehicleSummary>")
                Dim strOutput As String = Me._SignalledLoS.GetXmlText()
                ' An empty value text becomes a self-closing element; otherwise the text goes
                ' between the tags exactly as returned, with no escaping added here. In Visual
                ' Basic a Nothing string also compares equal to "", so it too gives the
                ' self-closing form. A DegreeOfSaturation text of 0.85, for example, is written as
                ' <DegreeOfSaturation>0.85</DegreeOfSaturation>.
                If strOutput = "" Then
                    xmlWriter.Write("<SignalledLoS/>")
                Else
                    xmlWriter.Write("<SignalledLoS>" + strOutput + "</SignalledLoS>")
                End If
                ' The remaining fields get their text from ToXmlValue rather than GetXmlText, each
                ' in the same empty-or-wrapped pattern.
                strOutput = Me._DegreeOfSaturation.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<DegreeOfSaturation/>")
                Else
                    xmlWriter.Write("<DegreeOfSaturation>" + strOutput + "</DegreeOfSaturation>")
                End If
                strOutput = Me._PracticalReserveCapacity.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<PracticalReserveCapacity/>")
                Else
                    xmlWriter.Write("<PracticalReserveCapacity>" + strOutput + "</PracticalReserveCapacity>")
                End If
                strOutput = Me._CalculatedFlowEnteringLTS.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    xmlWriter.Write("<CalculatedFlowEnteringLTS>" + strOutput + "</CalculatedFlowEnteringLTS>")
                End If
                strOutput = Me._CalculatedSatFlow.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<CalculatedSatFlow/>")
                Else
                    xmlWriter.Write("<CalculatedSatFlow>" + strOutput + "</CalculatedSatFlow>")
                End If

                strOutput = Me._ActualGreen.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<ActualGreen/>")
                Else
                    xmlWriter.Write("<ActualGreen>" + strOutput + "</ActualGreen>")
                End If

                strOutput = Me._MeanDelayPerPCU.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<MeanDelayPerPCU/>")
                Else
                    xmlWriter.Write("<MeanDelayPerPCU>" + strOutput + "</MeanDelayPerPCU>")
                End If

                strOutput = Me._MeanMaxQueue.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<MeanMaxQueue/>")
                Else
                    xmlWriter.Write("<MeanMaxQueue>" + strOutput + "</MeanMaxQueue>")
                End If

                strOutput = Me._UtilisedStorage.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<UtilisedStorage/>")
                Else
                    xmlWriter.Write("<UtilisedStorage>" + strOutput + "</UtilisedStorage>")
                End If

                strOutput = Me._WeightedCostOfDelay.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<WeightedCostOfDelay/>")
                Else
                    xmlWriter.Write("<WeightedCostOfDelay>" + strOutput + "</WeightedCostOfDelay>")
                End If

                strOutput = Me._WeightedCostOfStops.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<WeightedCostOfStops/>")
                Else
                    xmlWriter.Write("<WeightedCostOfStops>" + strOutput + "</WeightedCostOfStops>")
                End If

                strOutput = Me._PerformanceIndex.ToXmlValue()
                If strOutput = "" Then
                    xmlWriter.Write("<PerformanceIndex/>")
                Else
                    xmlWriter.Write("<PerformanceIndex>" + strOutput + "</PerformanceIndex>")
                End If

                ' Element names match those WriteXml looks up. Once the text written here is
                ' parsed, WriteXml can read the fields back when given the VehicleSummary node.
                xmlWriter.WriteLine("</VehicleSummary>")
            End If
        End Sub
#End Region 'Public Methods
    End Class
End Namespace
