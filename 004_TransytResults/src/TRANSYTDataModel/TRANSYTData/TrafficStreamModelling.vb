' Holds the modelling settings of one traffic stream as a tree node under a TrafficStream. Each
' setting is a typed child item named after an element under the parent schema's "Modelling"
' entry. Construction either builds fresh items, optionally set to defaults, or builds empty items
' on another instance's schemas, and Merge then fills them through AddChild. Loading reads
' matching child elements from an XmlNode, and WriteText writes the same element names back as
' text, so the two stay paired. Change events from every child are re-raised from this object, and
' Dispose tears the children down and detaches those handlers.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' Implements the model-object and hierarchy-node contracts so the surrounding tree can clone,
    ''' load, save, dispose and listen to this node like any other.
    ''' </summary>
    Public Class TrafficStreamModelling
        Implements IDisposable, IModelObject

#Region "  Data  ----------------------- "
        ''' <summary>
        ''' Typed access to the owning stream; it returns Nothing once Dispose has run with
        ''' disposing set.
        ''' </summary>
        Public ReadOnly Property Parent() As TrafficStream
            Get
                Return m_Parent
            End Get
        End Property
        ''' <summary>
        ''' Private implementation of IHierarchyNode.Parent that returns the same m_Parent typed as
        ''' IModelObject, so tree-walking code sees the parent without the public typed property
        ''' being replaced.
        ''' </summary>
        Private ReadOnly Property ParentObject() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property
        ''' <summary>
        ''' The schema element this node was built against, either the parent's "Modelling" child or
        ''' the schema of the instance it was cloned from.
        ''' </summary>
        ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property
        ''' <summary>
        ''' Becomes true after the first Dispose call, whether or not managed children were
        ''' released.
        ''' </summary>
        ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_IsDisposed
            End Get
        End Property

#End Region

#Region "  Events Definition ----------- "
        ''' <summary>
        ''' Raised whenever any child item reports a change; DataChangedForwardingHandler re-raises
        ''' each child's event here with the child as the sender.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "  Data  ----------------------- "
        ''' <summary>
        ''' Cleared in Dispose so a disposed node no longer holds its parent.
        ''' </summary>
        Private m_Parent As TrafficStream
        ''' <summary>
        ''' ReadOnly, so it can only be set in a constructor; Dispose does not clear it, and Schema
        ''' keeps answering after disposal.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement
        Private m_IsDisposed As Boolean
#End Region

#Region "  Attributes  ----------------- "
        ''' <summary>
        ''' Declared WithEvents so the Handles clause on DataChangedForwardingHandler wires up each
        ''' item as soon as it is assigned and unwires it when the field is set to Nothing.
        ''' </summary>
        Private WithEvents _TrafficModel As TrafficModelSetting
        Private WithEvents _TrafficModelActive As MetaEnumerationLinkTrafficModelActive
        Private WithEvents _StopWeighting As IntNode
        Private WithEvents _DelayWeighting As IntNode
        Private WithEvents _AssignmentDelayWeighting As IntNode
        Private WithEvents _ExcludeFromResultsCalculation As BoolDataItem
        Private WithEvents _MaxQueueStorage As ScalarNode
        Private WithEvents _HasQueueLimit As BoolDataItem
        Private WithEvents _QueueLimit As ScalarNode
        Private WithEvents _ExcessQueuePenalty As DoubleField
        Private WithEvents _HasDegreeOfSaturationLimit As BoolDataItem
        Private WithEvents _DegreeOfSaturationLimit As IntNode
        Private WithEvents _ExcessDegreeOfSaturationPenalty As DoubleField
        Private WithEvents _LowDegreeOfSaturationPenalty As DoubleField
        Private WithEvents _RelativeStartDisplacement As IntNode
        Private WithEvents _RelativeEndDisplacement As IntNode
        ''' <summary>
        ''' Unlike the other children, this one is a nested model object rather than a single value,
        ''' so it is cloned, merged, loaded and written through its own object methods.
        ''' </summary>
        Private WithEvents _Advanced As TrafficStreamModellingAdvanced
        ''' <summary>
        ''' Created and disposed like the other children, but it is not given a default in the
        ''' SetDefaults block and is saved through GetXmlText.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

        <CollectionItem(True, False)> Public ReadOnly Property TrafficModel() As TrafficModelSetting
            Get
                Return _TrafficModel
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property TrafficModelActive() As MetaEnumerationLinkTrafficModelActive
            Get
                Return _TrafficModelActive
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property StopWeighting() As IntNode
            Get
                Return _StopWeighting
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property DelayWeighting() As IntNode
            Get
                Return _DelayWeighting
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property AssignmentDelayWeighting() As IntNode
            Get
                Return _AssignmentDelayWeighting
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ExcludeFromResultsCalculation() As BoolDataItem
            Get
                Return _ExcludeFromResultsCalculation
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property MaxQueueStorage() As ScalarNode
            Get
                Return _MaxQueueStorage
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property HasQueueLimit() As BoolDataItem
            Get
                Return _HasQueueLimit
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property QueueLimit() As ScalarNode
            Get
                Return _QueueLimit
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ExcessQueuePenalty() As DoubleField
            Get
                Return _ExcessQueuePenalty
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property HasDegreeOfSaturationLimit() As BoolDataItem
            Get
                Return _HasDegreeOfSaturationLimit
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturationLimit() As IntNode
            Get
                Return _DegreeOfSaturationLimit
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property ExcessDegreeOfSaturationPenalty() As DoubleField
            Get
                Return _ExcessDegreeOfSaturationPenalty
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property LowDegreeOfSaturationPenalty() As DoubleField
            Get
                Return _LowDegreeOfSaturationPenalty
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property RelativeStartDisplacement() As IntNode
            Get
                Return _RelativeStartDisplacement
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property RelativeEndDisplacement() As IntNode
            Get
                Return _RelativeEndDisplacement
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property Advanced() As TrafficStreamModellingAdvanced
            Get
                Return _Advanced
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property
#End Region

#Region "  Constructors  --------------- "
        ''' <summary>
        ''' Builds a fresh node with defaults applied, by delegating to the two-argument constructor
        ''' with SetDefaults set to True.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Builds every child item from the schema name it is keyed by; with SetDefaults True the
        ''' simple items are then set to their defaults, otherwise they are left as constructed for
        ''' a later load to fill.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream, ByVal SetDefaults As Boolean)
            ' The parent must be stored first because the next line reads its schema.
            Me.m_Parent = parentIn
            ' Looks up the "Modelling" child of the parent's schema; the element names passed to
            ' the children below match the names used by WriteXml and WriteText.
            Me.m_Schema = Me.m_Parent.Schema.Children("Modelling")
            Me._TrafficModel = New TrafficModelSetting(Me, "TrafficModel")
            Me._TrafficModelActive = New MetaEnumerationLinkTrafficModelActive(Me, "TrafficModelActive")
            Me._StopWeighting = New IntNode(Me, "StopWeighting")
            Me._DelayWeighting = New IntNode(Me, "DelayWeighting")
            Me._AssignmentDelayWeighting = New IntNode(Me, "AssignmentDelayWeighting")
            Me._ExcludeFromResultsCalculation = New BoolDataItem(Me, "ExcludeFromResultsCalculation")
            Me._MaxQueueStorage = New ScalarNode(Me, "MaxQueueStorage")
            Me._HasQueueLimit = New BoolDataItem(Me, "HasQueueLimit")
            Me._QueueLimit = New ScalarNode(Me, "QueueLimit")
            Me._ExcessQueuePenalty = New DoubleField(Me, "ExcessQueuePenalty")
            Me._HasDegreeOfSaturationLimit = New BoolDataItem(Me, "HasDegreeOfSaturationLimit")
            Me._DegreeOfSaturationLimit = New IntNode(Me, "DegreeOfSaturationLimit")
            Me._ExcessDegreeOfSaturationPenalty = New DoubleField(Me, "ExcessDegreeOfSaturationPenalty")
            Me._LowDegreeOfSaturationPenalty = New DoubleField(Me, "LowDegreeOfSaturationPenalty")
            Me._RelativeStartDisplacement = New IntNode(Me, "RelativeStartDisplacement")
            Me._RelativeEndDisplacement = New IntNode(Me, "RelativeEndDisplacement")
            ' The nested group receives the SetDefaults flag itself and does its own
            ' initialisation, which is why it is absent from the block below.
            Me._Advanced = New TrafficStreamModellingAdvanced(Me, SetDefaults)
            Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Sixteen items get defaults here; the nested group and AnalysisSetDataGroup do not,
            ' so for example a fresh node with SetDefaults False leaves all sixteen exactly as
            ' their constructors made them.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.TrafficModel)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.TrafficModelActive)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.StopWeighting)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.DelayWeighting)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.AssignmentDelayWeighting)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.ExcludeFromResultsCalculation)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.MaxQueueStorage)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.HasQueueLimit)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.QueueLimit)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.ExcessQueuePenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.HasDegreeOfSaturationLimit)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.DegreeOfSaturationLimit)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.ExcessDegreeOfSaturationPenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.LowDegreeOfSaturationPenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.RelativeStartDisplacement)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me.RelativeEndDisplacement)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor: builds each child on the schema object of the matching child in
        ''' itemToClone, but copies no values; Merge fills the values afterwards through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream, ByVal itemToClone As TrafficStreamModelling)
            Me.m_Parent = parentIn
            ' Reuses the source's schema element rather than looking it up from the new parent, so
            ' a clone keeps the same schema even under a different parent.
            Me.m_Schema = itemToClone.Schema
            Me._TrafficModel = New TrafficModelSetting(Me, itemToClone.TrafficModel.Schema)
            Me._TrafficModelActive = New MetaEnumerationLinkTrafficModelActive(Me, itemToClone.TrafficModelActive.Schema)
            Me._StopWeighting = New IntNode(Me, itemToClone.StopWeighting.Schema)
            Me._DelayWeighting = New IntNode(Me, itemToClone.DelayWeighting.Schema)
            Me._AssignmentDelayWeighting = New IntNode(Me, itemToClone.AssignmentDelayWeighting.Schema)
            Me._ExcludeFromResultsCalculation = New BoolDataItem(Me, itemToClone.ExcludeFromResultsCalculation.Schema)
            Me._MaxQueueStorage = New ScalarNode(Me, itemToClone.MaxQueueStorage.Schema)
            Me._HasQueueLimit = New BoolDataItem(Me, itemToClone.HasQueueLimit.Schema)
            Me._QueueLimit = New ScalarNode(Me, itemToClone.QueueLimit.Schema)
            Me._ExcessQueuePenalty = New DoubleField(Me, itemToClone.ExcessQueuePenalty.Schema)
            Me._HasDegreeOfSaturationLimit = New BoolDataItem(Me, itemToClone.HasDegreeOfSaturationLimit.Schema)
            Me._DegreeOfSaturationLimit = New IntNode(Me, itemToClone.DegreeOfSaturationLimit.Schema)
            Me._ExcessDegreeOfSaturationPenalty = New DoubleField(Me, itemToClone.ExcessDegreeOfSaturationPenalty.Schema)
            Me._LowDegreeOfSaturationPenalty = New DoubleField(Me, itemToClone.LowDegreeOfSaturationPenalty.Schema)
            Me._RelativeStartDisplacement = New IntNode(Me, itemToClone.RelativeStartDisplacement.Schema)
            Me._RelativeEndDisplacement = New IntNode(Me, itemToClone.RelativeEndDisplacement.Schema)
            ' The nested group goes through its own clone constructor, which mirrors this one for
            ' its own children.
            Me._Advanced = New TrafficStreamModellingAdvanced(Me, itemToClone.Advanced)
            Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone.AnalysisSetDataGroup.Schema)
        End Sub
#End Region

#Region "  Dispose Methods  ------------ "
        ''' <summary>
        ''' Standard dispose pattern: with disposing True it disposes every child, sets each
        ''' WithEvents field to Nothing so its change handler is detached, and drops the parent
        ''' reference; with disposing False it only marks the node disposed.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' A second call skips the child teardown, since the fields are already Nothing and
            ' calling Dispose on them again would fail.
            If Not Me.m_IsDisposed Then
                If disposing Then
                    ' Each child is disposed before its field is cleared; clearing the WithEvents
                    ' field also removes the Handles wiring to DataChangedForwardingHandler.
                    Me._TrafficModel.Dispose()
                    Me._TrafficModel = Nothing
                    Me._TrafficModelActive.Dispose()
                    Me._TrafficModelActive = Nothing
                    Me._StopWeighting.Dispose()
                    Me._StopWeighting = Nothing
                    Me._DelayWeighting.Dispose()
                    Me._DelayWeighting = Nothing
                    Me._AssignmentDelayWeighting.Dispose()
                    Me._AssignmentDelayWeighting = Nothing
                    Me._ExcludeFromResultsCalculation.Dispose()
                    Me._ExcludeFromResultsCalculation = Nothing
                    Me._MaxQueueStorage.Dispose()
                    Me._MaxQueueStorage = Nothing
                    Me._HasQueueLimit.Dispose()
                    Me._HasQueueLimit = Nothing
                    Me._QueueLimit.Dispose()
                    Me._QueueLimit = Nothing
                    Me._ExcessQueuePenalty.Dispose()
                    Me._ExcessQueuePenalty = Nothing
                    Me._HasDegreeOfSaturationLimit.Dispose()
                    Me._HasDegreeOfSaturationLimit = Nothing
                    Me._DegreeOfSaturationLimit.Dispose()
                    Me._DegreeOfSaturationLimit = Nothing
                    Me._ExcessDegreeOfSaturationPenalty.Dispose()
                    Me._ExcessDegreeOfSaturationPenalty = Nothing
                    Me._LowDegreeOfSaturationPenalty.Dispose()
                    Me._LowDegreeOfSaturationPenalty = Nothing
                    Me._RelativeStartDisplacement.Dispose()
                    Me._RelativeStartDisplacement = Nothing
                    Me._RelativeEndDisplacement.Dispose()
                    Me._RelativeEndDisplacement = Nothing
                    Me._Advanced.Dispose()
                    Me._Advanced = Nothing
                    Me._AnalysisSetDataGroup.Dispose()
                    Me._AnalysisSetDataGroup = Nothing

                    ' Dropping the parent makes Parent and ParentObject return Nothing from now
                    ' on.
                    Me.m_Parent = Nothing
                End If
            End If
            ' Set outside both checks, so the node counts as disposed even when called with
            ' disposing False.
            Me.m_IsDisposed = True
        End Sub

        ''' <summary>
        ''' Public entry point; after releasing children it tells the garbage collector that no
        ''' finaliser run is needed for this object.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "  Clone  ---------------------- "
        ''' <summary>
        ''' Produces a copy of this node attached to parentIn: the clone constructor builds empty
        ''' items on the same schemas, then AddChild(Me) copies every value across, so the two steps
        ''' must run in this order.
        ''' </summary>
        Public Overloads Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' CType throws an InvalidCastException if parentIn is not a TrafficStream.
            Dim newItem As New TrafficStreamModelling(CType(parentIn, TrafficStream), Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Despite its name, copies values from another TrafficStreamModelling into this node's
        ''' existing items rather than adding anything new; both nodes must already have all
        ''' children built.
        ''' </summary>
        Public Overloads Sub AddChild(ByVal copyFromIn As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' The cast fails with an InvalidCastException for any other node type, and the With
            ' block reads the source's private fields directly, which is possible because it is
            ' the same class.
            With CType(copyFromIn, TrafficStreamModelling)
                Me._TrafficModel.CopyFrom(._TrafficModel)
                Me._TrafficModelActive.CopyFrom(._TrafficModelActive)
                Me._StopWeighting.CopyFrom(._StopWeighting)
                Me._DelayWeighting.CopyFrom(._DelayWeighting)
                Me._AssignmentDelayWeighting.CopyFrom(._AssignmentDelayWeighting)
                Me._ExcludeFromResultsCalculation.CopyFrom(._ExcludeFromResultsCalculation)
                Me._MaxQueueStorage.CopyFrom(._MaxQueueStorage)
                Me._HasQueueLimit.CopyFrom(._HasQueueLimit)
                Me._QueueLimit.CopyFrom(._QueueLimit)
                Me._ExcessQueuePenalty.CopyFrom(._ExcessQueuePenalty)
                Me._HasDegreeOfSaturationLimit.CopyFrom(._HasDegreeOfSaturationLimit)
                Me._DegreeOfSaturationLimit.CopyFrom(._DegreeOfSaturationLimit)
                Me._ExcessDegreeOfSaturationPenalty.CopyFrom(._ExcessDegreeOfSaturationPenalty)
                Me._LowDegreeOfSaturationPenalty.CopyFrom(._LowDegreeOfSaturationPenalty)
                Me._RelativeStartDisplacement.CopyFrom(._RelativeStartDisplacement)
                Me._RelativeEndDisplacement.CopyFrom(._RelativeEndDisplacement)
                ' The two group-like children copy through their own AddChild, which recurses into
                ' their contents instead of a single value copy.
                Me._Advanced.AddChild(._Advanced)
                Me._AnalysisSetDataGroup.AddChild(._AnalysisSetDataGroup)
            End With
        End Sub
#End Region

#Region "  Persistence - Loading from Xml  --------------- "
        ''' <summary>
        ''' Despite its name, this loads values from xmlNode: for each child element found by name
        ''' the matching item reads it, and an element that is absent leaves that item's current
        ''' value, such as a default, untouched.
        ''' </summary>
        Public Overloads Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            With xmlNode
                ' Reused for each lookup; it is overwritten before every test, so a miss on one
                ' name cannot leak a node from an earlier lookup.
                Dim childXmlNode As System.Xml.XmlNode = Nothing

                ' SelectSingleNode with a bare name matches only a direct child element of that
                ' name, and the names must stay identical to the tags WriteText emits for a save
                ' and load to round-trip.
                childXmlNode = xmlNode.SelectSingleNode("TrafficModel")
                ' Value items of the IntNode, ScalarNode, DoubleField and enumeration kinds load
                ' through LoadFromXml, while BoolDataItem and SimpleDataItem load through ReadXml.
                If Not childXmlNode Is Nothing Then Me._TrafficModel.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("TrafficModelActive")
                If Not childXmlNode Is Nothing Then Me._TrafficModelActive.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("StopWeighting")
                If Not childXmlNode Is Nothing Then Me._StopWeighting.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("DelayWeighting")
                If Not childXmlNode Is Nothing Then Me._DelayWeighting.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("AssignmentDelayWeighting")
                If Not childXmlNode Is Nothing Then Me._AssignmentDelayWeighting.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("ExcludeFromResultsCalculation")
                If Not childXmlNode Is Nothing Then Me._ExcludeFromResultsCalculation.ReadXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("MaxQueueStorage")
                If Not childXmlNode Is Nothing Then Me._MaxQueueStorage.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("HasQueueLimit")
                If Not childXmlNode Is Nothing Then Me._HasQueueLimit.ReadXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("QueueLimit")
                If Not childXmlNode Is Nothing Then Me._QueueLimit.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("ExcessQueuePenalty")
                If Not childXmlNode Is Nothing Then Me._ExcessQueuePenalty.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("HasDegreeOfSaturationLimit")
                If Not childXmlNode Is Nothing Then Me._HasDegreeOfSaturationLimit.ReadXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("DegreeOfSaturationLimit")
                If Not childXmlNode Is Nothing Then Me._DegreeOfSaturationLimit.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("ExcessDegreeOfSaturationPenalty")
                If Not childXmlNode Is Nothing Then Me._ExcessDegreeOfSaturationPenalty.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("LowDegreeOfSaturationPenalty")
                If Not childXmlNode Is Nothing Then Me._LowDegreeOfSaturationPenalty.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("RelativeStartDisplacement")
                If Not childXmlNode Is Nothing Then Me._RelativeStartDisplacement.LoadFromXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("RelativeEndDisplacement")
                If Not childXmlNode Is Nothing Then Me._RelativeEndDisplacement.LoadFromXml(childXmlNode)

                ' The nested group is handed its whole element and loads its own children from it.
                childXmlNode = xmlNode.SelectSingleNode("Advanced")
                If Not childXmlNode Is Nothing Then Me._Advanced.WriteXml(childXmlNode)

                childXmlNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
                If Not childXmlNode Is Nothing Then Me._AnalysisSetDataGroup.ReadXml(childXmlNode)
            End With
        End Sub
#End Region

#Region "  Persistence - Saving to Xml ------------------------------- "
        ''' <summary>
        ''' Writes this node as a "&lt;Modelling&gt;" element whose children appear in the same
        ''' order and with the same names that the loader looks for; when the permission check fails
        ''' nothing at all is written, not even the wrapper.
        ''' </summary>
        Public Overloads Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' Checked once for the whole node; the child items are written without a check of
            ' their own here.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
                Dim nodeText As String

                ' Only the wrapper tags end with a line break; the child elements are written back
                ' to back on one line between them.
                streamWriter.WriteLine("<Modelling>")

                ' write out each contained data item
                nodeText = Me._TrafficModel.SaveToXml()
                If nodeText = "" Then
                    streamWriter.Write("<TrafficModel/>")
                Else
                    streamWriter.Write("<TrafficModel>" & nodeText & "</TrafficModel>")
                End If

                nodeText = Me._TrafficModelActive.SaveToXml()
                If nodeText = "" Then
                    streamWriter.Write("<TrafficModelActive/>")
                Else
                    streamWriter.Write("<TrafficModelActive>" & nodeText & "</TrafficModelActive>")
                End If

                nodeText = Me._StopWeighting.SaveToXml()
                If nodeText = "" Then
                    streamWriter.Write("<StopWeighting/>")
                Else
                    streamWriter.Write("<StopWeighting>" & nodeText & "</StopWeighting>")
                End If

                nodeText = Me._DelayWeighting.SaveToXml()
                If nodeText = "" Then
                    streamWriter.Write("<DelayWeighting/>")
                Else
                    streamWriter.Write("<DelayWeighting>" & nodeText & "</DelayWeighting>")
                End If

                nodeText = Me._AssignmentDelayWeighting.SaveToXml()
                If nodeText = "" Then
                    streamWriter.Write("<AssignmentDelayWeighting/>")
                Else
                    streamWriter.Write("<AssignmentDelayWeighting>" & nodeText & "</AssignmentDelayWeighting>")
                End If

                ' Boolean items produce their text through WriteXml instead of SaveToXml, but the
                ' empty-versus-value rule is the same.
                nodeText = Me._ExcludeFromResultsCalculation.WriteXml()
                If nodeText = "" Then
                    streamWriter.Write("<ExcludeFromResultsCalculation/>")
                Else
                    streamWriter.Write("<ExcludeFromResultsCalculation>" & nodeText & "</ExcludeFromResultsCalculation>")
                End If

                ' ScalarNode and DoubleField items produce their text through ToXmlValue.
                nodeText = Me._MaxQueueStorage.ToXmlValue()
                If nodeText = "" Then
                    streamWriter.Write("<MaxQueueStorage/>")
                Else
                    streamWriter.Write("<MaxQueueStorage>" & nodeText & "</MaxQueueStorage>")
                End If

                nodeText = Me._HasQueueLimit.WriteXml()
                If nodeText = "" Then
                    streamWriter.Write("<HasQueueLimit/>")
                Else
                    streamWriter.Write("<HasQueueLimit>" & nodeText & "</HasQueueLimit>")
                End If

                nodeText = Me._QueueLimit.ToXmlValue()
                If nodeText = "" Then
                    streamWriter.Write("<QueueLimit/>")
                Else
                    streamWriter.Write("<QueueLimit>" & nodeText & "</QueueLimit>")
                End If

                nodeText = Me._ExcessQueuePenalty.ToXmlValue()
                If nodeText = "" Then
                    streamWriter.Write("<ExcessQueuePenalty/>")
                Else
                    streamWriter.Write("<ExcessQueuePenalty>" & nodeText & "</ExcessQueuePenalty>")
                End If

                nodeText = Me._HasDegreeOfSaturationLimit.WriteXml()
                If nodeText = "" Then
                    streamWriter.Write("<HasDegreeOfSaturationLimit/>")
                Else
                    streamWriter.Write("<HasDegreeOfSaturationLimit>" & nodeText & "</HasDegreeOfSaturationLimit>")
                End If

                nodeText = Me._DegreeOfSaturationLimit.SaveToXml()
                If nodeText = "" Then
                    streamWriter.Write("<DegreeOfSaturationLimit/>")
                Else
                    streamWriter.Write("<DegreeOfSaturationLimit>" & nodeText & "</DegreeOfSaturationLimit>")
                End If

                nodeText = Me._ExcessDegreeOfSaturationPenalty.ToXmlValue()
                If nodeText = "" Then
                    streamWriter.Write("<ExcessDegreeOfSaturationPenalty/>")
                Else
                    streamWriter.Write("<ExcessDegreeOfSaturationPenalty>" & nodeText & "</ExcessDegreeOfSaturationPenalty>")
                End If

                nodeText = Me._LowDegreeOfSaturationPenalty.ToXmlValue()
                If nodeText = "" Then
                    streamWriter.Write("<LowDegreeOfSaturationPenalty/>")
                Else
                    streamWriter.Write("<LowDegreeOfSaturationPenalty>" & nodeText & "</LowDegreeOfSaturationPenalty>")
                End If

                nodeText = Me._RelativeStartDisplacement.SaveToXml()
                If nodeText = "" Then
                    streamWriter.Write("<RelativeStartDisplacement/>")
                Else
                    streamWriter.Write("<RelativeStartDisplacement>" & nodeText & "</RelativeStartDisplacement>")
                End If

                nodeText = Me._RelativeEndDisplacement.SaveToXml()
                If nodeText = "" Then
                    streamWriter.Write("<RelativeEndDisplacement/>")
                Else
                    streamWriter.Write("<RelativeEndDisplacement>" & nodeText & "</RelativeEndDisplacement>")
                End If

                ' The nested group writes its own complete element, wrapper included, straight
                ' into the stream, so there is no empty check here.
                Me._Advanced.WriteText(streamWriter)

                ' This item produces its text through GetXmlText; empty text again gives a
                ' self-closing tag.
                nodeText = Me._AnalysisSetDataGroup.GetXmlText()
                If nodeText = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & nodeText & "</AnalysisSetDataGroup>")
                End If
                ' Closes the wrapper opened above; it is inside the permission check, so the
                ' opening and closing tags are always written together.
                streamWriter.WriteLine("</Modelling>")
            End If
        End Sub

        ''' <summary>
        ''' One handler for every child's change event, so a change anywhere in the node reaches
        ''' listeners on this node without each child being subscribed separately.
        ''' </summary>
        Private Sub DataChangedForwardingHandler(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _
                _TrafficModel.DataChangedEvent, _
                _TrafficModelActive.DataChangedEvent, _
                _StopWeighting.DataChangedEvent, _
                _DelayWeighting.DataChangedEvent, _
                _AssignmentDelayWeighting.DataChangedEvent, _
                _ExcludeFromResultsCalculation.DataChangedEvent, _
                _MaxQueueStorage.DataChangedEvent, _
                _HasQueueLimit.DataChangedEvent, _
                _QueueLimit.DataChangedEvent, _
                _ExcessQueuePenalty.DataChangedEvent, _
                _HasDegreeOfSaturationLimit.DataChangedEvent, _
                _DegreeOfSaturationLimit.DataChangedEvent, _
                _ExcessDegreeOfSaturationPenalty.DataChangedEvent, _
                _LowDegreeOfSaturationPenalty.DataChangedEvent, _
                _RelativeStartDisplacement.DataChangedEvent, _
                _RelativeEndDisplacement.DataChangedEvent, _
                _Advanced.DataChangedEvent, _
                _AnalysisSetDataGroup.DataChangedEvent
            ' Passes the original sender and arguments through unchanged, so listeners can tell
            ' which child item changed rather than seeing this node as the source.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

    End Class ' TrafficStreamModelling
End Namespace
