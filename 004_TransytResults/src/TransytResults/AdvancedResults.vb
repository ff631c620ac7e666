' Holds sixteen result values for the "Advanced" schema child of a CollectionResults parent and
' ties them into the data-model hierarchy. There are nine DoubleFields, three BoolDataItems, three
' ScalarNodes and one IntNode. Construction binds each value to this object, either by name with
' optional default initialisation or by reusing another instance's schema objects. Merge builds
' such a clone and then calls AddChild to copy the values across. WriteXml loads values from an
' XML node, WriteText streams them out as tags, and every field's change event is re-raised as
' this object's DataChangedEvent.
Option Strict Off
Option Explicit On

Imports System.Xml

Namespace TransytResults
Public Class AdvancedResults
Implements IDisposable
Implements Core.IModelObject
Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced

	''' <summary>
	''' Raised only by HandleValueChanged, which passes on the originating field as the sender
	''' rather than this object.
	''' </summary>
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
	''' <summary>
	''' Set once by either constructor and cleared to Nothing by Dispose(True), after which Parent
	''' returns Nothing.
	''' </summary>
	Private lParent As TRANSYTDataModel.TRANSYTData.CollectionResults
	Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.CollectionResults
		Get
			Parent = lParent
		End Get
	End Property

	''' <summary>
	''' Exposes the same parent through the IHierarchyNode interface only, typed as IModelObject;
	''' the public Parent property returns it with its concrete CollectionResults type.
	''' </summary>
	Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			IHierarchyNode_Parent = lParent
		End Get
	End Property

	' Schema information 

	Private ReadOnly lSchema As SchemaModel.SchemaElement
	''' <summary>
	''' Either the "Advanced" child of the parent's schema, or the very same schema object taken
	''' from the instance being cloned.
	''' </summary>
	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
		Get
			Schema = lSchema
		End Get
	End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on HandleValueChanged subscribes to it
    ''' automatically. Setting the variable to Nothing in Dispose removes that subscription.
    ''' </summary>
    Private WithEvents _DegreeOfSaturationPenalty As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property DegreeOfSaturationPenalty() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.DegreeOfSaturationPenalty
		Get
			DegreeOfSaturationPenalty = _DegreeOfSaturationPenalty
		End Get
	End Property

    Private WithEvents _PedGapAcceptingPenalty As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property PedGapAcceptingPenalty() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PedGapAcceptingPenalty
		Get
			PedGapAcceptingPenalty = _PedGapAcceptingPenalty
		End Get
	End Property

    ''' <summary>
    ''' Boolean items use ReadXml and WriteXml for serialisation, whereas the DoubleFields and
    ''' ScalarNodes use LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _WarmedUp As DataTypes.BoolDataItem

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property WarmedUp() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUp
		Get
			WarmedUp = _WarmedUp
		End Get
	End Property

    Private WithEvents _WarmedUpError As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property WarmedUpError() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUpError
		Get
			WarmedUpError = _WarmedUpError
		End Get
	End Property

    Private WithEvents _Converged As DataTypes.BoolDataItem

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property Converged() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.Converged
		Get
			Converged = _Converged
		End Get
	End Property

    Private WithEvents _ConvergenceMeasure As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property ConvergenceMeasure() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ConvergenceMeasure
		Get
			ConvergenceMeasure = _ConvergenceMeasure
		End Get
	End Property

    ''' <summary>
    ''' ScalarNode fields are loaded and written through the same LoadFromXml and ToXmlValue calls
    ''' as the DoubleFields.
    ''' </summary>
    Private WithEvents _MeanMaxQueueEoTS As DataTypes.ScalarNode

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property MeanMaxQueueEoTS() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MeanMaxQueueEoTS
		Get
			MeanMaxQueueEoTS = _MeanMaxQueueEoTS
		End Get
	End Property

    Private WithEvents _MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property MaxEndOfGreenQueueEoTS() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfGreenQueueEoTS
		Get
			MaxEndOfGreenQueueEoTS = _MaxEndOfGreenQueueEoTS
		End Get
	End Property

    Private WithEvents _MaxEndOfRedQueueEoTS As DataTypes.ScalarNode

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property MaxEndOfRedQueueEoTS() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfRedQueueEoTS
		Get
			MaxEndOfRedQueueEoTS = _MaxEndOfRedQueueEoTS
		End Get
	End Property

    ''' <summary>
    ''' The only IntNode field. When writing text it is serialised with SaveToXml rather than
    ''' ToXmlValue or WriteXml.
    ''' </summary>
    Private WithEvents _TxC As DataTypes.IntNode

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property TxC() As DataTypes.IntNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxC
		Get
			TxC = _TxC
		End Get
	End Property

    Private WithEvents _TxCValid As DataTypes.BoolDataItem

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property TxCValid() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxCValid
		Get
			TxCValid = _TxCValid
		End Get
	End Property

    Private WithEvents _PCUFactor As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property PCUFactor() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PCUFactor
		Get
			PCUFactor = _PCUFactor
		End Get
	End Property

    Private WithEvents _CostOfPenalties As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property CostOfPenalties() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.CostOfPenalties
		Get
			CostOfPenalties = _CostOfPenalties
		End Get
	End Property

    Private WithEvents _ControllerStreamPenalties As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property ControllerStreamPenalties() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ControllerStreamPenalties
		Get
			ControllerStreamPenalties = _ControllerStreamPenalties
		End Get
	End Property

    Private WithEvents _UnweightedPerformanceIndex As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property UnweightedPerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.UnweightedPerformanceIndex
		Get
			UnweightedPerformanceIndex = _UnweightedPerformanceIndex
		End Get
	End Property

    Private WithEvents _PerformanceIndex As DataTypes.DoubleField

	<Core.CollectionItemAttribute(True, False)>
	Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PerformanceIndex
		Get
			PerformanceIndex = _PerformanceIndex
		End Get
	End Property


	''' <summary>
	''' Equivalent to passing SetDefaults = True, so every field gets its initial value.
	''' </summary>
	Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.CollectionResults)
		MyClass.New(parentIn, True)
	End Sub

	Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.CollectionResults, ByVal SetDefaults As Boolean)
		' lParent must be assigned before the schema lookup below dereferences it; a Nothing
		' parentIn fails on the next line with a NullReferenceException.
		lParent = parentIn
		lSchema = lParent.Schema.Children("Advanced")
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
		' When SetDefaults is False, InitializeFieldValue is never called and each field keeps the
		' state its constructor gave it.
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
	''' Copy constructor used by Merge. Each new field shares the source field's schema object
	''' instead of looking it up by name. No values are copied and no defaults are set, so the
	''' caller must follow up with AddChild to fill them in. The new parent may differ from the
	''' source's parent.
	''' </summary>
	Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.CollectionResults, ByVal itemToClone As AdvancedResults)
		lParent = parentIn
		lSchema = itemToClone.Schema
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
    ''' Flag consulted by Dispose so that the field teardown runs at most once.
    ''' </summary>
    Dim bIsDisposed As Boolean = False

	Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
		Get
			IsDisposed = bIsDisposed
		End Get
	End Property

	' IDisposable
	Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)
		' Guards repeated calls: a second Dispose would otherwise call Dispose on fields already
		' set to Nothing and throw.
		If Not Me.IsDisposed Then
			' Only the managed path releases the fields and the parent. With bDisposing False, the
			' object is merely marked as disposed.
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
				lParent = Nothing
			End If
		End If
		' Set on every call, including the first call with bDisposing False, so a later
		' Dispose(True) would then skip the field teardown.
		bIsDisposed = True
	End Sub

	' IDisposable
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		' Nothing remains for a finalizer to do once the fields have been released here.
		GC.SuppressFinalize(Me)
	End Sub

	Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		' Under Option Strict Off this is an implicit runtime cast. An argument that is not a
		' CollectionResults throws InvalidCastException, and Nothing passes through only to fail
		' inside the constructor.
		Dim lParentIn As TRANSYTDataModel.TRANSYTData.CollectionResults = parentIn
		' Builds an empty copy bound to the new parent that shares this instance's schema objects;
		' AddChild then copies the values. This object is left unchanged, and the new one is
		' returned.
		Dim newObject As New AdvancedResults(lParentIn, Me)
		newObject.AddChild(Me)
		Merge = newObject
	End Function

	''' <summary>
	''' Overwrites every field with the corresponding field of source through CopyFrom rather than
	''' adding anything. The source must be an AdvancedResults, since the implicit cast below throws
	''' InvalidCastException otherwise.
	''' </summary>
	Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
		Dim itemToLoadFrom As AdvancedResults = source
		_DegreeOfSaturationPenalty.CopyFrom(itemToLoadFrom._DegreeOfSaturationPenalty)
		_PedGapAcceptingPenalty.CopyFrom(itemToLoadFrom._PedGapAcceptingPenalty)
		_WarmedUp.CopyFrom(itemToLoadFrom._WarmedUp)
		_WarmedUpError.CopyFrom(itemToLoadFrom._WarmedUpError)
		_Converged.CopyFrom(itemToLoadFrom._Converged)
		_ConvergenceMeasure.CopyFrom(itemToLoadFrom._ConvergenceMeasure)
		_MeanMaxQueueEoTS.CopyFrom(itemToLoadFrom._MeanMaxQueueEoTS)
		_MaxEndOfGreenQueueEoTS.CopyFrom(itemToLoadFrom._MaxEndOfGreenQueueEoTS)
		_MaxEndOfRedQueueEoTS.CopyFrom(itemToLoadFrom._MaxEndOfRedQueueEoTS)
		_TxC.CopyFrom(itemToLoadFrom._TxC)
		_TxCValid.CopyFrom(itemToLoadFrom._TxCValid)
		_PCUFactor.CopyFrom(itemToLoadFrom._PCUFactor)
		_CostOfPenalties.CopyFrom(itemToLoadFrom._CostOfPenalties)
		_ControllerStreamPenalties.CopyFrom(itemToLoadFrom._ControllerStreamPenalties)
		_UnweightedPerformanceIndex.CopyFrom(itemToLoadFrom._UnweightedPerformanceIndex)
		_PerformanceIndex.CopyFrom(itemToLoadFrom._PerformanceIndex)
	End Sub

	''' <summary>
	''' Despite its name, it reads: each child element is looked up by its relative name, so
	''' SelectSingleNode returns the first direct child with that tag. Only the matching field is
	''' loaded, and any field whose element is absent keeps its current value. For example, a node
	''' containing only &lt;TxC&gt;5&lt;/TxC&gt; updates TxC and leaves the other fifteen untouched.
	''' </summary>
	Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
		Dim xmlNodeChild As XmlNode
		xmlNodeChild = xmlNode.SelectSingleNode("DegreeOfSaturationPenalty")
		If Not xmlNodeChild Is Nothing Then
			_DegreeOfSaturationPenalty.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("PedGapAcceptingPenalty")
		If Not xmlNodeChild Is Nothing Then
			_PedGapAcceptingPenalty.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("WarmedUp")
		If Not xmlNodeChild Is Nothing Then
			' Boolean items read through ReadXml rather than LoadFromXml; the same pattern applies
			' to Converged and TxCValid.
			_WarmedUp.ReadXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("WarmedUpError")
		If Not xmlNodeChild Is Nothing Then
			_WarmedUpError.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("Converged")
		If Not xmlNodeChild Is Nothing Then
			_Converged.ReadXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("ConvergenceMeasure")
		If Not xmlNodeChild Is Nothing Then
			_ConvergenceMeasure.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("MeanMaxQueueEoTS")
		If Not xmlNodeChild Is Nothing Then
			_MeanMaxQueueEoTS.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("MaxEndOfGreenQueueEoTS")
		If Not xmlNodeChild Is Nothing Then
			_MaxEndOfGreenQueueEoTS.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("MaxEndOfRedQueueEoTS")
		If Not xmlNodeChild Is Nothing Then
			_MaxEndOfRedQueueEoTS.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("TxC")
		If Not xmlNodeChild Is Nothing Then
			_TxC.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("TxCValid")
		If Not xmlNodeChild Is Nothing Then
			_TxCValid.ReadXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("PCUFactor")
		If Not xmlNodeChild Is Nothing Then
			_PCUFactor.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("CostOfPenalties")
		If Not xmlNodeChild Is Nothing Then
			_CostOfPenalties.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("ControllerStreamPenalties")
		If Not xmlNodeChild Is Nothing Then
			_ControllerStreamPenalties.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("UnweightedPerformanceIndex")
		If Not xmlNodeChild Is Nothing Then
			_UnweightedPerformanceIndex.LoadFromXml(xmlNodeChild)
		End If
		xmlNodeChild = xmlNode.SelectSingleNode("PerformanceIndex")
		If Not xmlNodeChild Is Nothing Then
			_PerformanceIndex.LoadFromXml(xmlNodeChild)
		End If
	End Sub

	''' <summary>
	''' Streams the values as an &lt;Advanced&gt; element in a fixed order. Each empty value string
	''' becomes a self-closing tag; for example, a PCUFactor value of "1.5" gives
	''' &lt;PCUFactor&gt;1.5&lt;/PCUFactor&gt; and "" gives &lt;PCUFactor/&gt;.
	''' </summary>
	Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements Core.IModelObject.WriteText
        Dim s As String

        ' When the schema is not permitted, nothing is written at all, not even the enclosing
        ' Advanced element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, lSchema) Then

            ' Only the opening and closing tags use WriteLine. All sixteen field elements are
            ' written with Write, so they share one line with "</Advanced>" following on that same
            ' line.
            streamWriter.WriteLine("<Advanced>")

            s = _DegreeOfSaturationPenalty.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<DegreeOfSaturationPenalty/>")
            Else
                streamWriter.Write("<DegreeOfSaturationPenalty>" & s & "</DegreeOfSaturationPenalty>")
            End If

            s = _PedGapAcceptingPenalty.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<PedGapAcceptingPenalty/>")
            Else
                streamWriter.Write("<PedGapAcceptingPenalty>" & s & "</PedGapAcceptingPenalty>")
            End If

            ' Boolean items supply their text through WriteXml, which returns the string rather
            ' than writing it.
            s = _WarmedUp.WriteXml()
            If s = "" Then
                streamWriter.Write("<WarmedUp/>")
            Else
                streamWriter.Write("<WarmedUp>" & s & "</WarmedUp>")
            End If

            s = _WarmedUpError.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<WarmedUpError/>")
            Else
                streamWriter.Write("<WarmedUpError>" & s & "</WarmedUpError>")
            End If

            s = _Converged.WriteXml()
            If s = "" Then
                streamWriter.Write("<Converged/>")
            Else
                streamWriter.Write("<Converged>" & s & "</Converged>")
            End If

            s = _ConvergenceMeasure.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<ConvergenceMeasure/>")
            Else
                streamWriter.Write("<ConvergenceMeasure>" & s & "</ConvergenceMeasure>")
            End If

            s = _MeanMaxQueueEoTS.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<MeanMaxQueueEoTS/>")
            Else
                streamWriter.Write("<MeanMaxQueueEoTS>" & s & "</MeanMaxQueueEoTS>")
            End If

            s = _MaxEndOfGreenQueueEoTS.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<MaxEndOfGreenQueueEoTS/>")
            Else
                streamWriter.Write("<MaxEndOfGreenQueueEoTS>" & s & "</MaxEndOfGreenQueueEoTS>")
            End If

            s = _MaxEndOfRedQueueEoTS.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<MaxEndOfRedQueueEoTS/>")
            Else
                streamWriter.Write("<MaxEndOfRedQueueEoTS>" & s & "</MaxEndOfRedQueueEoTS>")
            End If

            ' The IntNode supplies its text through SaveToXml; an empty result still yields
            ' <TxC/>.
            s = _TxC.SaveToXml()
            If s = "" Then
                streamWriter.Write("<TxC/>")
            Else
                streamWriter.Write("<TxC>" & s & "</TxC>")
            End If

            s = _TxCValid.WriteXml()
            If s = "" Then
                streamWriter.Write("<TxCValid/>")
            Else
                streamWriter.Write("<TxCValid>" & s & "</TxCValid>")
            End If

            s = _PCUFactor.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<PCUFactor/>")
            Else
                streamWriter.Write("<PCUFactor>" & s & "</PCUFactor>")
            End If

            s = _CostOfPenalties.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<CostOfPenalties/>")
            Else
                streamWriter.Write("<CostOfPenalties>" & s & "</CostOfPenalties>")
            End If

            s = _ControllerStreamPenalties.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<ControllerStreamPenalties/>")
            Else
                streamWriter.Write("<ControllerStreamPenalties>" & s & "</ControllerStreamPenalties>")
            End If

            s = _UnweightedPerformanceIndex.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<UnweightedPerformanceIndex/>")
            Else
                streamWriter.Write("<UnweightedPerformanceIndex>" & s & "</UnweightedPerformanceIndex>")
            End If

            s = _PerformanceIndex.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<PerformanceIndex/>")
            Else
                streamWriter.Write("<PerformanceIndex>" & s & "</PerformanceIndex>")
            End If

            ' Terminates the single line of field elements and closes the element opened above, so
            ' the output always has matching tags whenever the schema check passes.
            streamWriter.WriteLine("</Advanced>")

        End If
    End Sub

	''' <summary>
	''' One handler serves all sixteen fields through the Handles list. Any field added to the class
	''' needs its DataChangedEvent listed here too, or its changes will not reach listeners of this
	''' object.
	''' </summary>
	Private Sub HandleValueChanged(ByVal [sender] As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent, _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent, _MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent, _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent, _ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent, _PerformanceIndex.DataChangedEvent
		' Passes the original sender and arguments unchanged, so a listener can tell which field
		' changed rather than just that this object changed.
		RaiseEvent DataChangedEvent([sender], e)
	End Sub
End Class
End Namespace
