' Holds sixteen advanced result values for one ResultsNode parent, each as a typed field object
' created by name under this object. Values arrive in one of three ways: the constructors
' (optionally with defaults), AddChild, which copies them from another instance, and WriteXml,
' which loads them from matching child XML nodes. WriteText sends them out as an <Advanced> text
' block. Merge pairs the cloning constructor with AddChild to make a copy under a new parent.
' Every field's change event is forwarded through one handler as this object's own
' DataChangedEvent, and Dispose releases the fields and the parent link.
Option Explicit On
Option Strict On

Imports System.Xml

Namespace TransytResults
''' <summary>
''' Adding a value means touching every per-field list in the same order: the field and property,
''' both field-creating constructors, the SetDefaults block, Dispose, AddChild, WriteXml, WriteText
''' and the Handles clause of OnItemDataChanged. Missing one leaves that value unset, uncopied,
''' unsaved or silent.
''' </summary>
Public Class FeederPathSegmentAdvancedResults
    Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsAdvanced


    ''' <summary>
    ''' Raised only by OnItemDataChanged, which passes on the original sender and arguments of
    ''' whichever field changed.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent


    ''' <summary>
    ''' Set once by the constructors and cleared to Nothing by Dispose, so Parent returns Nothing
    ''' after disposal.
    ''' </summary>
    Private m_Parent As ResultsNode
    Public ReadOnly Property Parent() As ResultsNode
        Get
            Return m_Parent
        End Get
    End Property
    ''' <summary>
    ''' Gives the same parent object through the IHierarchyNode interface, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' The schema element for the whole block. The first constructors read it from the parent
    ''' schema's "Advanced" child, while the cloning constructor takes it from the source instance.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property


    ''' <summary>
    ''' Each backing field is declared WithEvents so the Handles clause on OnItemDataChanged wires
    ''' it automatically; reassigning a field also moves that wiring to the new object.
    ''' </summary>
    Private WithEvents _DegreeOfSaturationPenalty As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturationPenalty() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.DegreeOfSaturationPenalty
        Get
            Return _DegreeOfSaturationPenalty
        End Get
    End Property
    Private WithEvents _PedGapAcceptingPenalty As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property PedGapAcceptingPenalty() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PedGapAcceptingPenalty
        Get
            Return _PedGapAcceptingPenalty
        End Get
    End Property
    Private WithEvents _WarmedUp As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property WarmedUp() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUp
        Get
            Return _WarmedUp
        End Get
    End Property
    Private WithEvents _WarmedUpError As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property WarmedUpError() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUpError
        Get
            Return _WarmedUpError
        End Get
    End Property
    Private WithEvents _Converged As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property Converged() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.Converged
        Get
            Return _Converged
        End Get
    End Property
    Private WithEvents _ConvergenceMeasure As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property ConvergenceMeasure() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ConvergenceMeasure
        Get
            Return _ConvergenceMeasure
        End Get
    End Property
    ''' <summary>
    ''' The three queue values use ScalarNode rather than DoubleField, but they are read and written
    ''' with the same LoadFromXml and ToXmlValue calls.
    ''' </summary>
    Private WithEvents _MeanMaxQueueEoTS As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueueEoTS() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MeanMaxQueueEoTS
        Get
            Return _MeanMaxQueueEoTS
        End Get
    End Property
    Private WithEvents _MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MaxEndOfGreenQueueEoTS() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfGreenQueueEoTS
        Get
            Return _MaxEndOfGreenQueueEoTS
        End Get
    End Property
    Private WithEvents _MaxEndOfRedQueueEoTS As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MaxEndOfRedQueueEoTS() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfRedQueueEoTS
        Get
            Return _MaxEndOfRedQueueEoTS
        End Get
    End Property

    ''' <summary>
    ''' TxC is the only IntNode; it loads with LoadFromXml but writes with SaveToXml rather than
    ''' ToXmlValue.
    ''' </summary>
    Private WithEvents _TxC As DataTypes.IntNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property TxC() As DataTypes.IntNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxC
        Get
            Return _TxC
        End Get
    End Property

    Private WithEvents _TxCValid As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property TxCValid() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxCValid
        Get
            Return _TxCValid
        End Get
    End Property


    Private WithEvents _PCUFactor As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property PCUFactor() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PCUFactor
        Get
            Return _PCUFactor
        End Get
    End Property
    Private WithEvents _CostOfPenalties As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property CostOfPenalties() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.CostOfPenalties
        Get
            Return _CostOfPenalties
        End Get
    End Property
    Private WithEvents _ControllerStreamPenalties As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property ControllerStreamPenalties() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ControllerStreamPenalties
        Get
            Return _ControllerStreamPenalties
        End Get
    End Property
    Private WithEvents _UnweightedPerformanceIndex As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property UnweightedPerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.UnweightedPerformanceIndex
        Get
            Return _UnweightedPerformanceIndex
        End Get
    End Property
    Private WithEvents _PerformanceIndex As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property

    ''' <summary>
    ''' Shorthand for the two-argument constructor with SetDefaults True, so every field is given
    ''' its initial value.
    ''' </summary>
    Public Sub New(parentIn As ResultsNode)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read straight away to find the
    ''' "Advanced" child.
    ''' </summary>
    Public Sub New(parentIn As ResultsNode, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        m_Schema = m_Parent.Schema.Children("Advanced")


        ' Each field is created by name with this instance as its owner. The m_Schema assignment
        ' above therefore has to come first, in case the fields resolve their schema through this
        ' owner.
        _DegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, "DegreeOfSaturationPenalty")
        _PedGapAcceptingPenalty = New DataTypes.DoubleField(Me, "PedGapAcceptingPenalty")
        _WarmedUp = New DataTypes.BoolDataItem(Me, "WarmedUp")
        _WarmedUpError = New DataTypes.DoubleField(Me, "WarmedUpError")
        _Converged = New DataTypes.BoolDataItem(Me, "Converged")
        _ConvergenceMeasure = New DataTypes.DoubleField(Me, "ConvergenceMeasure")
        _MeanMaxQueueEoTS = New DataTypes.ScalarNode(Me, "MeanMaxQueueEoTS")
        _MaxEndOfGreenQueueEoTS = New DataTypes.ScalarNode(Me, "MaxEndOfGreenQueueEoTS")
        _MaxEndOfRedQueueEoTS = New DataTypes.ScalarNode(Me, "MaxEndOfRedQueueEoTS")
        _TxC = New DataTypes.IntNode(Me, "TxC")
        _TxCValid = New DataTypes.BoolDataItem(Me, "TxCValid")
        _PCUFactor = New DataTypes.DoubleField(Me, "PCUFactor")
        _CostOfPenalties = New DataTypes.DoubleField(Me, "CostOfPenalties")
        _ControllerStreamPenalties = New DataTypes.DoubleField(Me, "ControllerStreamPenalties")
        _UnweightedPerformanceIndex = New DataTypes.DoubleField(Me, "UnweightedPerformanceIndex")
        _PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")

        ' With SetDefaults False the fields are left as their constructors made them, e.g. when
        ' values are about to be loaded from XML or copied in.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturationPenalty)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedGapAcceptingPenalty)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WarmedUp)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WarmedUpError)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Converged)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConvergenceMeasure)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueueEoTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueueEoTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueueEoTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TxC)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TxCValid)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CostOfPenalties)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStreamPenalties)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedPerformanceIndex)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
        End If
    End Sub

    ''' <summary>
    ''' Builds empty counterparts of itemToClone's fields from each source field's Schema rather
    ''' than by name. No values are copied here; Merge follows up with AddChild for that.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsNode, ByVal itemToClone As FeederPathSegmentAdvancedResults)
        m_Parent = parentIn
        ' Taking the schema from the source means parentIn's own schema is never consulted, so the
        ' copy keeps the source's "Advanced" element even under a different parent.
        m_Schema = itemToClone.Schema

        _DegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturationPenalty.Schema)
        _PedGapAcceptingPenalty = New DataTypes.DoubleField(Me, itemToClone._PedGapAcceptingPenalty.Schema)
        _WarmedUp = New DataTypes.BoolDataItem(Me, itemToClone._WarmedUp.Schema)
        _WarmedUpError = New DataTypes.DoubleField(Me, itemToClone._WarmedUpError.Schema)
        _Converged = New DataTypes.BoolDataItem(Me, itemToClone._Converged.Schema)
        _ConvergenceMeasure = New DataTypes.DoubleField(Me, itemToClone._ConvergenceMeasure.Schema)
        _MeanMaxQueueEoTS = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueueEoTS.Schema)
        _MaxEndOfGreenQueueEoTS = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfGreenQueueEoTS.Schema)
        _MaxEndOfRedQueueEoTS = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfRedQueueEoTS.Schema)
        _TxC = New DataTypes.IntNode(Me, itemToClone._TxC.Schema)
        _TxCValid = New DataTypes.BoolDataItem(Me, itemToClone._TxCValid.Schema)
        _PCUFactor = New DataTypes.DoubleField(Me, itemToClone._PCUFactor.Schema)
        _CostOfPenalties = New DataTypes.DoubleField(Me, itemToClone._CostOfPenalties.Schema)
        _ControllerStreamPenalties = New DataTypes.DoubleField(Me, itemToClone._ControllerStreamPenalties.Schema)
        _UnweightedPerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._UnweightedPerformanceIndex.Schema)
        _PerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._PerformanceIndex.Schema)
    End Sub


    ''' <summary>
    ''' True once Dispose has run by either path, even when only the non-disposing path was taken.
    ''' </summary>
    Private m_Disposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_Disposed
        End Get
    End Property

    ''' <summary>
    ''' The m_Disposed guard makes a second call a no-op, so fields already set to Nothing are never
    ''' disposed twice.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_Disposed Then
            ' The fields are released only on the explicit Dispose path. Setting each to Nothing
            ' after disposing it also unhooks its DataChangedEvent from OnItemDataChanged, because
            ' the fields are WithEvents.
            If disposing Then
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

                ' Dropping the parent link ends the reference upward. Any later call that touches
                ' a field or the parent will meet Nothing, so the object must not be used after
                ' disposal.
                m_Parent = Nothing
            End If
        End If
        ' Set outside both If blocks, so the object counts as disposed even when disposing is
        ' False.
        m_Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        ' Tells the runtime that this object needs no finalization once its fields have been
        ' released.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new instance under newParent that holds the same values; Me itself is left
    ''' unchanged.
    ''' </summary>
    Public Function Merge(newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' newParent must be a ResultsNode, or DirectCast throws InvalidCastException.
        Dim ITEM_parent As ResultsNode = DirectCast(newParent, ResultsNode)

        ' The cloning constructor supplies empty fields with the same schemas, and AddChild(Me)
        ' then copies each value across. For example, a PerformanceIndex of 12.5 on Me ends up as
        ' 12.5 on ITEM.
        Dim ITEM As New FeederPathSegmentAdvancedResults(ITEM_parent, Me)
        ITEM.AddChild(Me)

        Return ITEM
    End Function

    ''' <summary>
    ''' Despite the name, nothing is added as a child. All sixteen values are copied from source
    ''' into this instance's existing fields, overwriting them. source must be an FeederPathSegmentAdvancedResults,
    ''' or DirectCast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim ITEM As FeederPathSegmentAdvancedResults = DirectCast(source, FeederPathSegmentAdvancedResults)

        ' Copies follow the declaration order, field for field. Each target and source field is
        ' the same type, so each CopyFrom pairs like with like.
        _DegreeOfSaturationPenalty.CopyFrom(ITEM._DegreeOfSaturationPenalty)
        _PedGapAcceptingPenalty.CopyFrom(ITEM._PedGapAcceptingPenalty)
        _WarmedUp.CopyFrom(ITEM._WarmedUp)
        _WarmedUpError.CopyFrom(ITEM._WarmedUpError)
        _Converged.CopyFrom(ITEM._Converged)
        _ConvergenceMeasure.CopyFrom(ITEM._ConvergenceMeasure)
        _MeanMaxQueueEoTS.CopyFrom(ITEM._MeanMaxQueueEoTS)
        _MaxEndOfGreenQueueEoTS.CopyFrom(ITEM._MaxEndOfGreenQueueEoTS)
        _MaxEndOfRedQueueEoTS.CopyFrom(ITEM._MaxEndOfRedQueueEoTS)
        _TxC.CopyFrom(ITEM._TxC)
        _TxCValid.CopyFrom(ITEM._TxCValid)
        _PCUFactor.CopyFrom(ITEM._PCUFactor)
        _CostOfPenalties.CopyFrom(ITEM._CostOfPenalties)
        _ControllerStreamPenalties.CopyFrom(ITEM._ControllerStreamPenalties)
        _UnweightedPerformanceIndex.CopyFrom(ITEM._UnweightedPerformanceIndex)
        _PerformanceIndex.CopyFrom(ITEM._PerformanceIndex)
    End Sub

    ''' <summary>
    ''' Despite its name this reads from XML: each child element named after a field is looked up
    ''' under parentNode and loaded into that field.
    ''' </summary>
    Public Sub WriteXml(parentNode As XmlNode) Implements Core.IModelObject.WriteXml

        Dim tempNode As XmlNode

        ' SelectSingleNode takes the field name as a relative XPath, so only direct children of
        ' parentNode with that element name match.
        tempNode = parentNode.SelectSingleNode("DegreeOfSaturationPenalty")
        ' A missing element leaves that field's current value untouched, so a partial XML block
        ' updates only the values it contains.
        If Not tempNode Is Nothing Then
            _DegreeOfSaturationPenalty.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("PedGapAcceptingPenalty")
        If Not tempNode Is Nothing Then
            _PedGapAcceptingPenalty.LoadFromXml(tempNode)
        End If
        ' The three BoolDataItem fields load with ReadXml, while the numeric fields use
        ' LoadFromXml.
        tempNode = parentNode.SelectSingleNode("WarmedUp")
        If Not tempNode Is Nothing Then
            _WarmedUp.ReadXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("WarmedUpError")
        If Not tempNode Is Nothing Then
            _WarmedUpError.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("Converged")
        If Not tempNode Is Nothing Then
            _Converged.ReadXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("ConvergenceMeasure")
        If Not tempNode Is Nothing Then
            _ConvergenceMeasure.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("MeanMaxQueueEoTS")
        If Not tempNode Is Nothing Then
            _MeanMaxQueueEoTS.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("MaxEndOfGreenQueueEoTS")
        If Not tempNode Is Nothing Then
            _MaxEndOfGreenQueueEoTS.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("MaxEndOfRedQueueEoTS")
        If Not tempNode Is Nothing Then
            _MaxEndOfRedQueueEoTS.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("TxC")
        If Not tempNode Is Nothing Then
            _TxC.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("TxCValid")
        If Not tempNode Is Nothing Then
            _TxCValid.ReadXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("PCUFactor")
        If Not tempNode Is Nothing Then
            _PCUFactor.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("CostOfPenalties")
        If Not tempNode Is Nothing Then
            _CostOfPenalties.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("ControllerStreamPenalties")
        If Not tempNode Is Nothing Then
            _ControllerStreamPenalties.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("UnweightedPerformanceIndex")
        If Not tempNode Is Nothing Then
            _UnweightedPerformanceIndex.LoadFromXml(tempNode)
        End If
        tempNode = parentNode.SelectSingleNode("PerformanceIndex")
        If Not tempNode Is Nothing Then
            _PerformanceIndex.LoadFromXml(tempNode)
        End If
    End Sub
    ''' <summary>
    ''' Writes the block as raw text, one element per field, in the same order WriteXml reads them
    ''' back.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the checker rejects this schema nothing at all is written, not even an empty
        ' <Advanced> element.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            Return
        End If


        ' Only the opening and closing tags use WriteLine. The field elements are written with
        ' Write, so they all land on one line that ends with </Advanced>.
        writer.WriteLine("<Advanced>")

        Dim s As String


        s = _DegreeOfSaturationPenalty.ToXmlValue()
        ' An empty value becomes a self-closing tag. For example, "" gives
        ' <DegreeOfSaturationPenalty/>, while a value of 3 gives
        ' <DegreeOfSaturationPenalty>3</DegreeOfSaturationPenalty>.
        If s = "" Then
            writer.Write("<DegreeOfSaturationPenalty/>")
        Else
            ' The value string is concatenated between the tags as it comes back from ToXmlValue;
            ' nothing here changes it.
            writer.Write("<DegreeOfSaturationPenalty>" & s & "</DegreeOfSaturationPenalty>")
        End If
        s = _PedGapAcceptingPenalty.ToXmlValue()
        If s = "" Then
            writer.Write("<PedGapAcceptingPenalty/>")
        Else
            writer.Write("<PedGapAcceptingPenalty>" & s & "</PedGapAcceptingPenalty>")
        End If
        ' Boolean fields produce their text through WriteXml, which returns the string that is
        ' wrapped in the element.
        s = _WarmedUp.WriteXml()
        If s = "" Then
            writer.Write("<WarmedUp/>")
        Else
            writer.Write("<WarmedUp>" & s & "</WarmedUp>")
        End If
        s = _WarmedUpError.ToXmlValue()
        If s = "" Then
            writer.Write("<WarmedUpError/>")
        Else
            writer.Write("<WarmedUpError>" & s & "</WarmedUpError>")
        End If
        s = _Converged.WriteXml()
        If s = "" Then
            writer.Write("<Converged/>")
        Else
            writer.Write("<Converged>" & s & "</Converged>")
        End If
        s = _ConvergenceMeasure.ToXmlValue()
        If s = "" Then
            writer.Write("<ConvergenceMeasure/>")
        Else
            writer.Write("<ConvergenceMeasure>" & s & "</ConvergenceMeasure>")
        End If
        s = _MeanMaxQueueEoTS.ToXmlValue()
        If s = "" Then
            writer.Write("<MeanMaxQueueEoTS/>")
        Else
            writer.Write("<MeanMaxQueueEoTS>" & s & "</MeanMaxQueueEoTS>")
        End If
        s = _MaxEndOfGreenQueueEoTS.ToXmlValue()
        If s = "" Then
            writer.Write("<MaxEndOfGreenQueueEoTS/>")
        Else
            writer.Write("<MaxEndOfGreenQueueEoTS>" & s & "</MaxEndOfGreenQueueEoTS>")
        End If
        s = _MaxEndOfRedQueueEoTS.ToXmlValue()
        If s = "" Then
            writer.Write("<MaxEndOfRedQueueEoTS/>")
        Else
            writer.Write("<MaxEndOfRedQueueEoTS>" & s & "</MaxEndOfRedQueueEoTS>")
        End If
        ' TxC's text comes from SaveToXml, the IntNode counterpart of ToXmlValue, and follows the
        ' same empty-or-wrapped rule.
        s = _TxC.SaveToXml()
        If s = "" Then
            writer.Write("<TxC/>")
        Else
            writer.Write("<TxC>" & s & "</TxC>")
        End If
        s = _TxCValid.WriteXml()
        If s = "" Then
            writer.Write("<TxCValid/>")
        Else
            writer.Write("<TxCValid>" & s & "</TxCValid>")
        End If
        s = _PCUFactor.ToXmlValue()
        If s = "" Then
            writer.Write("<PCUFactor/>")
        Else
            writer.Write("<PCUFactor>" & s & "</PCUFactor>")
        End If
        s = _CostOfPenalties.ToXmlValue()
        If s = "" Then
            writer.Write("<CostOfPenalties/>")
        Else
            writer.Write("<CostOfPenalties>" & s & "</CostOfPenalties>")
        End If
        s = _ControllerStreamPenalties.ToXmlValue()
        If s = "" Then
            writer.Write("<ControllerStreamPenalties/>")
        Else
            writer.Write("<ControllerStreamPenalties>" & s & "</ControllerStreamPenalties>")
        End If
        s = _UnweightedPerformanceIndex.ToXmlValue()
        If s = "" Then
            writer.Write("<UnweightedPerformanceIndex/>")
        Else
            writer.Write("<UnweightedPerformanceIndex>" & s & "</UnweightedPerformanceIndex>")
        End If
        s = _PerformanceIndex.ToXmlValue()
        If s = "" Then
            writer.Write("<PerformanceIndex/>")
        Else
            writer.Write("<PerformanceIndex>" & s & "</PerformanceIndex>")
        End If


        writer.WriteLine("</Advanced>")
    End Sub

    ''' <summary>
    ''' A single handler serves all sixteen fields, so a listener on this object sees each field's
    ''' change with that field as the sender, not this object.
    ''' </summary>
    Private Sub OnItemDataChanged(ByVal sender As Core.IHierarchyNode, ByVal eventargs As Core.IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent, _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent, _MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent, _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent, _ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, eventargs)
    End Sub
End Class
End Namespace
