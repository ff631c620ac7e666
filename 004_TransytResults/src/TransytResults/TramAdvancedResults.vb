' Holds sixteen named result values as typed field objects that belong to a TramResults parent.
' The constructors create every field against this object, then either set default values or, when
' cloning, reuse the source's field schemas. Merge combines the clone constructor with AddChild to
' produce a value copy under a new parent. WriteXml loads values from child elements of an XML
' node, and WriteText writes them back inside an <Advanced> element using the same child names, so
' the two methods must keep matching name lists. Every field's DataChangedEvent is forwarded
' through OnDataChanged, and Dispose releases every field, after which the field properties return
' Nothing.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports Utilities.DataModelUtilities

Namespace TransytResults
''' <summary>
''' Each value lives in its own field object, which is created with this instance as its owner.
''' Adding a value therefore means touching both constructors, Dispose, AddChild, WriteXml,
''' WriteText and the Handles list of OnDataChanged, or that value will be skipped by the path that
''' was missed.
''' </summary>
Public Class TramAdvancedResults
    Implements IDisposable
    Implements IModelObject
    Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced

    ''' <summary>
    ''' Raised only by OnDataChanged, so listeners hear about changes to the child fields rather
    ''' than to this object directly.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by every constructor and cleared by Dispose without disposing the parent, so this object
    ''' never owns its parent.
    ''' </summary>
    Private _Parent As TramResults

    Public ReadOnly Property Parent As TramResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Explicit interface implementation that hands out the same parent as IModelObject, keeping
    ''' the public Parent property strongly typed as TramResults.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Fixed at construction time. It is either looked up under the parent's schema or shared with
    ''' a cloned source, and WriteText passes it to the permission check.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement

    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Each WithEvents backing field is listed in the Handles clause of OnDataChanged. Because of
    ''' that, assigning Nothing in Dispose also detaches the handler.
    ''' </summary>
    Private WithEvents _DegreeOfSaturationPenalty As DoubleField
    ''' <summary>
    ''' Returns the live field object rather than a copy of its value, so callers read and change
    ''' the value through it. After Dispose it returns Nothing.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturationPenalty As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.DegreeOfSaturationPenalty
        Get
            Return _DegreeOfSaturationPenalty
        End Get
    End Property

    Private WithEvents _PedGapAcceptingPenalty As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PedGapAcceptingPenalty As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PedGapAcceptingPenalty
        Get
            Return _PedGapAcceptingPenalty
        End Get
    End Property

    Private WithEvents _WarmedUp As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property WarmedUp As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUp
        Get
            Return _WarmedUp
        End Get
    End Property

    Private WithEvents _WarmedUpError As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property WarmedUpError As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUpError
        Get
            Return _WarmedUpError
        End Get
    End Property

    Private WithEvents _Converged As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property Converged As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.Converged
        Get
            Return _Converged
        End Get
    End Property

    Private WithEvents _ConvergenceMeasure As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property ConvergenceMeasure As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ConvergenceMeasure
        Get
            Return _ConvergenceMeasure
        End Get
    End Property

    Private WithEvents _MeanMaxQueueEoTS As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueueEoTS As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MeanMaxQueueEoTS
        Get
            Return _MeanMaxQueueEoTS
        End Get
    End Property

    Private WithEvents _MaxEndOfGreenQueueEoTS As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MaxEndOfGreenQueueEoTS As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfGreenQueueEoTS
        Get
            Return _MaxEndOfGreenQueueEoTS
        End Get
    End Property

    Private WithEvents _MaxEndOfRedQueueEoTS As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MaxEndOfRedQueueEoTS As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfRedQueueEoTS
        Get
            Return _MaxEndOfRedQueueEoTS
        End Get
    End Property

    ''' <summary>
    ''' TxC is the only IntNode, so WriteText serialises it with SaveToXml instead of ToXmlValue.
    ''' </summary>
    Private WithEvents _TxC As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property TxC As IntNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxC
        Get
            Return _TxC
        End Get
    End Property

    Private WithEvents _TxCValid As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property TxCValid As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxCValid
        Get
            Return _TxCValid
        End Get
    End Property

    Private WithEvents _PCUFactor As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PCUFactor As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PCUFactor
        Get
            Return _PCUFactor
        End Get
    End Property

    Private WithEvents _CostOfPenalties As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property CostOfPenalties As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.CostOfPenalties
        Get
            Return _CostOfPenalties
        End Get
    End Property

    Private WithEvents _ControllerStreamPenalties As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property ControllerStreamPenalties As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ControllerStreamPenalties
        Get
            Return _ControllerStreamPenalties
        End Get
    End Property

    Private WithEvents _UnweightedPerformanceIndex As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property UnweightedPerformanceIndex As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.UnweightedPerformanceIndex
        Get
            Return _UnweightedPerformanceIndex
        End Get
    End Property

    Private WithEvents _PerformanceIndex As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property

    ''' <summary>
    ''' Shortcut for the usual case: build against the parent's schema and give every field its
    ''' default value.
    ''' </summary>
    Public Sub New(ByVal parentIn As TramResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Pass SetDefaults as False to skip InitializeFieldValue, which leaves each field as its own
    ''' constructor made it, for example when values will be loaded afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As TramResults, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' Dereferences parentIn straight away, so a Nothing parent throws NullReferenceException
        ' here. The schema is found by the child name "Advanced" under the parent's schema.
        _Schema = _Parent.Schema.Children("Advanced")
        ' Fields are created by name against this object. They all have to exist before the
        ' defaults block below, which passes each one to InitializeFieldValue.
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

        ' Defaults are applied in the same order as the fields were created. Each call handles one
        ' field only, so the order has no effect on the result.
        If SetDefaults Then
            UtilDataModel.InitializeFieldValue(_DegreeOfSaturationPenalty)
            UtilDataModel.InitializeFieldValue(_PedGapAcceptingPenalty)
            UtilDataModel.InitializeFieldValue(_WarmedUp)
            UtilDataModel.InitializeFieldValue(_WarmedUpError)
            UtilDataModel.InitializeFieldValue(_Converged)
            UtilDataModel.InitializeFieldValue(_ConvergenceMeasure)
            UtilDataModel.InitializeFieldValue(_MeanMaxQueueEoTS)
            UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueueEoTS)
            UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueueEoTS)
            UtilDataModel.InitializeFieldValue(_TxC)
            UtilDataModel.InitializeFieldValue(_TxCValid)
            UtilDataModel.InitializeFieldValue(_PCUFactor)
            UtilDataModel.InitializeFieldValue(_CostOfPenalties)
            UtilDataModel.InitializeFieldValue(_ControllerStreamPenalties)
            UtilDataModel.InitializeFieldValue(_UnweightedPerformanceIndex)
            UtilDataModel.InitializeFieldValue(_PerformanceIndex)
        End If
    End Sub

    ''' <summary>
    ''' Builds a clone shell: the schema objects come from itemToClone, but no values are copied and
    ''' no defaults are set. Merge fills in the values afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TramResults, ByVal itemToClone As TramAdvancedResults)
        _Parent = parentIn
        ' Reuses the source's schema object instead of looking it up under parentIn, so the clone
        ' works even when the new parent's schema is different.
        _Schema = itemToClone.Schema
        ' Each field is built from the matching source field's schema rather than from a name.
        ' Because of this, itemToClone must not be disposed yet, since its fields would be
        ' Nothing.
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

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Set once by Dispose and never cleared, so IsDisposed stays True from then on.
    ''' </summary>
    Private m_IsDisposed As Boolean

    ''' <summary>
    ''' A second call does nothing because of the flag check. When isDisposing is False, only the
    ''' flag is set and the fields are left alone.
    ''' </summary>
    Protected Overridable Sub Dispose(isDisposing As Boolean)
        If Not m_IsDisposed Then
            If isDisposing Then
                ' Each field is disposed and then set to Nothing. Afterwards, AddChild, WriteXml
                ' and WriteText would throw NullReferenceException on the first field they touch.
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

                ' Drops only the reference; the parent is still owned and disposed elsewhere.
                _Parent = Nothing
                ' free other managed objects that implement
                ' IDisposable only
            End If
            ' Set outside the isDisposing branch, so even a Dispose(False) call marks the object
            ' as disposed.
            m_IsDisposed = True
        End If
    End Sub

    ''' <summary>
    ''' The public entry point always takes the managed path by calling Dispose(True).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' do not change this code.  Put cleanup code in Dispose(isDisposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime that cleanup has already run, so no finalizer call is needed for this
        ' instance.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new object and leaves this one unchanged. DirectCast throws InvalidCastException
    ''' when parentIn is not a TramResults.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim Parent As TramResults = DirectCast(parentIn, TramResults)
        ' The clone constructor copies only the schemas, so at this point the result's fields
        ' exist but hold no values from Me.
        Dim result As New TramAdvancedResults(Parent, Me)
        ' Copies every value from Me into the new object, which completes the copy under the new
        ' parent.
        result.AddChild(Me)
        Return result
    End Function

    ''' <summary>
    ''' Overwrites every field of this object with the matching field of source; it does not attach
    ''' source as a child. source must be an TramAdvancedResults, or DirectCast throws
    ''' InvalidCastException. Merge relies on this to fill a clone.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Values are copied field by field in the same fixed order used elsewhere. If a copy
        ' throws partway through, the fields before it already hold the source's values.
        Dim item As TramAdvancedResults = DirectCast(source, TramAdvancedResults)
        _DegreeOfSaturationPenalty.CopyFrom(item._DegreeOfSaturationPenalty)
        _PedGapAcceptingPenalty.CopyFrom(item._PedGapAcceptingPenalty)
        _WarmedUp.CopyFrom(item._WarmedUp)
        _WarmedUpError.CopyFrom(item._WarmedUpError)
        _Converged.CopyFrom(item._Converged)
        _ConvergenceMeasure.CopyFrom(item._ConvergenceMeasure)
        _MeanMaxQueueEoTS.CopyFrom(item._MeanMaxQueueEoTS)
        _MaxEndOfGreenQueueEoTS.CopyFrom(item._MaxEndOfGreenQueueEoTS)
        _MaxEndOfRedQueueEoTS.CopyFrom(item._MaxEndOfRedQueueEoTS)
        _TxC.CopyFrom(item._TxC)
        _TxCValid.CopyFrom(item._TxCValid)
        _PCUFactor.CopyFrom(item._PCUFactor)
        _CostOfPenalties.CopyFrom(item._CostOfPenalties)
        _ControllerStreamPenalties.CopyFrom(item._ControllerStreamPenalties)
        _UnweightedPerformanceIndex.CopyFrom(item._UnweightedPerformanceIndex)
        _PerformanceIndex.CopyFrom(item._PerformanceIndex)
    End Sub

    ''' <summary>
    ''' In spite of its name, this method reads. For each known child element it loads the matching
    ''' field, and it writes nothing to xmlNode.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim node As XmlNode
        ' The unqualified name selects a direct child element of xmlNode. When several share the
        ' name, SelectSingleNode returns the first one.
        node = xmlNode.SelectSingleNode("DegreeOfSaturationPenalty")
        ' If the element is missing, the field keeps its current value, so a partial XML block
        ' updates only the values it contains.
        If node IsNot Nothing Then _DegreeOfSaturationPenalty.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("PedGapAcceptingPenalty")
        If node IsNot Nothing Then _PedGapAcceptingPenalty.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("WarmedUp")
        ' The BoolDataItem fields (WarmedUp, Converged, TxCValid) are read with ReadXml, while the
        ' numeric fields use LoadFromXml.
        If node IsNot Nothing Then _WarmedUp.ReadXml(node)
        node = xmlNode.SelectSingleNode("WarmedUpError")
        If node IsNot Nothing Then _WarmedUpError.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("Converged")
        If node IsNot Nothing Then _Converged.ReadXml(node)
        node = xmlNode.SelectSingleNode("ConvergenceMeasure")
        If node IsNot Nothing Then _ConvergenceMeasure.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("MeanMaxQueueEoTS")
        If node IsNot Nothing Then _MeanMaxQueueEoTS.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("MaxEndOfGreenQueueEoTS")
        If node IsNot Nothing Then _MaxEndOfGreenQueueEoTS.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("MaxEndOfRedQueueEoTS")
        If node IsNot Nothing Then _MaxEndOfRedQueueEoTS.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("TxC")
        If node IsNot Nothing Then _TxC.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("TxCValid")
        If node IsNot Nothing Then _TxCValid.ReadXml(node)
        node = xmlNode.SelectSingleNode("PCUFactor")
        If node IsNot Nothing Then _PCUFactor.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("CostOfPenalties")
        If node IsNot Nothing Then _CostOfPenalties.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("ControllerStreamPenalties")
        If node IsNot Nothing Then _ControllerStreamPenalties.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("UnweightedPerformanceIndex")
        If node IsNot Nothing Then _UnweightedPerformanceIndex.LoadFromXml(node)
        node = xmlNode.SelectSingleNode("PerformanceIndex")
        If node IsNot Nothing Then _PerformanceIndex.LoadFromXml(node)

    End Sub

    ''' <summary>
    ''' Writes the values as XML text using the same element names that WriteXml looks up, so the
    ''' output can be read back in.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted for this object, nothing is written at all, not even
        ' the <Advanced> wrapper.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            ' Only the opening and closing tags end with a line break. All sixteen value elements
            ' are written with Write, so they appear together on a single line between them.
            streamWriter.WriteLine("<Advanced>")
            Dim value As String
            value = _DegreeOfSaturationPenalty.ToXmlValue()
            ' An empty value becomes a self-closing element. For example, a PCUFactor value of
            ' "1.5" gives <PCUFactor>1.5</PCUFactor>, while "" gives <PCUFactor/>.
            If value = "" Then
                streamWriter.Write("<DegreeOfSaturationPenalty/>")
            Else
                streamWriter.Write("<DegreeOfSaturationPenalty>" + value + "</DegreeOfSaturationPenalty>")
            End If
            value = _PedGapAcceptingPenalty.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<PedGapAcceptingPenalty/>")
            Else
                streamWriter.Write("<PedGapAcceptingPenalty>" + value + "</PedGapAcceptingPenalty>")
            End If
            ' The BoolDataItem fields produce their text with WriteXml rather than ToXmlValue, and
            ' their output goes through the same empty-or-wrapped test.
            value = _WarmedUp.WriteXml()
            If value = "" Then
                streamWriter.Write("<WarmedUp/>")
            Else
                streamWriter.Write("<WarmedUp>" + value + "</WarmedUp>")
            End If
            value = _WarmedUpError.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<WarmedUpError/>")
            Else
                streamWriter.Write("<WarmedUpError>" + value + "</WarmedUpError>")
            End If
            value = _Converged.WriteXml()
            If value = "" Then
                streamWriter.Write("<Converged/>")
            Else
                streamWriter.Write("<Converged>" + value + "</Converged>")
            End If
            value = _ConvergenceMeasure.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<ConvergenceMeasure/>")
            Else
                streamWriter.Write("<ConvergenceMeasure>" + value + "</ConvergenceMeasure>")
            End If
            value = _MeanMaxQueueEoTS.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<MeanMaxQueueEoTS/>")
            Else
                streamWriter.Write("<MeanMaxQueueEoTS>" + value + "</MeanMaxQueueEoTS>")
            End If
            value = _MaxEndOfGreenQueueEoTS.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<MaxEndOfGreenQueueEoTS/>")
            Else
                streamWriter.Write("<MaxEndOfGreenQueueEoTS>" + value + "</MaxEndOfGreenQueueEoTS>")
            End If
            value = _MaxEndOfRedQueueEoTS.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<MaxEndOfRedQueueEoTS/>")
            Else
                streamWriter.Write("<MaxEndOfRedQueueEoTS>" + value + "</MaxEndOfRedQueueEoTS>")
            End If
            ' IntNode produces its text with SaveToXml; the output is wrapped the same way as the
            ' other values.
            value = _TxC.SaveToXml()
            If value = "" Then
                streamWriter.Write("<TxC/>")
            Else
                streamWriter.Write("<TxC>" + value + "</TxC>")
            End If
            value = _TxCValid.WriteXml()
            If value = "" Then
                streamWriter.Write("<TxCValid/>")
            Else
                streamWriter.Write("<TxCValid>" + value + "</TxCValid>")
            End If
            value = _PCUFactor.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<PCUFactor/>")
            Else
                streamWriter.Write("<PCUFactor>" + value + "</PCUFactor>")
            End If
            value = _CostOfPenalties.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<CostOfPenalties/>")
            Else
                streamWriter.Write("<CostOfPenalties>" + value + "</CostOfPenalties>")
            End If
            value = _ControllerStreamPenalties.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<ControllerStreamPenalties/>")
            Else
                streamWriter.Write("<ControllerStreamPenalties>" + value + "</ControllerStreamPenalties>")
            End If
            value = _UnweightedPerformanceIndex.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<UnweightedPerformanceIndex/>")
            Else
                streamWriter.Write("<UnweightedPerformanceIndex>" + value + "</UnweightedPerformanceIndex>")
            End If
            value = _PerformanceIndex.ToXmlValue()
            If value = "" Then
                streamWriter.Write("<PerformanceIndex/>")
            Else
                streamWriter.Write("<PerformanceIndex>" + value + "</PerformanceIndex>")
            End If
            ' Closes the wrapper that was opened above; both tags sit inside the permission check,
            ' so they are either written together or not at all.
            streamWriter.WriteLine("</Advanced>")
        End If
    End Sub

    ''' <summary>
    ''' Bubbles every child field's change up as this object's DataChangedEvent. A field missing
    ''' from this Handles list would change without listeners hearing about it.
    ''' </summary>
    Private Sub OnDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent, _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent, _MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent, _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent, _ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        ' Passes on the original sender and arguments unchanged, so a listener can tell which
        ' field changed.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class

End Namespace
