' Holds the stop, delay and cost results of one StopsAndDelays block under a NormalResults parent,
' as fourteen value objects that each take this object as their owner. The constructors either
' build fresh values named after their XML elements, with optional defaults, or build empty values
' shaped by another instance's schemas; Merge pairs that copy constructor with AddChild to carry
' the values across. WriteXml loads the values from matching child nodes, and WriteText streams
' them out as XML-style text. Change events from all fourteen values are passed on through one
' handler as this object's DataChangedEvent, and Dispose releases the values and the parent link.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults
''' <summary>
''' The interface members of IResultsStopsAndDelays are met by the fourteen read-only properties
''' below, each returning its backing field unchanged, so callers get the live value object rather
''' than a copy made by this class.
''' </summary>
Public Class NormalStopsAndDelays
Implements Core.IModelObject
Implements System.IDisposable
Implements IResultsStopsAndDelays

    ''' <summary>
    ''' Raised only from OnChildDataChanged, with the child's sender and arguments passed through
    ''' unchanged, so a listener sees which value changed rather than this object.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by every constructor and cleared to Nothing by Dispose(True), after which Parent and the
    ''' interface Parent both return Nothing.
    ''' </summary>
    Private parentItem As NormalResults
    Public ReadOnly Property Parent() As NormalResults
        Get
            Return parentItem
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same parent through the interface, typed as Core.IModelObject; keeping it
    ''' Private leaves the typed Parent property as the one seen through the class type.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentItem
        End Get
    End Property

    ''' <summary>
    ''' Fixed at construction: either the parent schema's StopsAndDelays child or the clone source's
    ''' schema. WriteText checks it before writing anything.
    ''' </summary>
    Private ReadOnly schemaElement As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return schemaElement
        End Get
    End Property

    ''' <summary>
    ''' Each value field is WithEvents so that the Handles clause on OnChildDataChanged subscribes
    ''' to it; in Visual Basic, assigning a new object moves that subscription and assigning Nothing
    ''' removes it.
    ''' </summary>
    Private WithEvents _MeanCruiseTimePerPCU As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MeanCruiseTimePerPCU() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanCruiseTimePerPCU
        Get
            Return _MeanCruiseTimePerPCU
        End Get
    End Property

    ''' <summary>
    ''' The only MetaString among the values, so it is read with ReadXml and written with
    ''' GetXmlText, where every other value uses LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _SignalledLoS As MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property SignalledLoS() As MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.SignalledLoS
        Get
            Return _SignalledLoS
        End Get
    End Property

    ''' <summary>
    ''' The only VehicleFlowItem among the values; it is created, defaulted, copied and disposed the
    ''' same way as the DoubleField values.
    ''' </summary>
    Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    ''' <summary>
    ''' One of the three NestedMeasureNode values; these three are the ones the defaulting block in
    ''' the second constructor leaves out.
    ''' </summary>
    Private WithEvents _UniformDelay As DataTypes.NestedMeasureNode

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UniformDelay() As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformDelay
        Get
            Return _UniformDelay
        End Get
    End Property

    Private WithEvents _RandomPlusOversatDelay As DataTypes.NestedMeasureNode

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property RandomPlusOversatDelay() As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomPlusOversatDelay
        Get
            Return _RandomPlusOversatDelay
        End Get
    End Property

    Private WithEvents _TotalDelay As DataTypes.NestedMeasureNode

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TotalDelay() As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalDelay
        Get
            Return _TotalDelay
        End Get
    End Property

    Private WithEvents _UnweightedCostOfDelay As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UnweightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfDelay
        Get
            Return _UnweightedCostOfDelay
        End Get
    End Property

    Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    Private WithEvents _MeanStopsPerPCU As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MeanStopsPerPCU() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanStopsPerPCU
        Get
            Return _MeanStopsPerPCU
        End Get
    End Property

    Private WithEvents _UniformStops As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UniformStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformStops
        Get
            Return _UniformStops
        End Get
    End Property

    Private WithEvents _RandomStops As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property RandomStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomStops
        Get
            Return _RandomStops
        End Get
    End Property

    Private WithEvents _TotalStops As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TotalStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalStops
        Get
            Return _TotalStops
        End Get
    End Property

    Private WithEvents _UnweightedCostOfStops As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UnweightedCostOfStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfStops
        Get
            Return _UnweightedCostOfStops
        End Get
    End Property

    Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property WeightedCostOfStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfStops
        Get
            Return _WeightedCostOfStops
        End Get
    End Property
    ''' <summary>
    ''' Delegates with SetDefaults True, so an object built this way always has its defaults
    ''' applied.
    ''' </summary>
    Public Sub New(ByVal parentIn As NormalResults)
        MyClass.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read at once. parentItem and
    ''' schemaElement are assigned before any value is built, so Me already carries its parent and
    ''' schema when each value constructor receives it.
    ''' </summary>
    Public Sub New(ByVal parentIn As NormalResults, ByVal SetDefaults As Boolean)
        parentItem = parentIn
        schemaElement = parentItem.Schema.Children("StopsAndDelays")
        ' Each value is named by a string that matches the element name WriteXml looks up and
        ' WriteText writes, so renaming one means changing all three places.
        _MeanCruiseTimePerPCU = New DataTypes.DoubleField(Me, "MeanCruiseTimePerPCU")
        _SignalledLoS = New MetaString(Me, "SignalledLoS")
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
        ' Defaults go to eleven of the values only. UniformDelay, RandomPlusOversatDelay and
        ' TotalDelay are never passed to InitializeFieldValue, so they keep whatever their constructors
        ' set.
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
    ''' Builds new, empty values from the schemas of itemToClone's values and does not copy their
    ''' contents; Merge relies on AddChild for that. The schema also comes from itemToClone rather
    ''' than from parentIn, so the copy keeps the source's schema even under a different parent.
    ''' </summary>
    Public Sub New(ByVal parentIn As NormalResults, ByVal itemToClone As NormalStopsAndDelays)
        parentItem = parentIn
        schemaElement = itemToClone.Schema
        _MeanCruiseTimePerPCU = New DataTypes.DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema)
        _SignalledLoS = New MetaString(Me, itemToClone._SignalledLoS.Schema)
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
    ''' Becomes True at the end of every Dispose(Boolean) call, whatever the argument.
    ''' </summary>
    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' On the first call with disposing True, each of the fourteen values is disposed and then set
    ''' to Nothing, which also unhooks OnChildDataChanged. After that the property getters return
    ''' Nothing, and AddChild, WriteXml and WriteText would throw NullReferenceException on their
    ''' first value access.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If (Not _IsDisposed) Then
            If disposing Then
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

                ' Drops the parent link last, after every value has been released.
                parentItem = Nothing

            End If
        End If
        ' Assigned outside both If blocks, so even a call with disposing False marks the object
        ' disposed, and any later call skips the release block.
        _IsDisposed = True
    End Sub
    ''' <summary>
    ''' Runs the full release path through Dispose(True), then tells the garbage collector not to
    ''' finalise this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' pParent must be a NormalResults, or DirectCast throws InvalidCastException. The result is a
    ''' new object under pParent with this object's schemas and values, while Me itself is left
    ''' unchanged. For example, merging into a second results object R2 gives an item whose Parent
    ''' is R2 and whose TotalStops holds what CopyFrom carries over from Me's TotalStops.
    ''' </summary>
    Public Function Merge(ByVal pParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentTemp As NormalResults = DirectCast(pParent, NormalResults)

        Dim returnValue As New NormalStopsAndDelays(parentTemp, Me)
        returnValue.AddChild(Me)
        Return returnValue

    End Function
    ''' <summary>
    ''' Overwrites all fourteen values from Source rather than adding anything below this item.
    ''' Source must be a NormalStopsAndDelays, or DirectCast throws InvalidCastException. Any change
    ''' notifications that CopyFrom raises reach listeners through OnChildDataChanged.
    ''' </summary>
    Public Sub AddChild(ByVal Source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Both objects must still be undisposed, since each line reads a value field on this
        ' object and on the source.
        Dim itemToCloneFrom As NormalStopsAndDelays = DirectCast(Source, NormalStopsAndDelays)
        ' The copies run in the same order as the constructors build the values, one CopyFrom per
        ' field, so each value is copied from its counterpart of the same type.
        _MeanCruiseTimePerPCU.CopyFrom(itemToCloneFrom._MeanCruiseTimePerPCU)
        _SignalledLoS.CopyFrom(itemToCloneFrom._SignalledLoS)
        _MeanDelayPerPCU.CopyFrom(itemToCloneFrom._MeanDelayPerPCU)
        _UniformDelay.CopyFrom(itemToCloneFrom._UniformDelay)
        _RandomPlusOversatDelay.CopyFrom(itemToCloneFrom._RandomPlusOversatDelay)
        _TotalDelay.CopyFrom(itemToCloneFrom._TotalDelay)
        _UnweightedCostOfDelay.CopyFrom(itemToCloneFrom._UnweightedCostOfDelay)
        _WeightedCostOfDelay.CopyFrom(itemToCloneFrom._WeightedCostOfDelay)
        _MeanStopsPerPCU.CopyFrom(itemToCloneFrom._MeanStopsPerPCU)
        _UniformStops.CopyFrom(itemToCloneFrom._UniformStops)
        _RandomStops.CopyFrom(itemToCloneFrom._RandomStops)
        _TotalStops.CopyFrom(itemToCloneFrom._TotalStops)
        _UnweightedCostOfStops.CopyFrom(itemToCloneFrom._UnweightedCostOfStops)
        _WeightedCostOfStops.CopyFrom(itemToCloneFrom._WeightedCostOfStops)
    End Sub

    ''' <summary>
    ''' Despite its name, this loads values from parentElement rather than writing to it.
    ''' SelectSingleNode with a bare name matches only a direct child element of that name, and a
    ''' missing element leaves its value as it was. For example, a node holding only a TotalStops
    ''' child updates TotalStops and leaves the other thirteen values untouched.
    ''' </summary>
    Public Sub WriteXml(ByVal parentElement As XmlNode) Implements Core.IModelObject.WriteXml
        Dim node As XmlNode
        node = parentElement.SelectSingleNode("MeanCruiseTimePerPCU")
        If Not (node Is Nothing) Then
            _MeanCruiseTimePerPCU.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("SignalledLoS")
        If Not (node Is Nothing) Then
            ' SignalledLoS is read through ReadXml, matching the GetXmlText call WriteText uses
            ' for it.
            _SignalledLoS.ReadXml(node)
        End If
        node = parentElement.SelectSingleNode("MeanDelayPerPCU")
        If Not (node Is Nothing) Then
            _MeanDelayPerPCU.LoadFromXml(node)
        End If
        ' The three delay measures load through the same LoadFromXml call as the simple fields, so
        ' their node layout is left to NestedMeasureNode.
        node = parentElement.SelectSingleNode("UniformDelay")
        If Not (node Is Nothing) Then
            _UniformDelay.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("RandomPlusOversatDelay")
        If Not (node Is Nothing) Then
            _RandomPlusOversatDelay.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("TotalDelay")
        If Not (node Is Nothing) Then
            _TotalDelay.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("UnweightedCostOfDelay")
        If Not (node Is Nothing) Then
            _UnweightedCostOfDelay.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("WeightedCostOfDelay")
        If Not (node Is Nothing) Then
            _WeightedCostOfDelay.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("MeanStopsPerPCU")
        If Not (node Is Nothing) Then
            _MeanStopsPerPCU.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("UniformStops")
        If Not (node Is Nothing) Then
            _UniformStops.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("RandomStops")
        If Not (node Is Nothing) Then
            _RandomStops.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("TotalStops")
        If Not (node Is Nothing) Then
            _TotalStops.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("UnweightedCostOfStops")
        If Not (node Is Nothing) Then
            _UnweightedCostOfStops.LoadFromXml(node)
        End If
        node = parentElement.SelectSingleNode("WeightedCostOfStops")
        If Not (node Is Nothing) Then
            _WeightedCostOfStops.LoadFromXml(node)
        End If
    End Sub

    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' If PermittedTrafficChecker rejects this schema, nothing at all is written, not even the
        ' StopsAndDelays tags.
        If Not (PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement)) Then Exit Sub
        ' The opening and closing tags end with a line break, while the fourteen value elements
        ' are written back to back on one line between them.
        streamWriter.WriteLine("<StopsAndDelays>")
        Dim valueString As String
        ' An empty value string becomes a self-closing tag, and any other string is placed between
        ' tags as returned. For example, a TotalStops value of "12.5" gives
        ' <TotalStops>12.5</TotalStops>, and an empty one gives <TotalStops/>.
        valueString = _MeanCruiseTimePerPCU.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<MeanCruiseTimePerPCU/>")
        Else
            streamWriter.Write("<MeanCruiseTimePerPCU>" + valueString + "</MeanCruiseTimePerPCU>")
        End If
        ' SignalledLoS is the one value whose text comes from GetXmlText rather than ToXmlValue.
        valueString = _SignalledLoS.GetXmlText
        If (valueString = "") Then
            streamWriter.Write("<SignalledLoS/>")
        Else
            streamWriter.Write("<SignalledLoS>" + valueString + "</SignalledLoS>")
        End If
        valueString = _MeanDelayPerPCU.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<MeanDelayPerPCU/>")
        Else
            streamWriter.Write("<MeanDelayPerPCU>" + valueString + "</MeanDelayPerPCU>")
        End If
        ' The nested delay measures are written as a single value string from ToXmlValue, the same
        ' as the plain fields.
        valueString = _UniformDelay.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<UniformDelay/>")
        Else
            streamWriter.Write("<UniformDelay>" + valueString + "</UniformDelay>")
        End If
        valueString = _RandomPlusOversatDelay.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<RandomPlusOversatDelay/>")
        Else
            streamWriter.Write("<RandomPlusOversatDelay>" + valueString + "</RandomPlusOversatDelay>")
        End If
        valueString = _TotalDelay.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<TotalDelay/>")
        Else
            streamWriter.Write("<TotalDelay>" + valueString + "</TotalDelay>")
        End If
        valueString = _UnweightedCostOfDelay.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<UnweightedCostOfDelay/>")
        Else
            streamWriter.Write("<UnweightedCostOfDelay>" + valueString + "</UnweightedCostOfDelay>")
        End If
        valueString = _WeightedCostOfDelay.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<WeightedCostOfDelay/>")
        Else
            streamWriter.Write("<WeightedCostOfDelay>" + valueString + "</WeightedCostOfDelay>")
        End If
        valueString = _MeanStopsPerPCU.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<MeanStopsPerPCU/>")
        Else
            streamWriter.Write("<MeanStopsPerPCU>" + valueString + "</MeanStopsPerPCU>")
        End If
        valueString = _UniformStops.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<UniformStops/>")
        Else
            streamWriter.Write("<UniformStops>" + valueString + "</UniformStops>")
        End If
        valueString = _RandomStops.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<RandomStops/>")
        Else
            streamWriter.Write("<RandomStops>" + valueString + "</RandomStops>")
        End If
        valueString = _TotalStops.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<TotalStops/>")
        Else
            streamWriter.Write("<TotalStops>" + valueString + "</TotalStops>")
        End If
        valueString = _UnweightedCostOfStops.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<UnweightedCostOfStops/>")
        Else
            streamWriter.Write("<UnweightedCostOfStops>" + valueString + "</UnweightedCostOfStops>")
        End If
        valueString = _WeightedCostOfStops.ToXmlValue
        If (valueString = "") Then
            streamWriter.Write("<WeightedCostOfStops/>")
        Else
            streamWriter.Write("<WeightedCostOfStops>" + valueString + "</WeightedCostOfStops>")
        End If
        ' Element order here follows the field order, but WriteXml finds each element by name, so
        ' the order is not needed for reading back.
        streamWriter.WriteLine("</StopsAndDelays>")
    End Sub

    ''' <summary>
    ''' The Handles list names all fourteen value fields, so every value change reaches
    ''' DataChangedEvent. A new value needs a WithEvents field, an entry here, and matching lines in
    ''' both constructors, AddChild, WriteXml, WriteText and Dispose.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
