' Holds sixteen network-level result values as one node under a NetworkResults parent: penalties,
' warm-up and convergence indicators, queue measures and performance indices. Each value is a
' typed child created with this object as its owner, and each child's change notifications are
' passed upward through DataChangedEvent. Values arrive in one of three ways: as defaults from the
' constructor, by copying from another instance (AddChild, which Merge runs after the cloning
' constructor), or by reading child elements of an XML node in WriteXml. WriteText emits the
' values as an Advanced element. Dispose releases every child and the parent link, and leaves the
' fields Nothing.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities


Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' Implements IModelObject and IResultsAdvanced, so callers can reach the same sixteen values
    ''' through either interface or through the public properties.
    ''' </summary>
    Public Class NetworkResultsAdvanced
        Implements IDisposable

        Implements IModelObject
        Implements IResultsAdvanced

        ''' <summary>
        ''' Raised only from OnChildDataChanged, with the changed child's sender and arguments
        ''' passed on unchanged, so a listener sees which child changed rather than this object.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IModelObject.DataChangedEvent

        ''' <summary>
        ''' Set by every constructor and cleared by Dispose, so Parent and IModelObject.Parent
        ''' return Nothing after disposal.
        ''' </summary>
        Private _Parent As TRANSYTDataModel.TRANSYTData.NetworkResults

        ''' <summary>
        ''' Fixed at construction. It is either looked up under the parent schema's "Advanced" child
        ''' or taken from the instance being cloned.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.NetworkResults
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' This private explicit implementation exposes the same parent as Parent, typed as
        ''' IModelObject for code that walks the hierarchy through the interface.
        ''' </summary>
        Private ReadOnly Property ParentData() As IModelObject Implements IModelObject.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so the Handles clause of OnChildDataChanged subscribes to this child
        ''' automatically; reassigning the field, as Dispose does with Nothing, detaches the handler
        ''' from the old object.
        ''' </summary>
        Private WithEvents _DegreeOfSaturationPenalty As DoubleField

        ''' <remarks>
        ''' Set if the degree of saturation constraint has been violated
        ''' </remarks>
        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturationPenalty As DoubleField Implements IResultsAdvanced.DegreeOfSaturationPenalty
            Get
                Return _DegreeOfSaturationPenalty
            End Get
        End Property

        Private WithEvents _PedGapAcceptingPenalty As DoubleField

        ''' <remarks>
        ''' Set if the pedestrian gap accepting constraint has been violated
        ''' </remarks>
        <CollectionItem(True, False)>
        Public ReadOnly Property PedGapAcceptingPenalty As DoubleField Implements IResultsAdvanced.PedGapAcceptingPenalty
            Get
                Return _PedGapAcceptingPenalty
            End Get
        End Property

        ''' <summary>
        ''' BoolDataItem fields use ReadXml and WriteXml for XML, unlike the DoubleField and
        ''' ScalarNode fields, which use LoadFromXml and ToXmlValue.
        ''' </summary>
        Private WithEvents _WarmedUp As BoolDataItem

        <CollectionItem(True, False)>
        Public ReadOnly Property WarmedUp As BoolDataItem Implements IResultsAdvanced.WarmedUp
            Get
                Return _WarmedUp
            End Get
        End Property

        Private WithEvents _WarmedUpError As DoubleField

        <CollectionItem(True, False)>
        Public ReadOnly Property WarmedUpError As DoubleField Implements IResultsAdvanced.WarmedUpError
            Get
                Return _WarmedUpError
            End Get
        End Property

        Private WithEvents _Converged As BoolDataItem

        <CollectionItem(True, False)>
        Public ReadOnly Property Converged As BoolDataItem Implements IResultsAdvanced.Converged
            Get
                Return _Converged
            End Get
        End Property

        Private WithEvents _ConvergenceMeasure As DoubleField

        <CollectionItem(True, False)>
        Public ReadOnly Property ConvergenceMeasure As DoubleField Implements IResultsAdvanced.ConvergenceMeasure
            Get
                Return _ConvergenceMeasure
            End Get
        End Property

        ''' <summary>
        ''' The ScalarNode queue fields are read and written with the same LoadFromXml and
        ''' ToXmlValue calls as the DoubleField fields.
        ''' </summary>
        Private WithEvents _MeanMaxQueueEoTS As ScalarNode

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueueEoTS As ScalarNode Implements IResultsAdvanced.MeanMaxQueueEoTS
            Get
                Return _MeanMaxQueueEoTS
            End Get
        End Property

        Private WithEvents _MaxEndOfGreenQueueEoTS As ScalarNode

        <CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfGreenQueueEoTS As ScalarNode Implements IResultsAdvanced.MaxEndOfGreenQueueEoTS
            Get
                Return _MaxEndOfGreenQueueEoTS
            End Get
        End Property

        Private WithEvents _MaxEndOfRedQueueEoTS As ScalarNode

        <CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfRedQueueEoTS As ScalarNode Implements IResultsAdvanced.MaxEndOfRedQueueEoTS
            Get
                Return _MaxEndOfRedQueueEoTS
            End Get
        End Property

        ''' <summary>
        ''' The only IntNode field; WriteText serialises it with SaveToXml, while WriteXml loads it
        ''' with LoadFromXml.
        ''' </summary>
        Private WithEvents _TxC As IntNode

        <CollectionItem(True, False)>
        Public ReadOnly Property TxC As IntNode Implements IResultsAdvanced.TxC
            Get
                Return _TxC
            End Get
        End Property

        Private WithEvents _TxCValid As BoolDataItem

        <CollectionItem(True, False)>
        Public ReadOnly Property TxCValid As BoolDataItem Implements IResultsAdvanced.TxCValid
            Get
                Return _TxCValid
            End Get
        End Property

        Private WithEvents _PCUFactor As DoubleField

        <CollectionItem(True, False)>
        Public ReadOnly Property PCUFactor As DoubleField Implements IResultsAdvanced.PCUFactor
            Get
                Return _PCUFactor
            End Get
        End Property

        Private WithEvents _CostOfPenalties As DoubleField

        ''' <remarks>
        ''' The actual weighted cost of all penalties
        ''' </remarks>
        <CollectionItem(True, False)>
        Public ReadOnly Property CostOfPenalties As DoubleField Implements IResultsAdvanced.CostOfPenalties
            Get
                Return _CostOfPenalties
            End Get
        End Property

        Private WithEvents _ControllerStreamPenalties As DoubleField

        ''' <remarks>
        ''' Just the sum of penalties, before their weighting factors are included
        ''' </remarks>
        <CollectionItem(True, False)>
        Public ReadOnly Property ControllerStreamPenalties As DoubleField Implements IResultsAdvanced.ControllerStreamPenalties
            Get
                Return _ControllerStreamPenalties
            End Get
        End Property

        Private WithEvents _UnweightedPerformanceIndex As DoubleField

        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedPerformanceIndex As DoubleField Implements IResultsAdvanced.UnweightedPerformanceIndex
            Get
                Return _UnweightedPerformanceIndex
            End Get
        End Property

        Private WithEvents _PerformanceIndex As DoubleField

        <CollectionItem(True, False)>
        Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsAdvanced.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property

        ''' <summary>
        ''' Delegates with SetDefaults True, so every one of the sixteen values is initialised
        ''' before the object is returned.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.NetworkResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' With SetDefaults False, each child is left as its own constructor made it, and
        ''' InitializeFieldValue is not called.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.NetworkResults, ByVal SetDefaults As Boolean)

            _Parent = parentIn
            ' Needs parentIn to be non-Nothing and its schema to have a child named "Advanced".
            ' This is the same name WriteText uses for the enclosing element.
            _Schema = _Parent.Schema.Children.Item("Advanced")

            ' Each child gets Me as owner and its own name. The same name is used as its XML
            ' element in WriteXml and WriteText, so renaming a field means changing the string in
            ' all three places.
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

            ' Initialises the children in the same order in which they were constructed, one call
            ' each.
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
        ''' Cloning constructor. Each child takes its schema directly from the matching child of
        ''' itemToClone, so no lookup by name occurs. No values are copied and no defaults are set;
        ''' Merge calls AddChild afterwards to copy the values.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.NetworkResults, ByVal itemToClone As TRANSYTDataModel.TRANSYTData.NetworkResultsAdvanced)

            _Parent = parentIn
            ' The schema comes from itemToClone rather than from parentIn's schema, so the clone
            ' keeps the source's schema even under a different parent.
            _Schema = itemToClone.Schema

            ' Every field must be created here as well as in the other constructor; a field left
            ' out would stay Nothing and make AddChild, WriteXml, WriteText and Dispose throw.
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

#Region "IDisposable Support"

        ''' <remarks>
        ''' To detect redundant calls</remarks>
        Private _disposedValue As Boolean

        ''' <summary>
        ''' Becomes True after the first call to Dispose(Boolean), whichever value of disposing was
        ''' passed.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me._disposedValue
            End Get
        End Property

        ''' <remarks> This code added by Visual Basic to correctly implement the disposable
        ''' pattern.
        ''' </remarks>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' This guard turns repeat calls into no-ops. Without it, a second call would call
            ' Dispose on fields that are already Nothing and throw NullReferenceException.
            If Not Me._disposedValue Then
                ' Within this class, only the public Dispose calls this method, and it always
                ' passes True, so the children are released on that path.
                If disposing Then
                    _DegreeOfSaturationPenalty.Dispose()
                    ' Setting a WithEvents field to Nothing also unhooks OnChildDataChanged from
                    ' the disposed child, so it can no longer raise events through this object.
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

                    ' Drops the reference to the owning NetworkResults; the parent itself is not
                    ' disposed here.
                    _Parent = Nothing

                End If
            End If
            ' Set outside the disposing branch, so the object counts as disposed even when only
            ' the flag is updated.
            Me._disposedValue = True
        End Sub

        ''' <summary>
        ''' Public entry point: it releases the children through Dispose(True), then asks the
        ''' runtime to skip finalization for this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


#End Region

        ''' <summary>
        ''' Returns a new instance under parentIn, holding copies of this object's values; this
        ''' object is left unchanged and stays separately disposable. parentIn must be a
        ''' NetworkResults, or DirectCast throws InvalidCastException.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

            Dim parentResults = DirectCast(parentIn, NetworkResults)

            ' The cloning constructor reuses this object's child schemas but leaves the values
            ' unset.
            Dim newItem = New NetworkResultsAdvanced(parentResults, Me)

            ' Copies each value from this object into the new one. Without this call, the merged
            ' item would have schemas but neither copied nor default values.
            newItem.AddChild(Me)

            Return newItem

        End Function

        ''' <summary>
        ''' Does not attach a child. It overwrites each of the sixteen values of this object with
        ''' the matching value from itemIn, field by field, through CopyFrom. itemIn must be a
        ''' NetworkResultsAdvanced, or DirectCast throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IModelObject.AddChild

            Dim itemToCopy = DirectCast(itemIn, NetworkResultsAdvanced)

            ' Each copy pairs fields of the same type and name, so adding a field means adding a
            ' matching line here or the new value will not carry across in Merge.
            _DegreeOfSaturationPenalty.CopyFrom(itemToCopy._DegreeOfSaturationPenalty)
            _PedGapAcceptingPenalty.CopyFrom(itemToCopy._PedGapAcceptingPenalty)
            _WarmedUp.CopyFrom(itemToCopy._WarmedUp)
            _WarmedUpError.CopyFrom(itemToCopy._WarmedUpError)
            _Converged.CopyFrom(itemToCopy._Converged)
            _ConvergenceMeasure.CopyFrom(itemToCopy._ConvergenceMeasure)
            _MeanMaxQueueEoTS.CopyFrom(itemToCopy._MeanMaxQueueEoTS)
            _MaxEndOfGreenQueueEoTS.CopyFrom(itemToCopy._MaxEndOfGreenQueueEoTS)
            _MaxEndOfRedQueueEoTS.CopyFrom(itemToCopy._MaxEndOfRedQueueEoTS)
            _TxC.CopyFrom(itemToCopy._TxC)
            _TxCValid.CopyFrom(itemToCopy._TxCValid)
            _PCUFactor.CopyFrom(itemToCopy._PCUFactor)
            _CostOfPenalties.CopyFrom(itemToCopy._CostOfPenalties)
            _ControllerStreamPenalties.CopyFrom(itemToCopy._ControllerStreamPenalties)
            _UnweightedPerformanceIndex.CopyFrom(itemToCopy._UnweightedPerformanceIndex)
            _PerformanceIndex.CopyFrom(itemToCopy._PerformanceIndex)

        End Sub

        ''' <summary>
        ''' Despite its name, this method reads: for each of the sixteen names it looks for a child
        ''' element of xmlNodeIn and loads it into the matching field. A missing element is skipped
        ''' and the field keeps its current value, so a node containing only PCUFactor updates just
        ''' PCUFactor.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNodeIn As XmlNode) Implements IModelObject.WriteXml

            Dim xmlThisNode As XmlNode

            ' A bare name passed to SelectSingleNode is a relative XPath that matches direct child
            ' elements only; if the name repeats, the first match is used.
            xmlThisNode = xmlNodeIn.SelectSingleNode("DegreeOfSaturationPenalty")
            ' This null check is what lets partial XML load without error: an absent element
            ' leaves the default or copied value in place.
            If Not xmlThisNode Is Nothing Then
                _DegreeOfSaturationPenalty.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("PedGapAcceptingPenalty")
            If Not xmlThisNode Is Nothing Then
                _PedGapAcceptingPenalty.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("WarmedUp")
            If Not xmlThisNode Is Nothing Then
                ' Boolean items load through ReadXml, the counterpart of the WriteXml call that
                ' WriteText uses for them.
                _WarmedUp.ReadXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("WarmedUpError")
            If Not xmlThisNode Is Nothing Then
                _WarmedUpError.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("Converged")
            If Not xmlThisNode Is Nothing Then
                _Converged.ReadXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("ConvergenceMeasure")
            If Not xmlThisNode Is Nothing Then
                _ConvergenceMeasure.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("MeanMaxQueueEoTS")
            If Not xmlThisNode Is Nothing Then
                _MeanMaxQueueEoTS.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("MaxEndOfGreenQueueEoTS")
            If Not xmlThisNode Is Nothing Then
                _MaxEndOfGreenQueueEoTS.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("MaxEndOfRedQueueEoTS")
            If Not xmlThisNode Is Nothing Then
                _MaxEndOfRedQueueEoTS.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("TxC")
            If Not xmlThisNode Is Nothing Then
                ' TxC is loaded with LoadFromXml, although WriteText writes it with SaveToXml.
                _TxC.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("TxCValid")
            If Not xmlThisNode Is Nothing Then
                _TxCValid.ReadXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("PCUFactor")
            If Not xmlThisNode Is Nothing Then
                _PCUFactor.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("CostOfPenalties")
            If Not xmlThisNode Is Nothing Then
                _CostOfPenalties.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("ControllerStreamPenalties")
            If Not xmlThisNode Is Nothing Then
                _ControllerStreamPenalties.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("UnweightedPerformanceIndex")
            If Not xmlThisNode Is Nothing Then
                _UnweightedPerformanceIndex.LoadFromXml(xmlThisNode)
            End If

            xmlThisNode = xmlNodeIn.SelectSingleNode("PerformanceIndex")
            If Not xmlThisNode Is Nothing Then
                _PerformanceIndex.LoadFromXml(xmlThisNode)
            End If

        End Sub

        ''' <summary>
        ''' Writes the values as XML text: the opening tag on its own line, then the sixteen
        ''' elements with Write, so no line breaks fall between them. The order is fixed and matches
        ''' the constructor order, and the element names are the ones WriteXml searches for.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

            ' When the schema is not permitted, nothing is written, not even an empty Advanced
            ' element.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub

            ' The element name matches the schema name looked up in the main constructor.
            streamWriter.WriteLine("<Advanced>")

            Dim str As String

            str = _DegreeOfSaturationPenalty.ToXmlValue()
            ' An empty value string gives a self-closing element; a value string s gives the
            ' element with s between its tags. For example, an empty PCUFactor writes
            ' <PCUFactor/>.
            If str = "" Then
                streamWriter.Write("<DegreeOfSaturationPenalty/>")
            Else
                streamWriter.Write("<DegreeOfSaturationPenalty>" & str & "</DegreeOfSaturationPenalty>")
            End If

            str = _PedGapAcceptingPenalty.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<PedGapAcceptingPenalty/>")
            Else
                streamWriter.Write("<PedGapAcceptingPenalty>" & str & "</PedGapAcceptingPenalty>")
            End If

            ' Boolean items produce their text through WriteXml, with the same empty-string rule
            ' as the other fields.
            str = _WarmedUp.WriteXml()
            If str = "" Then
                streamWriter.Write("<WarmedUp/>")
            Else
                streamWriter.Write("<WarmedUp>" & str & "</WarmedUp>")
            End If

            str = _WarmedUpError.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<WarmedUpError/>")
            Else
                streamWriter.Write("<WarmedUpError>" & str & "</WarmedUpError>")
            End If

            str = _Converged.WriteXml()
            If str = "" Then
                streamWriter.Write("<Converged/>")
            Else
                streamWriter.Write("<Converged>" & str & "</Converged>")
            End If

            str = _ConvergenceMeasure.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<ConvergenceMeasure/>")
            Else
                streamWriter.Write("<ConvergenceMeasure>" & str & "</ConvergenceMeasure>")
            End If

            str = _MeanMaxQueueEoTS.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<MeanMaxQueueEoTS/>")
            Else
                streamWriter.Write("<MeanMaxQueueEoTS>" & str & "</MeanMaxQueueEoTS>")
            End If

            str = _MaxEndOfGreenQueueEoTS.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<MaxEndOfGreenQueueEoTS/>")
            Else
                streamWriter.Write("<MaxEndOfGreenQueueEoTS>" & str & "</MaxEndOfGreenQueueEoTS>")
            End If

            str = _MaxEndOfRedQueueEoTS.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<MaxEndOfRedQueueEoTS/>")
            Else
                streamWriter.Write("<MaxEndOfRedQueueEoTS>" & str & "</MaxEndOfRedQueueEoTS>")
            End If

            ' TxC produces its text through SaveToXml, with the same empty-string rule.
            str = _TxC.SaveToXml()
            If str = "" Then
                streamWriter.Write("<TxC/>")
            Else
                streamWriter.Write("<TxC>" & str & "</TxC>")
            End If

            ' TxCValid is written straight after TxC, in the same position it holds in the
            ' constructor and in WriteXml.
            str = _TxCValid.WriteXml()
            If str = "" Then
                streamWriter.Write("<TxCValid/>")
            Else
                streamWriter.Write("<TxCValid>" & str & "</TxCValid>")
            End If

            str = _PCUFactor.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<PCUFactor/>")
            Else
                streamWriter.Write("<PCUFactor>" & str & "</PCUFactor>")
            End If

            str = _CostOfPenalties.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<CostOfPenalties/>")
            Else
                streamWriter.Write("<CostOfPenalties>" & str & "</CostOfPenalties>")
            End If

            str = _ControllerStreamPenalties.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<ControllerStreamPenalties/>")
            Else
                streamWriter.Write("<ControllerStreamPenalties>" & str & "</ControllerStreamPenalties>")
            End If

            str = _UnweightedPerformanceIndex.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<UnweightedPerformanceIndex/>")
            Else
                streamWriter.Write("<UnweightedPerformanceIndex>" & str & "</UnweightedPerformanceIndex>")
            End If

            ' The last element is written with Write like the others, so it shares a line with the
            ' closing tag.
            str = _PerformanceIndex.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<PerformanceIndex/>")
            Else
                streamWriter.Write("<PerformanceIndex>" & str & "</PerformanceIndex>")
            End If

            ' WriteLine puts the closing tag straight after the last child element and then ends
            ' that line.
            streamWriter.WriteLine("</Advanced>")

        End Sub

        ''' <summary>
        ''' One handler serves all sixteen children through the Handles clause. A new field must be
        ''' declared WithEvents and listed here, or its changes will not reach listeners of this
        ''' object.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent, _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent, _MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent, _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent, _ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent, _PerformanceIndex.DataChangedEvent

            ' Re-raises with the child as sender rather than Me, and passes the change arguments
            ' through untouched.
            RaiseEvent DataChangedEvent(sender, e)

        End Sub


    End Class

End Namespace
