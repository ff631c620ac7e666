' Holds the fourteen stops-and-delays result values of one results node as child field objects
' bound to the StopsAndDelays schema element, and moves them between an XML node, a text stream
' and other instances. A parent ResultsNode creates it through one of the two normal constructors.
' Merge builds an empty twin with the clone constructor, then AddChild copies each field's value
' into it, so a full copy needs both steps in that order. Every field raises DataChangedEvent,
' which OnChildDataChanged re-raises to listeners on this object. Dispose releases all fields and
' the parent link once, after which the field properties return Nothing.
Imports System.IO
Imports System.Xml

Namespace TransytResults

    ''' <summary>
    ''' Exposes its fields through IResultsStopsAndDelays. Each property hands back the live field
    ''' object, so a caller that changes a field's value changes this instance directly.
    ''' </summary>
    Public Class FeederPathSegmentStopsAndDelays
        Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays

        ''' <summary>
        ''' Owning results node, dropped on Dispose. The clone constructor stores whatever parent it
        ''' is given, so a copy can sit under a different node from its source.
        ''' </summary>
        Private m_Parent As ResultsNode
        ''' <summary>
        ''' Comes from the parent's StopsAndDelays child in the normal constructors, or from the
        ''' source object when cloning. WriteText checks it before writing anything.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
        ''' <summary>
        ''' Each result field is declared WithEvents so OnChildDataChanged can name it in its
        ''' Handles clause. Assigning Nothing to such a field in Dispose also detaches that handler
        ''' from the old object.
        ''' </summary>
        Private WithEvents _MeanCruiseTimePerPCU As DataTypes.DoubleField
        Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString
        Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem
        Private WithEvents _UniformDelay As DataTypes.NestedMeasureNode
        Private WithEvents _RandomPlusOversatDelay As DataTypes.NestedMeasureNode
        Private WithEvents _TotalDelay As DataTypes.NestedMeasureNode
        Private WithEvents _UnweightedCostOfDelay As DataTypes.DoubleField
        Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField
        Private WithEvents _MeanStopsPerPCU As DataTypes.DoubleField
        Private WithEvents _UniformStops As DataTypes.DoubleField
        Private WithEvents _RandomStops As DataTypes.DoubleField
        Private WithEvents _TotalStops As DataTypes.DoubleField
        Private WithEvents _UnweightedCostOfStops As DataTypes.DoubleField
        Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField
        ''' <summary>
        ''' Set by Dispose(Boolean) whatever its argument. It guards the release work, so later
        ''' calls do nothing more.
        ''' </summary>
        Private m_IsDisposed As Boolean

        ''' <summary>
        ''' Raised again for every change that any of the fourteen child fields reports; see
        ''' OnChildDataChanged.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent() As ResultsNode
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Interface form of Parent. It returns the same node typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property

        ''' <summary>
        ''' Every property below returns its field reference as is, with no copying or checks; after
        ''' Dispose each one returns Nothing.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanCruiseTimePerPCU() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanCruiseTimePerPCU
            Get
                Return _MeanCruiseTimePerPCU
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SignalledLoS() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.SignalledLoS
            Get
                Return _SignalledLoS
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UniformDelay() As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformDelay
            Get
                Return _UniformDelay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property RandomPlusOversatDelay() As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomPlusOversatDelay
            Get
                Return _RandomPlusOversatDelay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TotalDelay() As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalDelay
            Get
                Return _TotalDelay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UnweightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfDelay
            Get
                Return _UnweightedCostOfDelay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanStopsPerPCU() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanStopsPerPCU
            Get
                Return _MeanStopsPerPCU
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UniformStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformStops
            Get
                Return _UniformStops
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property RandomStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomStops
            Get
                Return _RandomStops
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TotalStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalStops
            Get
                Return _TotalStops
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UnweightedCostOfStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfStops
            Get
                Return _UnweightedCostOfStops
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfStops
            Get
                Return _WeightedCostOfStops
            End Get
        End Property

        ''' <summary>
        ''' Builds all fields and gives the defaultable ones their defaults; same as passing
        ''' SetDefaults True.
        ''' </summary>
        Public Sub New(ByVal parentIn As ResultsNode)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, because its Schema is read on the next line before
        ''' anything else is set up.
        ''' </summary>
        Public Sub New(ByVal parentIn As ResultsNode, ByVal SetDefaults As Boolean)
            m_Parent = parentIn
            ' Assigned before any field is built, so a field constructor that reads Schema through
            ' the Me it is given finds the value already set.
            m_Schema = m_Parent.Schema.Children("StopsAndDelays")
            ' Each field is created with the same element name that WriteXml looks up and
            ' WriteText writes for it, so the three places must stay in step if a name changes.
            _MeanCruiseTimePerPCU = New DataTypes.DoubleField(Me, "MeanCruiseTimePerPCU")
            _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")
            _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
            _UniformDelay = New DataTypes.NestedMeasureNode(Me, "UniformDelay")
            _RandomPlusOversatDelay = New DataTypes.NestedMeasureNode(Me, "RandomPlusOversatDelay")
            _TotalDelay = New DataTypes.NestedMeasureNode(Me, "TotalDelay")
            _UnweightedCostOfDelay = New DataTypes.DoubleField(Me, "UnweightedCostOfDelay")
            _WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
            _MeanStopsPerPCU = New DataTypes.DoubleField(Me, "MeanStopsPerPCU")
            _UniformStops = New DataTypes.DoubleField(Me, "UniformStops")
            _RandomStops = New DataTypes.DoubleField(Me, "RandomStops")
            _TotalStops = New DataTypes.DoubleField(Me, "TotalStops")
            _UnweightedCostOfStops = New DataTypes.DoubleField(Me, "UnweightedCostOfStops")
            _WeightedCostOfStops = New DataTypes.DoubleField(Me, "WeightedCostOfStops")
            ' UniformDelay, RandomPlusOversatDelay and TotalDelay are not passed to InitializeFieldValue.
            ' They keep whatever state their own constructors give them. With SetDefaults False,
            ' no field is defaulted here.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanCruiseTimePerPCU)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfDelay)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanStopsPerPCU)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniformStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
            End If
        End Sub

        ''' <summary>
        ''' Builds a structural copy. Each new field takes the schema of the matching field in
        ''' itemToClone, but no values are copied and no defaults are set. Merge follows this with
        ''' AddChild to carry the values across. parentIn is only stored, never read, so it may be
        ''' Nothing or differ from itemToClone's parent.
        ''' </summary>
        Public Sub New(ByVal parentIn As ResultsNode, ByVal itemToClone As FeederPathSegmentStopsAndDelays)
            m_Parent = parentIn
            ' The schema is taken from the source rather than looked up under parentIn, so the
            ' copy keeps the source's schema whatever the new parent's tree holds.
            m_Schema = itemToClone.Schema
            _MeanCruiseTimePerPCU = New DataTypes.DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema)
            _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
            _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
            _UniformDelay = New DataTypes.NestedMeasureNode(Me, itemToClone._UniformDelay.Schema)
            _RandomPlusOversatDelay = New DataTypes.NestedMeasureNode(Me, itemToClone._RandomPlusOversatDelay.Schema)
            _TotalDelay = New DataTypes.NestedMeasureNode(Me, itemToClone._TotalDelay.Schema)
            _UnweightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._UnweightedCostOfDelay.Schema)
            _WeightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
            _MeanStopsPerPCU = New DataTypes.DoubleField(Me, itemToClone._MeanStopsPerPCU.Schema)
            _UniformStops = New DataTypes.DoubleField(Me, itemToClone._UniformStops.Schema)
            _RandomStops = New DataTypes.DoubleField(Me, itemToClone._RandomStops.Schema)
            _TotalStops = New DataTypes.DoubleField(Me, itemToClone._TotalStops.Schema)
            _UnweightedCostOfStops = New DataTypes.DoubleField(Me, itemToClone._UnweightedCostOfStops.Schema)
            _WeightedCostOfStops = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
        End Sub

        ''' <summary>
        ''' True once Dispose has run, whether or not disposing was True.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' With disposing True, each field is disposed and set to Nothing and the parent link is
        ''' dropped. With False, only the flag changes. Because every step sits inside the flag
        ''' check, a repeat call never disposes a field twice or touches a field already set to
        ''' Nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_IsDisposed Then
                If disposing Then
                    ' Setting each field to Nothing right after disposing it also unhooks
                    ' OnChildDataChanged. An event the disposed field raises later therefore no
                    ' longer reaches this object's listeners.
                    _MeanCruiseTimePerPCU.Dispose()
                    _MeanCruiseTimePerPCU = Nothing
                    _SignalledLoS.Dispose()
                    _SignalledLoS = Nothing
                    _MeanDelayPerPCU.Dispose()
                    _MeanDelayPerPCU = Nothing
                    _UniformDelay.Dispose()
                    _UniformDelay = Nothing
                    _RandomPlusOversatDelay.Dispose()
                    _RandomPlusOversatDelay = Nothing
                    _TotalDelay.Dispose()
                    _TotalDelay = Nothing
                    _UnweightedCostOfDelay.Dispose()
                    _UnweightedCostOfDelay = Nothing
                    _WeightedCostOfDelay.Dispose()
                    _WeightedCostOfDelay = Nothing
                    _MeanStopsPerPCU.Dispose()
                    _MeanStopsPerPCU = Nothing
                    _UniformStops.Dispose()
                    _UniformStops = Nothing
                    _RandomStops.Dispose()
                    _RandomStops = Nothing
                    _TotalStops.Dispose()
                    _TotalStops = Nothing
                    _UnweightedCostOfStops.Dispose()
                    _UnweightedCostOfStops = Nothing
                    _WeightedCostOfStops.Dispose()
                    _WeightedCostOfStops = Nothing
                    m_Parent = Nothing
                End If
            End If
            ' Set outside both checks, so a call with disposing False still marks the object as
            ' disposed.
            m_IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the runtime not to finalize this object, since its release work has already
            ' run.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a new object under newParent that holds the same values, and leaves this object
        ''' unchanged. newParent must be a ResultsNode, or CType throws InvalidCastException. A
        ''' Nothing newParent passes the cast and gives a copy with no parent, because the clone
        ''' constructor does not read it.
        ''' </summary>
        Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim parentNode As ResultsNode = CType(newParent, ResultsNode)
            Dim copy As New FeederPathSegmentStopsAndDelays(parentNode, Me)
            ' The clone constructor only shapes the fields. This call copies Me's values into
            ' them, so dropping it would return a copy whose fields were never filled.
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' source must be a FeederPathSegmentStopsAndDelays or CType throws InvalidCastException. A Nothing source
        ''' fails on the first field access.
        ''' </summary>
        Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim other As FeederPathSegmentStopsAndDelays = CType(source, FeederPathSegmentStopsAndDelays)
            ' Fields are copied one to one: each CopyFrom receives the matching field of the
            ' source. Both objects need all fields built, which both constructor paths do; on a
            ' disposed object the fields are Nothing.
            _MeanCruiseTimePerPCU.CopyFrom(other._MeanCruiseTimePerPCU)
            _SignalledLoS.CopyFrom(other._SignalledLoS)
            _MeanDelayPerPCU.CopyFrom(other._MeanDelayPerPCU)
            _UniformDelay.CopyFrom(other._UniformDelay)
            _RandomPlusOversatDelay.CopyFrom(other._RandomPlusOversatDelay)
            _TotalDelay.CopyFrom(other._TotalDelay)
            _UnweightedCostOfDelay.CopyFrom(other._UnweightedCostOfDelay)
            _WeightedCostOfDelay.CopyFrom(other._WeightedCostOfDelay)
            _MeanStopsPerPCU.CopyFrom(other._MeanStopsPerPCU)
            _UniformStops.CopyFrom(other._UniformStops)
            _RandomStops.CopyFrom(other._RandomStops)
            _TotalStops.CopyFrom(other._TotalStops)
            _UnweightedCostOfStops.CopyFrom(other._UnweightedCostOfStops)
            _WeightedCostOfStops.CopyFrom(other._WeightedCostOfStops)
        End Sub

        ''' <summary>
        ''' Loads values from node into the fields. For each of the fourteen names it selects the
        ''' child element with that name and passes it to the matching field's loader.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
            ' A missing element leaves that field's current value untouched, so loading a partial
            ' node keeps the defaults or earlier values for absent entries. Lookup is by name, not
            ' position, so the order of elements in node does not matter.
            Dim meanCruiseNode As XmlNode = node.SelectSingleNode("MeanCruiseTimePerPCU")
            If meanCruiseNode IsNot Nothing Then
                _MeanCruiseTimePerPCU.LoadFromXml(meanCruiseNode)
            End If
            ' SignalledLoS is loaded with ReadXml, while every other field uses LoadFromXml.
            Dim signalledLoSNode As XmlNode = node.SelectSingleNode("SignalledLoS")
            If signalledLoSNode IsNot Nothing Then
                _SignalledLoS.ReadXml(signalledLoSNode)
            End If
            Dim meanDelayNode As XmlNode = node.SelectSingleNode("MeanDelayPerPCU")
            If meanDelayNode IsNot Nothing Then
                _MeanDelayPerPCU.LoadFromXml(meanDelayNode)
            End If
            Dim uniformDelayNode As XmlNode = node.SelectSingleNode("UniformDelay")
            If uniformDelayNode IsNot Nothing Then
                _UniformDelay.LoadFromXml(uniformDelayNode)
            End If
            Dim randomDelayNode As XmlNode = node.SelectSingleNode("RandomPlusOversatDelay")
            If randomDelayNode IsNot Nothing Then
                _RandomPlusOversatDelay.LoadFromXml(randomDelayNode)
            End If
            Dim totalDelayNode As XmlNode = node.SelectSingleNode("TotalDelay")
            If totalDelayNode IsNot Nothing Then
                _TotalDelay.LoadFromXml(totalDelayNode)
            End If
            Dim unweightedDelayNode As XmlNode = node.SelectSingleNode("UnweightedCostOfDelay")
            If unweightedDelayNode IsNot Nothing Then
                _UnweightedCostOfDelay.LoadFromXml(unweightedDelayNode)
            End If
            Dim weightedDelayNode As XmlNode = node.SelectSingleNode("WeightedCostOfDelay")
            If weightedDelayNode IsNot Nothing Then
                _WeightedCostOfDelay.LoadFromXml(weightedDelayNode)
            End If
            Dim meanStopsNode As XmlNode = node.SelectSingleNode("MeanStopsPerPCU")
            If meanStopsNode IsNot Nothing Then
                _MeanStopsPerPCU.LoadFromXml(meanStopsNode)
            End If
            Dim uniformStopsNode As XmlNode = node.SelectSingleNode("UniformStops")
            If uniformStopsNode IsNot Nothing Then
                _UniformStops.LoadFromXml(uniformStopsNode)
            End If
            Dim randomStopsNode As XmlNode = node.SelectSingleNode("RandomStops")
            If randomStopsNode IsNot Nothing Then
                _RandomStops.LoadFromXml(randomStopsNode)
            End If
            Dim totalStopsNode As XmlNode = node.SelectSingleNode("TotalStops")
            If totalStopsNode IsNot Nothing Then
                _TotalStops.LoadFromXml(totalStopsNode)
            End If
            Dim unweightedStopsNode As XmlNode = node.SelectSingleNode("UnweightedCostOfStops")
            If unweightedStopsNode IsNot Nothing Then
                _UnweightedCostOfStops.LoadFromXml(unweightedStopsNode)
            End If
            Dim weightedStopsNode As XmlNode = node.SelectSingleNode("WeightedCostOfStops")
            If weightedStopsNode IsNot Nothing Then
                _WeightedCostOfStops.LoadFromXml(weightedStopsNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes the fields as a StopsAndDelays XML fragment, but only when
        ''' PermittedTrafficChecker accepts this object's schema; otherwise nothing at all is
        ''' written. The outer tags use WriteLine, while the field elements use Write, so all
        ''' fourteen elements land on one line between them.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
                writer.WriteLine("<StopsAndDelays>")
                ' Each field follows the same rule: an empty value gives a self-closing tag, and
                ' anything else goes between the opening and closing tags unchanged. For example,
                ' a TotalStops value text of 12.5 gives <TotalStops>12.5</TotalStops>, and an
                ' empty value gives <TotalStops/>.
                Dim value As String = _MeanCruiseTimePerPCU.ToXmlValue()
                ' VB string equality treats Nothing as equal to "", so a field that returns
                ' Nothing also gets the self-closing form.
                If value = "" Then
                    writer.Write("<MeanCruiseTimePerPCU/>")
                Else
                    writer.Write("<MeanCruiseTimePerPCU>" & value & "</MeanCruiseTimePerPCU>")
                End If
                ' SignalledLoS supplies its text through GetXmlText, while every other field uses
                ' ToXmlValue.
                value = _SignalledLoS.GetXmlText()
                If value = "" Then
                    writer.Write("<SignalledLoS/>")
                Else
                    writer.Write("<SignalledLoS>" & value & "</SignalledLoS>")
                End If
                value = _MeanDelayPerPCU.ToXmlValue()
                If value = "" Then
                    writer.Write("<MeanDelayPerPCU/>")
                Else
                    writer.Write("<MeanDelayPerPCU>" & value & "</MeanDelayPerPCU>")
                End If
                value = _UniformDelay.ToXmlValue()
                If value = "" Then
                    writer.Write("<UniformDelay/>")
                Else
                    writer.Write("<UniformDelay>" & value & "</UniformDelay>")
                End If
                value = _RandomPlusOversatDelay.ToXmlValue()
                If value = "" Then
                    writer.Write("<RandomPlusOversatDelay/>")
                Else
                    writer.Write("<RandomPlusOversatDelay>" & value & "</RandomPlusOversatDelay>")
                End If
                value = _TotalDelay.ToXmlValue()
                If value = "" Then
                    writer.Write("<TotalDelay/>")
                Else
                    writer.Write("<TotalDelay>" & value & "</TotalDelay>")
                End If
                value = _UnweightedCostOfDelay.ToXmlValue()
                If value = "" Then
                    writer.Write("<UnweightedCostOfDelay/>")
                Else
                    writer.Write("<UnweightedCostOfDelay>" & value & "</UnweightedCostOfDelay>")
                End If
                value = _WeightedCostOfDelay.ToXmlValue()
                If value = "" Then
                    writer.Write("<WeightedCostOfDelay/>")
                Else
                    writer.Write("<WeightedCostOfDelay>" & value & "</WeightedCostOfDelay>")
                End If
                value = _MeanStopsPerPCU.ToXmlValue()
                If value = "" Then
                    writer.Write("<MeanStopsPerPCU/>")
                Else
                    writer.Write("<MeanStopsPerPCU>" & value & "</MeanStopsPerPCU>")
                End If
                value = _UniformStops.ToXmlValue()
                If value = "" Then
                    writer.Write("<UniformStops/>")
                Else
                    writer.Write("<UniformStops>" & value & "</UniformStops>")
                End If
                value = _RandomStops.ToXmlValue()
                If value = "" Then
                    writer.Write("<RandomStops/>")
                Else
                    writer.Write("<RandomStops>" & value & "</RandomStops>")
                End If
                value = _TotalStops.ToXmlValue()
                If value = "" Then
                    writer.Write("<TotalStops/>")
                Else
                    writer.Write("<TotalStops>" & value & "</TotalStops>")
                End If
                value = _UnweightedCostOfStops.ToXmlValue()
                If value = "" Then
                    writer.Write("<UnweightedCostOfStops/>")
                Else
                    writer.Write("<UnweightedCostOfStops>" & value & "</UnweightedCostOfStops>")
                End If
                value = _WeightedCostOfStops.ToXmlValue()
                If value = "" Then
                    writer.Write("<WeightedCostOfStops/>")
                Else
                    writer.Write("<WeightedCostOfStops>" & value & "</WeightedCostOfStops>")
                End If
                ' The closing tag ends the line, so whatever the writer outputs next starts on a
                ' fresh line.
                writer.WriteLine("</StopsAndDelays>")
            End If
        End Sub

        ''' <summary>
        ''' Passes the original sender and arguments on unchanged, so listeners on this object learn
        ''' which child field changed rather than receiving this object as the sender.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
    End Class

End Namespace
