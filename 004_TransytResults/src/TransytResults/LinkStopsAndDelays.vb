' Holds the fourteen stop, delay and cost result values of one link as child field objects under a
' LinkResults parent, and moves them between XML, text output and copies of the object. The parent
' constructor takes its schema from the parent's "StopsAndDelays" child and builds each field by
' name. The clone constructor builds the same fields from another instance's schemas, and Merge
' pairs it with AddChild so that values are copied afterwards. WriteXml loads values from child
' XML elements, WriteText emits them in a fixed element order, and any field's DataChangedEvent is
' re-raised by this object.
Option Explicit On

Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports DataTypes
Imports Core
Imports Utilities
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' Each of the fourteen child fields is declared WithEvents so that the single handler at the end
''' of the class can subscribe to all of them. The fields are assigned only in the constructors and
''' set to Nothing only in Dispose.
''' </summary>
Public Class LinkStopsAndDelays
    Implements IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays

    ''' <summary>
    ''' Raised only by OnDataChangedEventHandlerTriggered, carrying the sender and arguments of the
    ''' child field that changed, so listeners on this node see changes to any field without
    ''' subscribing to each one.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.DataChangedEvent

    ''' <summary>
    ''' Assigned on every constructor path and cleared by Dispose(True), after which Parent and the
    ''' hierarchy parent both return Nothing.
    ''' </summary>
    Private _Parent As LinkResults

    Public ReadOnly Property Parent As LinkResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Gives IHierarchyNode callers the same parent object as Parent, typed as IModelObject, so
    ''' hierarchy code can walk upward without knowing the LinkResults type.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Comes from the parent's "StopsAndDelays" schema child in the normal constructor, or is the
    ''' source object's schema reference in the clone constructor; WriteText checks it before
    ''' writing anything.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Each property below returns the field object itself rather than a plain value, so callers
    ''' act on the live field, and its DataChangedEvent reaches this node through the shared
    ''' handler.
    ''' </summary>
    Private WithEvents _MeanCruiseTimePerPCU As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property MeanCruiseTimePerPCU As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanCruiseTimePerPCU
        Get
            Return _MeanCruiseTimePerPCU
        End Get
    End Property

    ''' <summary>
    ''' SignalledLoS is the only MetaString, and it differs from the other fields in loading through
    ''' ReadXml and writing through GetXmlText instead of LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _SignalledLoS As MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property SignalledLoS As MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.SignalledLoS
        Get
            Return _SignalledLoS
        End Get
    End Property

    ''' <summary>
    ''' MeanDelayPerPCU is a VehicleFlowItem rather than a DoubleField, but it is created,
    ''' defaulted, copied, loaded and written through the same calls as the double fields.
    ''' </summary>
    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    <CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    ''' <summary>
    ''' UniformDelay, RandomPlusOversatDelay and TotalDelay share one type and are treated
    ''' identically to one another in every method of this class.
    ''' </summary>
    Private WithEvents _UniformDelay As NestedMeasureNode
    <CollectionItem(True, False)>
    Public ReadOnly Property UniformDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformDelay
        Get
            Return _UniformDelay
        End Get
    End Property

    Private WithEvents _RandomPlusOversatDelay As NestedMeasureNode
    <CollectionItem(True, False)>
    Public ReadOnly Property RandomPlusOversatDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomPlusOversatDelay
        Get
            Return _RandomPlusOversatDelay
        End Get
    End Property

    Private WithEvents _TotalDelay As NestedMeasureNode
    <CollectionItem(True, False)>
    Public ReadOnly Property TotalDelay As NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalDelay
        Get
            Return _TotalDelay
        End Get
    End Property

    Private WithEvents _UnweightedCostOfDelay As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property UnweightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfDelay
        Get
            Return _UnweightedCostOfDelay
        End Get
    End Property

    Private WithEvents _WeightedCostOfDelay As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    Private WithEvents _MeanStopsPerPCU As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property MeanStopsPerPCU As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanStopsPerPCU
        Get
            Return _MeanStopsPerPCU
        End Get
    End Property

    Private WithEvents _UniformStops As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property UniformStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformStops
        Get
            Return _UniformStops
        End Get
    End Property

    Private WithEvents _RandomStops As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property RandomStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomStops
        Get
            Return _RandomStops
        End Get
    End Property

    Private WithEvents _TotalStops As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property TotalStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalStops
        Get
            Return _TotalStops
        End Get
    End Property

    Private WithEvents _UnweightedCostOfStops As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property UnweightedCostOfStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfStops
        Get
            Return _UnweightedCostOfStops
        End Get
    End Property

    Private WithEvents _WeightedCostOfStops As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfStops
        Get
            Return _WeightedCostOfStops
        End Get
    End Property

    ''' <summary>
    ''' Forwards with SetDefaults as True, so objects built this way always have their non-nested
    ''' fields initialised.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must be non-Nothing and its schema must have a "StopsAndDelays" child, because the
    ''' lookup happens before any field exists. The string given to each field constructor is also
    ''' that field's XML element name in WriteXml and WriteText, so renaming a field means changing
    ''' all three places.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkResults, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = _Parent.Schema.Children("StopsAndDelays")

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


        ' The three NestedMeasureNode fields (UniformDelay, RandomPlusOversatDelay, TotalDelay)
        ' are not passed to InitializeFieldValue here, so they keep whatever state their constructor
        ' gives them.
        If SetDefaults Then
            ' With SetDefaults False these calls are skipped and every field keeps the state its
            ' constructor gives it; only the eleven non-nested fields are initialised here.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanCruiseTimePerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanStopsPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniformStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedCostOfStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
        End If

    End Sub

    ''' <summary>
    ''' Builds a shell that mirrors itemToClone's schema and each of its fields' schemas, but copies
    ''' no values and runs no default initialisation; Merge calls AddChild afterwards to fill the
    ''' values. itemToClone must not be disposed, since its fields are Nothing after Dispose and
    ''' reading their Schema would throw.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkResults, ByVal itemToClone As LinkStopsAndDelays)
        _Parent = parentIn
        ' The source's schema reference is reused rather than looked up through parentIn, so the
        ' copy keeps the source's schema even when parentIn's schema differs.
        _Schema = itemToClone.Schema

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

    Private _IsDisposed As Boolean
    ''' <summary>
    ''' Becomes True after any Dispose call, including Dispose(False), which releases nothing.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    'Implement IDisposable.
    'Do not make this method Overridable (virtual in C#).
    'A derived class should not be able to override this method.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' This object will be cleaned up by the Dispose method.
        ' Therefore, you should call GC.SupressFinalize to
        ' take this object off the finalization queue 
        ' and prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

    'Dispose(ByVal disposing As Boolean) executes in two distinct scenarios.
    'If disposing equals true, the method has been called directly
    'or indirectly by a user's code. Managed and unmanaged resources
    'can be disposed.
    'If disposing equals false, the method has been called by the 
    'runtime from inside the finalizer and you should not reference
    'other objects. Only unmanaged resources can be disposed.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        'Check to see if Dispose has already been called.
        If Not Me._IsDisposed Then
            'If disposing equals true, dispose all managed
            'and unmanaged resources.
            If disposing Then
                'Dispose managed resources.

                _MeanCruiseTimePerPCU.Dispose()
                ' Setting a WithEvents field to Nothing also detaches
                ' OnDataChangedEventHandlerTriggered from it, so a disposed field no longer raises
                ' events through this node.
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

                ' After this, both Parent and the IHierarchyNode parent return Nothing.
                _Parent = Nothing

            End If

        End If
        ' Set outside both checks, so a repeat call keeps the flag True and, because it skips the
        ' inner block, never calls Dispose on the fields that are already Nothing.
        _IsDisposed = True

    End Sub

    ''' <summary>
    ''' Returns a new object attached to newParent that carries this object's values: the clone
    ''' constructor creates fields with matching schemas, then AddChild(Me) copies each value
    ''' across. newParent must be a LinkResults or the DirectCast throws InvalidCastException. This
    ''' object is neither detached nor disposed by the call.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim Result = New LinkStopsAndDelays(DirectCast(newParent, LinkResults), Me)
        ' Calling through IHierarchyNode reaches the public AddChild below, which is the
        ' interface's implementation here.
        DirectCast(Result, IHierarchyNode).AddChild(Me)
        Return Result
    End Function

    ''' <summary>
    ''' Copies values into this object's fields rather than attaching a node: each of the fourteen
    ''' fields takes its value from the matching field of ItemToClone via CopyFrom, in declaration
    ''' order. ItemToClone must be a LinkStopsAndDelays or the DirectCast throws, and neither object
    ''' may be disposed, because disposed fields are Nothing.
    ''' </summary>
    Public Sub AddChild(ByVal ItemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim External_Item As LinkStopsAndDelays = DirectCast(ItemToClone, LinkStopsAndDelays)

        _MeanCruiseTimePerPCU.CopyFrom(External_Item._MeanCruiseTimePerPCU)
        _SignalledLoS.CopyFrom(External_Item._SignalledLoS)
        _MeanDelayPerPCU.CopyFrom(External_Item._MeanDelayPerPCU)
        _UniformDelay.CopyFrom(External_Item._UniformDelay)
        _RandomPlusOversatDelay.CopyFrom(External_Item._RandomPlusOversatDelay)
        _TotalDelay.CopyFrom(External_Item._TotalDelay)
        _UnweightedCostOfDelay.CopyFrom(External_Item._UnweightedCostOfDelay)
        _WeightedCostOfDelay.CopyFrom(External_Item._WeightedCostOfDelay)
        _MeanStopsPerPCU.CopyFrom(External_Item._MeanStopsPerPCU)
        _UniformStops.CopyFrom(External_Item._UniformStops)
        _RandomStops.CopyFrom(External_Item._RandomStops)
        _TotalStops.CopyFrom(External_Item._TotalStops)
        _UnweightedCostOfStops.CopyFrom(External_Item._UnweightedCostOfStops)
        _WeightedCostOfStops.CopyFrom(External_Item._WeightedCostOfStops)

    End Sub

    ''' <summary>
    ''' Loads values from XML: for each field it selects the first child element of node named after
    ''' that field and loads the field from it. A missing element leaves that field's current value
    ''' untouched, so loading a partial node over defaults keeps the defaults for anything absent.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements IModelObject.WriteXml

        ' Read from XML the scalars
        Dim XmlNode_MeanCruiseTimePerPCU As XmlNode = node.SelectSingleNode("MeanCruiseTimePerPCU")
        If XmlNode_MeanCruiseTimePerPCU IsNot Nothing Then
            _MeanCruiseTimePerPCU.LoadFromXml(XmlNode_MeanCruiseTimePerPCU)
        End If

        Dim XmlNode_SignalledLoS As XmlNode = node.SelectSingleNode("SignalledLoS")
        If XmlNode_SignalledLoS IsNot Nothing Then
            _SignalledLoS.ReadXml(XmlNode_SignalledLoS)
        End If

        Dim XmlNode_MeanDelayPerPCU As XmlNode = node.SelectSingleNode("MeanDelayPerPCU")
        If XmlNode_MeanDelayPerPCU IsNot Nothing Then
            _MeanDelayPerPCU.LoadFromXml(XmlNode_MeanDelayPerPCU)
        End If

        Dim XmlNode_UniformDelay As XmlNode = node.SelectSingleNode("UniformDelay")
        If XmlNode_UniformDelay IsNot Nothing Then
            _UniformDelay.LoadFromXml(XmlNode_UniformDelay)
        End If

        Dim XmlNode_RandomPlusOversatDelay As XmlNode = node.SelectSingleNode("RandomPlusOversatDelay")
        If XmlNode_RandomPlusOversatDelay IsNot Nothing Then
            _RandomPlusOversatDelay.LoadFromXml(XmlNode_RandomPlusOversatDelay)
        End If

        Dim XmlNode_TotalDelay As XmlNode = node.SelectSingleNode("TotalDelay")
        If XmlNode_TotalDelay IsNot Nothing Then
            _TotalDelay.LoadFromXml(XmlNode_TotalDelay)
        End If

        Dim XmlNode_UnweightedCostOfDelay As XmlNode = node.SelectSingleNode("UnweightedCostOfDelay")
        If XmlNode_UnweightedCostOfDelay IsNot Nothing Then
            _UnweightedCostOfDelay.LoadFromXml(XmlNode_UnweightedCostOfDelay)
        End If

        Dim XmlNode_WeightedCostOfDelay As XmlNode = node.SelectSingleNode("WeightedCostOfDelay")
        If XmlNode_WeightedCostOfDelay IsNot Nothing Then
            _WeightedCostOfDelay.LoadFromXml(XmlNode_WeightedCostOfDelay)
        End If

        Dim XmlNode_MeanStopsPerPCU As XmlNode = node.SelectSingleNode("MeanStopsPerPCU")
        If XmlNode_MeanStopsPerPCU IsNot Nothing Then
            _MeanStopsPerPCU.LoadFromXml(XmlNode_MeanStopsPerPCU)
        End If

        Dim XmlNode_UniformStops As XmlNode = node.SelectSingleNode("UniformStops")
        If XmlNode_UniformStops IsNot Nothing Then
            _UniformStops.LoadFromXml(XmlNode_UniformStops)
        End If

        Dim XmlNode_RandomStops As XmlNode = node.SelectSingleNode("RandomStops")
        If XmlNode_RandomStops IsNot Nothing Then
            _RandomStops.LoadFromXml(XmlNode_RandomStops)
        End If

        Dim XmlNode_TotalStops As XmlNode = node.SelectSingleNode("TotalStops")
        If XmlNode_TotalStops IsNot Nothing Then
            _TotalStops.LoadFromXml(XmlNode_TotalStops)
        End If

        Dim XmlNode_UnweightedCostOfStops As XmlNode = node.SelectSingleNode("UnweightedCostOfStops")
        If XmlNode_UnweightedCostOfStops IsNot Nothing Then
            _UnweightedCostOfStops.LoadFromXml(XmlNode_UnweightedCostOfStops)
        End If

        Dim XmlNode_WeightedCostOfStops As XmlNode = node.SelectSingleNode("WeightedCostOfStops")
        If XmlNode_WeightedCostOfStops IsNot Nothing Then
            _WeightedCostOfStops.LoadFromXml(XmlNode_WeightedCostOfStops)
        End If

    End Sub

    ''' <summary>
    ''' Writes a StopsAndDelays element only when PermittedTrafficChecker accepts this node's
    ''' schema; otherwise nothing is written, not even an empty element. The opening and closing
    ''' tags end with a line break, but each field element is written without one, so all fields
    ''' share a single line between them.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText

        Dim StreamWrtieBuffer As String

        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = False Then Exit Sub

        streamWriter.WriteLine("<StopsAndDelays>")

        ' Every field follows one pattern: an empty value gives a self-closing tag, and any other
        ' text goes between an opening and a closing tag. For example, if ToXmlValue returns
        ' "12.5" this writes <MeanCruiseTimePerPCU>12.5</MeanCruiseTimePerPCU>, while "" writes
        ' <MeanCruiseTimePerPCU/>.
        StreamWrtieBuffer = _MeanCruiseTimePerPCU.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<MeanCruiseTimePerPCU/>")
        Else
            streamWriter.Write("<MeanCruiseTimePerPCU>" & StreamWrtieBuffer & "</MeanCruiseTimePerPCU>")
        End If

        StreamWrtieBuffer = _SignalledLoS.GetXmlText
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<SignalledLoS/>")
        Else
            streamWriter.Write("<SignalledLoS>" & StreamWrtieBuffer & "</SignalledLoS>")
        End If

        StreamWrtieBuffer = _MeanDelayPerPCU.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<MeanDelayPerPCU/>")
        Else
            streamWriter.Write("<MeanDelayPerPCU>" & StreamWrtieBuffer & "</MeanDelayPerPCU>")
        End If

        StreamWrtieBuffer = _UniformDelay.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<UniformDelay/>")
        Else
            streamWriter.Write("<UniformDelay>" & StreamWrtieBuffer & "</UniformDelay>")
        End If

        StreamWrtieBuffer = _RandomPlusOversatDelay.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<RandomPlusOversatDelay/>")
        Else
            streamWriter.Write("<RandomPlusOversatDelay>" & StreamWrtieBuffer & "</RandomPlusOversatDelay>")
        End If

        StreamWrtieBuffer = _TotalDelay.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<TotalDelay/>")
        Else
            streamWriter.Write("<TotalDelay>" & StreamWrtieBuffer & "</TotalDelay>")
        End If

        StreamWrtieBuffer = _UnweightedCostOfDelay.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<UnweightedCostOfDelay/>")
        Else
            streamWriter.Write("<UnweightedCostOfDelay>" & StreamWrtieBuffer & "</UnweightedCostOfDelay>")
        End If

        StreamWrtieBuffer = _WeightedCostOfDelay.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<WeightedCostOfDelay/>")
        Else
            streamWriter.Write("<WeightedCostOfDelay>" & StreamWrtieBuffer & "</WeightedCostOfDelay>")
        End If

        StreamWrtieBuffer = _MeanStopsPerPCU.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<MeanStopsPerPCU/>")
        Else
            streamWriter.Write("<MeanStopsPerPCU>" & StreamWrtieBuffer & "</MeanStopsPerPCU>")
        End If

        StreamWrtieBuffer = _UniformStops.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<UniformStops/>")
        Else
            streamWriter.Write("<UniformStops>" & StreamWrtieBuffer & "</UniformStops>")
        End If

        StreamWrtieBuffer = _RandomStops.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<RandomStops/>")
        Else
            streamWriter.Write("<RandomStops>" & StreamWrtieBuffer & "</RandomStops>")
        End If

        StreamWrtieBuffer = _TotalStops.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<TotalStops/>")
        Else
            streamWriter.Write("<TotalStops>" & StreamWrtieBuffer & "</TotalStops>")
        End If

        StreamWrtieBuffer = _UnweightedCostOfStops.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<UnweightedCostOfStops/>")
        Else
            streamWriter.Write("<UnweightedCostOfStops>" & StreamWrtieBuffer & "</UnweightedCostOfStops>")
        End If

        StreamWrtieBuffer = _WeightedCostOfStops.ToXmlValue
        If StreamWrtieBuffer = "" Then
            streamWriter.Write("<WeightedCostOfStops/>")
        Else
            streamWriter.Write("<WeightedCostOfStops>" & StreamWrtieBuffer & "</WeightedCostOfStops>")
        End If


        ' The element order here matches declaration order and the order WriteXml reads in, though
        ' WriteXml finds elements by name and does not depend on their order.
        streamWriter.WriteLine("</StopsAndDelays>")

    End Sub

    ''' <summary>
    ''' One handler covers all fourteen WithEvents fields and passes the original sender up
    ''' unchanged, so a listener can tell which field changed by comparing sender with the property
    ''' values.
    ''' </summary>
    Private Sub OnDataChangedEventHandlerTriggered(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
End Class
End Namespace
