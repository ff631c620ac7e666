' Holds the flow and signal results of one exit link as seventeen owned child data items, each
' built against the parent's "FlowsAndSignals" schema element or against the schemas of an item
' being cloned. Values arrive in one of two ways. Merge builds an empty duplicate through the
' cloning constructor and then has AddChild copy each child's value across. WriteXml instead looks
' up, for each item, a child element with the same name and loads it when present. WriteText goes
' the other way, emitting a FlowsAndSignals element whose child elements use those same names, but
' only when the schema is permitted. Each child's DataChangedEvent is relayed upward unchanged,
' and Dispose releases every child and the parent link, leaving all child members Nothing.
Imports System.IO
Imports System.Xml


Namespace TransytResults
    ''' <summary>
    ''' Ownership is strict: the seventeen children are created in the constructors, are never
    ''' replaced, and are disposed only by this class, so no child instance is shared with another
    ''' ExitLinkFlowsAndSignals.
    ''' </summary>
    Public Class ExitLinkFlowsAndSignals
        Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals

        ''' <summary>
        ''' Set once by a constructor and cleared by Dispose(True); with the cloning constructor it
        ''' may be Nothing until the instance is attached to a parent.
        ''' </summary>
        Private _Parent As ExitLinkResults
        ''' <summary>
        ''' Fixed at construction, either looked up from the parent's schema or taken from the item
        ''' being cloned; WriteText passes it to the permission check that decides whether anything
        ''' is written.
        ''' </summary>
        Private ReadOnly _Schema As SchemaModel.SchemaElement

        ''' <summary>
        ''' Raised only by OnChildDataChanged, so listeners hear about a change in any child without
        ''' subscribing to the seventeen children one by one.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent


#Region " Constructors And Destructor "

        ''' <summary>
        ''' Shorthand for the usual case, where every child is also given its initial field value.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' When SetDefaults is False, InitializeFieldValue is skipped for every child, so each keeps
        ''' whatever state its own constructor gives it.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkResults, ByVal SetDefaults As Boolean)
            ' parentIn must not be Nothing here, because the next line reads its Schema to find
            ' this object's own schema element.
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("FlowsAndSignals")

            ' Each child is told its owner (Me) and its name; the names passed match the element
            ' names that WriteXml selects and WriteText writes, so a rename must be made in all
            ' three places.
            Me._CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
            Me._CalculatedFlowOutOfLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowOutOfLTS")
            Me._FlowDiscrepancy = New DataTypes.FlowPcuNode(Me, "FlowDiscrepancy")
            Me._AdjustedFlowWarning = New DataTypes.BoolDataItem(Me, "AdjustedFlowWarning")
            Me._CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
            Me._CalculatedCapacity = New DataTypes.FlowPcuNode(Me, "CalculatedCapacity")
            Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
            Me._DOSThresholdExceeded = New DataTypes.BoolDataItem(Me, "DOSThresholdExceeded")
            Me._PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")
            Me._MeanModulusOfError = New DataTypes.DoubleField(Me, "MeanModulusOfError")
            Me._FlowOnRed = New DataTypes.ScalarNode(Me, "FlowOnRed")
            Me._FlowDuringGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringGreen")
            Me._FlowDuringAfterGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringAfterGreen")
            Me._FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, "FlowDuringGapAccepting")
            Me._FlowDuringBeforeGreen = New DataTypes.FlowPcuNode(Me, "FlowDuringBeforeGreen")
            Me._ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
            Me._EffectiveGreen = New DataTypes.DoubleField(Me, "EffectiveGreen")

            ' Runs only after all seventeen children exist, so InitializeFieldValue never sees a
            ' Nothing child.
            If (SetDefaults = True) Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedFlowEnteringLTS)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedFlowOutOfLTS)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlowDiscrepancy)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AdjustedFlowWarning)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedSatFlow)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedCapacity)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DOSThresholdExceeded)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanModulusOfError)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlowOnRed)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlowDuringGreen)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlowDuringAfterGreen)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlowDuringGapAccepting)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlowDuringBeforeGreen)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ActualGreen)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._EffectiveGreen)
            End If

        End Sub

        'Note that parentIn may not be the same as itemToClone.Parent, if itemToClone is being copied or cloned from a different parent
        ' it could even be Nothing, if this instance is being created prior to being added to a parent collection.
        Public Sub New(ByVal parentIn As ExitLinkResults, ByVal itemToClone As ExitLinkFlowsAndSignals)
            ' Unlike the other constructor, this one never touches parentIn, which is why a
            ' Nothing parent is accepted here; itemToClone, however, must not be Nothing, since
            ' its Schema and children are read straight away.
            _Parent = parentIn
            _Schema = itemToClone.Schema

            ' Only the schemas are taken from the source children, and InitializeFieldValue is not
            ' called; the values are copied later, when Merge calls AddChild on the new instance.
            Me._CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
            Me._CalculatedFlowOutOfLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowOutOfLTS.Schema)
            Me._FlowDiscrepancy = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDiscrepancy.Schema)
            Me._AdjustedFlowWarning = New DataTypes.BoolDataItem(Me, itemToClone._AdjustedFlowWarning.Schema)
            Me._CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
            Me._CalculatedCapacity = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
            Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            Me._DOSThresholdExceeded = New DataTypes.BoolDataItem(Me, itemToClone._DOSThresholdExceeded.Schema)
            Me._PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
            Me._MeanModulusOfError = New DataTypes.DoubleField(Me, itemToClone._MeanModulusOfError.Schema)
            Me._FlowOnRed = New DataTypes.ScalarNode(Me, itemToClone._FlowOnRed.Schema)
            Me._FlowDuringGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGreen.Schema)
            Me._FlowDuringAfterGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringAfterGreen.Schema)
            Me._FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
            Me._FlowDuringBeforeGreen = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringBeforeGreen.Schema)
            Me._ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
            Me._EffectiveGreen = New DataTypes.DoubleField(Me, itemToClone._EffectiveGreen.Schema)

        End Sub

#End Region

#Region " IDisposable implementation "

        ''' <summary>
        ''' True from the first call to Dispose(Boolean) onwards, whatever the disposing argument
        ''' was.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        Private _IsDisposed As Boolean

        ''' <summary>
        ''' Dispose(ByVal disposing As Boolean) executes in two distinct scenarios.
        ''' If disposing equals true, the method has been called directly or indirectly by a user's code. Managed and unmanaged resources
        ''' can be disposed.
        ''' If disposing equals false, the method has been called by the runtime from inside the finalizer and you should not reference 
        ''' other objects. Only unmanaged resources can be disposed.
        ''' </summary>
        ''' <param name="disposing"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' This guard makes repeated Dispose calls harmless: on a second call the children are
            ' already Nothing, and calling Dispose on them again would throw a
            ' NullReferenceException.
            If Not _IsDisposed Then
                'If we are explicitly disposing, then also dispose of all 'owned' child objects
                '(ie, child objects that will never be referenced anywhere else)
                If disposing Then
                    ' Each child is disposed before its field is set to Nothing. Because the
                    ' fields are WithEvents, assigning Nothing also detaches OnChildDataChanged
                    ' from the old child. After this, the property getters return Nothing, and
                    ' WriteText, WriteXml or AddChild throw a NullReferenceException.
                    Me._CalculatedFlowEnteringLTS.Dispose()
                    Me._CalculatedFlowEnteringLTS = Nothing
                    Me._CalculatedFlowOutOfLTS.Dispose()
                    Me._CalculatedFlowOutOfLTS = Nothing
                    Me._FlowDiscrepancy.Dispose()
                    Me._FlowDiscrepancy = Nothing
                    Me._AdjustedFlowWarning.Dispose()
                    Me._AdjustedFlowWarning = Nothing
                    Me._CalculatedSatFlow.Dispose()
                    Me._CalculatedSatFlow = Nothing
                    Me._CalculatedCapacity.Dispose()
                    Me._CalculatedCapacity = Nothing
                    Me._DegreeOfSaturation.Dispose()
                    Me._DegreeOfSaturation = Nothing
                    Me._DOSThresholdExceeded.Dispose()
                    Me._DOSThresholdExceeded = Nothing
                    Me._PracticalReserveCapacity.Dispose()
                    Me._PracticalReserveCapacity = Nothing
                    Me._MeanModulusOfError.Dispose()
                    Me._MeanModulusOfError = Nothing
                    Me._FlowOnRed.Dispose()
                    Me._FlowOnRed = Nothing
                    Me._FlowDuringGreen.Dispose()
                    Me._FlowDuringGreen = Nothing
                    Me._FlowDuringAfterGreen.Dispose()
                    Me._FlowDuringAfterGreen = Nothing
                    Me._FlowDuringGapAccepting.Dispose()
                    Me._FlowDuringGapAccepting = Nothing
                    Me._FlowDuringBeforeGreen.Dispose()
                    Me._FlowDuringBeforeGreen = Nothing
                    Me._ActualGreen.Dispose()
                    Me._ActualGreen = Nothing
                    Me._EffectiveGreen.Dispose()
                    Me._EffectiveGreen = Nothing

                    'As this object is no longer wanted, set the reference to the parent to Nothing
                    _Parent = Nothing
                End If

            End If

            'Either way (whether disposing or finalising), we need to make sure that Dispose never gets called again, or weird errors may occur.
            _IsDisposed = True

        End Sub

        ''' <summary>
        ''' Releases the children and the parent link at once rather than leaving it to garbage
        ''' collection.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            'THIS code is called by Client and executes in a deterministic manner.
            Me.Dispose(True)

            ' The object has already been cleaned up, so the runtime is told it need not run a
            ' finaliser for it.
            System.GC.SuppressFinalize(Me)

        End Sub
#End Region

#Region " IDuplicatable implementation "
        ''' <summary>
        ''' parentIn must be a ExitLinkResults or Nothing, or CType throws InvalidCastException. A
        ''' Nothing parent is passed on to the clone constructor, which accepts it.
        ''' </summary>
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

            ' A Nothing parentIn converts to a Nothing newParent without error, and the clone
            ' constructor tolerates that.
            Dim newParent As ExitLinkResults = CType(parentIn, ExitLinkResults)
            ' At this point the duplicate has its own children, with the same schemas as Me but no
            ' copied values.
            Dim duplicate As New ExitLinkFlowsAndSignals(newParent, Me)
            ' Copying into the duplicate's children, rather than reusing Me's, keeps ownership
            ' separate: disposing either object leaves the other's children intact. For example, a
            ' DegreeOfSaturation child holding 0.85 here ends up as a separate DoubleField in the
            ' duplicate, with CopyFrom called on it from this one.
            Call duplicate.AddChild(Me)
            Return duplicate

        End Function

        ''' <summary>
        ''' fromItem must be a ExitLinkFlowsAndSignals, or the cast throws. Values are copied into the
        ''' existing children, so each child keeps its own schema and parent.
        ''' </summary>
        Public Sub AddChild(ByVal fromItem As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            ' A Nothing fromItem casts to Nothing and then fails at the first CopyFrom with a
            ' NullReferenceException. Passing Me is allowed, and each child then copies from
            ' itself. The children are not re-created here, so the receiver keeps its own schemas
            ' and parent links.
            Dim itemToUse As ExitLinkFlowsAndSignals = CType(fromItem, ExitLinkFlowsAndSignals)
            'NOTE - the relevant parts of the structure (the parts that should be allocated memory because they are 'owned') are allocated and set in the Constructor, not here.

            _CalculatedFlowEnteringLTS.CopyFrom(itemToUse._CalculatedFlowEnteringLTS)
            _CalculatedFlowOutOfLTS.CopyFrom(itemToUse._CalculatedFlowOutOfLTS)
            _FlowDiscrepancy.CopyFrom(itemToUse._FlowDiscrepancy)
            _AdjustedFlowWarning.CopyFrom(itemToUse._AdjustedFlowWarning)
            _CalculatedSatFlow.CopyFrom(itemToUse._CalculatedSatFlow)
            _CalculatedCapacity.CopyFrom(itemToUse._CalculatedCapacity)
            _DegreeOfSaturation.CopyFrom(itemToUse._DegreeOfSaturation)
            _DOSThresholdExceeded.CopyFrom(itemToUse._DOSThresholdExceeded)
            _PracticalReserveCapacity.CopyFrom(itemToUse._PracticalReserveCapacity)
            _MeanModulusOfError.CopyFrom(itemToUse._MeanModulusOfError)
            _FlowOnRed.CopyFrom(itemToUse._FlowOnRed)
            _FlowDuringGreen.CopyFrom(itemToUse._FlowDuringGreen)
            _FlowDuringAfterGreen.CopyFrom(itemToUse._FlowDuringAfterGreen)
            _FlowDuringGapAccepting.CopyFrom(itemToUse._FlowDuringGapAccepting)
            _FlowDuringBeforeGreen.CopyFrom(itemToUse._FlowDuringBeforeGreen)
            _ActualGreen.CopyFrom(itemToUse._ActualGreen)
            _EffectiveGreen.CopyFrom(itemToUse._EffectiveGreen)

        End Sub
#End Region

#Region " IPersistableObject Implementation "

        ''' <summary>
        ''' Despite its name, this method reads values in from nodeIn rather than writing to it.
        ''' Each item is filled independently, so an element that is missing leaves only that child
        ''' unchanged.
        ''' </summary>
        Public Sub WriteXml(ByVal nodeIn As XmlNode) Implements Core.IModelObject.WriteXml

            ' The plain name is a relative XPath, so only direct children of nodeIn match; nodeIn
            ' must be the FlowsAndSignals element itself, not its parent. Because lookup is by
            ' name, the order of elements in the XML does not matter.
            Dim selectedNode As XmlNode = nodeIn.SelectSingleNode("CalculatedFlowEnteringLTS")
            If (selectedNode IsNot Nothing) Then
                Me._CalculatedFlowEnteringLTS.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("CalculatedFlowOutOfLTS")
            If (selectedNode IsNot Nothing) Then
                Me._CalculatedFlowOutOfLTS.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("FlowDiscrepancy")
            If (selectedNode IsNot Nothing) Then
                Me._FlowDiscrepancy.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("AdjustedFlowWarning")
            If (selectedNode IsNot Nothing) Then
                ' The two BoolDataItem children load through ReadXml, while every other child type
                ' is loaded through LoadFromXml; swapping the call to match the others would not
                ' compile against these types.
                Me._AdjustedFlowWarning.ReadXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("CalculatedSatFlow")
            If (selectedNode IsNot Nothing) Then
                Me._CalculatedSatFlow.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("CalculatedCapacity")
            If (selectedNode IsNot Nothing) Then
                Me._CalculatedCapacity.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("DegreeOfSaturation")
            If (selectedNode IsNot Nothing) Then
                Me._DegreeOfSaturation.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("DOSThresholdExceeded")
            If (selectedNode IsNot Nothing) Then
                ' Like AdjustedFlowWarning, this is a BoolDataItem and so goes through ReadXml.
                Me._DOSThresholdExceeded.ReadXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("PracticalReserveCapacity")
            If (selectedNode IsNot Nothing) Then
                Me._PracticalReserveCapacity.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("MeanModulusOfError")
            If (selectedNode IsNot Nothing) Then
                Me._MeanModulusOfError.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("FlowOnRed")
            If (selectedNode IsNot Nothing) Then
                ' FlowOnRed is a ScalarNode rather than a FlowPcuNode, but it shares the same
                ' LoadFromXml entry point.
                Me._FlowOnRed.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("FlowDuringGreen")
            If (selectedNode IsNot Nothing) Then
                Me._FlowDuringGreen.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("FlowDuringAfterGreen")
            If (selectedNode IsNot Nothing) Then
                Me._FlowDuringAfterGreen.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("FlowDuringGapAccepting")
            If (selectedNode IsNot Nothing) Then
                Me._FlowDuringGapAccepting.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("FlowDuringBeforeGreen")
            If (selectedNode IsNot Nothing) Then
                Me._FlowDuringBeforeGreen.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("ActualGreen")
            If (selectedNode IsNot Nothing) Then
                Me._ActualGreen.LoadFromXml(selectedNode)
            End If
            selectedNode = nodeIn.SelectSingleNode("EffectiveGreen")
            If (selectedNode IsNot Nothing) Then
                Me._EffectiveGreen.LoadFromXml(selectedNode)
            End If

        End Sub


        ''' <summary>
        ''' Serialises the children as XML text straight into the writer, in a fixed order. The
        ''' element names match those WriteXml looks for, so the text it produces can be parsed and
        ''' loaded back.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText

            ' When the check fails, nothing at all is written, not even the empty FlowsAndSignals
            ' wrapper, so a reader sees no element for this object.
            If (PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema)) Then

                Dim Data As String

                ' Only the opening and closing tags end with a line break; all seventeen child
                ' elements are written with Write and so sit together on a single line between
                ' them.
                writer.WriteLine("<FlowsAndSignals>")

                ' Each child follows the same pattern. For example, if ToXmlValue returns "0.92",
                ' the line written is <CalculatedFlowEnteringLTS>0.92</CalculatedFlowEnteringLTS>;
                ' if it returns "", a self-closing <CalculatedFlowEnteringLTS/> is written
                ' instead.
                Data = Me._CalculatedFlowEnteringLTS.ToXmlValue()
                ' In Visual Basic a Nothing string compares equal to "", so a Nothing result also
                ' produces the self-closing form instead of an error.
                If (Data = "") Then
                    writer.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    writer.Write("<CalculatedFlowEnteringLTS>" & Data & "</CalculatedFlowEnteringLTS>")
                End If

                Data = Me._CalculatedFlowOutOfLTS.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<CalculatedFlowOutOfLTS/>")
                Else
                    writer.Write("<CalculatedFlowOutOfLTS>" & Data & "</CalculatedFlowOutOfLTS>")
                End If

                Data = Me._FlowDiscrepancy.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<FlowDiscrepancy/>")
                Else
                    writer.Write("<FlowDiscrepancy>" & Data & "</FlowDiscrepancy>")
                End If

                ' BoolDataItem supplies its text through WriteXml rather than ToXmlValue, but the
                ' empty and non-empty cases are handled in the same way as for the other children.
                Data = Me._AdjustedFlowWarning.WriteXml()
                If (Data = "") Then
                    writer.Write("<AdjustedFlowWarning/>")
                Else
                    writer.Write("<AdjustedFlowWarning>" & Data & "</AdjustedFlowWarning>")
                End If

                Data = Me._CalculatedSatFlow.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<CalculatedSatFlow/>")
                Else
                    writer.Write("<CalculatedSatFlow>" & Data & "</CalculatedSatFlow>")
                End If

                Data = Me._CalculatedCapacity.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<CalculatedCapacity/>")
                Else
                    writer.Write("<CalculatedCapacity>" & Data & "</CalculatedCapacity>")
                End If

                Data = Me._DegreeOfSaturation.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<DegreeOfSaturation/>")
                Else
                    writer.Write("<DegreeOfSaturation>" & Data & "</DegreeOfSaturation>")
                End If

                ' DOSThresholdExceeded is the second BoolDataItem, so it also takes its text from
                ' WriteXml.
                Data = Me._DOSThresholdExceeded.WriteXml()
                If (Data = "") Then
                    writer.Write("<DOSThresholdExceeded/>")
                Else
                    writer.Write("<DOSThresholdExceeded>" & Data & "</DOSThresholdExceeded>")
                End If

                Data = Me._PracticalReserveCapacity.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<PracticalReserveCapacity/>")
                Else
                    writer.Write("<PracticalReserveCapacity>" & Data & "</PracticalReserveCapacity>")
                End If

                Data = Me._MeanModulusOfError.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<MeanModulusOfError/>")
                Else
                    writer.Write("<MeanModulusOfError>" & Data & "</MeanModulusOfError>")
                End If

                ' FlowOnRed is a ScalarNode but exposes the same ToXmlValue call as its
                ' FlowPcuNode neighbours.
                Data = Me._FlowOnRed.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<FlowOnRed/>")
                Else
                    writer.Write("<FlowOnRed>" & Data & "</FlowOnRed>")
                End If

                Data = Me._FlowDuringGreen.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<FlowDuringGreen/>")
                Else
                    writer.Write("<FlowDuringGreen>" & Data & "</FlowDuringGreen>")
                End If

                Data = Me._FlowDuringAfterGreen.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<FlowDuringAfterGreen/>")
                Else
                    writer.Write("<FlowDuringAfterGreen>" & Data & "</FlowDuringAfterGreen>")
                End If

                Data = Me._FlowDuringGapAccepting.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<FlowDuringGapAccepting/>")
                Else
                    writer.Write("<FlowDuringGapAccepting>" & Data & "</FlowDuringGapAccepting>")
                End If

                Data = Me._FlowDuringBeforeGreen.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<FlowDuringBeforeGreen/>")
                Else
                    writer.Write("<FlowDuringBeforeGreen>" & Data & "</FlowDuringBeforeGreen>")
                End If

                Data = Me._ActualGreen.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<ActualGreen/>")
                Else
                    writer.Write("<ActualGreen>" & Data & "</ActualGreen>")
                End If

                ' EffectiveGreen is the last child written, so any new child added after it must
                ' go above the closing tag.
                Data = Me._EffectiveGreen.ToXmlValue()
                If (Data = "") Then
                    writer.Write("<EffectiveGreen/>")
                Else
                    writer.Write("<EffectiveGreen>" & Data & "</EffectiveGreen>")
                End If

                ' Written only inside the permission branch, so the opening and closing tags
                ' always appear as a pair.
                writer.WriteLine("</FlowsAndSignals>")

            End If

        End Sub

        ''' <summary>
        ''' The same element the permission check in WriteText uses; it never changes after
        ''' construction.
        ''' </summary>
        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Strongly typed access to the owner; returns Nothing once disposed, or when the cloning
        ''' constructor was given no parent.
        ''' </summary>
        Public ReadOnly Property Parent As ExitLinkResults
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same _Parent through the interface as an IModelObject, so generic hierarchy
        ''' code and typed callers always see one and the same object.
        ''' </summary>
        Private ReadOnly Property ParentNode As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

#End Region

#Region " Private and protected members "

        'Public members, accessed via Properties in the public interface
#Region " DelegateCode to handle events when any member object (or its children) throws the DataChanged event "
        ''' <summary>
        ''' WithEvents is what lets OnChildDataChanged list these fields in its Handles clause;
        ''' reassigning any of them detaches the handler from the old object and attaches it to the
        ''' new one.
        ''' </summary>
        Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode
        Private WithEvents _CalculatedFlowOutOfLTS As DataTypes.FlowPcuNode
        Private WithEvents _FlowDiscrepancy As DataTypes.FlowPcuNode
        Private WithEvents _AdjustedFlowWarning As DataTypes.BoolDataItem
        Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode
        Private WithEvents _CalculatedCapacity As DataTypes.FlowPcuNode
        Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
        Private WithEvents _DOSThresholdExceeded As DataTypes.BoolDataItem
        Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField
        Private WithEvents _MeanModulusOfError As DataTypes.DoubleField
        Private WithEvents _FlowOnRed As DataTypes.ScalarNode
        Private WithEvents _FlowDuringGreen As DataTypes.FlowPcuNode
        Private WithEvents _FlowDuringAfterGreen As DataTypes.FlowPcuNode
        Private WithEvents _FlowDuringGapAccepting As DataTypes.FlowPcuNode
        Private WithEvents _FlowDuringBeforeGreen As DataTypes.FlowPcuNode
        Private WithEvents _ActualGreen As DataTypes.DoubleField
        Private WithEvents _EffectiveGreen As DataTypes.DoubleField

        ''' <summary>
        ''' The original sender is passed on rather than Me, so a listener higher up can tell which
        ''' child changed. A child added here must also be added to this Handles list, or its
        ''' changes will go unreported.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedFlowOutOfLTS.DataChangedEvent, _FlowDiscrepancy.DataChangedEvent, _AdjustedFlowWarning.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _DOSThresholdExceeded.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _MeanModulusOfError.DataChangedEvent, _FlowOnRed.DataChangedEvent, _FlowDuringGreen.DataChangedEvent, _FlowDuringAfterGreen.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _FlowDuringBeforeGreen.DataChangedEvent, _ActualGreen.DataChangedEvent, _EffectiveGreen.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

#End Region

#Region " IResultsFlowsAndSignals Implementation "

        ''' <summary>
        ''' Each property returns the live child object, so changes made through it raise
        ''' DataChangedEvent on this object via OnChildDataChanged; after Dispose, every getter
        ''' returns Nothing.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedFlowEnteringLTS
            Get
                Return _CalculatedFlowEnteringLTS
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CalculatedFlowOutOfLTS As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedFlowOutOfLTS
            Get
                Return _CalculatedFlowOutOfLTS
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlowDiscrepancy As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDiscrepancy
            Get
                Return _FlowDiscrepancy
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AdjustedFlowWarning As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.AdjustedFlowWarning
            Get
                Return _AdjustedFlowWarning
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CalculatedSatFlow As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedSatFlow
            Get
                Return _CalculatedSatFlow
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CalculatedCapacity As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.CalculatedCapacity
            Get
                Return _CalculatedCapacity
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DOSThresholdExceeded As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.DOSThresholdExceeded
            Get
                Return _DOSThresholdExceeded
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PracticalReserveCapacity As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.PracticalReserveCapacity
            Get
                Return _PracticalReserveCapacity
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanModulusOfError As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.MeanModulusOfError
            Get
                Return _MeanModulusOfError
            End Get
        End Property

        ''' <summary>
        ''' Unlike the flow values around it, this result is typed as a ScalarNode.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlowOnRed As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowOnRed
            Get
                Return _FlowOnRed
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringGreen As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringGreen
            Get
                Return _FlowDuringGreen
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringAfterGreen As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringAfterGreen
            Get
                Return _FlowDuringAfterGreen
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringGapAccepting As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringGapAccepting
            Get
                Return _FlowDuringGapAccepting
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringBeforeGreen As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.FlowDuringBeforeGreen
            Get
                Return _FlowDuringBeforeGreen
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ActualGreen As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.ActualGreen
            Get
                Return _ActualGreen
            End Get
        End Property

        ''' <summary>
        ''' The last of the seventeen exposed results, matching the last element written by
        ''' WriteText and the last one read by WriteXml.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property EffectiveGreen As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals.EffectiveGreen
            Get
                Return _EffectiveGreen
            End Get
        End Property

#End Region

    End Class
End Namespace
