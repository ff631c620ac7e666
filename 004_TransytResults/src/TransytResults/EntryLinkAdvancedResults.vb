' Holds sixteen advanced result values (penalties, warm-up and convergence flags and measures,
' queue figures, TxC with its validity flag, PCU factor and performance indices) as typed data
' items beneath an EntryLinkResults parent. WriteXml loads the values from the child elements of
' an XmlNode, and WriteText writes them out as an <Advanced> block. AddChild copies values between
' instances, and Merge uses it after building a clone that shares the source's schema objects.
' Each item's change event is re-raised through this object's own DataChangedEvent. Dispose
' releases every item and the parent reference, leaving the fields Nothing.
Option Explicit On 

Imports System.Xml
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel
Imports TRANSYTDataModel


Namespace TransytResults
    ''' <summary>
    ''' Each interface property below returns its private field directly, so callers get the live
    ''' item object rather than a snapshot; the pattern is the same for all sixteen.
    ''' </summary>
    Public Class EntryLinkAdvancedResults
        Implements IDisposable
        Implements IModelObject
        Implements TRANSYTData.IResultsAdvanced

        ''' <summary>
        ''' Raised only by ChildDataChanged, with the changed item as sender, so a handler learns
        ''' which of the sixteen fields changed rather than just that this object changed.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


        ''' <summary>
        ''' Set by every constructor and cleared in Dispose. The first full constructor reads its
        ''' Schema immediately, so parentIn must not be Nothing there.
        ''' </summary>
        Private _Parent As EntryLinkResults
        Public ReadOnly Property Parent() As EntryLinkResults
            Get
                Return _Parent
            End Get
        End Property
        ''' <summary>
        ''' The private explicit implementation lets IHierarchyNode callers see the parent as
        ''' IModelObject, while the public Parent keeps the EntryLinkResults type; both read the
        ''' same field.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly, so it is fixed at construction. It is either the parent's "Advanced" child
        ''' schema or, in the cloning constructor, the source object's schema. WriteText checks it
        ''' before emitting anything.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property


        ''' <summary>
        ''' WithEvents binds ChildDataChanged to whatever object the field currently holds, and
        ''' setting it to Nothing in Dispose unhooks it; every field below works the same way.
        ''' </summary>
        Private WithEvents _DegreeOfSaturationPenalty As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturationPenalty As DoubleField Implements TRANSYTData.IResultsAdvanced.DegreeOfSaturationPenalty
            Get
                Return _DegreeOfSaturationPenalty
            End Get
        End Property
        Private WithEvents _PedGapAcceptingPenalty As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property PedGapAcceptingPenalty As DoubleField Implements TRANSYTData.IResultsAdvanced.PedGapAcceptingPenalty
            Get
                Return _PedGapAcceptingPenalty
            End Get
        End Property
        ''' <summary>
        ''' Boolean items are read with ReadXml and written with WriteXml, while the DoubleField and
        ''' ScalarNode items use LoadFromXml and ToXmlValue; keep each type paired with its own
        ''' methods when adding fields.
        ''' </summary>
        Private WithEvents _WarmedUp As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property WarmedUp As BoolDataItem Implements TRANSYTData.IResultsAdvanced.WarmedUp
            Get
                Return _WarmedUp
            End Get
        End Property
        Private WithEvents _WarmedUpError As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property WarmedUpError As DoubleField Implements TRANSYTData.IResultsAdvanced.WarmedUpError
            Get
                Return _WarmedUpError
            End Get
        End Property
        Private WithEvents _Converged As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property Converged As BoolDataItem Implements TRANSYTData.IResultsAdvanced.Converged
            Get
                Return _Converged
            End Get
        End Property
        Private WithEvents _ConvergenceMeasure As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property ConvergenceMeasure As DoubleField Implements TRANSYTData.IResultsAdvanced.ConvergenceMeasure
            Get
                Return _ConvergenceMeasure
            End Get
        End Property
        Private WithEvents _MeanMaxQueueEoTS As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueueEoTS As ScalarNode Implements TRANSYTData.IResultsAdvanced.MeanMaxQueueEoTS
            Get
                Return _MeanMaxQueueEoTS
            End Get
        End Property
        Private WithEvents _MaxEndOfGreenQueueEoTS As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfGreenQueueEoTS As ScalarNode Implements TRANSYTData.IResultsAdvanced.MaxEndOfGreenQueueEoTS
            Get
                Return _MaxEndOfGreenQueueEoTS
            End Get
        End Property
        Private WithEvents _MaxEndOfRedQueueEoTS As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfRedQueueEoTS As ScalarNode Implements TRANSYTData.IResultsAdvanced.MaxEndOfRedQueueEoTS
            Get
                Return _MaxEndOfRedQueueEoTS
            End Get
        End Property
        ''' <summary>
        ''' This is the only IntNode item. WriteText serializes it with SaveToXml, and WriteXml
        ''' loads it with LoadFromXml.
        ''' </summary>
        Private WithEvents _TxC As IntNode
        <CollectionItem(True, False)>
        Public ReadOnly Property TxC As IntNode Implements TRANSYTData.IResultsAdvanced.TxC
            Get
                Return _TxC
            End Get
        End Property
        Private WithEvents _TxCValid As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property TxCValid As BoolDataItem Implements TRANSYTData.IResultsAdvanced.TxCValid
            Get
                Return _TxCValid
            End Get
        End Property
        Private WithEvents _PCUFactor As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property PCUFactor As DoubleField Implements TRANSYTData.IResultsAdvanced.PCUFactor
            Get
                Return _PCUFactor
            End Get
        End Property
        Private WithEvents _CostOfPenalties As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property CostOfPenalties As DoubleField Implements TRANSYTData.IResultsAdvanced.CostOfPenalties
            Get
                Return _CostOfPenalties
            End Get
        End Property
        Private WithEvents _ControllerStreamPenalties As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property ControllerStreamPenalties As DoubleField Implements TRANSYTData.IResultsAdvanced.ControllerStreamPenalties
            Get
                Return _ControllerStreamPenalties
            End Get
        End Property
        Private WithEvents _UnweightedPerformanceIndex As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedPerformanceIndex As DoubleField Implements TRANSYTData.IResultsAdvanced.UnweightedPerformanceIndex
            Get
                Return _UnweightedPerformanceIndex
            End Get
        End Property
        Private WithEvents _PerformanceIndex As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property PerformanceIndex As DoubleField Implements TRANSYTData.IResultsAdvanced.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property


        ''' <summary>
        ''' Convenience overload that always asks for defaults to be applied.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Builds all sixteen items against Me and then, if SetDefaults is True, gives each its
        ''' initial value through the shared utility. With False, each item keeps whatever state its
        ''' own constructor left.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults, ByVal SetDefaults As Boolean)
            _Parent = parentIn

            ' Assigned before any item is created from Me. If parentIn is Nothing, a
            ' NullReferenceException is thrown here.
            _Schema = _Parent.Schema.Children("Advanced")

            ' The name strings here must match the element names that WriteXml looks up and
            ' WriteText emits, so renaming an item means changing all three places.
            _DegreeOfSaturationPenalty = New DoubleField(Me, "DegreeOfSaturationPenalty")
            _PedGapAcceptingPenalty = New DoubleField(Me, "PedGapAcceptingPenalty")
            _WarmedUp = New BoolDataItem(Me, "WarmedUp")
            _WarmedUpError = New DoubleField(Me, "WarmedUpError")
            _Converged = New BoolDataItem(Me, "Converged")
            _ConvergenceMeasure = New DoubleField(Me, "ConvergenceMeasure")
            _MeanMaxQueueEoTS = New ScalarNode(Me, "MeanMaxQueueEoTS")
            _MaxEndOfGreenQueueEoTS = New ScalarNode(Me, "MaxEndOfGreenQueueEoTS")
            _MaxEndOfRedQueueEoTS = New ScalarNode(Me, "MaxEndOfRedQueueEoTS")
            _TxC = New IntNode(Me, "TxC")
            _TxCValid = New BoolDataItem(Me, "TxCValid")
            _PCUFactor = New DoubleField(Me, "PCUFactor")
            _CostOfPenalties = New DoubleField(Me, "CostOfPenalties")
            _ControllerStreamPenalties = New DoubleField(Me, "ControllerStreamPenalties")
            _UnweightedPerformanceIndex = New DoubleField(Me, "UnweightedPerformanceIndex")
            _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

            ' Each item is initialized by its own call. A field added to the class needs a line
            ' here as well, or it keeps its construction-time state even when defaults are
            ' requested.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturationPenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedGapAcceptingPenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_WarmedUp)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_WarmedUpError)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Converged)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConvergenceMeasure)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TxC)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TxCValid)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CostOfPenalties)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStreamPenalties)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedPerformanceIndex)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)

            End If
        End Sub
        ''' <summary>
        ''' Cloning constructor: it reuses each source item's schema object instead of looking names
        ''' up, and sets neither values nor defaults. Merge calls AddChild straight after this to
        ''' copy the values across.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults, ByVal itemToClone As EntryLinkAdvancedResults)
            _Parent = parentIn
            ' Taken from the source, not from parentIn, so the clone keeps the source's schema
            ' even if parentIn's "Advanced" schema is a different object.
            _Schema = itemToClone.Schema

            _DegreeOfSaturationPenalty = New DoubleField(Me, itemToClone._DegreeOfSaturationPenalty.Schema)
            _PedGapAcceptingPenalty = New DoubleField(Me, itemToClone._PedGapAcceptingPenalty.Schema)
            _WarmedUp = New BoolDataItem(Me, itemToClone._WarmedUp.Schema)
            _WarmedUpError = New DoubleField(Me, itemToClone._WarmedUpError.Schema)
            _Converged = New BoolDataItem(Me, itemToClone._Converged.Schema)
            _ConvergenceMeasure = New DoubleField(Me, itemToClone._ConvergenceMeasure.Schema)
            _MeanMaxQueueEoTS = New ScalarNode(Me, itemToClone._MeanMaxQueueEoTS.Schema)
            _MaxEndOfGreenQueueEoTS = New ScalarNode(Me, itemToClone._MaxEndOfGreenQueueEoTS.Schema)
            _MaxEndOfRedQueueEoTS = New ScalarNode(Me, itemToClone._MaxEndOfRedQueueEoTS.Schema)
            _TxC = New IntNode(Me, itemToClone._TxC.Schema)
            _TxCValid = New BoolDataItem(Me, itemToClone._TxCValid.Schema)
            _PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
            _CostOfPenalties = New DoubleField(Me, itemToClone._CostOfPenalties.Schema)
            _ControllerStreamPenalties = New DoubleField(Me, itemToClone._ControllerStreamPenalties.Schema)
            _UnweightedPerformanceIndex = New DoubleField(Me, itemToClone._UnweightedPerformanceIndex.Schema)
            _PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)

        End Sub

        ''' <summary>
        ''' Becomes True on every pass through Dispose(Boolean), including the bDisposing False path
        ''' that releases nothing.
        ''' </summary>
        Private _IsDisposed As Boolean = False
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Because of the _IsDisposed guard, a second call disposes nothing again. Items are
        ''' disposed and cleared only when bDisposing is True; with False, only the flag changes.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)
            If Not _IsDisposed Then
                If bDisposing Then
                    _DegreeOfSaturationPenalty.Dispose()
                    _DegreeOfSaturationPenalty = Nothing
                    _PedGapAcceptingPenalty.Dispose()
                    _PedGapAcceptingPenalty = Nothing
                    _WarmedUp.Dispose()
                    _WarmedUp = Nothing
                    _WarmedUpError.Dispose()
                    _WarmedUpError = Nothing
                    _Converged.Dispose()
                    _Converged = Nothing
                    _ConvergenceMeasure.Dispose()
                    _ConvergenceMeasure = Nothing
                    _MeanMaxQueueEoTS.Dispose()
                    _MeanMaxQueueEoTS = Nothing
                    _MaxEndOfGreenQueueEoTS.Dispose()
                    _MaxEndOfGreenQueueEoTS = Nothing
                    _MaxEndOfRedQueueEoTS.Dispose()
                    _MaxEndOfRedQueueEoTS = Nothing
                    _TxC.Dispose()
                    _TxC = Nothing
                    _TxCValid.Dispose()
                    _TxCValid = Nothing
                    _PCUFactor.Dispose()
                    _PCUFactor = Nothing
                    _CostOfPenalties.Dispose()
                    _CostOfPenalties = Nothing
                    _ControllerStreamPenalties.Dispose()
                    _ControllerStreamPenalties = Nothing
                    _UnweightedPerformanceIndex.Dispose()
                    _UnweightedPerformanceIndex = Nothing
                    _PerformanceIndex.Dispose()
                    _PerformanceIndex = Nothing
                    ' After this line, any member that touches an item field or Parent finds
                    ' Nothing. For example, AddChild or WriteText on a disposed object would throw
                    ' NullReferenceException.
                    _Parent = Nothing

                End If

            End If
            _IsDisposed = True
        End Sub
        ''' <summary>
        ''' Disposes the managed items through the shared routine, then tells the garbage collector
        ''' that no finalizer run is needed for this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a new copy attached to parentIn. This object is not changed. DirectCast throws
        ''' InvalidCastException if parentIn is not a EntryLinkResults.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' Step one: a new object under parentIn that shares this object's schemas but holds no
            ' values yet.
            Dim Result As New EntryLinkAdvancedResults(DirectCast(parentIn, EntryLinkResults), Me)
            ' Step two: Me is passed as the copy source, not as a new child, so the result ends up
            ' with this object's sixteen values while this object stays unchanged.
            Result.AddChild(Me)
            Return Result
        End Function
        Public Sub AddChild(ByVal itemToCloneIn As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Despite its name, this method copies all sixteen values from another
            ' EntryLinkAdvancedResults rather than adding a child. Any other node type throws
            ' InvalidCastException.
            Dim itemToClone As EntryLinkAdvancedResults = DirectCast(itemToCloneIn, EntryLinkAdvancedResults)

            ' Each item copies from the same-named item of the source; the sixteen copies are
            ' independent of each other, so their order carries no dependency.
            _DegreeOfSaturationPenalty.CopyFrom(itemToClone._DegreeOfSaturationPenalty)
            _PedGapAcceptingPenalty.CopyFrom(itemToClone._PedGapAcceptingPenalty)
            _WarmedUp.CopyFrom(itemToClone._WarmedUp)
            _WarmedUpError.CopyFrom(itemToClone._WarmedUpError)
            _Converged.CopyFrom(itemToClone._Converged)
            _ConvergenceMeasure.CopyFrom(itemToClone._ConvergenceMeasure)
            _MeanMaxQueueEoTS.CopyFrom(itemToClone._MeanMaxQueueEoTS)
            _MaxEndOfGreenQueueEoTS.CopyFrom(itemToClone._MaxEndOfGreenQueueEoTS)
            _MaxEndOfRedQueueEoTS.CopyFrom(itemToClone._MaxEndOfRedQueueEoTS)
            _TxC.CopyFrom(itemToClone._TxC)
            _TxCValid.CopyFrom(itemToClone._TxCValid)
            _PCUFactor.CopyFrom(itemToClone._PCUFactor)
            _CostOfPenalties.CopyFrom(itemToClone._CostOfPenalties)
            _ControllerStreamPenalties.CopyFrom(itemToClone._ControllerStreamPenalties)
            _UnweightedPerformanceIndex.CopyFrom(itemToClone._UnweightedPerformanceIndex)
            _PerformanceIndex.CopyFrom(itemToClone._PerformanceIndex)

        End Sub

        ''' <summary>
        ''' Reads rather than writes: for each item, it looks up the element of the same name under
        ''' node and loads that item from it. A missing element leaves the item's current value
        ''' unchanged, so a node with none of these elements changes nothing, and element order in
        ''' the XML is irrelevant.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            Dim thisNode As XmlNode

            ' A bare name in SelectSingleNode matches only direct child elements of node; if the
            ' name appears more than once, only the first match is loaded.
            thisNode = node.SelectSingleNode("DegreeOfSaturationPenalty")
            If Not thisNode Is Nothing Then
                _DegreeOfSaturationPenalty.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("PedGapAcceptingPenalty")
            If Not thisNode Is Nothing Then
                _PedGapAcceptingPenalty.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("WarmedUp")
            If Not thisNode Is Nothing Then
                ' BoolDataItem loads through ReadXml, unlike the numeric items above and below,
                ' which use LoadFromXml.
                _WarmedUp.ReadXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("WarmedUpError")
            If Not thisNode Is Nothing Then
                _WarmedUpError.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("Converged")
            If Not thisNode Is Nothing Then
                _Converged.ReadXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("ConvergenceMeasure")
            If Not thisNode Is Nothing Then
                _ConvergenceMeasure.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("MeanMaxQueueEoTS")
            If Not thisNode Is Nothing Then
                _MeanMaxQueueEoTS.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("MaxEndOfGreenQueueEoTS")
            If Not thisNode Is Nothing Then
                _MaxEndOfGreenQueueEoTS.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("MaxEndOfRedQueueEoTS")
            If Not thisNode Is Nothing Then
                _MaxEndOfRedQueueEoTS.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("TxC")
            If Not thisNode Is Nothing Then
                _TxC.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("TxCValid")
            If Not thisNode Is Nothing Then
                _TxCValid.ReadXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("PCUFactor")
            If Not thisNode Is Nothing Then
                _PCUFactor.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("CostOfPenalties")
            If Not thisNode Is Nothing Then
                _CostOfPenalties.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("ControllerStreamPenalties")
            If Not thisNode Is Nothing Then
                _ControllerStreamPenalties.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("UnweightedPerformanceIndex")
            If Not thisNode Is Nothing Then
                _UnweightedPerformanceIndex.LoadFromXml(thisNode)
            End If

            thisNode = node.SelectSingleNode("PerformanceIndex")
            If Not thisNode Is Nothing Then
                _PerformanceIndex.LoadFromXml(thisNode)
            End If

        End Sub
        ''' <summary>
        ''' Writes the block by hand instead of building an XmlNode. When the schema is not
        ''' permitted, it returns before writing anything, so not even an empty &lt;Advanced&gt;
        ''' wrapper appears.
        ''' </summary>
        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub

            ' The opening and closing tags use WriteLine, but the sixteen child elements use
            ' Write, so all of them land on a single line between the two tags.
            writer.WriteLine("<Advanced>")

            Dim thisValue As String
            thisValue = _DegreeOfSaturationPenalty.ToXmlValue()
            ' An empty value gives a self-closing tag; for example, "" writes
            ' <DegreeOfSaturationPenalty/>, while "0.5" writes
            ' <DegreeOfSaturationPenalty>0.5</DegreeOfSaturationPenalty>. Every item below follows
            ' the same rule.
            If thisValue = "" Then
                writer.Write("<DegreeOfSaturationPenalty/>")
            Else
                writer.Write("<DegreeOfSaturationPenalty>" & thisValue & "</DegreeOfSaturationPenalty>")
            End If

            thisValue = _PedGapAcceptingPenalty.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<PedGapAcceptingPenalty/>")
            Else
                writer.Write("<PedGapAcceptingPenalty>" & thisValue & "</PedGapAcceptingPenalty>")
            End If

            thisValue = _WarmedUp.WriteXml()
            If thisValue = "" Then
                writer.Write("<WarmedUp/>")
            Else
                writer.Write("<WarmedUp>" & thisValue & "</WarmedUp>")
            End If

            thisValue = _WarmedUpError.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<WarmedUpError/>")
            Else
                writer.Write("<WarmedUpError>" & thisValue & "</WarmedUpError>")
            End If

            thisValue = _Converged.WriteXml()
            If thisValue = "" Then
                writer.Write("<Converged/>")
            Else
                writer.Write("<Converged>" & thisValue & "</Converged>")
            End If

            thisValue = _ConvergenceMeasure.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<ConvergenceMeasure/>")
            Else
                writer.Write("<ConvergenceMeasure>" & thisValue & "</ConvergenceMeasure>")
            End If

            thisValue = _MeanMaxQueueEoTS.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<MeanMaxQueueEoTS/>")
            Else
                writer.Write("<MeanMaxQueueEoTS>" & thisValue & "</MeanMaxQueueEoTS>")
            End If

            thisValue = _MaxEndOfGreenQueueEoTS.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<MaxEndOfGreenQueueEoTS/>")
            Else
                writer.Write("<MaxEndOfGreenQueueEoTS>" & thisValue & "</MaxEndOfGreenQueueEoTS>")
            End If

            thisValue = _MaxEndOfRedQueueEoTS.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<MaxEndOfRedQueueEoTS/>")
            Else
                writer.Write("<MaxEndOfRedQueueEoTS>" & thisValue & "</MaxEndOfRedQueueEoTS>")
            End If

            ' IntNode produces its text with SaveToXml; the choice between an empty tag and a
            ' filled one is otherwise the same as for the other items.
            thisValue = _TxC.SaveToXml()
            If thisValue = "" Then
                writer.Write("<TxC/>")
            Else
                writer.Write("<TxC>" & thisValue & "</TxC>")
            End If

            thisValue = _TxCValid.WriteXml()
            If thisValue = "" Then
                writer.Write("<TxCValid/>")
            Else
                writer.Write("<TxCValid>" & thisValue & "</TxCValid>")
            End If

            thisValue = _PCUFactor.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<PCUFactor/>")
            Else
                writer.Write("<PCUFactor>" & thisValue & "</PCUFactor>")
            End If

            thisValue = _CostOfPenalties.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<CostOfPenalties/>")
            Else
                writer.Write("<CostOfPenalties>" & thisValue & "</CostOfPenalties>")
            End If

            thisValue = _ControllerStreamPenalties.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<ControllerStreamPenalties/>")
            Else
                writer.Write("<ControllerStreamPenalties>" & thisValue & "</ControllerStreamPenalties>")
            End If

            thisValue = _UnweightedPerformanceIndex.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<UnweightedPerformanceIndex/>")
            Else
                writer.Write("<UnweightedPerformanceIndex>" & thisValue & "</UnweightedPerformanceIndex>")
            End If

            thisValue = _PerformanceIndex.ToXmlValue()
            If thisValue = "" Then
                writer.Write("<PerformanceIndex/>")
            Else
                writer.Write("<PerformanceIndex>" & thisValue & "</PerformanceIndex>")
            End If

            ' The closing tag follows the last child element directly on the same line, because no
            ' line break was written after it.
            writer.WriteLine("</Advanced>")

        End Sub

        ''' <summary>
        ''' A single Handles clause routes all sixteen items' change events here. The original
        ''' sender and arguments are passed on unchanged, so listeners above see the item that
        ''' changed, not this object.
        ''' </summary>
        Private Sub ChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent, _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent, _MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent, _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent, _ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
