' Holds the advanced group of a result set as sixteen typed field objects owned by a NormalResults
' parent, and moves their values between XML, text output and copies. A new instance finds its
' schema under the parent's "Advanced" child. Merge uses the cloning constructor and then AddChild
' to build a copy under another parent with the same schemas and values. WriteXml pulls values in
' from matching child elements, and WriteText emits them as an Advanced block when the schema is
' permitted. Every field's change event is relayed through one handler to this object's own
' DataChangedEvent, and Dispose releases the fields and clears them to Nothing.
Namespace TransytResults
    ''' <summary>
    ''' Parent, Schema, AddChild and DataChangedEvent are bound to Core.IHierarchyNode members, yet
    ''' only Core.IModelObject is listed, so IModelObject must inherit IHierarchyNode; the typed
    ''' field properties satisfy IResultsAdvanced.
    ''' </summary>
    Public Class NormalAdvancedResults
        Implements System.IDisposable
        Implements Core.IModelObject
        Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced


        ''' <summary>
        ''' Set by every constructor and cleared to Nothing by Dispose; nothing else reassigns it,
        ''' so after disposal both Parent and ParentNode return Nothing.
        ''' </summary>
        Private m_Parent As NormalResults

        Public ReadOnly Property Parent As NormalResults
            Get
                Return Me.m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the same object as Parent, but typed as Core.IModelObject and reachable only
        ''' through the interface, so generic tree code can walk upward without knowing
        ''' NormalResults.
        ''' </summary>
        Private ReadOnly Property ParentNode As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Me.m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Auto-implemented and read-only, so its hidden backing field _Schema can be assigned only
        ''' in the constructors; the schema is fixed for the life of the instance.
        ''' </summary>
        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema


        ''' <summary>
        ''' WithEvents is what lets OnDataChanged name this field in its Handles clause; assigning a
        ''' new object or Nothing to the field moves or drops that subscription automatically.
        ''' </summary>
        Private WithEvents _DegreeOfSaturationPenalty As DataTypes.DoubleField

        ''' <summary>
        ''' The property hands out the field object itself, not its value, so callers read and
        ''' change the value on that object and any change comes back through OnDataChanged.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturationPenalty As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.DegreeOfSaturationPenalty
            Get
                Return Me._DegreeOfSaturationPenalty
            End Get
        End Property


        Private WithEvents _PedGapAcceptingPenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PedGapAcceptingPenalty As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PedGapAcceptingPenalty
            Get
                Return Me._PedGapAcceptingPenalty
            End Get
        End Property


        ''' <summary>
        ''' BoolDataItem fields use ReadXml to load and WriteXml to produce their text, unlike the
        ''' double and scalar fields, which use LoadFromXml and ToXmlValue; a new Boolean field
        ''' needs the same pair.
        ''' </summary>
        Private WithEvents _WarmedUp As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WarmedUp As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUp
            Get
                Return Me._WarmedUp
            End Get
        End Property


        Private WithEvents _WarmedUpError As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WarmedUpError As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.WarmedUpError
            Get
                Return Me._WarmedUpError
            End Get
        End Property


        Private WithEvents _Converged As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Converged As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.Converged
            Get
                Return Me._Converged
            End Get
        End Property


        Private WithEvents _ConvergenceMeasure As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ConvergenceMeasure As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ConvergenceMeasure
            Get
                Return Me._ConvergenceMeasure
            End Get
        End Property


        ''' <summary>
        ''' ScalarNode fields go through the same LoadFromXml and ToXmlValue calls as the
        ''' DoubleField members.
        ''' </summary>
        Private WithEvents _MeanMaxQueueEoTS As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MeanMaxQueueEoTS
            Get
                Return Me._MeanMaxQueueEoTS
            End Get
        End Property


        Private WithEvents _MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfGreenQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfGreenQueueEoTS
            Get
                Return Me._MaxEndOfGreenQueueEoTS
            End Get
        End Property


        Private WithEvents _MaxEndOfRedQueueEoTS As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfRedQueueEoTS As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.MaxEndOfRedQueueEoTS
            Get
                Return Me._MaxEndOfRedQueueEoTS
            End Get
        End Property


        ''' <summary>
        ''' The IntNode field loads with LoadFromXml like the numeric fields but produces its output
        ''' text with SaveToXml rather than ToXmlValue.
        ''' </summary>
        Private WithEvents _TxC As DataTypes.IntNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TxC As DataTypes.IntNode Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxC
            Get
                Return Me._TxC
            End Get
        End Property


        Private WithEvents _TxCValid As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TxCValid As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.TxCValid
            Get
                Return Me._TxCValid
            End Get
        End Property


        Private WithEvents _PCUFactor As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PCUFactor As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PCUFactor
            Get
                Return Me._PCUFactor
            End Get
        End Property


        Private WithEvents _CostOfPenalties As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CostOfPenalties As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.CostOfPenalties
            Get
                Return Me._CostOfPenalties
            End Get
        End Property


        Private WithEvents _ControllerStreamPenalties As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllerStreamPenalties As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.ControllerStreamPenalties
            Get
                Return Me._ControllerStreamPenalties
            End Get
        End Property


        Private WithEvents _UnweightedPerformanceIndex As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UnweightedPerformanceIndex As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.UnweightedPerformanceIndex
            Get
                Return Me._UnweightedPerformanceIndex
            End Get
        End Property


        Private WithEvents _PerformanceIndex As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PerformanceIndex As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsAdvanced.PerformanceIndex
            Get
                Return Me._PerformanceIndex
            End Get
        End Property

        ''' <summary>
        ''' Becomes True on the first Dispose call and never goes back; it guards against a second
        ''' teardown and is exposed through IsDisposed.
        ''' </summary>
        Private m_IsDisposed As Boolean

        ''' <summary>
        ''' Same as calling the two-argument constructor with SetDefaults True, so every field is
        ''' passed to InitializeFieldValue.
        ''' </summary>
        Public Sub New(parentIn As NormalResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' With SetDefaults False, the InitializeFieldValue calls are skipped and each field keeps
        ''' whatever state its own constructor gave it.
        ''' </summary>
        Public Sub New(parentIn As NormalResults, SetDefaults As Boolean)
            Me.m_Parent = parentIn

            ' parentIn must not be Nothing, because its Schema is read here; a Nothing parent
            ' throws NullReferenceException before any field exists.
            Me._Schema = Me.m_Parent.Schema.Children("Advanced")

            ' Each field gets this object as owner plus a name; the same sixteen names are the
            ' element names that WriteXml looks up and WriteText writes.
            Me._DegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, "DegreeOfSaturationPenalty")
            Me._PedGapAcceptingPenalty = New DataTypes.DoubleField(Me, "PedGapAcceptingPenalty")
            Me._WarmedUp = New DataTypes.BoolDataItem(Me, "WarmedUp")
            Me._WarmedUpError = New DataTypes.DoubleField(Me, "WarmedUpError")
            Me._Converged = New DataTypes.BoolDataItem(Me, "Converged")
            Me._ConvergenceMeasure = New DataTypes.DoubleField(Me, "ConvergenceMeasure")
            Me._MeanMaxQueueEoTS = New DataTypes.ScalarNode(Me, "MeanMaxQueueEoTS")
            Me._MaxEndOfGreenQueueEoTS = New DataTypes.ScalarNode(Me, "MaxEndOfGreenQueueEoTS")
            Me._MaxEndOfRedQueueEoTS = New DataTypes.ScalarNode(Me, "MaxEndOfRedQueueEoTS")
            Me._TxC = New DataTypes.IntNode(Me, "TxC")
            Me._TxCValid = New DataTypes.BoolDataItem(Me, "TxCValid")
            Me._PCUFactor = New DataTypes.DoubleField(Me, "PCUFactor")
            Me._CostOfPenalties = New DataTypes.DoubleField(Me, "CostOfPenalties")
            Me._ControllerStreamPenalties = New DataTypes.DoubleField(Me, "ControllerStreamPenalties")
            Me._UnweightedPerformanceIndex = New DataTypes.DoubleField(Me, "UnweightedPerformanceIndex")
            Me._PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")

            ' The fields are all created before this point, so initialization never reaches a
            ' field that is still Nothing.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturationPenalty)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedGapAcceptingPenalty)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WarmedUp)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WarmedUpError)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Converged)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ConvergenceMeasure)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueueEoTS)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfGreenQueueEoTS)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfRedQueueEoTS)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TxC)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TxCValid)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CostOfPenalties)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllerStreamPenalties)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedPerformanceIndex)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)
            End If
        End Sub

        ''' <summary>
        ''' Builds an empty twin of itemToClone under parentIn. Only the source's schema objects are
        ''' passed on, and no defaults are applied. Merge fills in the values right afterwards
        ''' through AddChild.
        ''' </summary>
        Public Sub New(parentIn As NormalResults, itemToClone As NormalAdvancedResults)
            Me.m_Parent = parentIn

            ' Takes the source's schema instead of looking up "Advanced" under parentIn, so the
            ' copy keeps the source's schema whatever schema the new parent has.
            Me._Schema = itemToClone.Schema

            ' Each new field is built from the matching source field's schema rather than from a
            ' name string, so itemToClone must still be undisposed when this runs.
            Me._DegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturationPenalty.Schema)
            Me._PedGapAcceptingPenalty = New DataTypes.DoubleField(Me, itemToClone._PedGapAcceptingPenalty.Schema)
            Me._WarmedUp = New DataTypes.BoolDataItem(Me, itemToClone._WarmedUp.Schema)
            Me._WarmedUpError = New DataTypes.DoubleField(Me, itemToClone._WarmedUpError.Schema)
            Me._Converged = New DataTypes.BoolDataItem(Me, itemToClone._Converged.Schema)
            Me._ConvergenceMeasure = New DataTypes.DoubleField(Me, itemToClone._ConvergenceMeasure.Schema)
            Me._MeanMaxQueueEoTS = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueueEoTS.Schema)
            Me._MaxEndOfGreenQueueEoTS = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfGreenQueueEoTS.Schema)
            Me._MaxEndOfRedQueueEoTS = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfRedQueueEoTS.Schema)
            Me._TxC = New DataTypes.IntNode(Me, itemToClone._TxC.Schema)
            Me._TxCValid = New DataTypes.BoolDataItem(Me, itemToClone._TxCValid.Schema)
            Me._PCUFactor = New DataTypes.DoubleField(Me, itemToClone._PCUFactor.Schema)
            Me._CostOfPenalties = New DataTypes.DoubleField(Me, itemToClone._CostOfPenalties.Schema)
            Me._ControllerStreamPenalties = New DataTypes.DoubleField(Me, itemToClone._ControllerStreamPenalties.Schema)
            Me._UnweightedPerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._UnweightedPerformanceIndex.Schema)
            Me._PerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._PerformanceIndex.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return Me.m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Standard two-stage dispose pattern: disposing True comes from the public Dispose and
        ''' releases the owned fields, and disposing False would only mark the object as disposed.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The guard makes repeated calls harmless: a second call skips the teardown and only
            ' sets the flag again.
            If Not Me.m_IsDisposed Then
                If disposing Then

                    ' Each field is disposed and then set to Nothing; because the fields are
                    ' WithEvents, the Nothing assignment also unhooks OnDataChanged, so a late
                    ' event from a disposed field cannot reach this object.
                    Me._DegreeOfSaturationPenalty.Dispose()
                    Me._DegreeOfSaturationPenalty = Nothing
                    Me._PedGapAcceptingPenalty.Dispose()
                    Me._PedGapAcceptingPenalty = Nothing
                    Me._WarmedUp.Dispose()
                    Me._WarmedUp = Nothing
                    Me._WarmedUpError.Dispose()
                    Me._WarmedUpError = Nothing
                    Me._Converged.Dispose()
                    Me._Converged = Nothing
                    Me._ConvergenceMeasure.Dispose()
                    Me._ConvergenceMeasure = Nothing
                    Me._MeanMaxQueueEoTS.Dispose()
                    Me._MeanMaxQueueEoTS = Nothing
                    Me._MaxEndOfGreenQueueEoTS.Dispose()
                    Me._MaxEndOfGreenQueueEoTS = Nothing
                    Me._MaxEndOfRedQueueEoTS.Dispose()
                    Me._MaxEndOfRedQueueEoTS = Nothing
                    Me._TxC.Dispose()
                    Me._TxC = Nothing
                    Me._TxCValid.Dispose()
                    Me._TxCValid = Nothing
                    Me._PCUFactor.Dispose()
                    Me._PCUFactor = Nothing
                    Me._CostOfPenalties.Dispose()
                    Me._CostOfPenalties = Nothing
                    Me._ControllerStreamPenalties.Dispose()
                    Me._ControllerStreamPenalties = Nothing
                    Me._UnweightedPerformanceIndex.Dispose()
                    Me._UnweightedPerformanceIndex = Nothing
                    Me._PerformanceIndex.Dispose()
                    Me._PerformanceIndex = Nothing

                    ' The parent link is cleared only after all fields are released, so the fields
                    ' can still reach their owner while they dispose.
                    Me.m_Parent = Nothing

                End If

            End If
            ' Set outside the disposing branch, so a call with disposing False also marks the
            ' instance as disposed even though its fields stay allocated.
            Me.m_IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            ' The managed teardown has already run, so the runtime is told not to run finalization
            ' for this instance.
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Produces a copy attached to parentIn and leaves this instance and its parent unchanged;
        ''' the caller owns the returned object and must dispose it separately.
        ''' </summary>
        Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' Throws InvalidCastException if parentIn is not a NormalResults, before any new
            ' object is created.
            Dim parentTyped As NormalResults = DirectCast(parentIn, NormalResults)
            Dim newAdvancedResults As New NormalAdvancedResults(parentTyped, Me)
            ' The new object pulls this object's values into its freshly built fields, so the
            ' returned copy carries the same schemas and values as this one.
            newAdvancedResults.AddChild(Me)
            Return newAdvancedResults
        End Function

        ''' <summary>
        ''' Despite its name, this copies values rather than adding a node: every field takes its
        ''' value from the matching field of itemToCloneAs. DirectCast throws InvalidCastException
        ''' if the argument is not an NormalAdvancedResults. Both objects must be undisposed, since
        ''' disposal sets every field to Nothing.
        ''' </summary>
        Public Sub AddChild(itemToCloneAs As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' DirectCast to NormalAdvancedResults is needed to reach the other object's private fields.
            Dim itemToClone As NormalAdvancedResults = DirectCast(itemToCloneAs, NormalAdvancedResults)
            ' Each field copies from the field of the same name. A new field therefore needs a
            ' line here and also in both constructors, Dispose, WriteXml, WriteText and the
            ' Handles list of OnDataChanged.
            Me._DegreeOfSaturationPenalty.CopyFrom(itemToClone._DegreeOfSaturationPenalty)
            Me._PedGapAcceptingPenalty.CopyFrom(itemToClone._PedGapAcceptingPenalty)
            Me._WarmedUp.CopyFrom(itemToClone._WarmedUp)
            Me._WarmedUpError.CopyFrom(itemToClone._WarmedUpError)
            Me._Converged.CopyFrom(itemToClone._Converged)
            Me._ConvergenceMeasure.CopyFrom(itemToClone._ConvergenceMeasure)
            Me._MeanMaxQueueEoTS.CopyFrom(itemToClone._MeanMaxQueueEoTS)
            Me._MaxEndOfGreenQueueEoTS.CopyFrom(itemToClone._MaxEndOfGreenQueueEoTS)
            Me._MaxEndOfRedQueueEoTS.CopyFrom(itemToClone._MaxEndOfRedQueueEoTS)
            Me._TxC.CopyFrom(itemToClone._TxC)
            Me._TxCValid.CopyFrom(itemToClone._TxCValid)
            Me._PCUFactor.CopyFrom(itemToClone._PCUFactor)
            Me._CostOfPenalties.CopyFrom(itemToClone._CostOfPenalties)
            Me._ControllerStreamPenalties.CopyFrom(itemToClone._ControllerStreamPenalties)
            Me._UnweightedPerformanceIndex.CopyFrom(itemToClone._UnweightedPerformanceIndex)
            Me._PerformanceIndex.CopyFrom(itemToClone._PerformanceIndex)
        End Sub

        ''' <summary>
        ''' Despite its name, this reads: it loads values from the child elements of xmlNode into
        ''' the fields. The element order in the input does not matter, because each field is found
        ''' by name.
        ''' </summary>
        Public Sub WriteXml(xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim UtilXML As System.Xml.XmlNode
            ' A bare name passed to SelectSingleNode selects direct children only, and the first
            ' one wins if the name repeats. A missing element leaves that field's current value
            ' untouched, so a partial node updates only the fields it contains.
            UtilXML = xmlNode.SelectSingleNode("DegreeOfSaturationPenalty")
            If UtilXML IsNot Nothing Then
                Me._DegreeOfSaturationPenalty.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("PedGapAcceptingPenalty")
            If UtilXML IsNot Nothing Then
                Me._PedGapAcceptingPenalty.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("WarmedUp")
            If UtilXML IsNot Nothing Then
                ' The Boolean fields load with ReadXml instead of LoadFromXml, matching the
                ' WriteXml call that WriteText uses for them.
                Me._WarmedUp.ReadXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("WarmedUpError")
            If UtilXML IsNot Nothing Then
                Me._WarmedUpError.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("Converged")
            If UtilXML IsNot Nothing Then
                Me._Converged.ReadXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("ConvergenceMeasure")
            If UtilXML IsNot Nothing Then
                Me._ConvergenceMeasure.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("MeanMaxQueueEoTS")
            If UtilXML IsNot Nothing Then
                Me._MeanMaxQueueEoTS.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("MaxEndOfGreenQueueEoTS")
            If UtilXML IsNot Nothing Then
                Me._MaxEndOfGreenQueueEoTS.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("MaxEndOfRedQueueEoTS")
            If UtilXML IsNot Nothing Then
                Me._MaxEndOfRedQueueEoTS.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("TxC")
            If UtilXML IsNot Nothing Then
                ' The integer field loads with LoadFromXml, although WriteText produces its text
                ' with SaveToXml.
                Me._TxC.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("TxCValid")
            If UtilXML IsNot Nothing Then
                Me._TxCValid.ReadXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("PCUFactor")
            If UtilXML IsNot Nothing Then
                Me._PCUFactor.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("CostOfPenalties")
            If UtilXML IsNot Nothing Then
                Me._CostOfPenalties.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("ControllerStreamPenalties")
            If UtilXML IsNot Nothing Then
                Me._ControllerStreamPenalties.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("UnweightedPerformanceIndex")
            If UtilXML IsNot Nothing Then
                Me._UnweightedPerformanceIndex.LoadFromXml(UtilXML)
            End If
            UtilXML = xmlNode.SelectSingleNode("PerformanceIndex")
            If UtilXML IsNot Nothing Then
                Me._PerformanceIndex.LoadFromXml(UtilXML)
            End If
        End Sub

        ''' <summary>
        ''' Writes the fields as XML-shaped text, in the fixed order below; that order is the
        ''' element order in the output, even though WriteXml does not depend on it.
        ''' </summary>
        Public Sub WriteText(streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            ' When the schema is not permitted, nothing is written at all, not even an empty
            ' Advanced element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.Schema) Then
                ' Only the opening and closing tags use WriteLine, and the fields use Write. With
                ' only PerformanceIndex giving "12.5", the output is "<Advanced>", then a line of
                ' fifteen self-closing tags, then
                ' "<PerformanceIndex>12.5</PerformanceIndex></Advanced>".
                streamWriter.WriteLine("<Advanced>")
                Dim CheckinXMLText As String
                CheckinXMLText = Me._DegreeOfSaturationPenalty.ToXmlValue()
                ' An empty value becomes a self-closing element such as
                ' <DegreeOfSaturationPenalty/>, so every field always appears in the output even
                ' when it has no value.
                If CheckinXMLText = "" Then
                    streamWriter.Write("<DegreeOfSaturationPenalty/>")
                Else
                    streamWriter.Write("<DegreeOfSaturationPenalty>" & CheckinXMLText & "</DegreeOfSaturationPenalty>")
                End If
                CheckinXMLText = Me._PedGapAcceptingPenalty.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<PedGapAcceptingPenalty/>")
                Else
                    streamWriter.Write("<PedGapAcceptingPenalty>" & CheckinXMLText & "</PedGapAcceptingPenalty>")
                End If
                ' For BoolDataItem fields, WriteXml returns the value text, which is then wrapped
                ' in the element tags here.
                CheckinXMLText = Me._WarmedUp.WriteXml()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<WarmedUp/>")
                Else
                    streamWriter.Write("<WarmedUp>" & CheckinXMLText & "</WarmedUp>")
                End If
                CheckinXMLText = Me._WarmedUpError.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<WarmedUpError/>")
                Else
                    streamWriter.Write("<WarmedUpError>" & CheckinXMLText & "</WarmedUpError>")
                End If
                CheckinXMLText = Me._Converged.WriteXml()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<Converged/>")
                Else
                    streamWriter.Write("<Converged>" & CheckinXMLText & "</Converged>")
                End If
                CheckinXMLText = Me._ConvergenceMeasure.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<ConvergenceMeasure/>")
                Else
                    streamWriter.Write("<ConvergenceMeasure>" & CheckinXMLText & "</ConvergenceMeasure>")
                End If
                CheckinXMLText = Me._MeanMaxQueueEoTS.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<MeanMaxQueueEoTS/>")
                Else
                    streamWriter.Write("<MeanMaxQueueEoTS>" & CheckinXMLText & "</MeanMaxQueueEoTS>")
                End If
                CheckinXMLText = Me._MaxEndOfGreenQueueEoTS.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<MaxEndOfGreenQueueEoTS/>")
                Else
                    streamWriter.Write("<MaxEndOfGreenQueueEoTS>" & CheckinXMLText & "</MaxEndOfGreenQueueEoTS>")
                End If
                CheckinXMLText = Me._MaxEndOfRedQueueEoTS.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<MaxEndOfRedQueueEoTS/>")
                Else
                    streamWriter.Write("<MaxEndOfRedQueueEoTS>" & CheckinXMLText & "</MaxEndOfRedQueueEoTS>")
                End If
                ' The integer field supplies its text through SaveToXml, and the same
                ' empty-or-wrapped rule applies as for the other fields.
                CheckinXMLText = Me._TxC.SaveToXml()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<TxC/>")
                Else
                    streamWriter.Write("<TxC>" & CheckinXMLText & "</TxC>")
                End If
                CheckinXMLText = Me._TxCValid.WriteXml()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<TxCValid/>")
                Else
                    streamWriter.Write("<TxCValid>" & CheckinXMLText & "</TxCValid>")
                End If
                CheckinXMLText = Me._PCUFactor.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<PCUFactor/>")
                Else
                    streamWriter.Write("<PCUFactor>" & CheckinXMLText & "</PCUFactor>")
                End If
                CheckinXMLText = Me._CostOfPenalties.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<CostOfPenalties/>")
                Else
                    streamWriter.Write("<CostOfPenalties>" & CheckinXMLText & "</CostOfPenalties>")
                End If
                CheckinXMLText = Me._ControllerStreamPenalties.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<ControllerStreamPenalties/>")
                Else
                    streamWriter.Write("<ControllerStreamPenalties>" & CheckinXMLText & "</ControllerStreamPenalties>")
                End If
                CheckinXMLText = Me._UnweightedPerformanceIndex.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<UnweightedPerformanceIndex/>")
                Else
                    streamWriter.Write("<UnweightedPerformanceIndex>" & CheckinXMLText & "</UnweightedPerformanceIndex>")
                End If
                CheckinXMLText = Me._PerformanceIndex.ToXmlValue()
                If CheckinXMLText = "" Then
                    streamWriter.Write("<PerformanceIndex/>")
                Else
                    streamWriter.Write("<PerformanceIndex>" & CheckinXMLText & "</PerformanceIndex>")
                End If
                ' The closing tag follows the last field on the same line, because the fields were
                ' written without line breaks.
                streamWriter.WriteLine("</Advanced>")
            End If
        End Sub

        ''' <summary>
        ''' Raised whenever any of the sixteen fields reports a change; this object does not raise
        ''' it for any other reason.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Passes along the field's own originator and arguments unchanged, so listeners see which
        ''' field changed rather than this container. A field left out of this Handles list would
        ''' change silently as far as the parent is concerned.
        ''' </summary>
        Private Sub OnDataChanged(originator As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _PedGapAcceptingPenalty.DataChangedEvent, _WarmedUp.DataChangedEvent, _WarmedUpError.DataChangedEvent, _Converged.DataChangedEvent, _ConvergenceMeasure.DataChangedEvent, _MeanMaxQueueEoTS.DataChangedEvent, _MaxEndOfGreenQueueEoTS.DataChangedEvent, _MaxEndOfRedQueueEoTS.DataChangedEvent, _TxC.DataChangedEvent, _TxCValid.DataChangedEvent, _PCUFactor.DataChangedEvent, _CostOfPenalties.DataChangedEvent, _ControllerStreamPenalties.DataChangedEvent, _UnweightedPerformanceIndex.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            RaiseEvent DataChangedEvent(originator, e)
        End Sub


    End Class


End Namespace
