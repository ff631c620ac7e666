' Holds one traffic stream's sixteen advanced result values as typed field objects and moves them
' between the object model, XML nodes and a text writer. A constructor creates every field with
' this object as its owner. It then either initializes each field, or takes each field's schema
' from a source object when cloning. Merge pairs the clone constructor with AddChild to produce a
' value copy under a new parent. WriteXml pulls values from matching child elements of an XmlNode,
' and WriteText emits an Advanced block in the same fixed field order, but only when this object's
' schema is permitted. Each field's change event is re-raised as this object's own event, and
' Dispose releases every field and the parent link.
Imports System.Xml
Imports System.IO
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
    ''' <summary>
    ''' Implements IModelObject and IResultsAdvanced, so each of the sixteen result fields must stay
    ''' wired through the constructors, Dispose, AddChild, WriteXml, WriteText and the event handler
    ''' together; adding a field means touching all of them.
    ''' </summary>
    Public Class TrafficStreamAdvancedResults
        Implements IDisposable
        Implements IModelObject
        Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced

#Region "  Data Members  "

        ''' <summary>
        ''' Set by every constructor and returned by both Parent and the hierarchy Parent; Dispose
        ''' sets it to Nothing, so a disposed object reports no parent.
        ''' </summary>
        Private parentResults As TRANSYTDataModel.TRANSYTData.TrafficStreamResults
        ''' <summary>
        ''' Assigned once per construction: looked up by name from the parent's schema in the normal
        ''' constructors, or shared with the source object in the clone constructor; WriteText uses
        ''' it to decide whether anything is written at all.
        ''' </summary>
        Private ReadOnly schemaElement As SchemaElement

#End Region

#Region "  Object Construction  "

        ''' <summary>
        ''' Delegates with SetDefaults True, so an object built this way always has every field
        ''' passed through InitializeFieldValue.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' With SetDefaults False the fields are left exactly as their constructors made them,
        ''' which suits callers that load every value straight afterwards.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults, ByVal SetDefaults As Boolean)
            parentResults = parentIn
            ' parentIn is dereferenced here, so passing Nothing raises a NullReferenceException;
            ' the parent's schema is also expected to hold a child named "Advanced".
            schemaElement = parentResults.Schema.Children.Item("Advanced")

            ' Each field gets this object as owner plus its element name; these same names appear
            ' as element names in WriteXml and WriteText, so renaming one means changing it in all
            ' three places.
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

            ' Initialization runs only after all sixteen fields exist, so no InitializeFieldValue
            ' call can meet a field that is still Nothing.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturationPenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedGapAcceptingPenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WarmedUp)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WarmedUpError)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Converged)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ConvergenceMeasure)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfGreenQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfRedQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TxC)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TxCValid)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CostOfPenalties)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllerStreamPenalties)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedPerformanceIndex)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor. It reuses the source's schema elements but copies no values, and
        ''' InitializeFieldValue is not called. Merge follows it with AddChild to bring the values across.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults, ByVal itemToClone As TrafficStreamAdvancedResults)
            ' The parent comes from the caller while the schema comes from itemToClone, so the
            ' copy can sit under a different parent but still describes the same schema element.
            parentResults = parentIn
            schemaElement = itemToClone.Schema

            ' itemToClone must not be disposed: Dispose sets its fields to Nothing, and reading
            ' .Schema from them here would then throw a NullReferenceException.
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

#Region "  IDisposable Support  "

        ''' <summary>
        ''' Stays False until Dispose runs; IsDisposed exposes it so owners can avoid using an
        ''' object whose fields are already gone.
        ''' </summary>
        Private disposedValue As Boolean

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The guard makes a second Dispose call a no-op for the fields, so no field is
            ' disposed twice.
            If Not Me.disposedValue Then
                ' Fields are released only on an explicit Dispose; with disposing False only the
                ' flag below changes.
                If disposing Then
                    ' Each field is disposed and then set to Nothing. After this, AddChild, Merge,
                    ' WriteXml and WriteText all dereference a Nothing field and throw.
                    ' Reassigning a WithEvents field to Nothing also detaches OnItemDataChanged
                    ' from it.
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
                    ' Dropping the parent link means Parent and the hierarchy Parent return
                    ' Nothing from here on.
                    parentResults = Nothing
                End If
            End If
            ' Set outside both If blocks, so even Dispose(False) marks the object as disposed.
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Always passes True, so a public Dispose call releases all sixteen fields and the
            ' parent link.
            Dispose(True)
            ' Tells the garbage collector not to run a finalizer for this object, since cleanup
            ' has already happened.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#End Region

#End Region

#Region "  Methods  "

        ''' <summary>
        ''' Produces a new object and leaves Me unchanged. A newParent of another type throws
        ''' InvalidCastException on the CType. Nothing casts to Nothing, and the clone constructor
        ''' stores it without dereferencing it, so the copy then has no parent.
        ''' </summary>
        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim streamResults As TRANSYTDataModel.TRANSYTData.TrafficStreamResults = CType(newParent, TRANSYTDataModel.TRANSYTData.TrafficStreamResults)
            ' The clone constructor only builds empty fields sharing this object's schemas;
            ' without the AddChild call that follows, the copy would hold no values from Me.
            Dim copy As New TrafficStreamAdvancedResults(streamResults, Me)
            ' Must come after construction, because AddChild calls CopyFrom on the copy's fields,
            ' which exist only once the clone constructor has run.
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Copies node's values over this object's, one field at a time. node must be an
        ''' TrafficStreamAdvancedResults, or CType throws.
        ''' </summary>
        Public Sub AddChild(ByVal node As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Overwrites rather than accumulates: after this call every one of the sixteen fields
            ' holds the source's value, and nothing else is added.
            Dim source As TrafficStreamAdvancedResults = CType(node, TrafficStreamAdvancedResults)

            ' Fields are paired by name and type, so each CopyFrom receives a source field of its
            ' own type, for example a DoubleField from a DoubleField.
            _DegreeOfSaturationPenalty.CopyFrom(source._DegreeOfSaturationPenalty)
            _PedGapAcceptingPenalty.CopyFrom(source._PedGapAcceptingPenalty)
            _WarmedUp.CopyFrom(source._WarmedUp)
            _WarmedUpError.CopyFrom(source._WarmedUpError)
            _Converged.CopyFrom(source._Converged)
            _ConvergenceMeasure.CopyFrom(source._ConvergenceMeasure)
            _MeanMaxQueueEoTS.CopyFrom(source._MeanMaxQueueEoTS)
            _MaxEndOfGreenQueueEoTS.CopyFrom(source._MaxEndOfGreenQueueEoTS)
            _MaxEndOfRedQueueEoTS.CopyFrom(source._MaxEndOfRedQueueEoTS)
            _TxC.CopyFrom(source._TxC)
            _TxCValid.CopyFrom(source._TxCValid)
            _PCUFactor.CopyFrom(source._PCUFactor)
            _CostOfPenalties.CopyFrom(source._CostOfPenalties)
            _ControllerStreamPenalties.CopyFrom(source._ControllerStreamPenalties)
            _UnweightedPerformanceIndex.CopyFrom(source._UnweightedPerformanceIndex)
            _PerformanceIndex.CopyFrom(source._PerformanceIndex)
        End Sub

        ''' <summary>
        ''' Reads into this object: for each of the sixteen element names it looks for a child of
        ''' parentNode and loads that field from it. A missing element leaves its field untouched,
        ''' so XML that names only some elements updates only those fields and keeps the rest.
        ''' </summary>
        Public Sub WriteXml(ByVal parentNode As XmlNode) Implements IModelObject.WriteXml
            Dim childNode As XmlNode

            ' A bare name in SelectSingleNode is a relative XPath that matches only direct child
            ' elements; if the same element appears twice, only the first is used.
            childNode = parentNode.SelectSingleNode("DegreeOfSaturationPenalty")
            If (Not childNode Is Nothing) Then
                _DegreeOfSaturationPenalty.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("PedGapAcceptingPenalty")
            If (Not childNode Is Nothing) Then
                _PedGapAcceptingPenalty.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("WarmedUp")
            If (Not childNode Is Nothing) Then
                ' BoolDataItem fields are read with ReadXml, while DoubleField, ScalarNode and
                ' IntNode fields use LoadFromXml; WriteText mirrors this split on the writing
                ' side.
                _WarmedUp.ReadXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("WarmedUpError")
            If (Not childNode Is Nothing) Then
                _WarmedUpError.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("Converged")
            If (Not childNode Is Nothing) Then
                _Converged.ReadXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("ConvergenceMeasure")
            If (Not childNode Is Nothing) Then
                _ConvergenceMeasure.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("MeanMaxQueueEoTS")
            If (Not childNode Is Nothing) Then
                _MeanMaxQueueEoTS.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("MaxEndOfGreenQueueEoTS")
            If (Not childNode Is Nothing) Then
                _MaxEndOfGreenQueueEoTS.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("MaxEndOfRedQueueEoTS")
            If (Not childNode Is Nothing) Then
                _MaxEndOfRedQueueEoTS.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("TxC")
            If (Not childNode Is Nothing) Then
                ' IntNode reads with LoadFromXml here but writes with SaveToXml in WriteText,
                ' unlike DoubleField and ScalarNode, which write with ToXmlValue.
                _TxC.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("TxCValid")
            If (Not childNode Is Nothing) Then
                _TxCValid.ReadXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("PCUFactor")
            If (Not childNode Is Nothing) Then
                _PCUFactor.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("CostOfPenalties")
            If (Not childNode Is Nothing) Then
                _CostOfPenalties.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("ControllerStreamPenalties")
            If (Not childNode Is Nothing) Then
                _ControllerStreamPenalties.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("UnweightedPerformanceIndex")
            If (Not childNode Is Nothing) Then
                _UnweightedPerformanceIndex.LoadFromXml(childNode)
            End If
            childNode = parentNode.SelectSingleNode("PerformanceIndex")
            If (Not childNode Is Nothing) Then
                _PerformanceIndex.LoadFromXml(childNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes XML as plain text in the same sixteen-element order that WriteXml reads, so its
        ''' output can be loaded back element by element.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted, nothing at all is written, not even an empty
            ' Advanced element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
                Dim text As String
                ' The open and close tags use WriteLine while the children use Write, so all
                ' sixteen child elements land on one line between them, for example "<Advanced>",
                ' then
                ' "<DegreeOfSaturationPenalty>0.5</DegreeOfSaturationPenalty><PedGapAcceptingPenalty/>…",
                ' then "</Advanced>".
                writer.WriteLine("<Advanced>")

                ' An empty value still produces a self-closing element, so every element is always
                ' present, and WriteXml will find it and hand it to the field's loader.
                text = _DegreeOfSaturationPenalty.ToXmlValue()
                If (text = "") Then
                    writer.Write("<DegreeOfSaturationPenalty/>")
                Else
                    ' The field's text is placed between the tags exactly as returned, with no
                    ' further escaping at this level.
                    writer.Write("<DegreeOfSaturationPenalty>" & text & "</DegreeOfSaturationPenalty>")
                End If
                text = _PedGapAcceptingPenalty.ToXmlValue()
                If (text = "") Then
                    writer.Write("<PedGapAcceptingPenalty/>")
                Else
                    writer.Write("<PedGapAcceptingPenalty>" & text & "</PedGapAcceptingPenalty>")
                End If
                ' BoolDataItem produces its text through WriteXml, which returns a string here,
                ' rather than ToXmlValue.
                text = _WarmedUp.WriteXml()
                If (text = "") Then
                    writer.Write("<WarmedUp/>")
                Else
                    writer.Write("<WarmedUp>" & text & "</WarmedUp>")
                End If
                text = _WarmedUpError.ToXmlValue()
                If (text = "") Then
                    writer.Write("<WarmedUpError/>")
                Else
                    writer.Write("<WarmedUpError>" & text & "</WarmedUpError>")
                End If
                text = _Converged.WriteXml()
                If (text = "") Then
                    writer.Write("<Converged/>")
                Else
                    writer.Write("<Converged>" & text & "</Converged>")
                End If
                text = _ConvergenceMeasure.ToXmlValue()
                If (text = "") Then
                    writer.Write("<ConvergenceMeasure/>")
                Else
                    writer.Write("<ConvergenceMeasure>" & text & "</ConvergenceMeasure>")
                End If
                ' ScalarNode fields share the DoubleField pattern of ToXmlValue for writing and
                ' LoadFromXml for reading.
                text = _MeanMaxQueueEoTS.ToXmlValue()
                If (text = "") Then
                    writer.Write("<MeanMaxQueueEoTS/>")
                Else
                    writer.Write("<MeanMaxQueueEoTS>" & text & "</MeanMaxQueueEoTS>")
                End If
                text = _MaxEndOfGreenQueueEoTS.ToXmlValue()
                If (text = "") Then
                    writer.Write("<MaxEndOfGreenQueueEoTS/>")
                Else
                    writer.Write("<MaxEndOfGreenQueueEoTS>" & text & "</MaxEndOfGreenQueueEoTS>")
                End If
                text = _MaxEndOfRedQueueEoTS.ToXmlValue()
                If (text = "") Then
                    writer.Write("<MaxEndOfRedQueueEoTS/>")
                Else
                    writer.Write("<MaxEndOfRedQueueEoTS>" & text & "</MaxEndOfRedQueueEoTS>")
                End If
                ' TxC is the one IntNode field, and it is serialized with SaveToXml.
                text = _TxC.SaveToXml()
                If (text = "") Then
                    writer.Write("<TxC/>")
                Else
                    writer.Write("<TxC>" & text & "</TxC>")
                End If
                ' TxCValid is written right after TxC, keeping the element order identical to
                ' WriteXml and AddChild.
                text = _TxCValid.WriteXml()
                If (text = "") Then
                    writer.Write("<TxCValid/>")
                Else
                    writer.Write("<TxCValid>" & text & "</TxCValid>")
                End If
                text = _PCUFactor.ToXmlValue()
                If (text = "") Then
                    writer.Write("<PCUFactor/>")
                Else
                    writer.Write("<PCUFactor>" & text & "</PCUFactor>")
                End If
                text = _CostOfPenalties.ToXmlValue()
                If (text = "") Then
                    writer.Write("<CostOfPenalties/>")
                Else
                    writer.Write("<CostOfPenalties>" & text & "</CostOfPenalties>")
                End If
                text = _ControllerStreamPenalties.ToXmlValue()
                If (text = "") Then
                    writer.Write("<ControllerStreamPenalties/>")
                Else
                    writer.Write("<ControllerStreamPenalties>" & text & "</ControllerStreamPenalties>")
                End If
                text = _UnweightedPerformanceIndex.ToXmlValue()
                If (text = "") Then
                    writer.Write("<UnweightedPerformanceIndex/>")
                Else
                    writer.Write("<UnweightedPerformanceIndex>" & text & "</UnweightedPerformanceIndex>")
                End If
                ' PerformanceIndex is the last child written, matching its position as the last
                ' field everywhere else in the class.
                text = _PerformanceIndex.ToXmlValue()
                If (text = "") Then
                    writer.Write("<PerformanceIndex/>")
                Else
                    writer.Write("<PerformanceIndex>" & text & "</PerformanceIndex>")
                End If

                ' Closes the block with a line break, so the next block a caller writes starts on
                ' a fresh line.
                writer.WriteLine("</Advanced>")
            End If
        End Sub

        ''' <summary>
        ''' A single handler serves all sixteen fields. It forwards the original sender, so
        ''' listeners see which field changed rather than this object.
        ''' </summary>
        Private Sub OnItemDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) _
            Handles _DegreeOfSaturationPenalty.DataChangedEvent, _PedGapAcceptingPenalty.DataChangedEvent,
                    _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent,
                    _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent,
                    _MeanMaxQueueEoTS.DataChangedEvent, _MaxEndOfGreenQueueEoTS.DataChangedEvent,
                    _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent,
                    _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent,
                    _CostOfPenalties.DataChangedEvent, _ControllerStreamPenalties.DataChangedEvent,
                    _UnweightedPerformanceIndex.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            ' Listeners attached only to this object still learn of every field change, without
            ' subscribing to each field.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

#End Region

#Region "   Properties  "

        ''' <summary>
        ''' Returns the typed parent given at construction; it is Nothing after Dispose, or after a
        ''' Merge called with a Nothing parent.
        ''' </summary>
        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.TrafficStreamResults
            Get
                Return parentResults
            End Get
        End Property
        ''' <summary>
        ''' Private so the hierarchy interface sees the parent as an IModelObject, while callers of
        ''' the class use the typed Parent above; both read the same field.
        ''' </summary>
        Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return parentResults
            End Get
        End Property

        ''' <summary>
        ''' Shared with any clone made by Merge, since the clone constructor takes this element from
        ''' the source object.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return schemaElement
            End Get
        End Property

        ''' <summary>
        ''' WithEvents is what lets the Handles clause on OnItemDataChanged attach to whatever
        ''' DoubleField is assigned here. Assigning a new object moves the subscription to it.
        ''' </summary>
        Private WithEvents _DegreeOfSaturationPenalty As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property DegreeOfSaturationPenalty() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.DegreeOfSaturationPenalty
            Get
                ' Returns the live field object, so callers change the value through the field
                ' itself; the property cannot swap in a different field.
                Return _DegreeOfSaturationPenalty
            End Get
        End Property

        Private WithEvents _PedGapAcceptingPenalty As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedGapAcceptingPenalty() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PedGapAcceptingPenalty
            Get
                Return _PedGapAcceptingPenalty
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents like every other field, so its change events reach
        ''' OnItemDataChanged.
        ''' </summary>
        Private WithEvents _WarmedUp As BoolDataItem
        <CollectionItem(True, False)> _
        Public ReadOnly Property WarmedUp() As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUp
            Get
                Return _WarmedUp
            End Get
        End Property

        Private WithEvents _WarmedUpError As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property WarmedUpError() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUpError
            Get
                Return _WarmedUpError
            End Get
        End Property

        Private WithEvents _Converged As BoolDataItem
        <CollectionItem(True, False)> _
        Public ReadOnly Property Converged() As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.Converged
            Get
                Return _Converged
            End Get
        End Property

        Private WithEvents _ConvergenceMeasure As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property ConvergenceMeasure() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ConvergenceMeasure
            Get
                Return _ConvergenceMeasure
            End Get
        End Property

        ''' <summary>
        ''' ScalarNode is used for all three EoTS queue values; they take part in copying, reading,
        ''' writing and events in the same way as the DoubleField values.
        ''' </summary>
        Private WithEvents _MeanMaxQueueEoTS As ScalarNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property MeanMaxQueueEoTS() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MeanMaxQueueEoTS
            Get
                Return _MeanMaxQueueEoTS
            End Get
        End Property

        Private WithEvents _MaxEndOfGreenQueueEoTS As ScalarNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property MaxEndOfGreenQueueEoTS() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfGreenQueueEoTS
            Get
                Return _MaxEndOfGreenQueueEoTS
            End Get
        End Property

        Private WithEvents _MaxEndOfRedQueueEoTS As ScalarNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property MaxEndOfRedQueueEoTS() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfRedQueueEoTS
            Get
                Return _MaxEndOfRedQueueEoTS
            End Get
        End Property

        ''' <summary>
        ''' The only IntNode field; its write method differs from the other types, as WriteText
        ''' shows.
        ''' </summary>
        Private WithEvents _TxC As IntNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property TxC() As IntNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxC
            Get
                Return _TxC
            End Get
        End Property

        ''' <summary>
        ''' Kept next to TxC in every field list, and copied, read and written right after it.
        ''' </summary>
        Private WithEvents _TxCValid As BoolDataItem
        <CollectionItem(True, False)> _
        Public ReadOnly Property TxCValid() As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxCValid
            Get
                Return _TxCValid
            End Get
        End Property

        ''' <summary>
        ''' Follows the same DoubleField pattern as the penalty and index fields around it.
        ''' </summary>
        Private WithEvents _PCUFactor As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property PCUFactor() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PCUFactor
            Get
                Return _PCUFactor
            End Get
        End Property

        Private WithEvents _CostOfPenalties As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property CostOfPenalties() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.CostOfPenalties
            Get
                Return _CostOfPenalties
            End Get
        End Property

        Private WithEvents _ControllerStreamPenalties As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property ControllerStreamPenalties() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ControllerStreamPenalties
            Get
                Return _ControllerStreamPenalties
            End Get
        End Property

        ''' <summary>
        ''' Kept separate from PerformanceIndex; both are copied, loaded and written independently,
        ''' and neither is derived from the other in this class.
        ''' </summary>
        Private WithEvents _UnweightedPerformanceIndex As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property UnweightedPerformanceIndex() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.UnweightedPerformanceIndex
            Get
                Return _UnweightedPerformanceIndex
            End Get
        End Property

        Private WithEvents _PerformanceIndex As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property PerformanceIndex() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PerformanceIndex
            Get
                ' The last property in the field list; any new field should be added to the
                ' constructors, Dispose, AddChild, WriteXml, WriteText and the Handles list as
                ' well.
                Return _PerformanceIndex
            End Get
        End Property

#End Region

#Region "   Events   "

        ''' <summary>
        ''' Raised only from OnItemDataChanged, and it carries the changed field as sender together
        ''' with that field's own change args.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

    End Class
End Namespace
