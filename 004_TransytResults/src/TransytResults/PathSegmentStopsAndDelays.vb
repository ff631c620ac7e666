' Keeps the stop and delay results of one path segment as fourteen field objects, each created
' with this object as its owner. Values come in three ways: as defaults in the two-argument
' constructor, from child XML elements in WriteXml, or from another instance through AddChild,
' which Merge calls after the copy constructor has built empty fields with the same schemas.
' WriteText writes the values back out as XML text, and only when PermittedTrafficChecker allows
' this object's schema. Any field's change event reaches OnChildDataChanged and is raised again
' here. After Dispose every field and the parent are Nothing, so no other member can be used.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types

Imports System.IO
Imports System.Xml

Namespace TransytResults
''' <summary>
''' Holds one set of stop and delay results under a PathSegmentResults and passes any field's change on
''' through its own DataChangedEvent.
''' </summary>
Public Class PathSegmentStopsAndDelays
    Implements IModelObject, IDisposable, TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays

    ''' <summary>
    ''' OnChildDataChanged is the only place that raises this event. It passes the changed field as
    ''' the sender, not this object, so listeners can tell which result changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set once by a constructor and cleared by Dispose(True). After that, Parent and the interface
    ''' Parent both return Nothing.
    ''' </summary>
    Private mParent As PathSegmentResults
    Public ReadOnly Property Parent() As PathSegmentResults
        Get
            Return Me.mParent
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface member that returns the same reference as Parent, typed as IModelObject
    ''' for code that only holds an IHierarchyNode.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me.mParent
        End Get
    End Property

    'The schema that this object needs to support
    Private ReadOnly myschema As SchemaElement
    ''' <summary>
    ''' Fixed at construction. It is the parent's "StopsAndDelays" child, or the clone source's
    ''' schema. WriteText passes it to PermittedTrafficChecker to decide whether anything is
    ''' written.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Me.myschema
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged subscribe to each field's
    ''' DataChangedEvent. Setting the field to Nothing in Dispose detaches that handler again.
    ''' </summary>
    Private WithEvents _MeanCruiseTimePerPCU As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property MeanCruiseTimePerPCU() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanCruiseTimePerPCU
        Get
            Return Me._MeanCruiseTimePerPCU
        End Get
    End Property

    ''' <summary>
    ''' This is the only MetaString field. WriteXml reads it with ReadXml and WriteText gets its
    ''' text with GetXmlText, while every other field uses LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _SignalledLoS As MetaString
    <CollectionItem(True, False)> Public ReadOnly Property SignalledLoS() As MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.SignalledLoS
        Get
            Return Me._SignalledLoS
        End Get
    End Property

    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    <CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanDelayPerPCU
        Get
            Return Me._MeanDelayPerPCU
        End Get
    End Property

    ''' <summary>
    ''' This and the other two NestedMeasureNode delay fields are the only fields that the defaults
    ''' step in the two-argument constructor skips.
    ''' </summary>
    Private WithEvents _UniformDelay As NestedMeasureNode
    <CollectionItem(True, False)> Public ReadOnly Property UniformDelay() As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformDelay
        Get
            Return Me._UniformDelay
        End Get
    End Property

    Private WithEvents _RandomPlusOversatDelay As NestedMeasureNode
    <CollectionItem(True, False)> Public ReadOnly Property RandomPlusOversatDelay() As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomPlusOversatDelay
        Get
            Return Me._RandomPlusOversatDelay
        End Get
    End Property

    Private WithEvents _TotalDelay As NestedMeasureNode
    <CollectionItem(True, False)> Public ReadOnly Property TotalDelay() As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalDelay
        Get
            Return Me._TotalDelay
        End Get
    End Property

    Private WithEvents _UnweightedCostOfDelay As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property UnweightedCostOfDelay() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfDelay
        Get
            Return Me._UnweightedCostOfDelay
        End Get
    End Property

    Private WithEvents _WeightedCostOfDelay As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfDelay
        Get
            Return Me._WeightedCostOfDelay
        End Get
    End Property

    Private WithEvents _MeanStopsPerPCU As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property MeanStopsPerPCU() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanStopsPerPCU
        Get
            Return Me._MeanStopsPerPCU
        End Get
    End Property

    Private WithEvents _UniformStops As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property UniformStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformStops
        Get
            Return Me._UniformStops
        End Get
    End Property

    Private WithEvents _RandomStops As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property RandomStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomStops
        Get
            Return Me._RandomStops
        End Get
    End Property

    Private WithEvents _TotalStops As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property TotalStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalStops
        Get
            Return Me._TotalStops
        End Get
    End Property

    Private WithEvents _UnweightedCostOfStops As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property UnweightedCostOfStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfStops
        Get
            Return Me._UnweightedCostOfStops
        End Get
    End Property

    Private WithEvents _WeightedCostOfStops As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfStops() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfStops
        Get
            Return Me._WeightedCostOfStops
        End Get
    End Property


    ''' <summary>
    ''' Always applies field defaults.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentResults)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, because its schema is read straight away. The name given to
    ''' each field matches the element name that WriteXml looks up and that WriteText writes.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentResults, ByVal SetDefaults As Boolean)
        Me.mParent = parentIn
        ' The schema must be set before the fields are built, since each field receives Me and may
        ' read the owner's schema.
        Me.myschema = Me.mParent.Schema.Children("StopsAndDelays")

        ' All fourteen fields must exist before the defaults step below, which passes each field
        ' by reference.
        Me._MeanCruiseTimePerPCU = New DoubleField(Me, "MeanCruiseTimePerPCU") : Me._SignalledLoS = New MetaString(Me, "SignalledLoS")
        Me._MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU") : Me._UniformDelay = New NestedMeasureNode(Me, "UniformDelay") : Me._RandomPlusOversatDelay = New NestedMeasureNode(Me, "RandomPlusOversatDelay") : Me._TotalDelay = New NestedMeasureNode(Me, "TotalDelay") : Me._UnweightedCostOfDelay = New DoubleField(Me, "UnweightedCostOfDelay") : Me._WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
        Me._MeanStopsPerPCU = New DoubleField(Me, "MeanStopsPerPCU") : Me._UniformStops = New DoubleField(Me, "UniformStops") : Me._RandomStops = New DoubleField(Me, "RandomStops") : Me._TotalStops = New DoubleField(Me, "TotalStops") : Me._UnweightedCostOfStops = New DoubleField(Me, "UnweightedCostOfStops") : Me._WeightedCostOfStops = New DoubleField(Me, "WeightedCostOfStops")
        ' InitializeFieldValue is called for every field except the three NestedMeasureNode delay fields.
        ' Passing False leaves all fields as their constructors made them, for callers that load
        ' or copy values straight afterwards.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanCruiseTimePerPCU) : DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SignalledLoS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanDelayPerPCU) : DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedCostOfDelay) : DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanStopsPerPCU) : DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UniformStops) : DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RandomStops) : DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalStops) : DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedCostOfStops) : DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfStops)
        End If
    End Sub
    ''' <summary>
    ''' The values of itemToClone are not copied. The schema of this object and of each field come
    ''' from itemToClone rather than from parentIn, so the clone keeps the source's schemas under
    ''' the new parent. itemToClone must not be disposed, because its fields would then be Nothing
    ''' and reading their Schema throws.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentResults, ByVal itemToClone As PathSegmentStopsAndDelays)
        Me.mParent = parentIn

        Me.myschema = itemToClone.Schema

        Me._MeanCruiseTimePerPCU = New DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema) : Me._SignalledLoS = New MetaString(Me, itemToClone._SignalledLoS.Schema)
        Me._MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema) : Me._UniformDelay = New NestedMeasureNode(Me, itemToClone._UniformDelay.Schema) : Me._RandomPlusOversatDelay = New NestedMeasureNode(Me, itemToClone._RandomPlusOversatDelay.Schema) : Me._TotalDelay = New NestedMeasureNode(Me, itemToClone._TotalDelay.Schema) : Me._UnweightedCostOfDelay = New DoubleField(Me, itemToClone._UnweightedCostOfDelay.Schema) : Me._WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        Me._MeanStopsPerPCU = New DoubleField(Me, itemToClone._MeanStopsPerPCU.Schema) : Me._UniformStops = New DoubleField(Me, itemToClone._UniformStops.Schema) : Me._RandomStops = New DoubleField(Me, itemToClone._RandomStops.Schema) : Me._TotalStops = New DoubleField(Me, itemToClone._TotalStops.Schema) : Me._UnweightedCostOfStops = New DoubleField(Me, itemToClone._UnweightedCostOfStops.Schema) : Me._WeightedCostOfStops = New DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
    End Sub

    ''' <summary>
    ''' Once True, this flag stays True. Dispose(Boolean) never resets it.
    ''' </summary>
    Private bIsDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me.bIsDisposed
        End Get
    End Property
    ''' <summary>
    ''' The release work runs only on the first call; a second call only sets the flag again. With
    ''' diposing False, nothing is released and only the flag is set.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal diposing As Boolean)
        If Not Me.bIsDisposed Then
            If diposing Then

                ' Each field is disposed and then set to Nothing. The property getters then return
                ' Nothing, and WriteText, WriteXml and AddChild would throw
                ' NullReferenceException.
                Me._MeanCruiseTimePerPCU.Dispose() : Me._MeanCruiseTimePerPCU = Nothing : Me._SignalledLoS.Dispose() : Me._SignalledLoS = Nothing
                Me._MeanDelayPerPCU.Dispose() : Me._MeanDelayPerPCU = Nothing : Me._UniformDelay.Dispose() : Me._UniformDelay = Nothing : Me._RandomPlusOversatDelay.Dispose() : Me._RandomPlusOversatDelay = Nothing : Me._TotalDelay.Dispose() : Me._TotalDelay = Nothing : Me._UnweightedCostOfDelay.Dispose() : Me._UnweightedCostOfDelay = Nothing : Me._WeightedCostOfDelay.Dispose() : Me._WeightedCostOfDelay = Nothing
                Me._MeanStopsPerPCU.Dispose() : Me._MeanStopsPerPCU = Nothing : Me._UniformStops.Dispose() : Me._UniformStops = Nothing : Me._RandomStops.Dispose() : Me._RandomStops = Nothing : Me._TotalStops.Dispose() : Me._TotalStops = Nothing : Me._UnweightedCostOfStops.Dispose() : Me._UnweightedCostOfStops = Nothing : Me._WeightedCostOfStops.Dispose() : Me._WeightedCostOfStops = Nothing

                ' The parent reference is dropped last, after all owned fields are released.
                Me.mParent = Nothing
            End If
        End If
        ' This sits outside both checks, so the object is marked disposed even when diposing is
        ' False.
        Me.bIsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' Tells the garbage collector that no finalizer needs to run for this object, since
        ' release has already happened.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The copy constructor copies only schemas, so values come across in a second step through
    ''' AddChild. parentIn must be a PathSegmentResults, or CType throws.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' The result belongs to parentIn but holds Me's values, while Me is left unchanged. For
        ' example, if Me.TotalStops holds 3, then after Merge(p) both objects hold 3, and p is the
        ' clone's Parent.
        Dim newClone As New PathSegmentStopsAndDelays(CType(parentIn, PathSegmentResults), Me)
        newClone.AddChild(Me)
        Return newClone
    End Function
    ''' <summary>
    ''' This copies field values from itemToCopy, field by field. It adds no child. Anything other
    ''' than a PathSegmentStopsAndDelays makes CType throw.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' A PathSegmentStopsAndDelays itemToCopy is read but never changed. Copying from a
        ' disposed source throws, because its fields are Nothing.
        Dim d As PathSegmentStopsAndDelays = CType(itemToCopy, PathSegmentStopsAndDelays)
        ' What each CopyFrom copies is up to the field type. This line only pairs each field with
        ' the field of the same name on the source.
        Me._MeanCruiseTimePerPCU.CopyFrom(d._MeanCruiseTimePerPCU) : Me._SignalledLoS.CopyFrom(d._SignalledLoS)
        Me._MeanDelayPerPCU.CopyFrom(d._MeanDelayPerPCU) : Me._UniformDelay.CopyFrom(d._UniformDelay) : Me._RandomPlusOversatDelay.CopyFrom(d._RandomPlusOversatDelay) : Me._TotalDelay.CopyFrom(d._TotalDelay) : Me._UnweightedCostOfDelay.CopyFrom(d._UnweightedCostOfDelay) : Me._WeightedCostOfDelay.CopyFrom(d._WeightedCostOfDelay)
        Me._MeanStopsPerPCU.CopyFrom(d._MeanStopsPerPCU) : Me._UniformStops.CopyFrom(d._UniformStops) : Me._RandomStops.CopyFrom(d._RandomStops) : Me._TotalStops.CopyFrom(d._TotalStops) : Me._UnweightedCostOfStops.CopyFrom(d._UnweightedCostOfStops) : Me._WeightedCostOfStops.CopyFrom(d._WeightedCostOfStops)
    End Sub

    ''' <summary>
    ''' Each SelectSingleNode looks up a child element of sourceNode by the field's element name. A
    ''' missing element leaves that field untouched, so partial XML keeps defaults or earlier
    ''' values. For example, a node whose only child is TotalStops leads to a single LoadFromXml
    ''' call, on _TotalStops.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As XmlNode) Implements IModelObject.WriteXml
        Dim xmlNode As XmlNode
        xmlNode = sourceNode.SelectSingleNode("MeanCruiseTimePerPCU")
        If Not (xmlNode Is Nothing) Then Me._MeanCruiseTimePerPCU.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("SignalledLoS")
        ' MetaString is loaded with ReadXml, not LoadFromXml.
        If Not (xmlNode Is Nothing) Then Me._SignalledLoS.ReadXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("MeanDelayPerPCU")
        If Not (xmlNode Is Nothing) Then Me._MeanDelayPerPCU.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("UniformDelay")
        If Not (xmlNode Is Nothing) Then Me._UniformDelay.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("RandomPlusOversatDelay")
        If Not (xmlNode Is Nothing) Then Me._RandomPlusOversatDelay.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("TotalDelay")
        If Not (xmlNode Is Nothing) Then Me._TotalDelay.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("UnweightedCostOfDelay")
        If Not (xmlNode Is Nothing) Then Me._UnweightedCostOfDelay.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("WeightedCostOfDelay")
        If Not (xmlNode Is Nothing) Then Me._WeightedCostOfDelay.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("MeanStopsPerPCU")
        If Not (xmlNode Is Nothing) Then Me._MeanStopsPerPCU.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("UniformStops")
        If Not (xmlNode Is Nothing) Then Me._UniformStops.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("RandomStops")
        If Not (xmlNode Is Nothing) Then Me._RandomStops.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("TotalStops")
        If Not (xmlNode Is Nothing) Then Me._TotalStops.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("UnweightedCostOfStops")
        If Not (xmlNode Is Nothing) Then Me._UnweightedCostOfStops.LoadFromXml(xmlNode)
        xmlNode = sourceNode.SelectSingleNode("WeightedCostOfStops")
        If Not (xmlNode Is Nothing) Then Me._WeightedCostOfStops.LoadFromXml(xmlNode)
    End Sub
    ''' <summary>
    ''' Writes nothing at all, not even the StopsAndDelays wrapper, when the schema is not
    ''' permitted. The opening and closing tags each end a line, while the fourteen child elements
    ''' are written one after another on a single line between them.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, myschema) Then
            ' str is reused for every field. Each value is placed between the tags exactly as the
            ' field returns it.
            writer.WriteLine("<StopsAndDelays>") : Dim str As String

            ' An empty value becomes a self-closing element. For example, "" writes
            ' <MeanCruiseTimePerPCU/>, while "12.5" writes
            ' <MeanCruiseTimePerPCU>12.5</MeanCruiseTimePerPCU>.
            str = Me._MeanCruiseTimePerPCU.ToXmlValue() : If str = "" Then writer.Write("<MeanCruiseTimePerPCU/>") Else writer.Write("<MeanCruiseTimePerPCU>" + str + "</MeanCruiseTimePerPCU>")
            ' MetaString gives its text through GetXmlText, not ToXmlValue.
            str = Me._SignalledLoS.GetXmlText() : If str = "" Then writer.Write("<SignalledLoS/>") Else writer.Write("<SignalledLoS>" + str + "</SignalledLoS>")
            str = Me._MeanDelayPerPCU.ToXmlValue() : If str = "" Then writer.Write("<MeanDelayPerPCU/>") Else writer.Write("<MeanDelayPerPCU>" + str + "</MeanDelayPerPCU>")
            str = Me._UniformDelay.ToXmlValue() : If str = "" Then writer.Write("<UniformDelay/>") Else writer.Write("<UniformDelay>" + str + "</UniformDelay>")
            str = Me._RandomPlusOversatDelay.ToXmlValue() : If str = "" Then writer.Write("<RandomPlusOversatDelay/>") Else writer.Write("<RandomPlusOversatDelay>" + str + "</RandomPlusOversatDelay>")
            str = Me._TotalDelay.ToXmlValue() : If str = "" Then writer.Write("<TotalDelay/>") Else writer.Write("<TotalDelay>" + str + "</TotalDelay>")
            str = Me._UnweightedCostOfDelay.ToXmlValue() : If str = "" Then writer.Write("<UnweightedCostOfDelay/>") Else writer.Write("<UnweightedCostOfDelay>" + str + "</UnweightedCostOfDelay>")
            str = Me._WeightedCostOfDelay.ToXmlValue() : If str = "" Then writer.Write("<WeightedCostOfDelay/>") Else writer.Write("<WeightedCostOfDelay>" + str + "</WeightedCostOfDelay>")
            str = Me._MeanStopsPerPCU.ToXmlValue() : If str = "" Then writer.Write("<MeanStopsPerPCU/>") Else writer.Write("<MeanStopsPerPCU>" + str + "</MeanStopsPerPCU>")
            str = Me._UniformStops.ToXmlValue() : If str = "" Then writer.Write("<UniformStops/>") Else writer.Write("<UniformStops>" + str + "</UniformStops>")
            str = Me._RandomStops.ToXmlValue() : If str = "" Then writer.Write("<RandomStops/>") Else writer.Write("<RandomStops>" + str + "</RandomStops>")
            str = Me._TotalStops.ToXmlValue() : If str = "" Then writer.Write("<TotalStops/>") Else writer.Write("<TotalStops>" + str + "</TotalStops>")
            str = Me._UnweightedCostOfStops.ToXmlValue() : If str = "" Then writer.Write("<UnweightedCostOfStops/>") Else writer.Write("<UnweightedCostOfStops>" + str + "</UnweightedCostOfStops>")
            str = Me._WeightedCostOfStops.ToXmlValue() : If str = "" Then writer.Write("<WeightedCostOfStops/>") Else writer.Write("<WeightedCostOfStops>" + str + "</WeightedCostOfStops>")

            writer.WriteLine("</StopsAndDelays>")
        End If
    End Sub
    ''' <summary>
    ''' The Handles list must name every WithEvents field. A field left out of it would change
    ''' without this object's DataChangedEvent being raised.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal Sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _
        _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _
        _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _
        _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _
        _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _
        _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _
        _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _
        _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
        ' Sender and e are passed on unchanged, so the event seen above this object still names
        ' the original field and its change arguments.
        RaiseEvent DataChangedEvent(Sender, e)
    End Sub

End Class
End Namespace
