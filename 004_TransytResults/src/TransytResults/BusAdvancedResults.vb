' Holds one block of advanced result values for a BusResults parent as sixteen typed field
' objects, and moves them between the in-memory model, XML nodes and a text stream. A new instance
' takes its schema from the parent's "Advanced" schema child and can initialize every field. A
' clone instead reuses the source's field schemas, and Merge fills it through AddChild, which
' copies values field by field. WriteXml pulls values in from matching child elements, WriteText
' emits an <Advanced> element, and each field's change event is relayed as this object's own
' DataChangedEvent. Dispose releases the fields and drops the parent link, after which the field
' properties return Nothing.
Namespace TransytResults
''' <summary>
''' Besides IDisposable, the class serves two roles. As a hierarchy node it exposes Parent, Schema,
''' AddChild and DataChangedEvent. As an IResultsAdvanced it exposes the sixteen result fields.
''' </summary>
Public Class BusAdvancedResults
    Implements IDisposable
    Implements Core.IModelObject
    Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced

    ''' <summary>
    ''' Raised only by RaiseEvent_DataChangedEvent at the end of the class, and only when one of the
    ''' sixteen fields raises its own change event. The Sender passed on is that field, not this
    ''' object.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by every constructor and cleared only in Dispose(True). Parent therefore returns Nothing
    ''' once the object has been disposed.
    ''' </summary>
    Private _Parent As BusResults
    Public ReadOnly Property Parent As BusResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Private, so it is reachable only through an IHierarchyNode reference. It returns the same
    ''' _Parent as the public Parent property, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property ParentObject As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Assigned once in a constructor. It comes either from the parent's "Advanced" child or from
    ''' the object being cloned. WriteText passes it to the permission check.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Every backing field is declared WithEvents. Assigning it in a constructor attaches
    ''' RaiseEvent_DataChangedEvent through its Handles clause, and setting it to Nothing in Dispose
    ''' detaches that handler again.
    ''' </summary>
    Private WithEvents _DegreeOfSaturationPenalty As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturationPenalty As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.DegreeOfSaturationPenalty
        Get
            Return _DegreeOfSaturationPenalty
        End Get
    End Property
    Private WithEvents _PedGapAcceptingPenalty As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property PedGapAcceptingPenalty As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PedGapAcceptingPenalty
        Get
            Return _PedGapAcceptingPenalty
        End Get
    End Property
    ''' <summary>
    ''' The BoolDataItem fields (WarmedUp, Converged, TxCValid) use ReadXml to load and WriteXml to
    ''' produce text. The double and scalar fields use LoadFromXml and ToXmlValue instead.
    ''' </summary>
    Private WithEvents _WarmedUp As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property WarmedUp As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUp
        Get
            Return _WarmedUp
        End Get
    End Property
    Private WithEvents _WarmedUpError As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property WarmedUpError As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUpError
        Get
            Return _WarmedUpError
        End Get
    End Property
    Private WithEvents _Converged As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property Converged As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.Converged
        Get
            Return _Converged
        End Get
    End Property
    Private WithEvents _ConvergenceMeasure As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property ConvergenceMeasure As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ConvergenceMeasure
        Get
            Return _ConvergenceMeasure
        End Get
    End Property
    ''' <summary>
    ''' The three ScalarNode fields are loaded and written with the same LoadFromXml and ToXmlValue
    ''' calls as the DoubleField ones.
    ''' </summary>
    Private WithEvents _MeanMaxQueueEoTS As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MeanMaxQueueEoTS
        Get
            Return _MeanMaxQueueEoTS
        End Get
    End Property
    Private WithEvents _MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfGreenQueueEoTS
        Get
            Return _MaxEndOfGreenQueueEoTS
        End Get
    End Property
    Private WithEvents _MaxEndOfRedQueueEoTS As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MaxEndOfRedQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfRedQueueEoTS
        Get
            Return _MaxEndOfRedQueueEoTS
        End Get
    End Property
    ''' <summary>
    ''' TxC is the only IntNode. It loads with LoadFromXml but produces its text with SaveToXml.
    ''' </summary>
    Private WithEvents _TxC As DataTypes.IntNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property TxC As DataTypes.IntNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxC
        Get
            Return _TxC
        End Get
    End Property
    Private WithEvents _TxCValid As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property TxCValid As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxCValid
        Get
            Return _TxCValid
        End Get
    End Property
    Private WithEvents _PCUFactor As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property PCUFactor As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PCUFactor
        Get
            Return _PCUFactor
        End Get
    End Property
    Private WithEvents _CostOfPenalties As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property CostOfPenalties As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.CostOfPenalties
        Get
            Return _CostOfPenalties
        End Get
    End Property
    Private WithEvents _ControllerStreamPenalties As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property ControllerStreamPenalties As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ControllerStreamPenalties
        Get
            Return _ControllerStreamPenalties
        End Get
    End Property
    Private WithEvents _UnweightedPerformanceIndex As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property UnweightedPerformanceIndex As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.UnweightedPerformanceIndex
        Get
            Return _UnweightedPerformanceIndex
        End Get
    End Property
    Private WithEvents _PerformanceIndex As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property

    ''' <summary>
    ''' Same as calling the two-argument constructor with SetDefaults True, so every field is
    ''' initialized after it is created.
    ''' </summary>
    Public Sub New(parentIn As BusResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds a fresh object under parentIn, with each field created from a name rather than from
    ''' an existing schema.
    ''' </summary>
    Public Sub New(parentIn As BusResults, SetDefaults As Boolean)

        _Parent = parentIn
        ' Dereferences parentIn, so parentIn must not be Nothing. The parent's schema must also
        ' have a child named "Advanced". _Schema is assigned here, before any field is created
        ' with Me as its owner.
        _Schema = _Parent.Schema.Children("Advanced")
        ' The names passed here are the same element names used in WriteXml and WriteText.
        ' Renaming a field means changing all three places together, or loading and writing will
        ' stop matching.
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
        ' With True, each field is run through InitializeFieldValue in declaration order. With
        ' False, those calls are skipped, and each field stays in whatever state its own
        ' constructor leaves it.
        If SetDefaults Then
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturationPenalty)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedGapAcceptingPenalty)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WarmedUp)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WarmedUpError)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Converged)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ConvergenceMeasure)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueueEoTS)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfGreenQueueEoTS)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfRedQueueEoTS)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TxC)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TxCValid)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CostOfPenalties)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllerStreamPenalties)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedPerformanceIndex)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty copy under parentIn that reuses each field schema of itemToClone by
    ''' reference. Values are not copied here, and InitializeFieldValue is not called. Merge copies
    ''' the values afterwards through AddChild.
    ''' </summary>
    Public Sub New(parentIn As BusResults, itemToClone As BusAdvancedResults)
        _Parent = parentIn
        ' The schema comes from itemToClone, not from parentIn. So unlike the other constructor,
        ' this one never reads parentIn's schema.
        _Schema = itemToClone.Schema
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

#Region ":: IDispose implementation"

    ''' <summary>
    ''' Starts False and is set True by the first Dispose call, whatever the disposing argument is.
    ''' </summary>
    Private _IsDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Standard dispose pattern. Only a True argument releases the field objects and the parent
    ''' link.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)

        ' Guards against a second call. Without it, the second pass would call Dispose on fields
        ' that were already set to Nothing and throw a NullReferenceException.
        If Not _IsDisposed Then

            ' Each field is disposed and then set to Nothing, which also detaches its WithEvents
            ' handler. After this, the field properties, AddChild, WriteXml and WriteText all meet
            ' Nothing fields and throw.
            If disposing Then
                Call _DegreeOfSaturationPenalty.Dispose()
                _DegreeOfSaturationPenalty = Nothing
                Call _PedGapAcceptingPenalty.Dispose()
                _PedGapAcceptingPenalty = Nothing
                Call _WarmedUp.Dispose()
                _WarmedUp = Nothing
                Call _WarmedUpError.Dispose()
                _WarmedUpError = Nothing
                Call _Converged.Dispose()
                _Converged = Nothing
                Call _ConvergenceMeasure.Dispose()
                _ConvergenceMeasure = Nothing
                Call _MeanMaxQueueEoTS.Dispose()
                _MeanMaxQueueEoTS = Nothing
                Call _MaxEndOfGreenQueueEoTS.Dispose()
                _MaxEndOfGreenQueueEoTS = Nothing
                Call _MaxEndOfRedQueueEoTS.Dispose()
                _MaxEndOfRedQueueEoTS = Nothing
                Call _TxC.Dispose()
                _TxC = Nothing
                Call _TxCValid.Dispose()
                _TxCValid = Nothing
                Call _PCUFactor.Dispose()
                _PCUFactor = Nothing
                Call _CostOfPenalties.Dispose()
                _CostOfPenalties = Nothing
                Call _ControllerStreamPenalties.Dispose()
                _ControllerStreamPenalties = Nothing
                Call _UnweightedPerformanceIndex.Dispose()
                _UnweightedPerformanceIndex = Nothing
                Call _PerformanceIndex.Dispose()
                _PerformanceIndex = Nothing
                ' Drops the upward reference, so the disposed object no longer keeps its parent
                ' reachable.
                _Parent = Nothing
            End If

        End If
        ' Sits outside both If blocks, so a call with disposing False also marks the object
        ' disposed, even though it releases nothing.
        _IsDisposed = True
    End Sub

    ''' <summary>
    ''' Public entry point. It always passes True, so the fields and the parent link are released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this object, because cleanup has
        ' already been done here.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Produces a copy of this object attached to clonesParent. It first builds an empty clone that
    ''' shares this object's field schemas, then copies the values across through AddChild(Me). If
    ''' clonesParent is not a BusResults, DirectCast throws an InvalidCastException. For example,
    ''' merging under a second BusResults yields a new instance with equal values whose Parent is
    ''' that second BusResults.
    ''' </summary>
    Public Function Merge(clonesParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentObjectForClone = DirectCast(clonesParent, BusResults)
        Dim clonedItem As New BusAdvancedResults(parentObjectForClone, Me)
        clonedItem.AddChild(Me)
        Return clonedItem
    End Function

    ''' <summary>
    ''' Despite its name, this adds no child. It overwrites every field of this object with the
    ''' values of itemToCloneFrom, which must be an BusAdvancedResults. Nothing or another type makes
    ''' the first CopyFrom or the DirectCast throw.
    ''' </summary>
    Public Sub AddChild(itemToCloneFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' The copy runs in declaration order and does not roll back. If one CopyFrom throws, the
        ' fields before it already hold the new values and the ones after it keep their old ones.
        Dim itemToCloneFromType = DirectCast(itemToCloneFrom, BusAdvancedResults)
        _DegreeOfSaturationPenalty.CopyFrom(itemToCloneFromType._DegreeOfSaturationPenalty)
        _PedGapAcceptingPenalty.CopyFrom(itemToCloneFromType._PedGapAcceptingPenalty)
        _WarmedUp.CopyFrom(itemToCloneFromType._WarmedUp)
        _WarmedUpError.CopyFrom(itemToCloneFromType._WarmedUpError)
        _Converged.CopyFrom(itemToCloneFromType._Converged)
        _ConvergenceMeasure.CopyFrom(itemToCloneFromType._ConvergenceMeasure)
        _MeanMaxQueueEoTS.CopyFrom(itemToCloneFromType._MeanMaxQueueEoTS)
        _MaxEndOfGreenQueueEoTS.CopyFrom(itemToCloneFromType._MaxEndOfGreenQueueEoTS)
        _MaxEndOfRedQueueEoTS.CopyFrom(itemToCloneFromType._MaxEndOfRedQueueEoTS)
        _TxC.CopyFrom(itemToCloneFromType._TxC)
        _TxCValid.CopyFrom(itemToCloneFromType._TxCValid)
        _PCUFactor.CopyFrom(itemToCloneFromType._PCUFactor)
        _CostOfPenalties.CopyFrom(itemToCloneFromType._CostOfPenalties)
        _ControllerStreamPenalties.CopyFrom(itemToCloneFromType._ControllerStreamPenalties)
        _UnweightedPerformanceIndex.CopyFrom(itemToCloneFromType._UnweightedPerformanceIndex)
        _PerformanceIndex.CopyFrom(itemToCloneFromType._PerformanceIndex)
    End Sub

    ''' <summary>
    ''' Despite the name, this loads values: it reads from xmlNodeIn into the fields and writes
    ''' nothing. Each field is matched to a child element with the same name.
    ''' </summary>
    Public Sub WriteXml(xmlNodeIn As Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ' SelectSingleNode with a bare name matches only a direct child element of that name. If
        ' there are duplicates, only the first is used. A missing child leaves that field's
        ' current value unchanged, so a partial node updates only the fields it contains.
        Dim _DegreeOfSaturationPenaltyNode = xmlNodeIn.SelectSingleNode("DegreeOfSaturationPenalty")
        If _DegreeOfSaturationPenaltyNode IsNot Nothing Then
            _DegreeOfSaturationPenalty.LoadFromXml(_DegreeOfSaturationPenaltyNode)
        End If
        Dim _PedGapAcceptingPenaltyNode = xmlNodeIn.SelectSingleNode("PedGapAcceptingPenalty")
        If _PedGapAcceptingPenaltyNode IsNot Nothing Then
            _PedGapAcceptingPenalty.LoadFromXml(_PedGapAcceptingPenaltyNode)
        End If
        Dim _WarmedUpNode = xmlNodeIn.SelectSingleNode("WarmedUp")
        If _WarmedUpNode IsNot Nothing Then
            ' Booleans load through ReadXml rather than LoadFromXml, matching the WriteXml call
            ' WriteText uses for them.
            _WarmedUp.ReadXml(_WarmedUpNode)
        End If
        Dim _WarmedUpErrorNode = xmlNodeIn.SelectSingleNode("WarmedUpError")
        If _WarmedUpErrorNode IsNot Nothing Then
            _WarmedUpError.LoadFromXml(_WarmedUpErrorNode)
        End If
        Dim _ConvergedNode = xmlNodeIn.SelectSingleNode("Converged")
        If _ConvergedNode IsNot Nothing Then
            _Converged.ReadXml(_ConvergedNode)
        End If
        Dim _ConvergenceMeasureNode = xmlNodeIn.SelectSingleNode("ConvergenceMeasure")
        If _ConvergenceMeasureNode IsNot Nothing Then
            _ConvergenceMeasure.LoadFromXml(_ConvergenceMeasureNode)
        End If
        Dim _MeanMaxQueueEoTSNode = xmlNodeIn.SelectSingleNode("MeanMaxQueueEoTS")
        If _MeanMaxQueueEoTSNode IsNot Nothing Then
            _MeanMaxQueueEoTS.LoadFromXml(_MeanMaxQueueEoTSNode)
        End If
        Dim _MaxEndOfGreenQueueEoTSNode = xmlNodeIn.SelectSingleNode("MaxEndOfGreenQueueEoTS")
        If _MaxEndOfGreenQueueEoTSNode IsNot Nothing Then
            _MaxEndOfGreenQueueEoTS.LoadFromXml(_MaxEndOfGreenQueueEoTSNode)
        End If
        Dim _MaxEndOfRedQueueEoTSNode = xmlNodeIn.SelectSingleNode("MaxEndOfRedQueueEoTS")
        If _MaxEndOfRedQueueEoTSNode IsNot Nothing Then
            _MaxEndOfRedQueueEoTS.LoadFromXml(_MaxEndOfRedQueueEoTSNode)
        End If
        Dim _TxCNode = xmlNodeIn.SelectSingleNode("TxC")
        If _TxCNode IsNot Nothing Then
            _TxC.LoadFromXml(_TxCNode)
        End If
        Dim _TxCValidNode = xmlNodeIn.SelectSingleNode("TxCValid")
        If _TxCValidNode IsNot Nothing Then
            _TxCValid.ReadXml(_TxCValidNode)
        End If
        Dim _PCUFactorNode = xmlNodeIn.SelectSingleNode("PCUFactor")
        If _PCUFactorNode IsNot Nothing Then
            _PCUFactor.LoadFromXml(_PCUFactorNode)
        End If
        Dim _CostOfPenaltiesNode = xmlNodeIn.SelectSingleNode("CostOfPenalties")
        If _CostOfPenaltiesNode IsNot Nothing Then
            _CostOfPenalties.LoadFromXml(_CostOfPenaltiesNode)
        End If
        Dim _ControllerStreamPenaltiesNode = xmlNodeIn.SelectSingleNode("ControllerStreamPenalties")
        If _ControllerStreamPenaltiesNode IsNot Nothing Then
            _ControllerStreamPenalties.LoadFromXml(_ControllerStreamPenaltiesNode)
        End If
        Dim _UnweightedPerformanceIndexNode = xmlNodeIn.SelectSingleNode("UnweightedPerformanceIndex")
        If _UnweightedPerformanceIndexNode IsNot Nothing Then
            _UnweightedPerformanceIndex.LoadFromXml(_UnweightedPerformanceIndexNode)
        End If
        Dim _PerformanceIndexNode = xmlNodeIn.SelectSingleNode("PerformanceIndex")
        If _PerformanceIndexNode IsNot Nothing Then
            _PerformanceIndex.LoadFromXml(_PerformanceIndexNode)
        End If
    End Sub

    Public Sub WriteText(streamWriterIn As IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' If the schema is not permitted, nothing at all is written, not even an empty
        ' <Advanced/>. The caller's stream then has no Advanced element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            ' Only the opening and closing Advanced tags end with a line break. The sixteen field
            ' elements are written with Write, so they run together on one line between them.
            streamWriterIn.WriteLine("<Advanced>")
            Dim xmlValue As String = _DegreeOfSaturationPenalty.ToXmlValue()
            ' An empty value string becomes a self-closing element. For example, if ToXmlValue
            ' returns "", the output is <DegreeOfSaturationPenalty/>, and if it returns "0.25",
            ' the output is <DegreeOfSaturationPenalty>0.25</DegreeOfSaturationPenalty>.
            If xmlValue = "" Then
                streamWriterIn.Write("<DegreeOfSaturationPenalty/>")
            Else
                ' The value text is placed between the tags exactly as the field returns it.
                ' Nothing in this method escapes it.
                streamWriterIn.Write("<DegreeOfSaturationPenalty>" + xmlValue + "</DegreeOfSaturationPenalty>")
            End If
            xmlValue = _PedGapAcceptingPenalty.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<PedGapAcceptingPenalty/>")
            Else
                streamWriterIn.Write("<PedGapAcceptingPenalty>" + xmlValue + "</PedGapAcceptingPenalty>")
            End If
            ' WarmedUp is a BoolDataItem, so its text comes from WriteXml. The same empty-string
            ' rule then decides between <WarmedUp/> and a full element.
            xmlValue = _WarmedUp.WriteXml()
            If xmlValue = "" Then
                streamWriterIn.Write("<WarmedUp/>")
            Else
                streamWriterIn.Write("<WarmedUp>" + xmlValue + "</WarmedUp>")
            End If
            xmlValue = _WarmedUpError.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<WarmedUpError/>")
            Else
                streamWriterIn.Write("<WarmedUpError>" + xmlValue + "</WarmedUpError>")
            End If
            xmlValue = _Converged.WriteXml()
            If xmlValue = "" Then
                streamWriterIn.Write("<Converged/>")
            Else
                streamWriterIn.Write("<Converged>" + xmlValue + "</Converged>")
            End If
            xmlValue = _ConvergenceMeasure.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<ConvergenceMeasure/>")
            Else
                streamWriterIn.Write("<ConvergenceMeasure>" + xmlValue + "</ConvergenceMeasure>")
            End If
            xmlValue = _MeanMaxQueueEoTS.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<MeanMaxQueueEoTS/>")
            Else
                streamWriterIn.Write("<MeanMaxQueueEoTS>" + xmlValue + "</MeanMaxQueueEoTS>")
            End If
            xmlValue = _MaxEndOfGreenQueueEoTS.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<MaxEndOfGreenQueueEoTS/>")
            Else
                streamWriterIn.Write("<MaxEndOfGreenQueueEoTS>" + xmlValue + "</MaxEndOfGreenQueueEoTS>")
            End If
            xmlValue = _MaxEndOfRedQueueEoTS.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<MaxEndOfRedQueueEoTS/>")
            Else
                streamWriterIn.Write("<MaxEndOfRedQueueEoTS>" + xmlValue + "</MaxEndOfRedQueueEoTS>")
            End If
            ' TxC is the only field whose text comes from SaveToXml. Its empty case writes <TxC/>
            ' like the others.
            xmlValue = _TxC.SaveToXml()
            If xmlValue = "" Then
                streamWriterIn.Write("<TxC/>")
            Else
                streamWriterIn.Write("<TxC>" + xmlValue + "</TxC>")
            End If
            xmlValue = _TxCValid.WriteXml()
            If xmlValue = "" Then
                streamWriterIn.Write("<TxCValid/>")
            Else
                streamWriterIn.Write("<TxCValid>" + xmlValue + "</TxCValid>")
            End If
            xmlValue = _PCUFactor.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<PCUFactor/>")
            Else
                streamWriterIn.Write("<PCUFactor>" + xmlValue + "</PCUFactor>")
            End If
            xmlValue = _CostOfPenalties.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<CostOfPenalties/>")
            Else
                streamWriterIn.Write("<CostOfPenalties>" + xmlValue + "</CostOfPenalties>")
            End If
            xmlValue = _ControllerStreamPenalties.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<ControllerStreamPenalties/>")
            Else
                streamWriterIn.Write("<ControllerStreamPenalties>" + xmlValue + "</ControllerStreamPenalties>")
            End If
            xmlValue = _UnweightedPerformanceIndex.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<UnweightedPerformanceIndex/>")
            Else
                streamWriterIn.Write("<UnweightedPerformanceIndex>" + xmlValue + "</UnweightedPerformanceIndex>")
            End If
            xmlValue = _PerformanceIndex.ToXmlValue()
            If xmlValue = "" Then
                streamWriterIn.Write("<PerformanceIndex/>")
            Else
                streamWriterIn.Write("<PerformanceIndex>" + xmlValue + "</PerformanceIndex>")
            End If
            ' Closes the element opened above. The pair is written only when the permission check
            ' passes, so the output stays balanced.
            streamWriterIn.WriteLine("</Advanced>")
        End If
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Single handler for all sixteen fields. A field added to the class must also be added to this
    ''' Handles list, or its changes will not reach listeners on this object.
    ''' </summary>
    Private Sub RaiseEvent_DataChangedEvent(Sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _
        _PedGapAcceptingPenalty.DataChangedEvent, _
        _WarmedUp.DataChangedEvent, _
        _WarmedUpError.DataChangedEvent, _
        _Converged.DataChangedEvent, _
        _ConvergenceMeasure.DataChangedEvent, _
        _MeanMaxQueueEoTS.DataChangedEvent, _
        _MaxEndOfGreenQueueEoTS.DataChangedEvent, _
        _MaxEndOfRedQueueEoTS.DataChangedEvent, _
        _TxC.DataChangedEvent, _
        _TxCValid.DataChangedEvent, _
        _PCUFactor.DataChangedEvent, _
        _CostOfPenalties.DataChangedEvent, _
        _ControllerStreamPenalties.DataChangedEvent, _
        _UnweightedPerformanceIndex.DataChangedEvent, _
        _PerformanceIndex.DataChangedEvent
        ' Relays the field's Sender and arguments unchanged, so listeners can tell which field
        ' changed from the sender alone.
        RaiseEvent DataChangedEvent(Sender, e)
    End Sub
#End Region

End Class
End Namespace
