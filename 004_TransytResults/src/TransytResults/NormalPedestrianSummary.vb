' Holds nine pedestrian summary result values for a NormalResults parent, each as its own typed
' field object, and moves those values between XML, text output and other instances. The
' constructors build the fields: the first pair names each field and may initialise its value,
' while the clone constructor reuses another instance's schemas and copies no values. WriteXml
' loads values from child XML elements, WriteText emits them as element text when the schema is
' permitted, and Merge clones the object under a new parent and copies the values in through
' AddChild. Any field's change event is passed up through DataChangedEvent. After Dispose the
' fields and the parent link are Nothing, so most members then fail or return Nothing.
Option Strict Off
Option Explicit On
Namespace TransytResults
    Public Class NormalPedestrianSummary
        Implements Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary
        ''' <summary>
        ''' Raised by IDataChangedHandler each time one of the nine WithEvents fields reports a
        ''' change, so listeners on this object see every field edit without subscribing to each
        ''' field.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Set once by whichever constructor runs and cleared only by Dispose(True), after which
        ''' Parent returns Nothing.
        ''' </summary>
        Private dataParentm As NormalResults

        ' Provide access to the parent entity
        Public ReadOnly Property Parent() As NormalResults
            Get
                Return dataParentm
            End Get
        End Property

        ' Provide access to the parent entity through the interface
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                ' Returns the same parent as Parent, seen through the hierarchy interface rather
                ' than as the concrete results type.
                Return dataParentm
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly, so it is assigned only in a constructor: from the parent's "PedestrianSummary"
        ''' child schema, or from the item being cloned. WriteText passes it to the permission
        ''' check.
        ''' </summary>
        Private ReadOnly m_schema As SchemaModel.SchemaElement
        ' Return the schema object for the entity
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_schema
            End Get
        End Property

        'DegreeOfSaturation
        'Degree of Saturation
        Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
        ''' <summary>
        ''' All nine public properties carry the same CollectionItem(True, False) attribute and
        ''' return the backing field directly, so callers change values on the returned object and
        ''' never replace it.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property

        'CalculatedFlowEnteringLTS
        'Calculated Flow Entering Lts
        Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedFlowEnteringLTS
            Get
                Return _CalculatedFlowEnteringLTS
            End Get
        End Property

        'CalculatedSatFlow
        'Calculated Sat Flow
        Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedSatFlow
            Get
                Return _CalculatedSatFlow
            End Get
        End Property

        'ActualGreen
        'Actual Green
        Private WithEvents _ActualGreen As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.ActualGreen
            Get
                Return _ActualGreen
            End Get
        End Property

        'MeanDelayPerPCU
        'Mean Delay Per Pcu
        Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        'MeanMaxQueue
        'Mean Max Queue
        Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property

        'FlowDuringGapAccepting
        'Flow During Gap Accepting
        Private WithEvents _FlowDuringGapAccepting As DataTypes.FlowPcuNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FlowDuringGapAccepting() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.FlowDuringGapAccepting
            Get
                Return _FlowDuringGapAccepting
            End Get
        End Property

        'WeightedCostOfDelay
        'Weighted Cost Of Delay
        Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        'PerformanceIndex
        'Performance Index
        Private WithEvents _PerformanceIndex As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property

        ''' <summary>
        ''' Convenience overload that always asks for default initialisation of every field.
        ''' </summary>
        Public Sub New(ByVal parentIn As NormalResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Main constructor. The parent must not be Nothing, because its schema is read at once to
        ''' find this object's schema.
        ''' </summary>
        Public Sub New(ByVal parentIn As NormalResults, _
                       ByVal SetDefaults As Boolean)

            dataParentm = parentIn

            ' The schema lookup uses the fixed child name "PedestrianSummary", the same tag
            ' WriteText writes.
            m_schema = dataParentm.Schema.Children("PedestrianSummary")

            'DegreeOfSaturation
            _DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
            'CalculatedFlowEnteringLTS
            _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
            'CalculatedSatFlow
            _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
            'ActualGreen
            _ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
            'MeanDelayPerPCU
            _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
            'MeanMaxQueue
            _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
            'FlowDuringGapAccepting
            _FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, "FlowDuringGapAccepting")
            'WeightedCostOfDelay
            _WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
            'PerformanceIndex
            _PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")
            ' With SetDefaults False the fields exist but InitializeFieldValue is skipped, so
            ' their values stay as the field constructors left them. This suits a caller that will
            ' overwrite them at once, for example from XML.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor: gives each new field its own owner (this object) and the source
        ''' field's schema, but copies no values. Merge relies on a following AddChild call to copy
        ''' the values across.
        ''' </summary>
        Public Sub New(ByVal parentIn As NormalResults, _
            ByVal itemToClone As NormalPedestrianSummary)

            dataParentm = parentIn
            ' The schema comes from the clone source, not from parentIn, so a clone keeps the
            ' source's schema even if the new parent's schema tree differs.
            m_schema = itemToClone.Schema

            'DegreeOfSaturation
            _DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            'CalculatedFlowEnteringLTS
            _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
            'CalculatedSatFlow
            _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
            'ActualGreen
            _ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
            'MeanDelayPerPCU
            _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
            'MeanMaxQueue
            _MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            'FlowDuringGapAccepting
            _FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
            'WeightedCostOfDelay
            _WeightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
            'PerformanceIndex
            _PerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._PerformanceIndex.Schema)

        End Sub

        ''' <summary>
        ''' Set True at the end of the first Dispose(Boolean) call and never reset, so a second call
        ''' does nothing.
        ''' </summary>
        Private _isDisposed As Boolean = False
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' With disposing True, every field is disposed and released and the parent link is broken.
        ''' With disposing False, only the flag is set and the fields are left alone.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' This method can be overridden in derived classes to dispose of 'entity' specific resources
            If Not _isDisposed Then
                If disposing Then

                    'DegreeOfSaturation
                    _DegreeOfSaturation.Dispose()
                    ' Setting a WithEvents field to Nothing also detaches it from
                    ' IDataChangedHandler, so a disposed field can no longer raise this object's
                    ' event.
                    _DegreeOfSaturation = Nothing
                    'CalculatedFlowEnteringLTS
                    _CalculatedFlowEnteringLTS.Dispose()
                    _CalculatedFlowEnteringLTS = Nothing
                    'CalculatedSatFlow
                    _CalculatedSatFlow.Dispose()
                    _CalculatedSatFlow = Nothing
                    'ActualGreen
                    _ActualGreen.Dispose()
                    _ActualGreen = Nothing
                    'MeanDelayPerPCU
                    _MeanDelayPerPCU.Dispose()
                    _MeanDelayPerPCU = Nothing
                    'MeanMaxQueue
                    _MeanMaxQueue.Dispose()
                    _MeanMaxQueue = Nothing
                    'FlowDuringGapAccepting
                    _FlowDuringGapAccepting.Dispose()
                    _FlowDuringGapAccepting = Nothing
                    'WeightedCostOfDelay
                    _WeightedCostOfDelay.Dispose()
                    _WeightedCostOfDelay = Nothing
                    'PerformanceIndex
                    _PerformanceIndex.Dispose()
                    _PerformanceIndex = Nothing

                    ' Break linkage to parent entity
                    dataParentm = Nothing

                End If
            End If
            ' Set outside the disposing branch, so even a Dispose(False) call marks the object as
            ' disposed and stops any later Dispose(True) from releasing the fields.
            _isDisposed = True
        End Sub

        ''' <summary>
        ''' Public entry point for the interface, which always takes the full disposing path.
        ''' </summary>
        Public Overloads Sub Dispose() Implements Core.IModelObject.Dispose
            Dispose(True)
            ' Tells the garbage collector that cleanup has already run, following the standard
            ' .NET dispose pattern.
            GC.SuppressFinalize(Me)
        End Sub

        ' Clone an PedestrianSummary object, returning the new item 
        Public Function Merge(ByVal Parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' Option Strict Off allows this implicit narrowing. A Parent that is not a
            ' NormalResults throws InvalidCastException here, before anything is built.
            Dim parentConcrete As NormalResults = Parent
            ' Builds empty fields with this object's schemas under the new parent.
            Dim newClone As New NormalPedestrianSummary(parentConcrete, Me)
            ' Copies all nine values from this object into the clone. Despite the method's name,
            ' this adds no child.
            newClone.AddChild(Me)
            ' Returns a separate object whose field instances are distinct from this one's, so
            ' later edits to either object do not show in the other.
            Return newClone
        End Function

        ' Copy the values of another PedestrianSummary object into this one
        Public Sub AddChild(ByVal item As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' This overwrites all nine values of this object with those of item, and adds no
            ' child. Any type other than NormalPedestrianSummary throws InvalidCastException on this
            ' conversion.
            Dim itemConcrete As NormalPedestrianSummary = item

            'DegreeOfSaturation
            _DegreeOfSaturation.CopyFrom(itemConcrete._DegreeOfSaturation)
            'CalculatedFlowEnteringLTS
            _CalculatedFlowEnteringLTS.CopyFrom(itemConcrete._CalculatedFlowEnteringLTS)
            'CalculatedSatFlow
            _CalculatedSatFlow.CopyFrom(itemConcrete._CalculatedSatFlow)
            'ActualGreen
            _ActualGreen.CopyFrom(itemConcrete._ActualGreen)
            'MeanDelayPerPCU
            _MeanDelayPerPCU.CopyFrom(itemConcrete._MeanDelayPerPCU)
            'MeanMaxQueue
            _MeanMaxQueue.CopyFrom(itemConcrete._MeanMaxQueue)
            'FlowDuringGapAccepting
            _FlowDuringGapAccepting.CopyFrom(itemConcrete._FlowDuringGapAccepting)
            'WeightedCostOfDelay
            _WeightedCostOfDelay.CopyFrom(itemConcrete._WeightedCostOfDelay)
            'PerformanceIndex
            _PerformanceIndex.CopyFrom(itemConcrete._PerformanceIndex)

        End Sub

        ' Populate the object from XmlNode
        Public Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements Core.IModelObject.WriteXml

            ' Reads values into the fields even though the method is named WriteXml. Each lookup
            ' uses a bare element name, which XPath treats as a direct child of xmlNode, and takes
            ' the first match if there are several.
            Dim currentNode As Xml.XmlNode
            currentNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
            ' A missing element leaves that field's current value untouched. Loading a fragment
            ' that holds only <ActualGreen>, for example, changes ActualGreen and keeps the other
            ' eight values.
            If (Not currentNode Is Nothing) Then
                _DegreeOfSaturation.LoadFromXml(currentNode)
            End If

            currentNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
            If (Not currentNode Is Nothing) Then
                _CalculatedFlowEnteringLTS.LoadFromXml(currentNode)
            End If

            currentNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
            If (Not currentNode Is Nothing) Then
                _CalculatedSatFlow.LoadFromXml(currentNode)
            End If

            currentNode = xmlNode.SelectSingleNode("ActualGreen")
            If (Not currentNode Is Nothing) Then
                _ActualGreen.LoadFromXml(currentNode)
            End If

            currentNode = xmlNode.SelectSingleNode("MeanDelayPerPCU")
            If (Not currentNode Is Nothing) Then
                _MeanDelayPerPCU.LoadFromXml(currentNode)
            End If

            currentNode = xmlNode.SelectSingleNode("MeanMaxQueue")
            If (Not currentNode Is Nothing) Then
                _MeanMaxQueue.LoadFromXml(currentNode)
            End If

            currentNode = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
            If (Not currentNode Is Nothing) Then
                _FlowDuringGapAccepting.LoadFromXml(currentNode)
            End If

            currentNode = xmlNode.SelectSingleNode("WeightedCostOfDelay")
            If (Not currentNode Is Nothing) Then
                _WeightedCostOfDelay.LoadFromXml(currentNode)
            End If

            ' The nine lookups run in the same order as WriteText writes the fields, although
            ' reading does not depend on element order.
            currentNode = xmlNode.SelectSingleNode("PerformanceIndex")
            If (Not currentNode Is Nothing) Then
                _PerformanceIndex.LoadFromXml(currentNode)
            End If

        End Sub

        ' Write the object out to XML
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            ' When the permission check fails, nothing at all is written, not even the enclosing
            ' tags, so this object simply disappears from the output.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
                Dim outputString As String
                ' Only the opening and closing tags end with line breaks. The nine field elements
                ' are written with Write, so they end up together on one line between them.
                streamWriter.WriteLine("<PedestrianSummary>")
                'DegreeOfSaturation
                outputString = _DegreeOfSaturation.ToXmlValue()
                ' An empty value becomes a self-closing element. If ToXmlValue returns "", the
                ' output is <DegreeOfSaturation/>. If it returns "0.85", the output is
                ' <DegreeOfSaturation>0.85</DegreeOfSaturation>.
                If outputString = "" Then
                    streamWriter.Write("<DegreeOfSaturation/>")
                Else
                    ' The value string is placed between the tags exactly as ToXmlValue returns
                    ' it; nothing is added or changed here.
                    streamWriter.Write("<DegreeOfSaturation>" & outputString & "</DegreeOfSaturation>")
                End If

                'CalculatedFlowEnteringLTS
                outputString = _CalculatedFlowEnteringLTS.ToXmlValue()
                If outputString = "" Then
                    streamWriter.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    streamWriter.Write("<CalculatedFlowEnteringLTS>" & outputString & "</CalculatedFlowEnteringLTS>")
                End If

                'CalculatedSatFlow
                outputString = _CalculatedSatFlow.ToXmlValue()
                If outputString = "" Then
                    streamWriter.Write("<CalculatedSatFlow/>")
                Else
                    streamWriter.Write("<CalculatedSatFlow>" & outputString & "</CalculatedSatFlow>")
                End If

                'ActualGreen
                outputString = _ActualGreen.ToXmlValue()
                If outputString = "" Then
                    streamWriter.Write("<ActualGreen/>")
                Else
                    streamWriter.Write("<ActualGreen>" & outputString & "</ActualGreen>")
                End If

                'MeanDelayPerPCU
                outputString = _MeanDelayPerPCU.ToXmlValue()
                If outputString = "" Then
                    streamWriter.Write("<MeanDelayPerPCU/>")
                Else
                    streamWriter.Write("<MeanDelayPerPCU>" & outputString & "</MeanDelayPerPCU>")
                End If

                'MeanMaxQueue
                outputString = _MeanMaxQueue.ToXmlValue()
                If outputString = "" Then
                    streamWriter.Write("<MeanMaxQueue/>")
                Else
                    streamWriter.Write("<MeanMaxQueue>" & outputString & "</MeanMaxQueue>")
                End If

                'FlowDuringGapAccepting
                outputString = _FlowDuringGapAccepting.ToXmlValue()
                If outputString = "" Then
                    streamWriter.Write("<FlowDuringGapAccepting/>")
                Else
                    streamWriter.Write("<FlowDuringGapAccepting>" & outputString & "</FlowDuringGapAccepting>")
                End If

                'WeightedCostOfDelay
                outputString = _WeightedCostOfDelay.ToXmlValue()
                If outputString = "" Then
                    streamWriter.Write("<WeightedCostOfDelay/>")
                Else
                    streamWriter.Write("<WeightedCostOfDelay>" & outputString & "</WeightedCostOfDelay>")
                End If

                'PerformanceIndex
                outputString = _PerformanceIndex.ToXmlValue()
                ' PerformanceIndex is the last field written, just before the closing tag.
                If outputString = "" Then
                    streamWriter.Write("<PerformanceIndex/>")
                Else
                    streamWriter.Write("<PerformanceIndex>" & outputString & "</PerformanceIndex>")
                End If

                ' The closing tag matches the "PedestrianSummary" name used for the schema lookup
                ' in the main constructor.
                streamWriter.WriteLine("</PedestrianSummary>")
            End If
        End Sub

        ' Event handler to handle data changes from child objects
        Private Sub IDataChangedHandler(ByVal SENDER As Core.IHierarchyNode, _
                                        ByVal data As Core.IDataChangeArgs) _
            Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _
                    _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _
                    _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _
                    _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _
                    _PerformanceIndex.DataChangedEvent

            ' Forwards the original sender and arguments unchanged, so a listener can tell which
            ' field changed from SENDER rather than from this object. The handler is wired through
            ' Handles, so it applies to the field instances created in either constructor.
            RaiseEvent DataChangedEvent(SENDER, data)

        End Sub


    End Class

End Namespace
