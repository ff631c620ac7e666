' Holds sixteen advanced result values for an exit link as typed field objects under an
' ExitLinkResults parent, and moves them between XML, text output and copies. Construction either
' builds the fields by name against the parent schema's Advanced child, optionally giving them
' initial values, or rebuilds them from another instance's field schemas; Merge pairs the second
' form with AddChild to make a full copy under a new parent. WriteXml pulls values in from child
' elements of a node, while WriteText emits an Advanced element with those same child names to a
' stream. Change events from the sixteen fields are relayed through one event, and Dispose tears
' the fields down and drops the parent link.
Imports System.IO
Imports System.Xml


Namespace TransytResults
''' <summary>
''' Satisfies IResultsAdvanced by handing out the field objects themselves, so callers read and
''' change values through those objects, and their changes come back here as field events.
''' </summary>
Public Class ExitLinkAdvancedResults
    Implements IDisposable, Core.IModelObject, _
                     TRANSYTDataModel.TRANSYTData.IResultsAdvanced

    ''' <summary>
    ''' Raised only by Item_DataChanged, which passes on the field's own sender and arguments, so a
    ''' listener sees the changed field rather than this object as the sender.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Not ReadOnly because Dispose sets it to Nothing to drop the link to the parent.
    ''' </summary>
    Private _Parent As ExitLinkResults
    ''' <summary>
    ''' Set once in a constructor: from the parent schema's Advanced child, or copied from the
    ''' instance being cloned.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement

    ''' <summary>
    ''' Declared WithEvents so Item_DataChanged can handle their DataChangedEvent; assigning another
    ''' object or Nothing to one of these fields moves or removes that hookup, which Dispose relies
    ''' on.
    ''' </summary>
    Private WithEvents _DegreeOfSaturationPenalty As DataTypes.DoubleField
    Private WithEvents _PedGapAcceptingPenalty As DataTypes.DoubleField
    ''' <summary>
    ''' The BoolDataItem fields serialize through a WriteXml and ReadXml pair, unlike the
    ''' DoubleField ones, which use ToXmlValue and LoadFromXml.
    ''' </summary>
    Private WithEvents _WarmedUp As DataTypes.BoolDataItem
    Private WithEvents _WarmedUpError As DataTypes.DoubleField
    Private WithEvents _Converged As DataTypes.BoolDataItem
    Private WithEvents _ConvergenceMeasure As DataTypes.DoubleField
    ''' <summary>
    ''' ScalarNode fields use the same ToXmlValue and LoadFromXml pair as the DoubleField ones.
    ''' </summary>
    Private WithEvents _MeanMaxQueueEoTS As DataTypes.ScalarNode
    Private WithEvents _MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode
    Private WithEvents _MaxEndOfRedQueueEoTS As DataTypes.ScalarNode
    ''' <summary>
    ''' TxC is the only IntNode; it is written with SaveToXml and read back with LoadFromXml.
    ''' </summary>
    Private WithEvents _TxC As DataTypes.IntNode
    Private WithEvents _TxCValid As DataTypes.BoolDataItem
    Private WithEvents _PCUFactor As DataTypes.DoubleField
    Private WithEvents _CostOfPenalties As DataTypes.DoubleField
    Private WithEvents _ControllerStreamPenalties As DataTypes.DoubleField
    Private WithEvents _UnweightedPerformanceIndex As DataTypes.DoubleField
    Private WithEvents _PerformanceIndex As DataTypes.DoubleField

    Public ReadOnly Property Parent As ExitLinkResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Private so the interface's Parent is reached only through IHierarchyNode, returning the same
    ''' object as the typed public Parent but as IModelObject.
    ''' </summary>
    Private ReadOnly Property ParentAsModelObject As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Each of these getters returns the live field object, not a copy of its value; after Dispose
    ''' they return Nothing because the fields are cleared there.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturationPenalty As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.DegreeOfSaturationPenalty
        Get
            Return _DegreeOfSaturationPenalty
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedGapAcceptingPenalty As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PedGapAcceptingPenalty
        Get
            Return _PedGapAcceptingPenalty
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WarmedUp As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUp
        Get
            Return _WarmedUp
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WarmedUpError As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUpError
        Get
            Return _WarmedUpError
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Converged As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.Converged
        Get
            Return _Converged
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConvergenceMeasure As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ConvergenceMeasure
        Get
            Return _ConvergenceMeasure
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MeanMaxQueueEoTS
        Get
            Return _MeanMaxQueueEoTS
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfGreenQueueEoTS
        Get
            Return _MaxEndOfGreenQueueEoTS
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaxEndOfRedQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfRedQueueEoTS
        Get
            Return _MaxEndOfRedQueueEoTS
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TxC As DataTypes.IntNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxC
        Get
            Return _TxC
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TxCValid As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxCValid
        Get
            Return _TxCValid
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PCUFactor As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PCUFactor
        Get
            Return _PCUFactor
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CostOfPenalties As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.CostOfPenalties
        Get
            Return _CostOfPenalties
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllerStreamPenalties As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ControllerStreamPenalties
        Get
            Return _ControllerStreamPenalties
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UnweightedPerformanceIndex As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.UnweightedPerformanceIndex
        Get
            Return _UnweightedPerformanceIndex
        End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PerformanceIndex As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property

    Public Sub New(ByVal parentIn As ExitLinkResults)
        ' Chains to the main constructor with SetDefaults True, so every field gets an initial
        ' value.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Takes its schema from the parent, so parentIn must already have a Schema with an Advanced
    ''' child; with SetDefaults False the fields are created but not passed through
    ''' InitializeFieldValue.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkResults, ByVal SetDefaults As Boolean)

        _Parent = parentIn
        ' The Advanced child name is the same element name WriteText writes around the values.
        Me._Schema = _Parent.Schema.Children("Advanced")

        ' Each field is built with this object as owner and its name; the names match the element
        ' names WriteXml looks up and WriteText writes.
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

        ' Only the field objects are touched here; the schema and parent are already set whichever
        ' way this flag goes.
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
    ''' Builds empty fields that share the schemas of itemToClone's fields; no values are copied
    ''' here and no initial values are set, so the caller must follow with AddChild, as Merge does,
    ''' to bring the values across.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkResults, ByVal itemToClone As ExitLinkAdvancedResults)

        _Parent = parentIn
        ' Uses the source's schema rather than looking it up again from parentIn, so the clone
        ' keeps the same schema element even when the new parent differs.
        Me._Schema = itemToClone.Schema

        ' Field schemas are read from itemToClone's private fields, which must not have been
        ' disposed, since Dispose sets them to Nothing.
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
    ''' Makes a copy under a new parent. The clone constructor builds fields with the same schemas,
    ''' then AddChild copies the values into them. parentIn must be a ExitLinkResults, or DirectCast
    ''' throws InvalidCastException. This object is left unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' The cast happens before any object is built, so a wrong parent type fails without
        ' creating a partial clone.
        Dim TypedParent As ExitLinkResults = DirectCast(parentIn, ExitLinkResults)
        ' Fields now exist under TypedParent but still hold no copied values.
        Dim NewClone As ExitLinkAdvancedResults = New ExitLinkAdvancedResults(TypedParent, Me)
        ' Copies from Me into the clone, the reverse direction of the usual AddChild call on an
        ' existing object.
        NewClone.AddChild(Me)
        Return NewClone
    End Function

    ''' <summary>
    ''' Overwrites all sixteen values of this object with those of itemToCloneIn. Nothing is added.
    ''' itemToCloneIn must be an ExitLinkAdvancedResults, or DirectCast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

        'Set ourself to look like the other guy cause we're cloning him
        Dim itemToClone As ExitLinkAdvancedResults = DirectCast(itemToCloneIn, ExitLinkAdvancedResults)

        ' Copies are done field by field between matching types, so both objects must still hold
        ' their field objects; after either is disposed these calls meet Nothing.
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
    ''' Despite its name this reads: each value is looked up as a direct child element of xmlNode by
    ''' name and loaded into the matching field.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml

        ' A missing element returns Nothing and is skipped, so that field keeps whatever value it
        ' already had, such as a default or an earlier load; for example, a node holding only
        ' PCUFactor and TxC changes just those two fields.
        Dim myXMLNode As XmlNode = xmlNode.SelectSingleNode("DegreeOfSaturationPenalty")
        If myXMLNode IsNot Nothing Then _DegreeOfSaturationPenalty.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("PedGapAcceptingPenalty")
        If myXMLNode IsNot Nothing Then _PedGapAcceptingPenalty.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("WarmedUp")
        ' Boolean fields load through ReadXml rather than LoadFromXml, mirroring their WriteXml
        ' use in WriteText.
        If myXMLNode IsNot Nothing Then _WarmedUp.ReadXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("WarmedUpError")
        If myXMLNode IsNot Nothing Then _WarmedUpError.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("Converged")
        If myXMLNode IsNot Nothing Then _Converged.ReadXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("ConvergenceMeasure")
        If myXMLNode IsNot Nothing Then _ConvergenceMeasure.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("MeanMaxQueueEoTS")
        If myXMLNode IsNot Nothing Then _MeanMaxQueueEoTS.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("MaxEndOfGreenQueueEoTS")
        If myXMLNode IsNot Nothing Then _MaxEndOfGreenQueueEoTS.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("MaxEndOfRedQueueEoTS")
        If myXMLNode IsNot Nothing Then _MaxEndOfRedQueueEoTS.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("TxC")
        ' TxC goes through its IntNode LoadFromXml, the counterpart of the SaveToXml used for it
        ' in WriteText.
        If myXMLNode IsNot Nothing Then _TxC.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("TxCValid")
        If myXMLNode IsNot Nothing Then _TxCValid.ReadXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("PCUFactor")
        If myXMLNode IsNot Nothing Then _PCUFactor.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("CostOfPenalties")
        If myXMLNode IsNot Nothing Then _CostOfPenalties.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("ControllerStreamPenalties")
        If myXMLNode IsNot Nothing Then _ControllerStreamPenalties.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("UnweightedPerformanceIndex")
        If myXMLNode IsNot Nothing Then _UnweightedPerformanceIndex.LoadFromXml(myXMLNode)
        myXMLNode = xmlNode.SelectSingleNode("PerformanceIndex")
        If myXMLNode IsNot Nothing Then _PerformanceIndex.LoadFromXml(myXMLNode)

    End Sub

    ''' <summary>
    ''' Writes an Advanced element with the sixteen values as child elements, in the same order and
    ''' with the same names that WriteXml reads.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText

        ' When the schema is not permitted for this object, the method returns before anything is
        ' written, so the stream gets no Advanced element at all, not even an empty one.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub

        ' The opening and closing tags use WriteLine while the values use Write, so all sixteen
        ' child elements end up on a single line between them.
        streamWriter.WriteLine("<Advanced>")

        ' The empty start value is replaced by the first field's text before it is tested.
        Dim Result As String = ""

        ' An empty value gives a self-closing tag; for example, an empty result gives
        ' <DegreeOfSaturationPenalty/>, while a text of 0.5 gives
        ' <DegreeOfSaturationPenalty>0.5</DegreeOfSaturationPenalty>.
        Result = _DegreeOfSaturationPenalty.ToXmlValue()
        ' The text is placed between the tags exactly as the field returns it, so any formatting
        ' or escaping is up to the field type.
        If Result = "" Then
            streamWriter.Write("<DegreeOfSaturationPenalty/>")
        Else
            streamWriter.Write("<DegreeOfSaturationPenalty>" + Result + "</DegreeOfSaturationPenalty>")
        End If
        Result = _PedGapAcceptingPenalty.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<PedGapAcceptingPenalty/>")
        Else
            streamWriter.Write("<PedGapAcceptingPenalty>" + Result + "</PedGapAcceptingPenalty>")
        End If
        ' Boolean fields supply their text through WriteXml, the counterpart of the ReadXml used
        ' when loading.
        Result = _WarmedUp.WriteXml()
        If Result = "" Then
            streamWriter.Write("<WarmedUp/>")
        Else
            streamWriter.Write("<WarmedUp>" + Result + "</WarmedUp>")
        End If
        Result = _WarmedUpError.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<WarmedUpError/>")
        Else
            streamWriter.Write("<WarmedUpError>" + Result + "</WarmedUpError>")
        End If
        Result = _Converged.WriteXml()
        If Result = "" Then
            streamWriter.Write("<Converged/>")
        Else
            streamWriter.Write("<Converged>" + Result + "</Converged>")
        End If
        Result = _ConvergenceMeasure.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<ConvergenceMeasure/>")
        Else
            streamWriter.Write("<ConvergenceMeasure>" + Result + "</ConvergenceMeasure>")
        End If
        Result = _MeanMaxQueueEoTS.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<MeanMaxQueueEoTS/>")
        Else
            streamWriter.Write("<MeanMaxQueueEoTS>" + Result + "</MeanMaxQueueEoTS>")
        End If
        Result = _MaxEndOfGreenQueueEoTS.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<MaxEndOfGreenQueueEoTS/>")
        Else
            streamWriter.Write("<MaxEndOfGreenQueueEoTS>" + Result + "</MaxEndOfGreenQueueEoTS>")
        End If
        Result = _MaxEndOfRedQueueEoTS.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<MaxEndOfRedQueueEoTS/>")
        Else
            streamWriter.Write("<MaxEndOfRedQueueEoTS>" + Result + "</MaxEndOfRedQueueEoTS>")
        End If
        ' TxC alone uses SaveToXml, the IntNode method for its text.
        Result = _TxC.SaveToXml()
        If Result = "" Then
            streamWriter.Write("<TxC/>")
        Else
            streamWriter.Write("<TxC>" + Result + "</TxC>")
        End If
        Result = _TxCValid.WriteXml()
        If Result = "" Then
            streamWriter.Write("<TxCValid/>")
        Else
            streamWriter.Write("<TxCValid>" + Result + "</TxCValid>")
        End If
        Result = _PCUFactor.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<PCUFactor/>")
        Else
            streamWriter.Write("<PCUFactor>" + Result + "</PCUFactor>")
        End If
        Result = _CostOfPenalties.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<CostOfPenalties/>")
        Else
            streamWriter.Write("<CostOfPenalties>" + Result + "</CostOfPenalties>")
        End If
        Result = _ControllerStreamPenalties.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<ControllerStreamPenalties/>")
        Else
            streamWriter.Write("<ControllerStreamPenalties>" + Result + "</ControllerStreamPenalties>")
        End If
        Result = _UnweightedPerformanceIndex.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<UnweightedPerformanceIndex/>")
        Else
            streamWriter.Write("<UnweightedPerformanceIndex>" + Result + "</UnweightedPerformanceIndex>")
        End If
        Result = _PerformanceIndex.ToXmlValue()
        If Result = "" Then
            streamWriter.Write("<PerformanceIndex/>")
        Else
            streamWriter.Write("<PerformanceIndex>" + Result + "</PerformanceIndex>")
        End If

        ' Closes the element opened above; the early exit returns before the opening tag, so the
        ' two tags are written together or not at all.
        streamWriter.WriteLine("</Advanced>")

    End Sub

    ''' <summary>
    ''' One handler covers the sixteen field events; when adding a field, it must be listed here as
    ''' well or its changes will not reach listeners of this object.
    ''' </summary>
    Private Sub Item_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _
            _PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent, _
            _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent, _
            _MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent, _
            _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent, _
            _ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent, _
            _PerformanceIndex.DataChangedEvent
        ' Relays without changing sender or arguments, so no information about this object is
        ' added on the way up.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Starts False and is set True by the first Dispose call, whichever disposing value was
    ''' passed.
    ''' </summary>
    Private _isDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Protected Overridable so a derived class can add its own cleanup and then call this one.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        ' Guards against a second release: after the first call the fields are Nothing, and
        ' calling Dispose on them again would fail.
        If Not Me._isDisposed Then
            ' With disposing False nothing is released, but the object is still marked as disposed
            ' below.
            If disposing Then
                ' Each field is disposed and then cleared; clearing a WithEvents field also
                ' detaches Item_DataChanged from it.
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

                ' Drops the parent reference so this object no longer keeps its parent reachable;
                ' Parent returns Nothing afterwards.
                _Parent = Nothing
            End If
        End If

        ' Set outside both checks, so repeated calls keep it True and do nothing more.
        Me._isDisposed = True

    End Sub

    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Releases the fields and the parent link through the shared path above.
        Dispose(True)
        ' Tells the runtime not to finalize this object, since its cleanup has just been done by
        ' Dispose.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
