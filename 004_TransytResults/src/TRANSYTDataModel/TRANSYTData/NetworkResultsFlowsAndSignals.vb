' Holds seventeen flow and signal result values under a NetworkResults parent, each kept in its
' own field object, and handles them as a group. The constructors build every field against a
' schema element, either looked up by name from the parent's schema or reused from another
' instance. Merge pairs the clone constructor with AddChild to duplicate values. WriteXml reads
' named child elements into the fields, and WriteText emits the same element names wrapped in a
' FlowsAndSignals element. Change events from every field are forwarded through this object's
' DataChangedEvent, and Dispose tears the fields down.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One results node in the model hierarchy. It has nine FlowPcuNode fields, five DoubleField
''' fields, two BoolDataItem fields and one ScalarNode field. The property names, field names,
''' schema child names and XML element names are the same strings throughout the class, so renaming
''' a value means changing it in every method below.
''' </summary>
Public Class NetworkResultsFlowsAndSignals
    Implements IDisposable
    Implements IModelObject
    Implements IResultsFlowsAndSignals

    ''' <summary>
    ''' Raised whenever any of the seventeen fields raises its own DataChangedEvent. The original
    ''' sender is passed through, so listeners can tell which field changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Returns the NetworkResults owner given to the constructor. After Dispose(True) this returns
    ''' Nothing, because Dispose clears the parent reference.
    ''' </summary>
    Public ReadOnly Property Parent As NetworkResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same parent reference through the hierarchy interface, typed as IModelObject
    ''' instead of NetworkResults.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' The schema element this node was built against. It is also the element WriteText passes to
    ''' the permission check.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Each value field is declared WithEvents, so assigning it in a constructor wires its
    ''' DataChangedEvent to DataChangedEventHandler. Setting it to Nothing in Dispose unwires it
    ''' again.
    ''' </summary>
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property
    Private WithEvents _CalculatedFlowOutOfLTS As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowOutOfLTS As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
        Get
            Return _CalculatedFlowOutOfLTS
        End Get
    End Property
    Private WithEvents _FlowDiscrepancy As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDiscrepancy As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDiscrepancy
        Get
            Return _FlowDiscrepancy
        End Get
    End Property
    ''' <summary>
    ''' BoolDataItem fields are handled differently from the others: they are loaded with ReadXml
    ''' and serialised with WriteXml, whereas the other field types use LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _AdjustedFlowWarning As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property AdjustedFlowWarning As BoolDataItem Implements IResultsFlowsAndSignals.AdjustedFlowWarning
        Get
            Return _AdjustedFlowWarning
        End Get
    End Property
    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property
    Private WithEvents _CalculatedCapacity As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedCapacity As FlowPcuNode Implements IResultsFlowsAndSignals.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property
    ''' <summary>
    ''' DoubleField fields follow the same pattern as the FlowPcuNode fields: constructed with a
    ''' name or schema, copied with CopyFrom, loaded with LoadFromXml and written with ToXmlValue.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsFlowsAndSignals.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property
    Private WithEvents _DOSThresholdExceeded As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property DOSThresholdExceeded As BoolDataItem Implements IResultsFlowsAndSignals.DOSThresholdExceeded
        Get
            Return _DOSThresholdExceeded
        End Get
    End Property
    Private WithEvents _PracticalReserveCapacity As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements IResultsFlowsAndSignals.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property
    Private WithEvents _MeanModulusOfError As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property MeanModulusOfError As DoubleField Implements IResultsFlowsAndSignals.MeanModulusOfError
        Get
            Return _MeanModulusOfError
        End Get
    End Property
    ''' <summary>
    ''' FlowOnRed is the only ScalarNode field. It is treated exactly like the FlowPcuNode and
    ''' DoubleField fields in every method.
    ''' </summary>
    Private WithEvents _FlowOnRed As ScalarNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowOnRed As ScalarNode Implements IResultsFlowsAndSignals.FlowOnRed
        Get
            Return _FlowOnRed
        End Get
    End Property
    Private WithEvents _FlowDuringGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGreen
        Get
            Return _FlowDuringGreen
        End Get
    End Property
    Private WithEvents _FlowDuringAfterGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringAfterGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringAfterGreen
        Get
            Return _FlowDuringAfterGreen
        End Get
    End Property
    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property
    Private WithEvents _FlowDuringBeforeGreen As FlowPcuNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringBeforeGreen As FlowPcuNode Implements IResultsFlowsAndSignals.FlowDuringBeforeGreen
        Get
            Return _FlowDuringBeforeGreen
        End Get
    End Property
    Private WithEvents _ActualGreen As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen As DoubleField Implements IResultsFlowsAndSignals.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property
    Private WithEvents _EffectiveGreen As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property EffectiveGreen As DoubleField Implements IResultsFlowsAndSignals.EffectiveGreen
        Get
            Return _EffectiveGreen
        End Get
    End Property

#Region " Constructors "
    ''' <summary>
    ''' Convenience constructor that always applies defaults by passing True for SetDefaults.
    ''' </summary>
    Public Sub New(parentIn As NetworkResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The schema comes from the parent's "FlowsAndSignals" child, so parentIn must already have
    ''' its schema. Each field is wired to its DataChangedEvent as soon as it is assigned, because
    ''' the fields are WithEvents. Changes made by InitializeFieldValue therefore already bubble out
    ''' through DataChangedEvent.
    ''' </summary>
    Public Sub New(parentIn As NetworkResults, SetDefaults As Boolean)
        ' The parent must be assigned first, because the next line reads the schema through it.
        _Parent = parentIn
        ' Looks up the child schema named FlowsAndSignals, which is the same name WriteText uses
        ' for its wrapper element.
        _Schema = _Parent.Schema.Children("FlowsAndSignals")
        ' Each field receives this object as owner plus its own name. The name is the same string
        ' used as the XML element name in WriteXml and WriteText.
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        _CalculatedFlowOutOfLTS = New FlowPcuNode(Me, "CalculatedFlowOutOfLTS")
        _FlowDiscrepancy = New FlowPcuNode(Me, "FlowDiscrepancy")
        _AdjustedFlowWarning = New BoolDataItem(Me, "AdjustedFlowWarning")
        _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
        _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        _DOSThresholdExceeded = New BoolDataItem(Me, "DOSThresholdExceeded")
        _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")
        _MeanModulusOfError = New DoubleField(Me, "MeanModulusOfError")
        _FlowOnRed = New ScalarNode(Me, "FlowOnRed")
        _FlowDuringGreen = New FlowPcuNode(Me, "FlowDuringGreen")
        _FlowDuringAfterGreen = New FlowPcuNode(Me, "FlowDuringAfterGreen")
        _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
        _FlowDuringBeforeGreen = New FlowPcuNode(Me, "FlowDuringBeforeGreen")
        _ActualGreen = New DoubleField(Me, "ActualGreen")
        _EffectiveGreen = New DoubleField(Me, "EffectiveGreen")
        ' When SetDefaults is False, InitializeFieldValue is not called for any field, so every
        ' value stays as its field constructor leaves it.
        If SetDefaults Then
            ' Defaults are applied one field at a time in declaration order. Because the handlers
            ' are already wired, each initialisation can bubble a DataChangedEvent.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowOutOfLTS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDiscrepancy)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AdjustedFlowWarning)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThresholdExceeded)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanModulusOfError)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowOnRed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringAfterGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringBeforeGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveGreen)
        End If
    End Sub

    ''' <summary>
    ''' Clone constructor used by Merge. It reuses the source's schema references rather than
    ''' looking them up from parentIn, and it neither copies values nor applies defaults. Values
    ''' must be brought over afterwards, as Merge does with AddChild.
    ''' </summary>
    Public Sub New(parentIn As NetworkResults, itemToClone As NetworkResultsFlowsAndSignals)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        ' Each new field is built from the corresponding field's schema on itemToClone, so
        ' itemToClone must not have been disposed, or these reads find Nothing.
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        _CalculatedFlowOutOfLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
        _FlowDiscrepancy = New FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)
        _AdjustedFlowWarning = New BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)
        _CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _DOSThresholdExceeded = New BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)
        _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        _MeanModulusOfError = New DoubleField(Me, itemToClone._MeanModulusOfError.Schema)
        _FlowOnRed = New ScalarNode(Me, itemToClone._FlowOnRed.Schema)
        _FlowDuringGreen = New FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)
        _FlowDuringAfterGreen = New FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)
        _FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        _FlowDuringBeforeGreen = New FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)
        _ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
        _EffectiveGreen = New DoubleField(Me, itemToClone._EffectiveGreen.Schema)
    End Sub
#End Region ' Constructors

#Region " IDisposable Support "
    ''' <summary>
    ''' Set by Dispose(disposing) regardless of the disposing flag. This is what makes a second
    ''' Dispose call skip all cleanup.
    ''' </summary>
    Private _IsDisposed As Boolean
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Guards against double disposal. Repeating the field Dispose calls after the fields are
        ' Nothing would fail.
        If Not Me._IsDisposed Then
            If disposing Then
                ' Each field is disposed and then cleared, which also detaches its WithEvents
                ' handler. After this, the properties return Nothing, so AddChild, WriteXml,
                ' WriteText and Merge must only be used before Dispose.
                _CalculatedFlowEnteringLTS.Dispose()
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
                ' Clearing the parent drops this object's reference to its owner. Parent and the
                ' interface parent property return Nothing from here on.
                _Parent = Nothing
            End If
        End If
        ' Marked disposed even when disposing is False, in which case the fields and parent are
        ' left untouched.
        Me._IsDisposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Standard disposable pattern step: tells the garbage collector no finalizer run is
        ' needed, since cleanup has already happened.
        GC.SuppressFinalize(Me)
    End Sub
#End Region ' IDisposable Support

    ''' <summary>
    ''' Not ReadOnly, because Dispose clears it.
    ''' </summary>
    Private _Parent As NetworkResults
    ''' <summary>
    ''' ReadOnly and set only by the constructors. Both the named lookup and the clone path assign
    ''' it exactly once.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement

#Region " Cloneable Interface "
    ''' <summary>
    ''' Produces a copy of this node attached to parentIn. The result is a new object whose fields
    ''' share schema references with this one but hold copied values.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' DirectCast requires parentIn to actually be a NetworkResults; any other IModelObject
        ' throws InvalidCastException before anything is built.
        Dim newClone As New NetworkResultsFlowsAndSignals(DirectCast(parentIn, NetworkResults), Me)
        ' Copies every field value from this instance into the freshly built clone. Without this
        ' step the clone would hold unset values, because the clone constructor applies no
        ' defaults.
        newClone.AddChild(Me)
        Return newClone
    End Function
#End Region ' Cloneable Interface

#Region " CopyFromable Interface "
    ''' <summary>
    ''' Despite its name, this overwrites each of this node's seventeen values from another instance
    ''' of the same class, field by field, via CopyFrom. Any DataChangedEvent the copied fields
    ''' raise bubbles out through this object.
    ''' </summary>
    Public Sub AddChild(copyFromItemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' The argument must be a NetworkResultsFlowsAndSignals; DirectCast throws
        ' InvalidCastException for any other IHierarchyNode.
        Dim copyFromItem As NetworkResultsFlowsAndSignals = DirectCast(copyFromItemIn, NetworkResultsFlowsAndSignals)
        ' Fields are copied in declaration order, matching the constructors and Dispose.
        ' copyFromItem's fields must not be Nothing, so the source must not be disposed.
        _CalculatedFlowEnteringLTS.CopyFrom(copyFromItem._CalculatedFlowEnteringLTS)
        _CalculatedFlowOutOfLTS.CopyFrom(copyFromItem._CalculatedFlowOutOfLTS)
        _FlowDiscrepancy.CopyFrom(copyFromItem._FlowDiscrepancy)
        _AdjustedFlowWarning.CopyFrom(copyFromItem._AdjustedFlowWarning)
        _CalculatedSatFlow.CopyFrom(copyFromItem._CalculatedSatFlow)
        _CalculatedCapacity.CopyFrom(copyFromItem._CalculatedCapacity)
        _DegreeOfSaturation.CopyFrom(copyFromItem._DegreeOfSaturation)
        _DOSThresholdExceeded.CopyFrom(copyFromItem._DOSThresholdExceeded)
        _PracticalReserveCapacity.CopyFrom(copyFromItem._PracticalReserveCapacity)
        _MeanModulusOfError.CopyFrom(copyFromItem._MeanModulusOfError)
        _FlowOnRed.CopyFrom(copyFromItem._FlowOnRed)
        _FlowDuringGreen.CopyFrom(copyFromItem._FlowDuringGreen)
        _FlowDuringAfterGreen.CopyFrom(copyFromItem._FlowDuringAfterGreen)
        _FlowDuringGapAccepting.CopyFrom(copyFromItem._FlowDuringGapAccepting)
        _FlowDuringBeforeGreen.CopyFrom(copyFromItem._FlowDuringBeforeGreen)
        _ActualGreen.CopyFrom(copyFromItem._ActualGreen)
        _EffectiveGreen.CopyFrom(copyFromItem._EffectiveGreen)
    End Sub
#End Region ' CopyFromable Interface

#Region " XMLReadable Interface "
    ''' <summary>
    ''' Despite its name, this reads values from xmlNode into the fields. xmlNode is expected to be
    ''' the element whose direct children are named after the fields, as WriteText produces. Each
    ''' field is looked up independently, so element order does not matter.
    ''' </summary>
    Public Sub WriteXml(xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
        ' SelectSingleNode with a bare name matches the first direct child element of that name. A
        ' missing element leaves the field's current value unchanged rather than resetting it.
        Dim node As System.Xml.XmlNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If node IsNot Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("CalculatedFlowOutOfLTS")
        If node IsNot Nothing Then
            _CalculatedFlowOutOfLTS.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("FlowDiscrepancy")
        If node IsNot Nothing Then
            _FlowDiscrepancy.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("AdjustedFlowWarning")
        If node IsNot Nothing Then
            ' BoolDataItem fields load through ReadXml, whereas FlowPcuNode, DoubleField and
            ' ScalarNode fields use LoadFromXml.
            _AdjustedFlowWarning.ReadXml(node)
        End If

        node = xmlNode.SelectSingleNode("CalculatedSatFlow")
        If node IsNot Nothing Then
            _CalculatedSatFlow.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("CalculatedCapacity")
        If node IsNot Nothing Then
            _CalculatedCapacity.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("DegreeOfSaturation")
        If node IsNot Nothing Then
            _DegreeOfSaturation.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("DOSThresholdExceeded")
        If node IsNot Nothing Then
            _DOSThresholdExceeded.ReadXml(node)
        End If

        node = xmlNode.SelectSingleNode("PracticalReserveCapacity")
        If node IsNot Nothing Then
            _PracticalReserveCapacity.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("MeanModulusOfError")
        If node IsNot Nothing Then
            _MeanModulusOfError.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("FlowOnRed")
        If node IsNot Nothing Then
            _FlowOnRed.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("FlowDuringGreen")
        If node IsNot Nothing Then
            _FlowDuringGreen.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("FlowDuringAfterGreen")
        If node IsNot Nothing Then
            _FlowDuringAfterGreen.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
        If node IsNot Nothing Then
            _FlowDuringGapAccepting.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("FlowDuringBeforeGreen")
        If node IsNot Nothing Then
            _FlowDuringBeforeGreen.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("ActualGreen")
        If node IsNot Nothing Then
            _ActualGreen.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("EffectiveGreen")
        If node IsNot Nothing Then
            _EffectiveGreen.LoadFromXml(node)
        End If
    End Sub
#End Region ' XMLReadable Interface

#Region " XMLWritable Interface "
    ''' <summary>
    ''' Writes this node as text-form XML to the stream. The wrapper element is FlowsAndSignals,
    ''' with one child element per field, in declaration order.
    ''' </summary>
    Public Sub WriteText(streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' If the permission check fails, nothing at all is written, not even the wrapper element,
        ' so the node is silently absent from the output.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            ' The opening tag is written with WriteLine, but each child is written with Write. The
            ' result is the opening tag on its own line, all seventeen children on one following
            ' line, then the closing tag.
            streamWriter.WriteLine("<" & "FlowsAndSignals" & ">")
            ' The value string is inserted between the tags exactly as ToXmlValue returns it. For
            ' example, a returned "0.85" becomes
            ' <CalculatedFlowEnteringLTS>0.85</CalculatedFlowEnteringLTS>.
            Dim str As String = _CalculatedFlowEnteringLTS.ToXmlValue()
            ' An empty value string produces a self-closing element such as
            ' <CalculatedFlowEnteringLTS/>, so the element is still present when the value is
            ' empty. WriteXml will then find the node and pass it to LoadFromXml.
            If str = "" Then
                streamWriter.Write("<CalculatedFlowEnteringLTS/>")
            Else
                streamWriter.Write("<CalculatedFlowEnteringLTS>" & str & "</CalculatedFlowEnteringLTS>")
            End If
            str = _CalculatedFlowOutOfLTS.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<CalculatedFlowOutOfLTS/>")
            Else
                streamWriter.Write("<CalculatedFlowOutOfLTS>" & str & "</CalculatedFlowOutOfLTS>")
            End If
            str = _FlowDiscrepancy.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<FlowDiscrepancy/>")
            Else
                streamWriter.Write("<FlowDiscrepancy>" & str & "</FlowDiscrepancy>")
            End If
            ' BoolDataItem fields produce their text through WriteXml, which returns a string,
            ' whereas the other field types use ToXmlValue. The same empty-or-wrapped rule
            ' applies.
            str = _AdjustedFlowWarning.WriteXml()
            If str = "" Then
                streamWriter.Write("<AdjustedFlowWarning/>")
            Else
                streamWriter.Write("<AdjustedFlowWarning>" & str & "</AdjustedFlowWarning>")
            End If
            str = _CalculatedSatFlow.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<CalculatedSatFlow/>")
            Else
                streamWriter.Write("<CalculatedSatFlow>" & str & "</CalculatedSatFlow>")
            End If
            str = _CalculatedCapacity.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<CalculatedCapacity/>")
            Else
                streamWriter.Write("<CalculatedCapacity>" & str & "</CalculatedCapacity>")
            End If
            str = _DegreeOfSaturation.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<DegreeOfSaturation/>")
            Else
                streamWriter.Write("<DegreeOfSaturation>" & str & "</DegreeOfSaturation>")
            End If
            str = _DOSThresholdExceeded.WriteXml()
            If str = "" Then
                streamWriter.Write("<DOSThresholdExceeded/>")
            Else
                streamWriter.Write("<DOSThresholdExceeded>" & str & "</DOSThresholdExceeded>")
            End If
            str = _PracticalReserveCapacity.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<PracticalReserveCapacity/>")
            Else
                streamWriter.Write("<PracticalReserveCapacity>" & str & "</PracticalReserveCapacity>")
            End If
            str = _MeanModulusOfError.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<MeanModulusOfError/>")
            Else
                streamWriter.Write("<MeanModulusOfError>" & str & "</MeanModulusOfError>")
            End If
            str = _FlowOnRed.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<FlowOnRed/>")
            Else
                streamWriter.Write("<FlowOnRed>" & str & "</FlowOnRed>")
            End If
            str = _FlowDuringGreen.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<FlowDuringGreen/>")
            Else
                streamWriter.Write("<FlowDuringGreen>" & str & "</FlowDuringGreen>")
            End If
            str = _FlowDuringAfterGreen.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<FlowDuringAfterGreen/>")
            Else
                streamWriter.Write("<FlowDuringAfterGreen>" & str & "</FlowDuringAfterGreen>")
            End If
            str = _FlowDuringGapAccepting.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<FlowDuringGapAccepting/>")
            Else
                streamWriter.Write("<FlowDuringGapAccepting>" & str & "</FlowDuringGapAccepting>")
            End If
            str = _FlowDuringBeforeGreen.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<FlowDuringBeforeGreen/>")
            Else
                streamWriter.Write("<FlowDuringBeforeGreen>" & str & "</FlowDuringBeforeGreen>")
            End If
            str = _ActualGreen.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<ActualGreen/>")
            Else
                streamWriter.Write("<ActualGreen>" & str & "</ActualGreen>")
            End If
            str = _EffectiveGreen.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<EffectiveGreen/>")
            Else
                streamWriter.Write("<EffectiveGreen>" & str & "</EffectiveGreen>")
            End If
            ' Closes the wrapper opened above. It is written only inside the permission check, so
            ' opening and closing tags always appear together.
            streamWriter.WriteLine("</" & "FlowsAndSignals" & ">")
        End If
    End Sub
#End Region ' XMLWritable Interface

#Region " Event Bubblers / DataChanged Events "

    ''' <summary>
    ''' Single handler for all seventeen fields, attached through Handles because the fields are
    ''' WithEvents. A field assigned Nothing in Dispose no longer reaches this handler.
    ''' </summary>
    Private Sub DataChangedEventHandler(sender As IHierarchyNode, changedItem As IDataChangeArgs) Handles _
            _CalculatedFlowEnteringLTS.DataChangedEvent, _
            _CalculatedFlowOutOfLTS.DataChangedEvent, _
            _FlowDiscrepancy.DataChangedEvent, _
            _AdjustedFlowWarning.DataChangedEvent, _
            _CalculatedSatFlow.DataChangedEvent, _
            _CalculatedCapacity.DataChangedEvent, _
            _DegreeOfSaturation.DataChangedEvent, _
            _DOSThresholdExceeded.DataChangedEvent, _
            _PracticalReserveCapacity.DataChangedEvent, _
            _MeanModulusOfError.DataChangedEvent, _
            _FlowOnRed.DataChangedEvent, _
            _FlowDuringGreen.DataChangedEvent, _
            _FlowDuringAfterGreen.DataChangedEvent, _
            _FlowDuringGapAccepting.DataChangedEvent, _
            _FlowDuringBeforeGreen.DataChangedEvent, _
            _ActualGreen.DataChangedEvent, _
            _EffectiveGreen.DataChangedEvent
        ' Forwards the original sender and change arguments unchanged, so listeners higher in the
        ' hierarchy see the field, not this node, as the source. If nothing is subscribed,
        ' RaiseEvent does nothing.
        RaiseEvent DataChangedEvent(sender, changedItem)
    End Sub

#End Region ' Event Bubblers / DataChanged Events

End Class
End Namespace
