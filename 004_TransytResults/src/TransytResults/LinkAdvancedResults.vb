' Holds the advanced results for one link as typed items owned by a LinkResults parent, and
' re-raises each item's DataChangedEvent as this object's own event. An object is built in one of
' two ways: from the parent's "Advanced" schema child, with optional defaults, or from another
' instance's schemas with no values. Merge pairs the second way with AddChild to make a value copy
' under a new parent. WriteXml reads values from child elements of a given XML node, and WriteText
' writes them out as one Advanced element. A value survives a save and a reload only while the
' field name strings agree across the constructor, WriteXml and WriteText. After Dispose(True) the
' items and the parent are gone, and only Schema and IsDisposed remain usable.
Imports System.Xml
Imports System.IO
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults

    ''' <summary>
    ''' Advanced results for one link, held as sixteen items under a LinkResults parent. Changes to
    ''' any item are forwarded through DataChangedEvent. A new field has to be added in the same
    ''' order to the field list, both constructors, Dispose, AddChild, WriteXml, WriteText and the
    ''' Handles clause.
    ''' </summary>
    Public Class LinkAdvancedResults
        Implements IDisposable, IModelObject, IResultsAdvanced

        ''' <summary>
        ''' The owning LinkResults. The two-argument constructor reads its Schema, the copy
        ''' constructor only stores it, and Dispose(True) clears it.
        ''' </summary>
        Private m_Parent As LinkResults
        ''' <summary>
        ''' ReadOnly, so it is fixed at construction and survives Dispose. WriteText hands it to
        ''' PermittedTrafficChecker to decide whether anything is written.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement
        ''' <summary>
        ''' An item must be assigned to its field, not only to a local, for Child_DataChanged to
        ''' receive its changes.
        ''' </summary>
        Private WithEvents _DegreeOfSaturationPenalty As DoubleField
        Private WithEvents _PedGapAcceptingPenalty As DoubleField
        ''' <summary>
        ''' Boolean items use a different pair of methods from the numeric ones: WriteXml reads them
        ''' with ReadXml, and WriteText gets their text from the item's own WriteXml.
        ''' </summary>
        Private WithEvents _WarmedUp As BoolDataItem
        Private WithEvents _WarmedUpError As DoubleField
        Private WithEvents _Converged As BoolDataItem
        Private WithEvents _ConvergenceMeasure As DoubleField
        ''' <summary>
        ''' The three ScalarNode items are read and written through the same LoadFromXml and
        ''' ToXmlValue pair as the DoubleField items.
        ''' </summary>
        Private WithEvents _MeanMaxQueueEoTS As ScalarNode
        Private WithEvents _MaxEndOfGreenQueueEoTS As ScalarNode
        Private WithEvents _MaxEndOfRedQueueEoTS As ScalarNode
        ''' <summary>
        ''' The only IntNode. WriteText takes its text from SaveToXml, while WriteXml reads it with
        ''' LoadFromXml.
        ''' </summary>
        Private WithEvents _TxC As IntNode
        Private WithEvents _TxCValid As BoolDataItem
        Private WithEvents _PCUFactor As DoubleField
        Private WithEvents _CostOfPenalties As DoubleField
        Private WithEvents _ControllerStreamPenalties As DoubleField
        Private WithEvents _UnweightedPerformanceIndex As DoubleField
        Private WithEvents _PerformanceIndex As DoubleField
        ''' <summary>
        ''' Set to True by every call of Dispose(Boolean) and never reset. It guards only the
        ''' release step.
        ''' </summary>
        Private m_IsDisposed As Boolean

        ''' <summary>
        ''' Raised only from Child_DataChanged, so it fires for item changes and never for a change
        ''' made to this object itself.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As LinkResults
            Get
                ' Gives back the LinkResults passed to whichever constructor built this object,
                ' not the source object's parent in a copy.
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Gives IHierarchyNode the same parent, typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                ' Reads the same field as Parent, so both views always agree, including becoming
                ' Nothing after Dispose(True).
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                ' For an object built by the copy constructor this is the source object's Schema
                ' value, not a fresh lookup through the new parent.
                Return m_Schema
            End Get
        End Property

        ''' <summary>
        ''' All sixteen item properties carry the same CollectionItem arguments. A property added
        ''' for a new field would follow the same pattern.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturationPenalty As DoubleField Implements IResultsAdvanced.DegreeOfSaturationPenalty
            Get
                ' Returns the live item rather than a copy. A caller that changes it therefore
                ' raises the item's DataChangedEvent, which Child_DataChanged forwards.
                Return _DegreeOfSaturationPenalty
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PedGapAcceptingPenalty As DoubleField Implements IResultsAdvanced.PedGapAcceptingPenalty
            Get
                Return _PedGapAcceptingPenalty
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WarmedUp As BoolDataItem Implements IResultsAdvanced.WarmedUp
            Get
                ' One of three BoolDataItem properties, along with Converged and TxCValid. All
                ' three share the ReadXml and WriteXml serialisation path.
                Return _WarmedUp
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WarmedUpError As DoubleField Implements IResultsAdvanced.WarmedUpError
            Get
                Return _WarmedUpError
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Converged As BoolDataItem Implements IResultsAdvanced.Converged
            Get
                Return _Converged
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ConvergenceMeasure As DoubleField Implements IResultsAdvanced.ConvergenceMeasure
            Get
                Return _ConvergenceMeasure
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueueEoTS As ScalarNode Implements IResultsAdvanced.MeanMaxQueueEoTS
            Get
                ' The ScalarNode properties hand out the item itself, so callers work with the
                ' ScalarNode type rather than a DoubleField.
                Return _MeanMaxQueueEoTS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfGreenQueueEoTS As ScalarNode Implements IResultsAdvanced.MaxEndOfGreenQueueEoTS
            Get
                Return _MaxEndOfGreenQueueEoTS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfRedQueueEoTS As ScalarNode Implements IResultsAdvanced.MaxEndOfRedQueueEoTS
            Get
                Return _MaxEndOfRedQueueEoTS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TxC As IntNode Implements IResultsAdvanced.TxC
            Get
                ' The only property typed IntNode. Code that needs a number takes it from the
                ' IntNode rather than from a DoubleField.
                Return _TxC
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TxCValid As BoolDataItem Implements IResultsAdvanced.TxCValid
            Get
                Return _TxCValid
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PCUFactor As DoubleField Implements IResultsAdvanced.PCUFactor
            Get
                Return _PCUFactor
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CostOfPenalties As DoubleField Implements IResultsAdvanced.CostOfPenalties
            Get
                Return _CostOfPenalties
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ControllerStreamPenalties As DoubleField Implements IResultsAdvanced.ControllerStreamPenalties
            Get
                Return _ControllerStreamPenalties
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UnweightedPerformanceIndex As DoubleField Implements IResultsAdvanced.UnweightedPerformanceIndex
            Get
                Return _UnweightedPerformanceIndex
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsAdvanced.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property

        ''' <summary>
        ''' parentIn is passed on unchanged, so the Nothing check that the two-argument constructor
        ''' relies on applies here too.
        ''' </summary>
        Public Sub New(parentIn As LinkResults)
            ' Applies the defaults to every field.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Pass SetDefaults as False when the values will be loaded or copied straight afterwards.
        ''' The items then keep the state their own constructors give them.
        ''' </summary>
        Public Sub New(parentIn As LinkResults, SetDefaults As Boolean)
            ' Stored before the schema lookup because the next statement reads the parent through
            ' m_Parent rather than parentIn.
            m_Parent = parentIn
            ' The Advanced schema is found through the parent, so parentIn must not be Nothing.
            m_Schema = m_Parent.Schema.Children("Advanced")
            ' Each name must match the element name that WriteXml reads and WriteText writes for
            ' that field.
            _DegreeOfSaturationPenalty = New DoubleField(Me, "DegreeOfSaturationPenalty")
            ' Each item receives Me and a name string. Because the assignment is to a WithEvents
            ' field, Child_DataChanged is attached to the item as soon as it is stored.
            _PedGapAcceptingPenalty = New DoubleField(Me, "PedGapAcceptingPenalty")
            _WarmedUp = New BoolDataItem(Me, "WarmedUp")
            _WarmedUpError = New DoubleField(Me, "WarmedUpError")
            _Converged = New BoolDataItem(Me, "Converged")
            _ConvergenceMeasure = New DoubleField(Me, "ConvergenceMeasure")
            _MeanMaxQueueEoTS = New ScalarNode(Me, "MeanMaxQueueEoTS")
            _MaxEndOfGreenQueueEoTS = New ScalarNode(Me, "MaxEndOfGreenQueueEoTS")
            _MaxEndOfRedQueueEoTS = New ScalarNode(Me, "MaxEndOfRedQueueEoTS")
            ' TxC is built like the others, only with the IntNode type.
            _TxC = New IntNode(Me, "TxC")
            _TxCValid = New BoolDataItem(Me, "TxCValid")
            _PCUFactor = New DoubleField(Me, "PCUFactor")
            _CostOfPenalties = New DoubleField(Me, "CostOfPenalties")
            _ControllerStreamPenalties = New DoubleField(Me, "ControllerStreamPenalties")
            _UnweightedPerformanceIndex = New DoubleField(Me, "UnweightedPerformanceIndex")
            _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")
            ' All sixteen items exist and are hooked up before any default is applied. So if
            ' InitializeFieldValue makes an item raise DataChangedEvent, Child_DataChanged already
            ' receives it.
            If SetDefaults Then
                ' One call per item, in field order. A new field needs its own line here as well
                ' as its construction line above.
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
        ''' Copy constructor. It takes the schema of the source and of each of its items but copies
        ''' no values and applies no defaults. Merge follows it with AddChild to fill in the values.
        ''' </summary>
        Public Sub New(parentIn As LinkResults, itemToClone As LinkAdvancedResults)
            ' The copy belongs to the new owner. itemToClone's parent is neither read nor kept.
            m_Parent = parentIn
            ' Unlike the other constructor, this one never dereferences parentIn, so no Advanced
            ' lookup happens and the schema comes only from itemToClone.
            m_Schema = itemToClone.Schema
            ' itemToClone must not have been disposed with disposing True, because its item fields
            ' would then be Nothing and reading .Schema would throw NullReferenceException.
            _DegreeOfSaturationPenalty = New DoubleField(Me, itemToClone._DegreeOfSaturationPenalty.Schema)
            _PedGapAcceptingPenalty = New DoubleField(Me, itemToClone._PedGapAcceptingPenalty.Schema)
            _WarmedUp = New BoolDataItem(Me, itemToClone._WarmedUp.Schema)
            _WarmedUpError = New DoubleField(Me, itemToClone._WarmedUpError.Schema)
            _Converged = New BoolDataItem(Me, itemToClone._Converged.Schema)
            _ConvergenceMeasure = New DoubleField(Me, itemToClone._ConvergenceMeasure.Schema)
            _MeanMaxQueueEoTS = New ScalarNode(Me, itemToClone._MeanMaxQueueEoTS.Schema)
            _MaxEndOfGreenQueueEoTS = New ScalarNode(Me, itemToClone._MaxEndOfGreenQueueEoTS.Schema)
            _MaxEndOfRedQueueEoTS = New ScalarNode(Me, itemToClone._MaxEndOfRedQueueEoTS.Schema)
            ' The IntNode is also rebuilt from its source schema, keeping the item type the same
            ' as in the source.
            _TxC = New IntNode(Me, itemToClone._TxC.Schema)
            _TxCValid = New BoolDataItem(Me, itemToClone._TxCValid.Schema)
            _PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
            _CostOfPenalties = New DoubleField(Me, itemToClone._CostOfPenalties.Schema)
            _ControllerStreamPenalties = New DoubleField(Me, itemToClone._ControllerStreamPenalties.Schema)
            _UnweightedPerformanceIndex = New DoubleField(Me, itemToClone._UnweightedPerformanceIndex.Schema)
            ' No InitializeFieldValue step follows, so every item is left at the state its schema
            ' constructor gives it until AddChild copies values in.
            _PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)
        End Sub

        ''' <summary>
        ''' Becomes True after the first Dispose call of either kind and stays True.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The flag is set even when disposing is False, so a later call with True does not release
        ''' the items. After disposal the items and the parent are Nothing. The properties then
        ''' return Nothing, and AddChild, WriteXml and WriteText would throw NullReferenceException.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' A repeated call skips the release work entirely. The flag assignment at the end
            ' still runs, but only writes True again.
            If Not m_IsDisposed Then
                ' With disposing False the items and the parent are left as they are, and only the
                ' flag changes.
                If disposing Then
                    ' Each item is disposed before its field is cleared, so the item still exists
                    ' when its Dispose runs.
                    _DegreeOfSaturationPenalty.Dispose()
                    ' Setting a WithEvents field to Nothing also unhooks Child_DataChanged from
                    ' the old item.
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
                    ' The IntNode is released the same way as the other items, in the same field
                    ' order used everywhere else.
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
                    ' The parent is cleared after all items. Schema is not cleared, so the Schema
                    ' property still answers after disposal.
                    m_Parent = Nothing
                End If
            End If
            ' Sits outside both If blocks, so the flag is set whatever disposing is.
            m_IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Runs the full release path, with the items and the parent released and cleared.
            Dispose(True)
            ' No finalizer is declared in this class. Because Dispose(Boolean) is Overridable, a
            ' derived class could add release steps.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a new copy attached to parentIn and leaves this object and its parent unchanged.
        ''' parentIn must be a LinkResults, or CType throws InvalidCastException.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' A parentIn of Nothing passes the cast. The copy constructor does not read it either,
            ' so the result then simply has no parent.
            Dim newParent As LinkResults = CType(parentIn, LinkResults)
            ' Builds the new items from this object's schemas, with no values yet.
            Dim result As LinkAdvancedResults = New LinkAdvancedResults(newParent, Me)
            ' Copies this object's values into the new items. This object is only read, so its
            ' fields and parent stay as they were.
            result.AddChild(Me)
            ' The only link made to newParent inside Merge is the result's own parent field.
            ' Placing the result under newParent is left to the caller.
            Return result
        End Function

        ''' <summary>
        ''' Overwrites every field with the value from source. source must be a LinkAdvancedResults,
        ''' or the cast throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Nothing but the cast checks the source. Item schemas are not compared before
            ' copying.
            Dim other As LinkAdvancedResults = CType(source, LinkAdvancedResults)
            ' Each item copies from the item of the same field on the source, one to one, in field
            ' order.
            _DegreeOfSaturationPenalty.CopyFrom(other._DegreeOfSaturationPenalty)
            _PedGapAcceptingPenalty.CopyFrom(other._PedGapAcceptingPenalty)
            _WarmedUp.CopyFrom(other._WarmedUp)
            _WarmedUpError.CopyFrom(other._WarmedUpError)
            _Converged.CopyFrom(other._Converged)
            _ConvergenceMeasure.CopyFrom(other._ConvergenceMeasure)
            _MeanMaxQueueEoTS.CopyFrom(other._MeanMaxQueueEoTS)
            _MaxEndOfGreenQueueEoTS.CopyFrom(other._MaxEndOfGreenQueueEoTS)
            _MaxEndOfRedQueueEoTS.CopyFrom(other._MaxEndOfRedQueueEoTS)
            ' The IntNode copies from the source's IntNode, so the item types always match.
            _TxC.CopyFrom(other._TxC)
            _TxCValid.CopyFrom(other._TxCValid)
            _PCUFactor.CopyFrom(other._PCUFactor)
            _CostOfPenalties.CopyFrom(other._CostOfPenalties)
            _ControllerStreamPenalties.CopyFrom(other._ControllerStreamPenalties)
            _UnweightedPerformanceIndex.CopyFrom(other._UnweightedPerformanceIndex)
            _PerformanceIndex.CopyFrom(other._PerformanceIndex)
        End Sub

        ''' <summary>
        ''' Loads each field from the child element of the same name under node. A missing element
        ''' leaves that field as it was, so a partial node keeps the defaults or earlier values.
        ''' Boolean items load through ReadXml and the rest through LoadFromXml.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            ' node must not be Nothing. A bare name is a relative XPath, so only direct children
            ' of node match, and if an element is repeated only the first one is read.
            Dim degreeOfSaturationPenaltyNode As XmlNode = node.SelectSingleNode("DegreeOfSaturationPenalty")
            ' SelectSingleNode returns Nothing when no child has that name, which is how a missing
            ' element is skipped.
            If degreeOfSaturationPenaltyNode IsNot Nothing Then
                _DegreeOfSaturationPenalty.LoadFromXml(degreeOfSaturationPenaltyNode)
            End If
            Dim pedGapAcceptingPenaltyNode As XmlNode = node.SelectSingleNode("PedGapAcceptingPenalty")
            If pedGapAcceptingPenaltyNode IsNot Nothing Then
                _PedGapAcceptingPenalty.LoadFromXml(pedGapAcceptingPenaltyNode)
            End If
            Dim warmedUpNode As XmlNode = node.SelectSingleNode("WarmedUp")
            If warmedUpNode IsNot Nothing Then
                ' Boolean items load through ReadXml instead of LoadFromXml.
                _WarmedUp.ReadXml(warmedUpNode)
            End If
            Dim warmedUpErrorNode As XmlNode = node.SelectSingleNode("WarmedUpError")
            If warmedUpErrorNode IsNot Nothing Then
                _WarmedUpError.LoadFromXml(warmedUpErrorNode)
            End If
            Dim convergedNode As XmlNode = node.SelectSingleNode("Converged")
            If convergedNode IsNot Nothing Then
                _Converged.ReadXml(convergedNode)
            End If
            Dim convergenceMeasureNode As XmlNode = node.SelectSingleNode("ConvergenceMeasure")
            If convergenceMeasureNode IsNot Nothing Then
                _ConvergenceMeasure.LoadFromXml(convergenceMeasureNode)
            End If
            ' The local names drop the EoTS suffix, but the element names looked up keep it and
            ' must match what WriteText writes.
            Dim meanMaxQueueNode As XmlNode = node.SelectSingleNode("MeanMaxQueueEoTS")
            If meanMaxQueueNode IsNot Nothing Then
                _MeanMaxQueueEoTS.LoadFromXml(meanMaxQueueNode)
            End If
            Dim maxEndOfGreenQueueNode As XmlNode = node.SelectSingleNode("MaxEndOfGreenQueueEoTS")
            If maxEndOfGreenQueueNode IsNot Nothing Then
                _MaxEndOfGreenQueueEoTS.LoadFromXml(maxEndOfGreenQueueNode)
            End If
            Dim maxEndOfRedQueueNode As XmlNode = node.SelectSingleNode("MaxEndOfRedQueueEoTS")
            If maxEndOfRedQueueNode IsNot Nothing Then
                _MaxEndOfRedQueueEoTS.LoadFromXml(maxEndOfRedQueueNode)
            End If
            ' Read with LoadFromXml, while WriteText takes its text from SaveToXml, so those two
            ' IntNode methods have to agree on format.
            Dim txCNode As XmlNode = node.SelectSingleNode("TxC")
            If txCNode IsNot Nothing Then
                _TxC.LoadFromXml(txCNode)
            End If
            Dim txCValidNode As XmlNode = node.SelectSingleNode("TxCValid")
            If txCValidNode IsNot Nothing Then
                _TxCValid.ReadXml(txCValidNode)
            End If
            Dim pcuFactorNode As XmlNode = node.SelectSingleNode("PCUFactor")
            If pcuFactorNode IsNot Nothing Then
                _PCUFactor.LoadFromXml(pcuFactorNode)
            End If
            Dim costOfPenaltiesNode As XmlNode = node.SelectSingleNode("CostOfPenalties")
            If costOfPenaltiesNode IsNot Nothing Then
                _CostOfPenalties.LoadFromXml(costOfPenaltiesNode)
            End If
            Dim controllerStreamPenaltiesNode As XmlNode = node.SelectSingleNode("ControllerStreamPenalties")
            If controllerStreamPenaltiesNode IsNot Nothing Then
                _ControllerStreamPenalties.LoadFromXml(controllerStreamPenaltiesNode)
            End If
            Dim unweightedPerformanceIndexNode As XmlNode = node.SelectSingleNode("UnweightedPerformanceIndex")
            If unweightedPerformanceIndexNode IsNot Nothing Then
                _UnweightedPerformanceIndex.LoadFromXml(unweightedPerformanceIndexNode)
            End If
            ' The last lookup. Fields load in the same order as the constructor and WriteText,
            ' though each lookup stands alone and the order does not affect the result.
            Dim performanceIndexNode As XmlNode = node.SelectSingleNode("PerformanceIndex")
            If performanceIndexNode IsNot Nothing Then
                _PerformanceIndex.LoadFromXml(performanceIndexNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes nothing when the schema is not permitted for this object. Otherwise it writes one
        ''' Advanced element with its children in field order, all on one line between the opening
        ''' and closing tags. The element names here must match the names that WriteXml looks up.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            ' When this returns False nothing is written at all, not even an empty Advanced
            ' element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
                ' Only the opening tag ends a line. Every child and the closing tag follow on one
                ' line, for example
                ' <DegreeOfSaturationPenalty>1.5</DegreeOfSaturationPenalty><PedGapAcceptingPenalty/>…</Advanced>.
                writer.WriteLine("<Advanced>")
                ' One local is reused for every field and overwritten before each test, so no
                ' value carries over from the previous field.
                Dim value As String = _DegreeOfSaturationPenalty.ToXmlValue()
                ' An empty value becomes a self-closing element, so an unset field still appears
                ' in the output. WriteXml will then find that node and load it rather than skip
                ' it.
                If value = "" Then
                    writer.Write("<DegreeOfSaturationPenalty/>")
                Else
                    writer.Write("<DegreeOfSaturationPenalty>" & value & "</DegreeOfSaturationPenalty>")
                End If
                value = _PedGapAcceptingPenalty.ToXmlValue()
                ' In Visual Basic, = treats a Nothing string as equal to "". So an item that
                ' returns Nothing here is also written as a self-closing element.
                If value = "" Then
                    writer.Write("<PedGapAcceptingPenalty/>")
                Else
                    writer.Write("<PedGapAcceptingPenalty>" & value & "</PedGapAcceptingPenalty>")
                End If
                ' Boolean items supply their text through their own WriteXml, which returns a
                ' String here.
                value = _WarmedUp.WriteXml()
                If value = "" Then
                    writer.Write("<WarmedUp/>")
                Else
                    writer.Write("<WarmedUp>" & value & "</WarmedUp>")
                End If
                value = _WarmedUpError.ToXmlValue()
                If value = "" Then
                    writer.Write("<WarmedUpError/>")
                Else
                    writer.Write("<WarmedUpError>" & value & "</WarmedUpError>")
                End If
                value = _Converged.WriteXml()
                If value = "" Then
                    writer.Write("<Converged/>")
                Else
                    writer.Write("<Converged>" & value & "</Converged>")
                End If
                value = _ConvergenceMeasure.ToXmlValue()
                If value = "" Then
                    writer.Write("<ConvergenceMeasure/>")
                Else
                    writer.Write("<ConvergenceMeasure>" & value & "</ConvergenceMeasure>")
                End If
                value = _MeanMaxQueueEoTS.ToXmlValue()
                If value = "" Then
                    writer.Write("<MeanMaxQueueEoTS/>")
                Else
                    writer.Write("<MeanMaxQueueEoTS>" & value & "</MeanMaxQueueEoTS>")
                End If
                value = _MaxEndOfGreenQueueEoTS.ToXmlValue()
                If value = "" Then
                    writer.Write("<MaxEndOfGreenQueueEoTS/>")
                Else
                    writer.Write("<MaxEndOfGreenQueueEoTS>" & value & "</MaxEndOfGreenQueueEoTS>")
                End If
                value = _MaxEndOfRedQueueEoTS.ToXmlValue()
                If value = "" Then
                    writer.Write("<MaxEndOfRedQueueEoTS/>")
                Else
                    writer.Write("<MaxEndOfRedQueueEoTS>" & value & "</MaxEndOfRedQueueEoTS>")
                End If
                ' The IntNode supplies its text through SaveToXml, unlike the ToXmlValue call used
                ' for the DoubleField and ScalarNode items.
                value = _TxC.SaveToXml()
                If value = "" Then
                    writer.Write("<TxC/>")
                Else
                    writer.Write("<TxC>" & value & "</TxC>")
                End If
                value = _TxCValid.WriteXml()
                If value = "" Then
                    writer.Write("<TxCValid/>")
                Else
                    writer.Write("<TxCValid>" & value & "</TxCValid>")
                End If
                value = _PCUFactor.ToXmlValue()
                If value = "" Then
                    writer.Write("<PCUFactor/>")
                Else
                    writer.Write("<PCUFactor>" & value & "</PCUFactor>")
                End If
                value = _CostOfPenalties.ToXmlValue()
                If value = "" Then
                    writer.Write("<CostOfPenalties/>")
                Else
                    writer.Write("<CostOfPenalties>" & value & "</CostOfPenalties>")
                End If
                value = _ControllerStreamPenalties.ToXmlValue()
                If value = "" Then
                    writer.Write("<ControllerStreamPenalties/>")
                Else
                    writer.Write("<ControllerStreamPenalties>" & value & "</ControllerStreamPenalties>")
                End If
                value = _UnweightedPerformanceIndex.ToXmlValue()
                If value = "" Then
                    writer.Write("<UnweightedPerformanceIndex/>")
                Else
                    writer.Write("<UnweightedPerformanceIndex>" & value & "</UnweightedPerformanceIndex>")
                End If
                ' The last field. Adding a field means writing its element in the same order as
                ' the field list, before the closing tag.
                value = _PerformanceIndex.ToXmlValue()
                If value = "" Then
                    writer.Write("<PerformanceIndex/>")
                Else
                    writer.Write("<PerformanceIndex>" & value & "</PerformanceIndex>")
                End If
                ' WriteLine ends the single line that holds all the children, so the next output
                ' starts on a fresh line.
                writer.WriteLine("</Advanced>")
            End If
        End Sub

        ''' <summary>
        ''' The child's own sender is passed on, so listeners of this object can tell which field
        ''' changed. Handlers attach through the WithEvents fields, so any item assigned to one of
        ''' those fields is wired up automatically.
        ''' </summary>
        Private Sub Child_DataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent, _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent, _MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent, _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent, _ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            ' args is passed on unchanged. Visual Basic raises events synchronously, so this
            ' object's listeners run before the child's own RaiseEvent returns.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

    End Class

End Namespace
