' Holds the twelve result values of one vehicle summary that belongs to a TramResults parent: one
' MetaString and eleven typed field nodes. Values arrive in one of three ways: from schema
' defaults at construction, from an XML node through WriteXml, or through Merge, which builds an
' empty twin under a new parent and then copies every value across with AddChild. WriteText writes
' the same twelve fields, in one fixed order, inside a VehicleSummary element, but only when
' PermittedTrafficChecker allows this object's schema. Change events from every field are raised
' again through the class's own DataChangedEvent. Dispose releases every field and drops the
' parent, and most members then reach Nothing.
Namespace TransytResults

    Public Class TramVehicleSummary
        Implements System.IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary

#Region "Interface implementation 'ICloneableEx'"

        ' Constructor version used by all constructor calls except those from Merge (the interface method)
        Public Sub New(ByVal parentIn As TramResults)
            ' Chains with SetDefaults = True, so every field also gets its schema default through
            ' InitializeFieldValue.
            Me.New(parentIn, True)
        End Sub

        ' Constructor version used by all constructor calls except those from Merge (the interface method)
        Public Sub New(ByVal parentIn As TramResults, ByVal SetDefaults As Boolean)

            ' The parent must be stored before the next line, which reads its Schema; a Nothing
            ' parentIn throws there.
            m_Parent = parentIn

            ' The child schema named "VehicleSummary" becomes this object's schema. WriteText
            ' checks it for permission, Schema exposes it, and the cloning constructor copies it
            ' rather than looking it up again.
            m_Schema = m_Parent.Schema.Children("VehicleSummary")

            'instantiate MetaStrings
            _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")

            'instantiate local variables
            _DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
            ' Each field gets Me as owner and an element name. These names match the element names
            ' hardcoded separately in WriteText and WriteXml, so the three lists have to be edited
            ' together.
            _PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")
            ' The flow, delay and queue results use other node types than the plain DoubleField
            ' values, and each type is serialised through its own ToXmlValue and LoadFromXml.
            _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
            _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
            _ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
            _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
            _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
            _UtilisedStorage = New DataTypes.DoubleField(Me, "UtilisedStorage")
            _WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
            _WeightedCostOfStops = New DataTypes.DoubleField(Me, "WeightedCostOfStops")
            _PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")

            ' When SetDefaults is False, no InitializeFieldValue call is made, so each field keeps
            ' whatever state its own constructor gave it until AddChild or WriteXml fills it.
            If SetDefaults Then
                ' instantiate the defaults in the schema
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
                ' Each call affects only the field passed to it, so the order of these twelve
                ' calls does not matter.
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
            End If

        End Sub

        ' Constructor version only used by Interface method Merge
        ' This should create the new class instance, including the parent connection and all value contents
        ' For instantiating Singular children use the default constructor with SetDefaults = False 
        ' This sets parent to the intended new parent, and ensures that contents are not set to defaults
        Public Sub New(ByVal parentIn As TramResults, ByVal itemToClone As TramVehicleSummary)

            ' The clone takes the new parent, not itemToClone's parent, so Merge re-homes the copy
            ' while the source keeps its own parent.
            m_Parent = parentIn

            ' Reusing the source's schema means newParent's Schema is never read. This is unlike
            ' the first constructor, which looks the schema up through the parent.
            m_Schema = itemToClone.Schema

            ' Each field is built from the source field's schema object rather than from a name,
            ' and no defaults are applied. No values are copied here either; Merge copies them
            ' afterwards with AddChild.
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


        ' IDisposable
        Private m_bDisposed As Boolean = False  ' to detect redundant calls

        ''' <summary>
        ''' True from the end of the first Dispose call onward, whether or not the fields were
        ''' released.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return m_bDisposed
            End Get
        End Property

        ''' <summary>
        ''' Managed cleanup runs only when bDisposing is True. If it is False, nothing is released,
        ''' but the flag at the end is still set, so a later call releases nothing either.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)
            ' The guard makes a second Dispose a no-op. Without it, the second pass would call
            ' Dispose on fields already set to Nothing and throw.
            If Not m_bDisposed Then
                If bDisposing Then
                    ' dispose of managed resources

                    ' dispose-of / set-to-Nothing all sub-data
                    _SignalledLoS.Dispose()
                    ' Assigning Nothing to a WithEvents field also unhooks DataChangedHandler from
                    ' the old object. After this, the matching property getter returns Nothing.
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

                    ' set references to Nothing
                    m_Parent = Nothing
                End If
            End If
            ' This is set outside both Ifs, so IsDisposed becomes True even on the bDisposing =
            ' False path.
            m_bDisposed = True
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' do not change this code.  put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Tells the runtime not to run a finalizer for this object, since cleanup has already
            ' happened.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' DirectCast throws InvalidCastException unless newParent is a TramResults. A Nothing
        ''' newParent passes through as a Nothing parent, because the cloning constructor never
        ''' dereferences it.
        ''' </summary>
        Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' Call the constructor version that accepts an itemToClone
            Dim retVal As TramVehicleSummary = New TramVehicleSummary(DirectCast(newParent, TramResults), Me)
            ' Step two copies every field's value from Me into the new instance. Me itself is left
            ' unchanged and keeps its own parent.
            retVal.AddChild(Me)
            Return retVal
        End Function

        ''' <summary>
        ''' Despite the name, nothing is added as a child. Each field's value is copied from the
        ''' given instance into this one, field by field. The argument must be a TramVehicleSummary, or
        ''' DirectCast throws.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCloneBaseIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            'cast our parameter to the actual type of this class
            Dim itemToClone As TramVehicleSummary = DirectCast(itemToCloneBaseIn, TramVehicleSummary)

            'clone dependent things - MetaData type things
            _SignalledLoS.CopyFrom(itemToClone._SignalledLoS)

            'Clone Value-settable variables
            _DegreeOfSaturation.CopyFrom(itemToClone._DegreeOfSaturation)
            ' Each field copies from its own counterpart only, so the order of these calls does
            ' not matter. A field added to the class must get its own CopyFrom line, or Merge
            ' silently leaves it empty.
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

#End Region

#Region "Interface implementation 'IHasXMLSchema'"

        ' public write to XML function
        Public Sub WriteText(ByVal XMLWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

            ' check conditions are right to write this out
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
                ' write this object to XML
                XMLWriter.WriteLine("<VehicleSummary>")

                ' If the permission check above fails, nothing is written, not even an empty
                ' VehicleSummary element. The MetaString uses GetXmlText, while the other fields
                ' use ToXmlValue. The text is inserted between the tags without any escaping by
                ' this method.
                Dim Tempstring As String = _SignalledLoS.GetXmlText()
                If Tempstring = "" Then
                    XMLWriter.Write("<SignalledLoS/>")
                Else
                    XMLWriter.Write("<SignalledLoS>" & Tempstring & "</SignalledLoS>")
                End If

                ' An empty string gives a self-closing tag. For example, if ToXmlValue returned
                ' "0.85", the output would be "<DegreeOfSaturation>0.85</DegreeOfSaturation>", and
                ' "" would give "<DegreeOfSaturation/>".
                Tempstring = _DegreeOfSaturation.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<DegreeOfSaturation/>")
                Else
                    XMLWriter.Write("<DegreeOfSaturation>" & Tempstring & "</DegreeOfSaturation>")
                End If

                Tempstring = _PracticalReserveCapacity.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<PracticalReserveCapacity/>")
                Else
                    XMLWriter.Write("<PracticalReserveCapacity>" & Tempstring & "</PracticalReserveCapacity>")
                End If

                ' The field elements use Write rather than WriteLine, so all twelve end up on the
                ' single line that follows the opening VehicleSummary line.
                Tempstring = _CalculatedFlowEnteringLTS.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    XMLWriter.Write("<CalculatedFlowEnteringLTS>" & Tempstring & "</CalculatedFlowEnteringLTS>")
                End If

                Tempstring = _CalculatedSatFlow.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<CalculatedSatFlow/>")
                Else
                    XMLWriter.Write("<CalculatedSatFlow>" & Tempstring & "</CalculatedSatFlow>")
                End If

                Tempstring = _ActualGreen.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<ActualGreen/>")
                Else
                    XMLWriter.Write("<ActualGreen>" & Tempstring & "</ActualGreen>")
                End If

                Tempstring = _MeanDelayPerPCU.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<MeanDelayPerPCU/>")
                Else
                    XMLWriter.Write("<MeanDelayPerPCU>" & Tempstring & "</MeanDelayPerPCU>")
                End If

                Tempstring = _MeanMaxQueue.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<MeanMaxQueue/>")
                Else
                    XMLWriter.Write("<MeanMaxQueue>" & Tempstring & "</MeanMaxQueue>")
                End If

                Tempstring = _UtilisedStorage.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<UtilisedStorage/>")
                Else
                    XMLWriter.Write("<UtilisedStorage>" & Tempstring & "</UtilisedStorage>")
                End If

                Tempstring = _WeightedCostOfDelay.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<WeightedCostOfDelay/>")
                Else
                    XMLWriter.Write("<WeightedCostOfDelay>" & Tempstring & "</WeightedCostOfDelay>")
                End If

                Tempstring = _WeightedCostOfStops.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<WeightedCostOfStops/>")
                Else
                    XMLWriter.Write("<WeightedCostOfStops>" & Tempstring & "</WeightedCostOfStops>")
                End If

                Tempstring = _PerformanceIndex.ToXmlValue()
                If Tempstring = "" Then
                    XMLWriter.Write("<PerformanceIndex/>")
                Else
                    XMLWriter.Write("<PerformanceIndex>" & Tempstring & "</PerformanceIndex>")
                End If

                ' WriteLine here ends the run of field elements and closes the element opened at
                ' the top. Both lines sit inside the permission check, so the opening and closing
                ' tags always appear together.
                XMLWriter.WriteLine("</VehicleSummary>")
            End If
        End Sub

        ''' <summary>
        ''' Despite its name, this method reads. It looks for each field as a direct child element
        ''' by exact name and loads the first match. A missing element leaves that field's current
        ''' value, whether a default or a value loaded earlier, untouched.
        ''' </summary>
        Public Sub WriteXml(ByVal singleItemNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            Dim XMLData As System.Xml.XmlNode

            XMLData = singleItemNode.SelectSingleNode("SignalledLoS")
            ' The MetaString is loaded with ReadXml, while the other eleven fields use
            ' LoadFromXml. For example, a node that holds only an ActualGreen child updates
            ' ActualGreen and leaves the other eleven as they were.
            If Not XMLData Is Nothing Then
                _SignalledLoS.ReadXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("DegreeOfSaturation")
            If Not XMLData Is Nothing Then
                _DegreeOfSaturation.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("PracticalReserveCapacity")
            If Not XMLData Is Nothing Then
                _PracticalReserveCapacity.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("CalculatedFlowEnteringLTS")
            If Not XMLData Is Nothing Then
                ' The flow and queue node types are loaded the same way as the plain doubles; any
                ' validation of the text is left to each field's LoadFromXml.
                _CalculatedFlowEnteringLTS.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("CalculatedSatFlow")
            If Not XMLData Is Nothing Then
                _CalculatedSatFlow.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("ActualGreen")
            If Not XMLData Is Nothing Then
                _ActualGreen.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("MeanDelayPerPCU")
            If Not XMLData Is Nothing Then
                _MeanDelayPerPCU.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("MeanMaxQueue")
            If Not XMLData Is Nothing Then
                _MeanMaxQueue.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("UtilisedStorage")
            If Not XMLData Is Nothing Then
                _UtilisedStorage.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("WeightedCostOfDelay")
            If Not XMLData Is Nothing Then
                _WeightedCostOfDelay.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("WeightedCostOfStops")
            If Not XMLData Is Nothing Then
                _WeightedCostOfStops.LoadFromXml(XMLData)
            End If

            ' READ AND VALIDATE THE CONTENTS OF THIS NODE
            XMLData = singleItemNode.SelectSingleNode("PerformanceIndex")
            If Not XMLData Is Nothing Then
                _PerformanceIndex.LoadFromXml(XMLData)
            End If

        End Sub

#End Region

        ' MetaData 
        Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString

        ' Properties
        Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField

        ''' <summary>
        ''' Every field is declared WithEvents, which lets the Handles clause on DataChangedHandler
        ''' subscribe to it automatically whenever a new object is assigned.
        ''' </summary>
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


        ' Events 
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ' Properties

        ' Simple Pass through properties to sub data items 
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SignalledLoS() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.SignalledLoS
            Get
                ' Returns the field object itself rather than a copy of its value, so callers read
                ' and change the value through it. After Dispose, it returns Nothing.
                Return _SignalledLoS
            End Get
        End Property

        ''' <summary>
        ''' All twelve properties carry the same CollectionItem(True, False) attribute and are
        ''' read-only: the field objects can be replaced only by the constructors and Dispose.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PracticalReserveCapacity
            Get
                Return _PracticalReserveCapacity
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedFlowEnteringLTS
            Get
                Return _CalculatedFlowEnteringLTS
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedSatFlow
            Get
                Return _CalculatedSatFlow
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.ActualGreen
            Get
                Return _ActualGreen
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UtilisedStorage() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.UtilisedStorage
            Get
                Return _UtilisedStorage
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfStops
            Get
                Return _WeightedCostOfStops
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property

        ' Parenting
        Private m_Parent As TramResults
        ''' <summary>
        ''' ReadOnly means the schema can be set only in the constructors, so an instance never
        ''' switches schema. Merge yields a new object instead.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement

        ''' <summary>
        ''' The typed parent is for callers in this library. It becomes Nothing after Dispose.
        ''' </summary>
        Public ReadOnly Property Parent() As TramResults
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent object through the interface as a Core.IModelObject, so generic
        ''' hierarchy code can walk upward without knowing about TramResults.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' This is either the "VehicleSummary" schema child of the parent's schema, or the schema
        ''' copied from the instance that Merge cloned.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property

        ''' <summary>
        ''' Passes sender and e through unchanged, so listeners on this summary receive the field
        ''' that changed, not the summary itself. A field missing from this Handles list would
        ''' change without notifying anyone above it.
        ''' </summary>
        Private Sub DataChangedHandler(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub


    End Class
End Namespace
