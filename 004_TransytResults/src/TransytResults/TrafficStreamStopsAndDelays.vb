' Holds fourteen result values for one traffic stream as field objects parented to this instance,
' and moves them between this object, an XML node and a text writer. The name-based constructor
' finds its schema under the parent's "StopsAndDelays" child, while the copy constructor reuses
' another instance's schemas, and Merge pairs that copy constructor with AddChild to produce a
' filled copy. WriteXml loads values from child elements, and WriteText writes them back under the
' same element names. Change events from every field are re-raised through one handler as this
' object's DataChangedEvent. After Dispose the fields and parent are Nothing, so the other members
' must not be called then.
Imports System.Xml
Imports System.IO
Imports Framework.DataModel.Types
Imports DataTypes

Namespace TransytResults
''' <summary>
''' Holds the stop and delay results of one traffic stream. The constructors create all fourteen
''' fields, this object owns them, and it releases them in Dispose. When adding a field, keep the
''' constructors, AddChild, Dispose, WriteText, WriteXml and the Handles list of Item_DataChanged in
''' step.
''' </summary>
Public Class TrafficStreamStopsAndDelays
     Implements Core.IModelObject, IDisposable, TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays

    ''' <summary>
    ''' Every constructor sets this from its parentIn argument. Dispose(True) clears it, so
    ''' afterwards it returns Nothing.
    ''' </summary>
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.TrafficStreamResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' This is private so callers use the typed Parent, while the interface still reaches the same
    ''' object.
    ''' </summary>
    Private ReadOnly Property ParentItem As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' This is the only parent reference the object keeps, and it backs both Parent and the
    ''' interface's ParentItem.
    ''' </summary>
    Private _Parent As TRANSYTDataModel.TRANSYTData.TrafficStreamResults
    ''' <summary>
    ''' This is fixed at construction and never reassigned. WriteText passes it to the permission
    ''' check, and the copy constructor hands it on to the clone unchanged.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Because these are WithEvents, assigning a field object wires its DataChangedEvent to
    ''' Item_DataChanged. Setting the field to Nothing in Dispose unwires that handler again.
    ''' </summary>
    Private WithEvents _MeanCruiseTimePerPCU As DoubleField
    ''' <summary>
    ''' This is the one field read with ReadXml and written with GetXmlText. The other thirteen use
    ''' LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _SignalledLoS As MetaString
    ''' <summary>
    ''' This is the only field of this type. Apart from that it is loaded, written, copied and
    ''' defaulted exactly like the DoubleField members.
    ''' </summary>
    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    ''' <summary>
    ''' These three NestedMeasureNode fields are the ones the defaulting constructor leaves alone.
    ''' </summary>
    Private WithEvents _UniformDelay As NestedMeasureNode
    Private WithEvents _RandomPlusOversatDelay As NestedMeasureNode
    Private WithEvents _TotalDelay As NestedMeasureNode
    Private WithEvents _UnweightedCostOfDelay As DoubleField
    Private WithEvents _WeightedCostOfDelay As DoubleField
    Private WithEvents _MeanStopsPerPCU As DoubleField
    Private WithEvents _UniformStops As DoubleField
    Private WithEvents _RandomStops As DoubleField
    Private WithEvents _TotalStops As DoubleField
    Private WithEvents _UnweightedCostOfStops As DoubleField
    Private WithEvents _WeightedCostOfStops As DoubleField

    ''' <summary>
    ''' This passes True, so a caller using this overload always gets the eleven scalar fields
    ''' initialised.
    ''' </summary>
    Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults)
        MyClass.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' With SetDefaults False the fields are left as their constructors build them, which suits an
    ''' object about to be filled by WriteXml or AddChild.
    ''' </summary>
    Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults, SetDefaults As Boolean)
        _Parent = parentIn
        ' parentIn must not be Nothing, since its schema is read here. The parent schema must also
        ' have a "StopsAndDelays" child.
        _Schema = _Parent.Schema.Children("StopsAndDelays")
        ' Each name string here matches the element name that WriteText writes and WriteXml
        ' selects for the same field. Renaming a field therefore means changing it in all three
        ' places.
        _MeanCruiseTimePerPCU = New DoubleField(Me, "MeanCruiseTimePerPCU")
        _SignalledLoS = New MetaString(Me, "SignalledLoS")
        _MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
        _UniformDelay = New NestedMeasureNode(Me, "UniformDelay")
        _RandomPlusOversatDelay = New NestedMeasureNode(Me, "RandomPlusOversatDelay")
        _TotalDelay = New NestedMeasureNode(Me, "TotalDelay")
        _UnweightedCostOfDelay = New DoubleField(Me, "UnweightedCostOfDelay")
        _WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
        _MeanStopsPerPCU = New DoubleField(Me, "MeanStopsPerPCU")
        _UniformStops = New DoubleField(Me, "UniformStops")
        _RandomStops = New DoubleField(Me, "RandomStops")
        _TotalStops = New DoubleField(Me, "TotalStops")
        _UnweightedCostOfStops = New DoubleField(Me, "UnweightedCostOfStops")
        _WeightedCostOfStops = New DoubleField(Me, "WeightedCostOfStops")

        ' Only the eleven scalar fields get defaults. UniformDelay, RandomPlusOversatDelay and
        ' TotalDelay keep whatever state their own constructors give them, whichever way
        ' SetDefaults is set.
        If SetDefaults Then
            ' The WithEvents fields are already assigned at this point, so any DataChangedEvent a
            ' field raises during initialisation is already forwarded by Item_DataChanged.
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
#Region "Copy Constructor & Clone "
    ''' <summary>
    ''' This reuses itemToClone's schema elements and builds fresh fields on them, but it copies no
    ''' values itself and applies no defaults. Merge follows it with AddChild to fill the values in.
    ''' </summary>
    Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults, itemToClone As TrafficStreamStopsAndDelays)
        ' Unlike the other constructor, this one never reads parentIn, so Nothing is stored
        ' without error. itemToClone must not be Nothing or disposed, because its schema and field
        ' objects are read here.
        _Parent = parentIn
        _Schema = itemToClone.Schema
        ' Each field is built from the source field's schema object rather than from a name, so no
        ' schema lookup happens through the new parent.
        _MeanCruiseTimePerPCU = New DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema)
        _SignalledLoS = New MetaString(Me, itemToClone._SignalledLoS.Schema)
        _MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        _UniformDelay = New NestedMeasureNode(Me, itemToClone._UniformDelay.Schema)
        _RandomPlusOversatDelay = New NestedMeasureNode(Me, itemToClone._RandomPlusOversatDelay.Schema)
        _TotalDelay = New NestedMeasureNode(Me, itemToClone._TotalDelay.Schema)
        _UnweightedCostOfDelay = New DoubleField(Me, itemToClone._UnweightedCostOfDelay.Schema)
        _WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        _MeanStopsPerPCU = New DoubleField(Me, itemToClone._MeanStopsPerPCU.Schema)
        _UniformStops = New DoubleField(Me, itemToClone._UniformStops.Schema)
        _RandomStops = New DoubleField(Me, itemToClone._RandomStops.Schema)
        _TotalStops = New DoubleField(Me, itemToClone._TotalStops.Schema)
        _UnweightedCostOfStops = New DoubleField(Me, itemToClone._UnweightedCostOfStops.Schema)
        _WeightedCostOfStops = New DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
    End Sub

    ''' <summary>
    ''' The result is a new object under parentIn holding this object's values. parentIn must be a
    ''' TrafficStreamResults, or the implicit narrowing throws InvalidCastException.
    ''' </summary>
    Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' If parentIn is Nothing the conversion succeeds, and the copy constructor then stores
        ' Nothing as the new object's parent.
        Dim typedParent As TRANSYTDataModel.TRANSYTData.TrafficStreamResults = parentIn
        ' At this point res has fresh field objects on the same schemas as this object, with no
        ' values copied yet.
        Dim res As New TrafficStreamStopsAndDelays(typedParent, Me)
        ' The direction matters here: res receives and this object is the source, so this object's
        ' values end up in res while this object is left unchanged.
        res.AddChild(Me)
        Return res
    End Function
    ''' <summary>
    ''' This copies every one of the fourteen fields from other into this object rather than adding
    ''' a child. other must be a TrafficStreamStopsAndDelays or the implicit conversion throws
    ''' InvalidCastException, and Nothing passes the conversion but fails on the first field.
    ''' </summary>
    Public Sub AddChild(other As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim typedItem As TrafficStreamStopsAndDelays = other
        ' The copies run in the same order as the field declarations. A field added to the class
        ' needs its own line here, or Merge results will silently lack its value.
        _MeanCruiseTimePerPCU.CopyFrom(typedItem._MeanCruiseTimePerPCU)
        _SignalledLoS.CopyFrom(typedItem._SignalledLoS)
        _MeanDelayPerPCU.CopyFrom(typedItem._MeanDelayPerPCU)
        _UniformDelay.CopyFrom(typedItem._UniformDelay)
        _RandomPlusOversatDelay.CopyFrom(typedItem._RandomPlusOversatDelay)
        _TotalDelay.CopyFrom(typedItem._TotalDelay)
        _UnweightedCostOfDelay.CopyFrom(typedItem._UnweightedCostOfDelay)
        _WeightedCostOfDelay.CopyFrom(typedItem._WeightedCostOfDelay)
        _MeanStopsPerPCU.CopyFrom(typedItem._MeanStopsPerPCU)
        _UniformStops.CopyFrom(typedItem._UniformStops)
        _RandomStops.CopyFrom(typedItem._RandomStops)
        _TotalStops.CopyFrom(typedItem._TotalStops)
        _UnweightedCostOfStops.CopyFrom(typedItem._UnweightedCostOfStops)
        _WeightedCostOfStops.CopyFrom(typedItem._WeightedCostOfStops)
    End Sub
#End Region
#Region "Dispose"
    ''' <summary>
    ''' This becomes True after either Dispose overload has run, even the one called with disposing
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' False until Dispose runs. It is the guard that makes repeated Dispose calls harmless.
    ''' </summary>
    Private _IsDisposed As Boolean

    'IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Because of this guard, a second Dispose call does nothing, so no field is disposed twice
        ' and no Nothing field is dereferenced.
        If Not _IsDisposed Then
            If disposing Then

                ' Each field is disposed first and then set to Nothing. That order is needed
                ' because the Dispose call goes through the variable before it is cleared.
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

                ' The parent is released last, after all owned fields. Parent then returns
                ' Nothing.
                _Parent = Nothing
            End If
        End If
        ' This is set even when disposing is False, so a later Dispose(True) releases nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' SuppressFinalize follows the release of the fields, so the finalizer path never runs
        ' Dispose(False) for an object that has already been disposed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' The result is text shaped as XML, built by string concatenation rather than by an XmlWriter.
    ''' The element names here must stay in step with the names WriteXml selects.
    ''' </summary>
    Public Sub WriteText(streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
        ' When the schema is not permitted nothing at all is written, not even an empty
        ' StopsAndDelays element.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            Return
        End If
        ' Only the outer tags end lines. The field elements follow one another on a single line,
        ' in this fixed order.
        streamWriter.WriteLine("<StopsAndDelays>")
        ' This one variable is reused for each field in turn. Every test against "" applies only
        ' to the value just fetched.
        Dim s As String
        ' An empty value becomes a self-closing element so the element is still present when read
        ' back. Values are concatenated into the text as they are, so ToXmlValue must return text
        ' that is already valid XML content.
        s = _MeanCruiseTimePerPCU.ToXmlValue()
        ' In Visual Basic, a Nothing string also compares equal to "", so a field returning
        ' Nothing is written in the self-closing form too.
        If s = "" Then
            streamWriter.Write("<MeanCruiseTimePerPCU/>")
        Else
            ' For example, if ToXmlValue returns "12.5", the writer emits
            ' <MeanCruiseTimePerPCU>12.5</MeanCruiseTimePerPCU> with no line break after it.
            streamWriter.Write("<MeanCruiseTimePerPCU>" & s & "</MeanCruiseTimePerPCU>")
        End If
        ' This uses GetXmlText, which pairs with the ReadXml call that loads this field in
        ' WriteXml.
        s = _SignalledLoS.GetXmlText()
        If s = "" Then
            streamWriter.Write("<SignalledLoS/>")
        Else
            streamWriter.Write("<SignalledLoS>" & s & "</SignalledLoS>")
        End If
        s = _MeanDelayPerPCU.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<MeanDelayPerPCU/>")
        Else
            streamWriter.Write("<MeanDelayPerPCU>" & s & "</MeanDelayPerPCU>")
        End If
        ' The nested nodes follow the same rule as the scalar fields: whatever string ToXmlValue
        ' returns is placed between the tags as it is.
        s = _UniformDelay.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<UniformDelay/>")
        Else
            streamWriter.Write("<UniformDelay>" & s & "</UniformDelay>")
        End If
        s = _RandomPlusOversatDelay.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<RandomPlusOversatDelay/>")
        Else
            streamWriter.Write("<RandomPlusOversatDelay>" & s & "</RandomPlusOversatDelay>")
        End If
        s = _TotalDelay.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<TotalDelay/>")
        Else
            streamWriter.Write("<TotalDelay>" & s & "</TotalDelay>")
        End If
        s = _UnweightedCostOfDelay.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<UnweightedCostOfDelay/>")
        Else
            streamWriter.Write("<UnweightedCostOfDelay>" & s & "</UnweightedCostOfDelay>")
        End If
        s = _WeightedCostOfDelay.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<WeightedCostOfDelay/>")
        Else
            streamWriter.Write("<WeightedCostOfDelay>" & s & "</WeightedCostOfDelay>")
        End If
        s = _MeanStopsPerPCU.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<MeanStopsPerPCU/>")
        Else
            streamWriter.Write("<MeanStopsPerPCU>" & s & "</MeanStopsPerPCU>")
        End If
        s = _UniformStops.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<UniformStops/>")
        Else
            streamWriter.Write("<UniformStops>" & s & "</UniformStops>")
        End If
        s = _RandomStops.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<RandomStops/>")
        Else
            streamWriter.Write("<RandomStops>" & s & "</RandomStops>")
        End If
        s = _TotalStops.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<TotalStops/>")
        Else
            streamWriter.Write("<TotalStops>" & s & "</TotalStops>")
        End If
        s = _UnweightedCostOfStops.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<UnweightedCostOfStops/>")
        Else
            streamWriter.Write("<UnweightedCostOfStops>" & s & "</UnweightedCostOfStops>")
        End If
        s = _WeightedCostOfStops.ToXmlValue()
        If s = "" Then
            streamWriter.Write("<WeightedCostOfStops/>")
        Else
            streamWriter.Write("<WeightedCostOfStops>" & s & "</WeightedCostOfStops>")
        End If
        ' If every field is empty, the output is two lines: "<StopsAndDelays>", then the fourteen
        ' self-closing elements run together and followed by "</StopsAndDelays>".
        streamWriter.WriteLine("</StopsAndDelays>")
    End Sub
    ''' <summary>
    ''' This reads values out of the children of node into the fields. A missing child element
    ''' leaves that field as it was, defaults included, and when several elements share a name only
    ''' the first is read.
    ''' </summary>
    Public Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
        ' node must not be Nothing. Each bare name is a relative XPath, so only direct children of
        ' node match, which means node is expected to be the StopsAndDelays element itself.
        Dim thisNode As XmlNode
        thisNode = node.SelectSingleNode("MeanCruiseTimePerPCU")
        If thisNode IsNot Nothing Then
            _MeanCruiseTimePerPCU.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("SignalledLoS")
        If thisNode IsNot Nothing Then
            ' This MetaString is read with ReadXml, matching GetXmlText in WriteText. Every other
            ' field uses LoadFromXml.
            _SignalledLoS.ReadXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("MeanDelayPerPCU")
        If thisNode IsNot Nothing Then
            _MeanDelayPerPCU.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("UniformDelay")
        If thisNode IsNot Nothing Then
            ' The whole UniformDelay element is handed to the nested node, which reads its own
            ' content.
            _UniformDelay.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("RandomPlusOversatDelay")
        If thisNode IsNot Nothing Then
            _RandomPlusOversatDelay.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("TotalDelay")
        If thisNode IsNot Nothing Then
            _TotalDelay.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("UnweightedCostOfDelay")
        If thisNode IsNot Nothing Then
            _UnweightedCostOfDelay.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("WeightedCostOfDelay")
        If thisNode IsNot Nothing Then
            _WeightedCostOfDelay.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("MeanStopsPerPCU")
        If thisNode IsNot Nothing Then
            _MeanStopsPerPCU.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("UniformStops")
        If thisNode IsNot Nothing Then
            _UniformStops.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("RandomStops")
        If thisNode IsNot Nothing Then
            _RandomStops.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("TotalStops")
        If thisNode IsNot Nothing Then
            _TotalStops.LoadFromXml(thisNode)
        End If
        thisNode = node.SelectSingleNode("UnweightedCostOfStops")
        If thisNode IsNot Nothing Then
            _UnweightedCostOfStops.LoadFromXml(thisNode)
        End If
        ' This is the last of the fourteen lookups. The order has no effect, because each lookup
        ' is independent of the others.
        thisNode = node.SelectSingleNode("WeightedCostOfStops")
        If thisNode IsNot Nothing Then
            _WeightedCostOfStops.LoadFromXml(thisNode)
        End If
    End Sub

#Region "User Properties"

    ''' <summary>
    ''' Every property in this region returns the field object itself, not a value, so callers read
    ''' and change values through that object. Each one carries the same CollectionItem(True, False)
    ''' arguments.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanCruiseTimePerPCU As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanCruiseTimePerPCU
        Get
            Return _MeanCruiseTimePerPCU
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SignalledLoS As MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.SignalledLoS
        Get
            Return _SignalledLoS
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    ''' <summary>
    ''' This is one of the three delay nodes whose state comes only from the NestedMeasureNode
    ''' constructor, WriteXml or AddChild, never from InitializeFieldValue.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniformDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformDelay
        Get
            Return _UniformDelay
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RandomPlusOversatDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomPlusOversatDelay
        Get
            Return _RandomPlusOversatDelay
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalDelay
        Get
            Return _TotalDelay
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UnweightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfDelay
        Get
            Return _UnweightedCostOfDelay
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanStopsPerPCU As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanStopsPerPCU
        Get
            Return _MeanStopsPerPCU
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniformStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformStops
        Get
            Return _UniformStops
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RandomStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomStops
        Get
            Return _RandomStops
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalStops
        Get
            Return _TotalStops
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UnweightedCostOfStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfStops
        Get
            Return _UnweightedCostOfStops
        End Get
    End Property

    ''' <summary>
    ''' Like the other properties here, this returns Nothing once the object has been disposed.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfStops
        Get
            Return _WeightedCostOfStops
        End Get
    End Property
#End Region

    ''' <summary>
    ''' This event is raised only from Item_DataChanged. The class itself raises it for no change of
    ''' its own.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' thisItem is passed on rather than Me, so listeners learn which field changed. One handler
    ''' serves all fourteen fields.
    ''' </summary>
    Private Sub Item_DataChanged(thisItem As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
        ' The event arguments are forwarded unchanged, so listeners see the same change data the
        ' field reported.
        RaiseEvent DataChangedEvent(thisItem, e)
    End Sub

End Class

End Namespace
