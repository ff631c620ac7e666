' Holds one set of flow and signal results as seventeen typed child items, and moves them between
' XML, text output and other instances of the same class. The constructors build every child
' against this object. They do it either by name under the parent's "FlowsAndSignals" schema or
' from another instance's child schemas, and the name form can also pass each child to an
' initialisation helper. Values arrive from an XML node through WriteXml or from another instance
' through AddChild, which Merge uses to make a copy under a new parent. WriteText emits the same
' element names back out, ChildChanged relays every child's change event upward, and Dispose
' releases all children.
Imports System.Xml
Imports Core
Namespace TRANSYTDataModel.TRANSYTData
    Public Class CollectionResultsFlowsAndSignals
        Implements IModelObject
        Implements IDisposable
        Implements IResultsFlowsAndSignals

#Region "Properties"

#Region "Member Variables"
        ''' <summary>
        ''' Raised only from ChildChanged in this class. It passes on the child node and its
        ''' arguments unchanged, so handlers see which child changed rather than this collection.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region "Ownership"
        Private _parent As CollectionResults
        Public ReadOnly Property Parent() As CollectionResults
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Private implementation of IHierarchyNode.Parent. It returns the same object as Parent,
        ''' typed as IModelObject for code that walks the hierarchy through the interface.
        ''' </summary>
        Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly, so it is fixed at construction. The name constructor looks it up under the
        ''' parent's schema, and the clone constructor takes it from the source item.
        ''' </summary>
        Private ReadOnly _schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property
#End Region

#Region "Data Store"
        ''' <summary>
        ''' Each result below is a child node held WithEvents so that ChildChanged can subscribe to
        ''' it. The properties are read-only, so callers change a result through the node it returns
        ''' rather than by replacing it. A new result must be added in both field-building
        ''' constructors and in Dispose, AddChild, WriteXml, WriteText and the Handles list of
        ''' ChildChanged.
        ''' </summary>
        Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
            Get
                Return _CalculatedFlowEnteringLTS
            End Get
        End Property

        Private WithEvents _CalculatedFlowOutOfLTS As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedFlowOutOfLTS() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
            Get
                Return _CalculatedFlowOutOfLTS
            End Get
        End Property

        Private WithEvents _FlowDiscrepancy As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FlowDiscrepancy() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.FlowDiscrepancy
            Get
                Return _FlowDiscrepancy
            End Get
        End Property

        ''' <summary>
        ''' A BoolDataItem rather than a numeric node, so it is read with ReadXml and written with
        ''' WriteXml instead of LoadFromXml and ToXmlValue.
        ''' </summary>
        Private WithEvents _AdjustedFlowWarning As DataTypes.BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property AdjustedFlowWarning() As DataTypes.BoolDataItem Implements IResultsFlowsAndSignals.AdjustedFlowWarning
            Get
                Return _AdjustedFlowWarning
            End Get
        End Property

        Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedSatFlow
            Get
                Return _CalculatedSatFlow
            End Get
        End Property

        Private WithEvents _CalculatedCapacity As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedCapacity() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedCapacity
            Get
                Return _CalculatedCapacity
            End Get
        End Property

        Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements IResultsFlowsAndSignals.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property

        Private WithEvents _DOSThresholdExceeded As DataTypes.BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property DOSThresholdExceeded() As DataTypes.BoolDataItem Implements IResultsFlowsAndSignals.DOSThresholdExceeded
            Get
                Return _DOSThresholdExceeded
            End Get
        End Property

        Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements IResultsFlowsAndSignals.PracticalReserveCapacity
            Get
                Return _PracticalReserveCapacity
            End Get
        End Property

        Private WithEvents _MeanModulusOfError As DataTypes.DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanModulusOfError() As DataTypes.DoubleField Implements IResultsFlowsAndSignals.MeanModulusOfError
            Get
                Return _MeanModulusOfError
            End Get
        End Property

        ''' <summary>
        ''' FlowOnRed is a ScalarNode while the other flow results are FlowPcuNode, so its loading,
        ''' copying and text form go through ScalarNode's own methods.
        ''' </summary>
        Private WithEvents _FlowOnRed As DataTypes.ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FlowOnRed() As DataTypes.ScalarNode Implements IResultsFlowsAndSignals.FlowOnRed
            Get
                Return _FlowOnRed
            End Get
        End Property

        Private WithEvents _FlowDuringGreen As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringGreen() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGreen
            Get
                Return _FlowDuringGreen
            End Get
        End Property

        Private WithEvents _FlowDuringAfterGreen As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringAfterGreen() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringAfterGreen
            Get
                Return _FlowDuringAfterGreen
            End Get
        End Property

        Private WithEvents _FlowDuringGapAccepting As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringGapAccepting() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGapAccepting
            Get
                Return _FlowDuringGapAccepting
            End Get
        End Property

        Private WithEvents _FlowDuringBeforeGreen As DataTypes.FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringBeforeGreen() As DataTypes.FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringBeforeGreen
            Get
                Return _FlowDuringBeforeGreen
            End Get
        End Property

        Private WithEvents _ActualGreen As DataTypes.DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements IResultsFlowsAndSignals.ActualGreen
            Get
                Return _ActualGreen
            End Get
        End Property

        Private WithEvents _EffectiveGreen As DataTypes.DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property EffectiveGreen() As DataTypes.DoubleField Implements IResultsFlowsAndSignals.EffectiveGreen
            Get
                Return _EffectiveGreen
            End Get
        End Property

#End Region

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Overload that always asks for default initialisation of every child.
        ''' </summary>
        Public Sub New(parentIn As CollectionResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Builds every child by name against this object. When SetDefaults is True, it then passes
        ''' each child to the shared InitializeFieldValue helper, in the same order the children
        ''' were created.
        ''' </summary>
        Public Sub New(parentIn As CollectionResults, SetDefaults As Boolean)

            _parent = parentIn
            ' Reads the parent's schema, so parentIn must not be Nothing. Otherwise a
            ' NullReferenceException is thrown here, before any child exists.
            _schema = _parent.Schema.Children("FlowsAndSignals")

            ' The name given to each child is the same string used as its element name in WriteXml
            ' and WriteText, so keep all three in step when renaming.
            _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
            _CalculatedFlowOutOfLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowOutOfLTS")
            _FlowDiscrepancy = New DataTypes.FlowPcuNode(Me, "FlowDiscrepancy")
            _AdjustedFlowWarning = New DataTypes.BoolDataItem(Me, "AdjustedFlowWarning")
            _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
            _CalculatedCapacity = New DataTypes.FlowPcuNode(Me, "CalculatedCapacity")
            _DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
            _DOSThresholdExceeded = New DataTypes.BoolDataItem(Me, "DOSThresholdExceeded")
            _PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")
            _MeanModulusOfError = New DataTypes.DoubleField(Me, "MeanModulusOfError")
            _FlowOnRed = New DataTypes.ScalarNode(Me, "FlowOnRed")
            _FlowDuringGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringGreen")
            _FlowDuringAfterGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringAfterGreen")
            _FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, "FlowDuringGapAccepting")
            _FlowDuringBeforeGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringBeforeGreen")
            _ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
            _EffectiveGreen = New DataTypes.DoubleField(Me, "EffectiveGreen")

            ' With False the children are left as their constructors made them, so real values
            ' have to come afterwards from WriteXml or AddChild.
            If SetDefaults = True Then
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowOutOfLTS)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDiscrepancy)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdjustedFlowWarning)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThresholdExceeded)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanModulusOfError)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowOnRed)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGreen)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringAfterGreen)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringBeforeGreen)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveGreen)

            End If
        End Sub

        ''' <summary>
        ''' Builds fresh children from the source's child schemas but copies no values and does not
        ''' initialise them; Merge fills them with AddChild straight afterwards. itemToClone must
        ''' not be disposed, because its child fields are Nothing after Dispose and reading their
        ''' Schema would throw.
        ''' </summary>
        Public Sub New(parentIn As CollectionResults, itemToClone As CollectionResultsFlowsAndSignals)

            _parent = parentIn
            ' The schema comes from the source rather than from parentIn, so the new parent's
            ' schema is not consulted.
            _schema = itemToClone.Schema

            _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
            _CalculatedFlowOutOfLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
            _FlowDiscrepancy = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)
            _AdjustedFlowWarning = New DataTypes.BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)
            _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
            _CalculatedCapacity = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
            _DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            _DOSThresholdExceeded = New DataTypes.BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)
            _PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
            _MeanModulusOfError = New DataTypes.DoubleField(Me, itemToClone._MeanModulusOfError.Schema)
            _FlowOnRed = New DataTypes.ScalarNode(Me, itemToClone._FlowOnRed.Schema)
            _FlowDuringGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)
            _FlowDuringAfterGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)
            _FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
            _FlowDuringBeforeGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)
            _ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
            _EffectiveGreen = New DataTypes.DoubleField(Me, itemToClone._EffectiveGreen.Schema)

        End Sub

#End Region

#Region "Dispose"
        Private _disposed As Boolean
        ''' <summary>
        ''' True once Dispose has run, whatever argument it was given.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Guarded by _disposed, so a second call does nothing. Children are released only when
        ''' disposing is True, which is the path Dispose() takes.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If (Not _disposed) Then
                If disposing Then

                    _CalculatedFlowEnteringLTS.Dispose()
                    ' Assigning Nothing to a WithEvents field also detaches ChildChanged from the
                    ' old child, so a disposed child's events no longer reach this object.
                    _CalculatedFlowEnteringLTS = Nothing
                    _CalculatedFlowOutOfLTS.Dispose()
                    _CalculatedFlowOutOfLTS = Nothing
                    _FlowDiscrepancy.Dispose()
                    _FlowDiscrepancy = Nothing
                    _AdjustedFlowWarning.Dispose()
                    _AdjustedFlowWarning = Nothing
                    _CalculatedSatFlow.Dispose()
                    _CalculatedSatFlow = Nothing
                    _CalculatedCapacity.Dispose()
                    _CalculatedCapacity = Nothing
                    _DegreeOfSaturation.Dispose()
                    _DegreeOfSaturation = Nothing
                    _DOSThresholdExceeded.Dispose()
                    _DOSThresholdExceeded = Nothing
                    _PracticalReserveCapacity.Dispose()
                    _PracticalReserveCapacity = Nothing
                    _MeanModulusOfError.Dispose()
                    _MeanModulusOfError = Nothing
                    _FlowOnRed.Dispose()
                    _FlowOnRed = Nothing
                    _FlowDuringGreen.Dispose()
                    _FlowDuringGreen = Nothing
                    _FlowDuringAfterGreen.Dispose()
                    _FlowDuringAfterGreen = Nothing
                    _FlowDuringGapAccepting.Dispose()
                    _FlowDuringGapAccepting = Nothing
                    _FlowDuringBeforeGreen.Dispose()
                    _FlowDuringBeforeGreen = Nothing
                    _ActualGreen.Dispose()
                    _ActualGreen = Nothing
                    _EffectiveGreen.Dispose()
                    _EffectiveGreen = Nothing
                    ' The parent link is dropped after the children, so Parent and the hierarchy
                    ' parent both return Nothing once disposed.
                    _parent = Nothing
                End If
            End If
            ' Set outside the disposing check, so a call with False also marks the object disposed
            ' without releasing its children.
            _disposed = True
        End Sub
        ''' <summary>
        ''' Public entry point. After it runs, every result property returns Nothing.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            ' Standard dispose pattern: stops the garbage collector from running a finalizer for
            ' this object after explicit disposal.
            System.GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Functions"
        ''' <summary>
        ''' Produces a copy attached to parentIn rather than combining two items. The clone
        ''' constructor gives the copy matching child schemas, then AddChild(Me) copies this
        ''' object's values into it. parentIn must be a CollectionResults, or DirectCast throws
        ''' InvalidCastException before anything is built.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newItem As New CollectionResultsFlowsAndSignals(DirectCast(parentIn, CollectionResults), Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Copies each result from DataRecord into the matching child of this object through the
        ''' child's CopyFrom, in the same field order as the constructors. DataRecord must be a
        ''' CollectionResultsFlowsAndSignals, or DirectCast throws InvalidCastException before any
        ''' field is copied.
        ''' </summary>
        Public Sub AddChild(DataRecord As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim itemToCopy As CollectionResultsFlowsAndSignals = DirectCast(DataRecord, CollectionResultsFlowsAndSignals)

            _CalculatedFlowEnteringLTS.CopyFrom(itemToCopy._CalculatedFlowEnteringLTS)
            _CalculatedFlowOutOfLTS.CopyFrom(itemToCopy._CalculatedFlowOutOfLTS)
            _FlowDiscrepancy.CopyFrom(itemToCopy._FlowDiscrepancy)
            _AdjustedFlowWarning.CopyFrom(itemToCopy._AdjustedFlowWarning)
            _CalculatedSatFlow.CopyFrom(itemToCopy._CalculatedSatFlow)
            _CalculatedCapacity.CopyFrom(itemToCopy._CalculatedCapacity)
            _DegreeOfSaturation.CopyFrom(itemToCopy._DegreeOfSaturation)
            _DOSThresholdExceeded.CopyFrom(itemToCopy._DOSThresholdExceeded)
            _PracticalReserveCapacity.CopyFrom(itemToCopy._PracticalReserveCapacity)
            _MeanModulusOfError.CopyFrom(itemToCopy._MeanModulusOfError)
            _FlowOnRed.CopyFrom(itemToCopy._FlowOnRed)
            _FlowDuringGreen.CopyFrom(itemToCopy._FlowDuringGreen)
            _FlowDuringAfterGreen.CopyFrom(itemToCopy._FlowDuringAfterGreen)
            _FlowDuringGapAccepting.CopyFrom(itemToCopy._FlowDuringGapAccepting)
            _FlowDuringBeforeGreen.CopyFrom(itemToCopy._FlowDuringBeforeGreen)
            _ActualGreen.CopyFrom(itemToCopy._ActualGreen)
            _EffectiveGreen.CopyFrom(itemToCopy._EffectiveGreen)

        End Sub

        ''' <summary>
        ''' Loads values from XML despite its name. Each result is looked up by name as a direct
        ''' child element of XMLData, so element order in the input does not matter. A missing
        ''' element is skipped, and that result keeps whatever value it already had, such as one set
        ''' during construction. SelectSingleNode returns the first match, so with duplicate
        ''' elements only the first is read.
        ''' </summary>
        Public Sub WriteXml(XMLData As XmlNode) Implements IModelObject.WriteXml
            Dim newNode As XmlNode
            newNode = XMLData.SelectSingleNode("CalculatedFlowEnteringLTS")
            If (Not newNode Is Nothing) Then
                _CalculatedFlowEnteringLTS.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("CalculatedFlowOutOfLTS")
            If (Not newNode Is Nothing) Then
                _CalculatedFlowOutOfLTS.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("FlowDiscrepancy")
            If (Not newNode Is Nothing) Then
                _FlowDiscrepancy.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("AdjustedFlowWarning")
            If (Not newNode Is Nothing) Then
                _AdjustedFlowWarning.ReadXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("CalculatedSatFlow")
            If (Not newNode Is Nothing) Then
                _CalculatedSatFlow.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("CalculatedCapacity")
            If (Not newNode Is Nothing) Then
                _CalculatedCapacity.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("DegreeOfSaturation")
            If (Not newNode Is Nothing) Then
                _DegreeOfSaturation.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("DOSThresholdExceeded")
            If (Not newNode Is Nothing) Then
                _DOSThresholdExceeded.ReadXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("PracticalReserveCapacity")
            If (Not newNode Is Nothing) Then
                _PracticalReserveCapacity.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("MeanModulusOfError")
            If (Not newNode Is Nothing) Then
                _MeanModulusOfError.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("FlowOnRed")
            If (Not newNode Is Nothing) Then
                _FlowOnRed.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("FlowDuringGreen")
            If (Not newNode Is Nothing) Then
                _FlowDuringGreen.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("FlowDuringAfterGreen")
            If (Not newNode Is Nothing) Then
                _FlowDuringAfterGreen.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("FlowDuringGapAccepting")
            If (Not newNode Is Nothing) Then
                _FlowDuringGapAccepting.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("FlowDuringBeforeGreen")
            If (Not newNode Is Nothing) Then
                _FlowDuringBeforeGreen.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("ActualGreen")
            If (Not newNode Is Nothing) Then
                _ActualGreen.LoadFromXml(newNode)
            End If
            newNode = XMLData.SelectSingleNode("EffectiveGreen")
            If (Not newNode Is Nothing) Then
                _EffectiveGreen.LoadFromXml(newNode)
            End If

        End Sub

        ''' <summary>
        ''' Writes this collection to the stream as a FlowsAndSignals XML fragment, with one element
        ''' per result in fixed field order and the same names WriteXml reads. The stream is neither
        ''' flushed nor closed here, so the caller keeps ownership of it.
        ''' </summary>
        Public Sub WriteText(stremIn As IO.StreamWriter) Implements IModelObject.WriteText
            Dim stringOutput As String

            ' When the permission check fails, the method returns before writing anything, not
            ' even the wrapper element, so this section is simply absent from the output.
            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False Then
                Exit Sub
            End If

            ' Only the wrapper tags end with a newline. The child elements are written with Write,
            ' so all seventeen land on one line between the opening and closing tags.
            stremIn.WriteLine("<FlowsAndSignals>")

            stringOutput = _CalculatedFlowEnteringLTS.ToXmlValue()
            ' An empty value produces a self-closing element. For example, an empty FlowOnRed
            ' value gives <FlowOnRed/>, while a returned string of 12.5 gives
            ' <FlowOnRed>12.5</FlowOnRed>.
            If stringOutput = "" Then
                stremIn.Write("<CalculatedFlowEnteringLTS/>")
            Else
                stremIn.Write("<CalculatedFlowEnteringLTS>" & stringOutput & "</CalculatedFlowEnteringLTS>")
            End If
            stringOutput = _CalculatedFlowOutOfLTS.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<CalculatedFlowOutOfLTS/>")
            Else
                stremIn.Write("<CalculatedFlowOutOfLTS>" & stringOutput & "</CalculatedFlowOutOfLTS>")
            End If
            stringOutput = _FlowDiscrepancy.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<FlowDiscrepancy/>")
            Else
                stremIn.Write("<FlowDiscrepancy>" & stringOutput & "</FlowDiscrepancy>")
            End If
            ' The BoolDataItem's text comes from its WriteXml function; the empty-string test and
            ' wrapping match the numeric results.
            stringOutput = _AdjustedFlowWarning.WriteXml()
            If stringOutput = "" Then
                stremIn.Write("<AdjustedFlowWarning/>")
            Else
                stremIn.Write("<AdjustedFlowWarning>" & stringOutput & "</AdjustedFlowWarning>")
            End If
            stringOutput = _CalculatedSatFlow.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<CalculatedSatFlow/>")
            Else
                stremIn.Write("<CalculatedSatFlow>" & stringOutput & "</CalculatedSatFlow>")
            End If
            stringOutput = _CalculatedCapacity.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<CalculatedCapacity/>")
            Else
                stremIn.Write("<CalculatedCapacity>" & stringOutput & "</CalculatedCapacity>")
            End If
            stringOutput = _DegreeOfSaturation.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<DegreeOfSaturation/>")
            Else
                stremIn.Write("<DegreeOfSaturation>" & stringOutput & "</DegreeOfSaturation>")
            End If
            stringOutput = _DOSThresholdExceeded.WriteXml()
            If stringOutput = "" Then
                stremIn.Write("<DOSThresholdExceeded/>")
            Else
                stremIn.Write("<DOSThresholdExceeded>" & stringOutput & "</DOSThresholdExceeded>")
            End If
            stringOutput = _PracticalReserveCapacity.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<PracticalReserveCapacity/>")
            Else
                stremIn.Write("<PracticalReserveCapacity>" & stringOutput & "</PracticalReserveCapacity>")
            End If
            stringOutput = _MeanModulusOfError.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<MeanModulusOfError/>")
            Else
                stremIn.Write("<MeanModulusOfError>" & stringOutput & "</MeanModulusOfError>")
            End If
            stringOutput = _FlowOnRed.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<FlowOnRed/>")
            Else
                stremIn.Write("<FlowOnRed>" & stringOutput & "</FlowOnRed>")
            End If
            stringOutput = _FlowDuringGreen.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<FlowDuringGreen/>")
            Else
                stremIn.Write("<FlowDuringGreen>" & stringOutput & "</FlowDuringGreen>")
            End If
            stringOutput = _FlowDuringAfterGreen.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<FlowDuringAfterGreen/>")
            Else
                stremIn.Write("<FlowDuringAfterGreen>" & stringOutput & "</FlowDuringAfterGreen>")
            End If
            stringOutput = _FlowDuringGapAccepting.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<FlowDuringGapAccepting/>")
            Else
                stremIn.Write("<FlowDuringGapAccepting>" & stringOutput & "</FlowDuringGapAccepting>")
            End If
            stringOutput = _FlowDuringBeforeGreen.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<FlowDuringBeforeGreen/>")
            Else
                stremIn.Write("<FlowDuringBeforeGreen>" & stringOutput & "</FlowDuringBeforeGreen>")
            End If
            stringOutput = _ActualGreen.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<ActualGreen/>")
            Else
                stremIn.Write("<ActualGreen>" & stringOutput & "</ActualGreen>")
            End If
            stringOutput = _EffectiveGreen.ToXmlValue()
            If stringOutput = "" Then
                stremIn.Write("<EffectiveGreen/>")
            Else
                stremIn.Write("<EffectiveGreen>" & stringOutput & "</EffectiveGreen>")
            End If

            ' The closing tag is written even when every value was empty, so a permitted
            ' collection always yields a complete wrapper element.
            stremIn.WriteLine("</FlowsAndSignals>")
        End Sub

        ''' <summary>
        ''' Single handler for the DataChangedEvent of every child, relaying the original sender and
        ''' arguments through this object's own event. If a child is left out of the Handles list,
        ''' this object's listeners never learn that the child changed.
        ''' </summary>
        Private Sub ChildChanged(eventIDIn As IHierarchyNode, EventDataIn As IDataChangeArgs) Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _EffectiveGreen.DataChangedEvent
            RaiseEvent DataChangedEvent(eventIDIn, EventDataIn)
        End Sub
#End Region

    End Class
End Namespace
