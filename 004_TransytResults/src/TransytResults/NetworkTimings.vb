' Holds the network-wide cycle time, time segment and modelled period settings as seven value
' nodes plus an analysis-set data group, all children of one NetworkOptionsSection. The
' constructors build the child nodes against schema elements. These are either looked up by name
' under the parent's schema or taken from an existing instance. Merge pairs the cloning
' constructor with AddChild to produce a value copy. WriteXml loads values from an XML node's
' children, while WriteText serialises them back out as element text. Each child's
' DataChangedEvent goes through DataChanged and is re-raised from this object, and Dispose
' releases the children and detaches them.
Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Network-wide timing settings held under a NetworkOptionsSection. Each value is a child node declared
''' WithEvents, so its changes reach DataChanged and are raised again from this object.
''' </summary>
Public Class NetworkTimings
    Implements IDisposable
    Implements IModelObject

    ''' <summary>
    ''' Raised only by DataChanged, with the changed child as sender, so a listener on this object
    ''' hears about changes in any of the eight children without subscribing to each one.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    'parent
    Private mvarParent As NetworkOptionsSection

    Public ReadOnly Property Parent() As NetworkOptionsSection
        Get
            Return mvarParent
        End Get
    End Property

    ''' <summary>
    ''' Explicit interface view of the same parent, typed as IModelObject so hierarchy code can walk
    ''' upward without knowing the concrete type; it returns Nothing after Dispose(True).
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me.mvarParent
        End Get
    End Property

    ''' <summary>
    ''' Assigned once in a constructor; WriteText passes it to PermittedTrafficChecker to decide
    ''' whether anything is written at all.
    ''' </summary>
    Private ReadOnly mvarSchema As SchemaElement

    ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Me.mvarSchema
        End Get
    End Property
    '_NetworkCycleTime
    Private WithEvents _NetworkCycleTime As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property NetworkCycleTime() As IntNode
        Get
            Return Me._NetworkCycleTime
        End Get
    End Property
    '_MinimumPossibleCycleTime
    Private WithEvents _MinimumPossibleCycleTime As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property MinimumPossibleCycleTime() As IntNode
        Get
            Return Me._MinimumPossibleCycleTime
        End Get
    End Property
    '_AbsoluteMinimumPossibleCycleTime
    Private WithEvents _AbsoluteMinimumPossibleCycleTime As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property AbsoluteMinimumPossibleCycleTime() As IntNode
        Get
            Return Me._AbsoluteMinimumPossibleCycleTime
        End Get
    End Property
    '_RestrictToSCOOTCycleTimes
    Private WithEvents _RestrictToSCOOTCycleTimes As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property RestrictToSCOOTCycleTimes() As BoolDataItem
        Get
            Return Me._RestrictToSCOOTCycleTimes
        End Get
    End Property
    '_TimeSegmentLength
    Private WithEvents _TimeSegmentLength As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property TimeSegmentLength() As IntNode
        Get
            Return Me._TimeSegmentLength
        End Get
    End Property
    '_NumberOfTimeSegments
    Private WithEvents _NumberOfTimeSegments As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property NumberOfTimeSegments() As IntNode
        Get
            Return Me._NumberOfTimeSegments
        End Get
    End Property
    '_ModelledTimePeriod
    Private WithEvents _ModelledTimePeriod As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property ModelledTimePeriod() As IntNode
        Get
            Return Me._ModelledTimePeriod
        End Get
    End Property
    '_AnalysisSetDataGroup
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    <CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
        Get
            Return Me._AnalysisSetDataGroup
        End Get
    End Property

    ''' <summary>
    ''' Shorthand for the two-argument constructor with defaults applied to the value nodes.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkOptionsSection)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal SetDefaults As Boolean)

        mvarParent = parentIn
        ' Parent reads mvarParent, so the assignment above must come first; a Nothing parentIn
        ' fails here with NullReferenceException, and the parent's schema must hold a
        ' NetworkTimings child element.
        mvarSchema = Parent.Schema.Children("NetworkTimings")


        ' Assigning a WithEvents field wires that node's DataChangedEvent to DataChanged at once,
        ' so each node is connected to this object as soon as it is created.
        Me._NetworkCycleTime = New IntNode(Me, "NetworkCycleTime")
        Me._MinimumPossibleCycleTime = New IntNode(Me, "MinimumPossibleCycleTime")
        Me._AbsoluteMinimumPossibleCycleTime = New IntNode(Me, "AbsoluteMinimumPossibleCycleTime")
        Me._RestrictToSCOOTCycleTimes = New BoolDataItem(Me, "RestrictToSCOOTCycleTimes")
        Me._TimeSegmentLength = New IntNode(Me, "TimeSegmentLength")
        Me._NumberOfTimeSegments = New IntNode(Me, "NumberOfTimeSegments")
        Me._ModelledTimePeriod = New IntNode(Me, "ModelledTimePeriod")
        Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")


        ' Only the seven value nodes are initialised; AnalysisSetDataGroup keeps whatever state
        ' its constructor gave it, and with SetDefaults False all eight are left as constructed.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NetworkCycleTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MinimumPossibleCycleTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AbsoluteMinimumPossibleCycleTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RestrictToSCOOTCycleTimes)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TimeSegmentLength)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NumberOfTimeSegments)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ModelledTimePeriod)
        End If


    End Sub

    ''' <summary>
    ''' Cloning constructor: it reuses the schema elements of itemToClone and of each of its
    ''' children, but copies no values and applies no defaults; Merge follows it with AddChild to
    ''' bring the values across.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal itemToClone As NetworkTimings)

        mvarParent = parentIn
        ' Taken from the source rather than looked up under parentIn, so the copy keeps the
        ' source's schema element and does not read parentIn's schema.
        mvarSchema = itemToClone.Schema


        Me._NetworkCycleTime = New IntNode(Me, itemToClone._NetworkCycleTime.Schema)
        Me._MinimumPossibleCycleTime = New IntNode(Me, itemToClone._MinimumPossibleCycleTime.Schema)
        Me._AbsoluteMinimumPossibleCycleTime = New IntNode(Me, itemToClone._AbsoluteMinimumPossibleCycleTime.Schema)
        Me._RestrictToSCOOTCycleTimes = New BoolDataItem(Me, itemToClone._RestrictToSCOOTCycleTimes.Schema)
        Me._TimeSegmentLength = New IntNode(Me, itemToClone._TimeSegmentLength.Schema)
        Me._NumberOfTimeSegments = New IntNode(Me, itemToClone._NumberOfTimeSegments.Schema)
        Me._ModelledTimePeriod = New IntNode(Me, itemToClone._ModelledTimePeriod.Schema)
        Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)


    End Sub

    ' IsDisposed - True if already disposed
    Private mvarIsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return mvarIsDisposed
        End Get
    End Property

    ' Dispose - dispose but do not get rid of unmanaged objects.
    ' MUST ALWAYS BE SAFE TO CALL THIS TWICE.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Guard that makes any call after the first do nothing, which keeps a second Dispose from
        ' calling Dispose on children already set to Nothing.
        If Not Me.mvarIsDisposed Then
            If disposing Then
                'revoke events internal
                'dispose internal
                Me._NetworkCycleTime.Dispose()
                ' Setting a WithEvents field to Nothing also removes the DataChanged handler from
                ' that node, so a disposed child can no longer raise through this object.
                Me._NetworkCycleTime = Nothing
                Me._MinimumPossibleCycleTime.Dispose()
                Me._MinimumPossibleCycleTime = Nothing
                Me._AbsoluteMinimumPossibleCycleTime.Dispose()
                Me._AbsoluteMinimumPossibleCycleTime = Nothing
                Me._RestrictToSCOOTCycleTimes.Dispose()
                Me._RestrictToSCOOTCycleTimes = Nothing
                Me._TimeSegmentLength.Dispose()
                Me._TimeSegmentLength = Nothing
                Me._NumberOfTimeSegments.Dispose()
                Me._NumberOfTimeSegments = Nothing
                Me._ModelledTimePeriod.Dispose()
                Me._ModelledTimePeriod = Nothing
                Me._AnalysisSetDataGroup.Dispose()
                Me._AnalysisSetDataGroup = Nothing

                'revoke events external
                mvarParent = Nothing
            End If

            ' Note that this is not thread safe.
        End If
        ' Set even when disposing is False, so a later Dispose(True) finds the flag set and skips
        ' releasing the children.
        Me.mvarIsDisposed = True

    End Sub

#Region " IDisposable Support "
    ' DO NOT CHANGE THIS CODE.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Returns a new, separate NetworkTimings under parentIn holding this object's values; Me is
    ''' left unchanged. parentIn must be a NetworkOptionsSection, or the CType throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        Dim parentLocal As NetworkOptionsSection = CType(parentIn, NetworkOptionsSection)

        ' The new object gets its own child nodes with matching schemas; the line below fills them
        ' from Me, so result and Me hold separate nodes.
        Dim result As New NetworkTimings(parentLocal, Me)


        result.AddChild(Me)


        Return result

    End Function

    ''' <summary>
    ''' Copies itemToCopy's values into this object's existing child nodes, one child at a time in
    ''' declaration order; itemToCopy must be a NetworkTimings or the CType throws
    ''' InvalidCastException.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim castItemToCopy As NetworkTimings = CType(itemToCopy, NetworkTimings)

        Me._NetworkCycleTime.CopyFrom(castItemToCopy._NetworkCycleTime)
        Me._MinimumPossibleCycleTime.CopyFrom(castItemToCopy._MinimumPossibleCycleTime)
        Me._AbsoluteMinimumPossibleCycleTime.CopyFrom(castItemToCopy._AbsoluteMinimumPossibleCycleTime)
        Me._RestrictToSCOOTCycleTimes.CopyFrom(castItemToCopy._RestrictToSCOOTCycleTimes)
        Me._TimeSegmentLength.CopyFrom(castItemToCopy._TimeSegmentLength)
        Me._NumberOfTimeSegments.CopyFrom(castItemToCopy._NumberOfTimeSegments)
        Me._ModelledTimePeriod.CopyFrom(castItemToCopy._ModelledTimePeriod)
        ' The data group goes through its own AddChild rather than CopyFrom, so how its contents
        ' are combined is left to SimpleDataItem.
        Me._AnalysisSetDataGroup.AddChild(castItemToCopy._AnalysisSetDataGroup)

    End Sub

    ''' <summary>
    ''' Loads rather than writes: each child element of xmlNode that is found is passed to the
    ''' matching node, and a missing element leaves that node's current value as it was; for example
    ''' a node holding only a TimeSegmentLength element changes _TimeSegmentLength and nothing else.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

        Dim networkCycleTimeNode As XmlNode = xmlNode.SelectSingleNode("NetworkCycleTime")
        If networkCycleTimeNode IsNot Nothing Then
            Me._NetworkCycleTime.LoadFromXml(networkCycleTimeNode)
        End If

        Dim minimumPossibleCycleTimeNode As XmlNode = xmlNode.SelectSingleNode("MinimumPossibleCycleTime")
        If minimumPossibleCycleTimeNode IsNot Nothing Then
            Me._MinimumPossibleCycleTime.LoadFromXml(minimumPossibleCycleTimeNode)
        End If

        Dim absoluteMinimumPossibleCycleTimeNode As XmlNode = xmlNode.SelectSingleNode("AbsoluteMinimumPossibleCycleTime")
        If absoluteMinimumPossibleCycleTimeNode IsNot Nothing Then
            Me._AbsoluteMinimumPossibleCycleTime.LoadFromXml(absoluteMinimumPossibleCycleTimeNode)
        End If

        Dim restrictToSCOOTCycleTimesNode As XmlNode = xmlNode.SelectSingleNode("RestrictToSCOOTCycleTimes")
        If restrictToSCOOTCycleTimesNode IsNot Nothing Then
            ' The Boolean and data-group nodes read through ReadXml, while the integer nodes use
            ' LoadFromXml.
            Me._RestrictToSCOOTCycleTimes.ReadXml(restrictToSCOOTCycleTimesNode)
        End If

        Dim timeSegmentLengthNode As XmlNode = xmlNode.SelectSingleNode("TimeSegmentLength")
        If timeSegmentLengthNode IsNot Nothing Then
            Me._TimeSegmentLength.LoadFromXml(timeSegmentLengthNode)
        End If

        Dim numberOfTimeSegmentsNode As XmlNode = xmlNode.SelectSingleNode("NumberOfTimeSegments")
        If numberOfTimeSegmentsNode IsNot Nothing Then
            Me._NumberOfTimeSegments.LoadFromXml(numberOfTimeSegmentsNode)
        End If

        Dim modelledTimePeriodNode As XmlNode = xmlNode.SelectSingleNode("ModelledTimePeriod")
        If modelledTimePeriodNode IsNot Nothing Then
            Me._ModelledTimePeriod.LoadFromXml(modelledTimePeriodNode)
        End If

        Dim analysisSetDataGroupNode As XmlNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If analysisSetDataGroupNode IsNot Nothing Then
            Me._AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)
        End If

    End Sub

    ''' <summary>
    ''' Serialises this object as an XML fragment; when the schema check fails nothing is written,
    ''' not even the wrapper element.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, mvarSchema) Then Return

        ' Only the wrapper tags use WriteLine; the children below go out with Write, so all of
        ' them and the closing tag end up on one line after this one.
        streamWriter.WriteLine("<NetworkTimings>")

        ' Each child follows the same pattern: empty serialised text gives a self-closing tag,
        ' anything else is wrapped in start and end tags. For example, if SaveToXml returns "90"
        ' the output is <NetworkCycleTime>90</NetworkCycleTime>, and if it returns "" the output
        ' is <NetworkCycleTime/>.
        Dim attributeText As String = Me._NetworkCycleTime.SaveToXml()


        If attributeText = "" Then

            streamWriter.Write("<NetworkCycleTime/>")

        Else

            streamWriter.Write("<NetworkCycleTime>" & attributeText & "</NetworkCycleTime>")

        End If

        attributeText = Me._MinimumPossibleCycleTime.SaveToXml()


        If attributeText = "" Then

            streamWriter.Write("<MinimumPossibleCycleTime/>")

        Else

            streamWriter.Write("<MinimumPossibleCycleTime>" & attributeText & "</MinimumPossibleCycleTime>")

        End If

        attributeText = Me._AbsoluteMinimumPossibleCycleTime.SaveToXml()


        If attributeText = "" Then

            streamWriter.Write("<AbsoluteMinimumPossibleCycleTime/>")

        Else

            streamWriter.Write("<AbsoluteMinimumPossibleCycleTime>" & attributeText & "</AbsoluteMinimumPossibleCycleTime>")

        End If

        ' The Boolean node's WriteXml returns its text here, playing the part that SaveToXml plays
        ' for the integer nodes.
        attributeText = Me._RestrictToSCOOTCycleTimes.WriteXml()


        If attributeText = "" Then

            streamWriter.Write("<RestrictToSCOOTCycleTimes/>")

        Else

            streamWriter.Write("<RestrictToSCOOTCycleTimes>" & attributeText & "</RestrictToSCOOTCycleTimes>")

        End If

        attributeText = Me._TimeSegmentLength.SaveToXml()


        If attributeText = "" Then

            streamWriter.Write("<TimeSegmentLength/>")

        Else

            streamWriter.Write("<TimeSegmentLength>" & attributeText & "</TimeSegmentLength>")

        End If

        attributeText = Me._NumberOfTimeSegments.SaveToXml()


        If attributeText = "" Then

            streamWriter.Write("<NumberOfTimeSegments/>")

        Else

            streamWriter.Write("<NumberOfTimeSegments>" & attributeText & "</NumberOfTimeSegments>")

        End If

        attributeText = Me._ModelledTimePeriod.SaveToXml()


        If attributeText = "" Then

            streamWriter.Write("<ModelledTimePeriod/>")

        Else

            streamWriter.Write("<ModelledTimePeriod>" & attributeText & "</ModelledTimePeriod>")

        End If

        ' The data group supplies its text through GetXmlText and is the last child written before
        ' the closing tag.
        attributeText = Me._AnalysisSetDataGroup.GetXmlText()


        If attributeText = "" Then

            streamWriter.Write("<AnalysisSetDataGroup/>")

        Else

            streamWriter.Write("<AnalysisSetDataGroup>" & attributeText & "</AnalysisSetDataGroup>")

        End If

        streamWriter.WriteLine("</NetworkTimings>")

    End Sub

    ''' <summary>
    ''' One handler for all eight children: sender and data are forwarded unchanged, so listeners
    ''' can tell from the sender which setting changed.
    ''' </summary>
    Private Sub DataChanged(ByVal sender As IHierarchyNode, ByVal data As IDataChangeArgs) Handles _NetworkCycleTime.DataChangedEvent, _MinimumPossibleCycleTime.DataChangedEvent, _AbsoluteMinimumPossibleCycleTime.DataChangedEvent, _RestrictToSCOOTCycleTimes.DataChangedEvent, _TimeSegmentLength.DataChangedEvent, _NumberOfTimeSegments.DataChangedEvent, _ModelledTimePeriod.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, data)
    End Sub


End Class
End Namespace
