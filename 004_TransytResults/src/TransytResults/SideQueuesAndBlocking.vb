' Holds the thirteen queue, storage, wasted-time and blocking result items for one side result,
' creating them either by name or from another instance's item schemas. Merge pairs the
' schema-copying constructor with AddChild to make an independent value copy under a new parent.
' WriteXml loads item values from matching child elements of an XML node, and WriteText writes
' every item back out as one element block, but only when the schema check passes. Change events
' from every item are forwarded through this object's own DataChangedEvent. Dispose releases all
' items and detaches the parent, after which every item property returns Nothing.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    ''' <summary>
    ''' Exposes each item as a read-only property. The item fields are private and are assigned only
    ''' in the constructors and cleared only in Dispose, so an item reference obtained from a
    ''' property stays the live item until disposal.
    ''' </summary>
    Public Class SideQueuesAndBlocking
        Implements IDisposable, IModelObject, IResultsQueuesAndBlocking

        ''' <summary>
        ''' Raised with the originating item and its change arguments whenever any of the thirteen
        ''' items reports a change; see PropogateDataChangedEventToThisParent.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Owning side result, set by every constructor and cleared to Nothing by Dispose(True), so
        ''' Parent returns Nothing after disposal.
        ''' </summary>
        Private m_Parent As SideResults
        ''' <summary>
        ''' Schema node for this block. The by-name constructor looks it up as the
        ''' "QueuesAndBlocking" child of the parent's schema, and the clone constructor takes it
        ''' from the source instance. WriteText checks it before producing any output, and Dispose
        ''' does not clear it.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement

        ''' <summary>
        ''' WithEvents makes the Handles clause on PropogateDataChangedEventToThisParent attach to
        ''' each item as soon as its field is assigned, and detach when Dispose sets the field to
        ''' Nothing. Seven items are ScalarNode, five are DoubleField and one is BoolDataItem.
        ''' </summary>
        Private WithEvents _InitialQueue As ScalarNode
        Private WithEvents _MeanMaxQueue As ScalarNode
        Private WithEvents _MaxQueueStorage As ScalarNode
        Private WithEvents _UtilisedStorage As DoubleField
        Private WithEvents _AverageLinkExcessQueue As ScalarNode
        Private WithEvents _AverageLimitExcessQueue As ScalarNode
        Private WithEvents _ExcessQueuePenalty As DoubleField
        Private WithEvents _MaxEndOfGreenQueue As ScalarNode
        Private WithEvents _MaxEndOfRedQueue As ScalarNode
        Private WithEvents _WastedTimeStarvation As DoubleField
        Private WithEvents _WastedTimeBlockingBack As DoubleField
        Private WithEvents _WastedTimeTotal As DoubleField
        Private WithEvents _EstimatedBlocking As BoolDataItem

        ''' <summary>
        ''' Set True at the end of Dispose(Boolean) whatever the disposing argument is; once set,
        ''' later Dispose calls skip releasing the items.
        ''' </summary>
        Private m_bIsDisposed As Boolean

        Public ReadOnly Property Parent() As SideResults
            Get
                Return Me.m_Parent
            End Get
        End Property
        ''' <summary>
        ''' Explicit implementation for the hierarchy interface; it returns the same parent
        ''' reference, typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return Me.m_Parent
            End Get
        End Property

        ''' <summary>Provides direct access to the Schema node for QueuesAndBlocking</summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IResultsQueuesAndBlocking.Schema
            Get
                Return Me.m_Schema
            End Get
        End Property

        ''' <summary>
        ''' Each item property returns the item object this instance holds, not a copy, so any
        ''' change event raised through it is forwarded by this object; after Dispose it returns
        ''' Nothing.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property InitialQueue() As ScalarNode Implements IResultsQueuesAndBlocking.InitialQueue
            Get
                Return Me._InitialQueue
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MeanMaxQueue
            Get
                Return Me._MeanMaxQueue
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property MaxQueueStorage() As ScalarNode Implements IResultsQueuesAndBlocking.MaxQueueStorage
            Get
                Return Me._MaxQueueStorage
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property UtilisedStorage() As DoubleField Implements IResultsQueuesAndBlocking.UtilisedStorage
            Get
                Return Me._UtilisedStorage
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property AverageLinkExcessQueue() As ScalarNode Implements IResultsQueuesAndBlocking.AverageLinkExcessQueue
            Get
                Return Me._AverageLinkExcessQueue
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property AverageLimitExcessQueue() As ScalarNode Implements IResultsQueuesAndBlocking.AverageLimitExcessQueue
            Get
                Return Me._AverageLimitExcessQueue
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property ExcessQueuePenalty() As DoubleField Implements IResultsQueuesAndBlocking.ExcessQueuePenalty
            Get
                Return Me._ExcessQueuePenalty
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property MaxEndOfGreenQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfGreenQueue
            Get
                Return Me._MaxEndOfGreenQueue
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property MaxEndOfRedQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfRedQueue
            Get
                Return Me._MaxEndOfRedQueue
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property WastedTimeStarvation() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeStarvation
            Get
                Return Me._WastedTimeStarvation
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property WastedTimeBlockingBack() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeBlockingBack
            Get
                Return Me._WastedTimeBlockingBack
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property WastedTimeTotal() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeTotal
            Get
                Return Me._WastedTimeTotal
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property EstimatedBlocking() As BoolDataItem Implements IResultsQueuesAndBlocking.EstimatedBlocking
            Get
                Return Me._EstimatedBlocking
            End Get
        End Property

        ''' <summary>
        ''' Convenience form that always applies default values to the new items.
        ''' </summary>
        Public Sub New(ByVal parentIn As SideResults)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Builds each item by name with this object as its owner. Passing False for SetDefaults
        ''' leaves the items as their own constructors made them; items that are not later loaded or
        ''' copied keep those values.
        ''' </summary>
        Public Sub New(ByVal parentIn As SideResults, ByVal SetDefaults As Boolean)
            Me.m_Parent = parentIn
            ' A Nothing parentIn throws NullReferenceException here, before any item exists.
            Me.m_Schema = Me.m_Parent.Schema.Children("QueuesAndBlocking")

            '   Create the data items and optionally apply their default values
            Me._InitialQueue = New ScalarNode(Me, "InitialQueue")
            Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
            Me._MaxQueueStorage = New ScalarNode(Me, "MaxQueueStorage")
            Me._UtilisedStorage = New DoubleField(Me, "UtilisedStorage")
            Me._AverageLinkExcessQueue = New ScalarNode(Me, "AverageLinkExcessQueue")
            Me._AverageLimitExcessQueue = New ScalarNode(Me, "AverageLimitExcessQueue")
            Me._ExcessQueuePenalty = New DoubleField(Me, "ExcessQueuePenalty")
            Me._MaxEndOfGreenQueue = New ScalarNode(Me, "MaxEndOfGreenQueue")
            Me._MaxEndOfRedQueue = New ScalarNode(Me, "MaxEndOfRedQueue")
            Me._WastedTimeStarvation = New DoubleField(Me, "WastedTimeStarvation")
            Me._WastedTimeBlockingBack = New DoubleField(Me, "WastedTimeBlockingBack")
            Me._WastedTimeTotal = New DoubleField(Me, "WastedTimeTotal")
            Me._EstimatedBlocking = New BoolDataItem(Me, "EstimatedBlocking")
            ' Defaults are applied only after all thirteen items exist, one item at a time in
            ' declaration order.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._InitialQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxQueueStorage)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UtilisedStorage)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AverageLinkExcessQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AverageLimitExcessQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ExcessQueuePenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfGreenQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfRedQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeStarvation)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeBlockingBack)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeTotal)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._EstimatedBlocking)
            End If
        End Sub

        ''' <summary>
        ''' Each new item reuses the schema of the matching item in itemToClone but is owned by this
        ''' object, so its change events reach this instance rather than the source. Values are not
        ''' copied here; Merge follows this call with AddChild to copy them. itemToClone must not be
        ''' disposed, because its item fields are then Nothing and reading their Schema throws
        ''' NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal parentIn As SideResults, ByVal itemToClone As SideQueuesAndBlocking)
            Me.m_Parent = parentIn
            ' Taken from the source rather than looked up under parentIn, so parentIn's own schema
            ' is never read and parentIn may be Nothing.
            Me.m_Schema = itemToClone.Schema

            '   Change the parent for the cloned DataItems
            Me._InitialQueue = New ScalarNode(Me, itemToClone._InitialQueue.Schema)
            Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            Me._MaxQueueStorage = New ScalarNode(Me, itemToClone._MaxQueueStorage.Schema)
            Me._UtilisedStorage = New DoubleField(Me, itemToClone._UtilisedStorage.Schema)
            Me._AverageLinkExcessQueue = New ScalarNode(Me, itemToClone._AverageLinkExcessQueue.Schema)
            Me._AverageLimitExcessQueue = New ScalarNode(Me, itemToClone._AverageLimitExcessQueue.Schema)
            Me._ExcessQueuePenalty = New DoubleField(Me, itemToClone._ExcessQueuePenalty.Schema)
            Me._MaxEndOfGreenQueue = New ScalarNode(Me, itemToClone._MaxEndOfGreenQueue.Schema)
            Me._MaxEndOfRedQueue = New ScalarNode(Me, itemToClone._MaxEndOfRedQueue.Schema)
            Me._WastedTimeStarvation = New DoubleField(Me, itemToClone._WastedTimeStarvation.Schema)
            Me._WastedTimeBlockingBack = New DoubleField(Me, itemToClone._WastedTimeBlockingBack.Schema)
            Me._WastedTimeTotal = New DoubleField(Me, itemToClone._WastedTimeTotal.Schema)
            Me._EstimatedBlocking = New BoolDataItem(Me, itemToClone._EstimatedBlocking.Schema)
        End Sub

        ''' <summary>
        ''' True after any call to Dispose(Boolean), including a call with disposing False.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_bIsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Releases the items only when disposing is True and this is the first call. Each item is
        ''' disposed and its field set to Nothing, which for a WithEvents field also unhooks the
        ''' forwarding handler. A repeat call, or a first call with disposing False, changes nothing
        ''' but the flag.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_bIsDisposed Then
                If disposing Then
                    Me._InitialQueue.Dispose() : Me._InitialQueue = Nothing
                    Me._MeanMaxQueue.Dispose() : Me._MeanMaxQueue = Nothing
                    Me._MaxQueueStorage.Dispose() : Me._MaxQueueStorage = Nothing
                    Me._UtilisedStorage.Dispose() : Me._UtilisedStorage = Nothing
                    Me._AverageLinkExcessQueue.Dispose() : Me._AverageLinkExcessQueue = Nothing
                    Me._AverageLimitExcessQueue.Dispose() : Me._AverageLimitExcessQueue = Nothing
                    Me._ExcessQueuePenalty.Dispose() : Me._ExcessQueuePenalty = Nothing
                    Me._MaxEndOfGreenQueue.Dispose() : Me._MaxEndOfGreenQueue = Nothing
                    Me._MaxEndOfRedQueue.Dispose() : Me._MaxEndOfRedQueue = Nothing
                    Me._WastedTimeStarvation.Dispose() : Me._WastedTimeStarvation = Nothing
                    Me._WastedTimeBlockingBack.Dispose() : Me._WastedTimeBlockingBack = Nothing
                    Me._WastedTimeTotal.Dispose() : Me._WastedTimeTotal = Nothing
                    ' From here on every item property and Parent return Nothing, so AddChild,
                    ' Merge and WriteXml throw NullReferenceException, and WriteText throws too if
                    ' its schema check passes.
                    Me._EstimatedBlocking.Dispose() : Me._EstimatedBlocking = Nothing
                    ' Detach from parent
                    Me.m_Parent = Nothing
                End If
            End If

            ' Note that this is disposed
            Me.m_bIsDisposed = True
        End Sub
        ''' <summary>
        ''' Public entry point, which always passes disposing True, so the items are released if
        ''' this is the first call.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose of this item and suppress the finalizer
            Dispose(True)
            ' Tells the runtime not to finalize this object, since Dispose(True) has already done
            ' the release.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a new, independent copy of this block owned by parentIn and leaves this instance
        ''' unchanged. parentIn must be a SideResults, or DirectCast throws InvalidCastException. A
        ''' Nothing parentIn casts to Nothing and yields a copy with no parent.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentResults As SideResults = DirectCast(parentIn, SideResults)
            ' Creates items with matching schemas but no copied values; they must exist before the
            ' copy below runs.
            Dim cloned As New SideQueuesAndBlocking(parentResults, Me)
            ' The argument is the source, so the clone receives this instance's values, not the
            ' other way round.
            cloned.AddChild(Me)
            ' The result is a SideQueuesAndBlocking typed as IModelObject, and its Parent is
            ' parentIn.
            Return cloned
        End Function
        ''' <summary>
        ''' Copies every item's value from the argument into this object, one item at a time in a
        ''' fixed order. The argument is only read. It must be a SideQueuesAndBlocking, or DirectCast
        ''' throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(ByVal clonedTo As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Both this object and the argument must be undisposed, because a disposed instance's
            ' item fields are Nothing and the first CopyFrom would throw NullReferenceException.
            Dim otherQueuesAndBlocking As SideQueuesAndBlocking = DirectCast(clonedTo, SideQueuesAndBlocking)
            ' If one CopyFrom throws, the items before it already hold the new values and the
            ' items after it keep their old ones.
            Me._InitialQueue.CopyFrom(otherQueuesAndBlocking._InitialQueue)
            Me._MeanMaxQueue.CopyFrom(otherQueuesAndBlocking._MeanMaxQueue)
            Me._MaxQueueStorage.CopyFrom(otherQueuesAndBlocking._MaxQueueStorage)
            Me._UtilisedStorage.CopyFrom(otherQueuesAndBlocking._UtilisedStorage)
            Me._AverageLinkExcessQueue.CopyFrom(otherQueuesAndBlocking._AverageLinkExcessQueue)
            Me._AverageLimitExcessQueue.CopyFrom(otherQueuesAndBlocking._AverageLimitExcessQueue)
            Me._ExcessQueuePenalty.CopyFrom(otherQueuesAndBlocking._ExcessQueuePenalty)
            Me._MaxEndOfGreenQueue.CopyFrom(otherQueuesAndBlocking._MaxEndOfGreenQueue)
            Me._MaxEndOfRedQueue.CopyFrom(otherQueuesAndBlocking._MaxEndOfRedQueue)
            Me._WastedTimeStarvation.CopyFrom(otherQueuesAndBlocking._WastedTimeStarvation)
            Me._WastedTimeBlockingBack.CopyFrom(otherQueuesAndBlocking._WastedTimeBlockingBack)
            Me._WastedTimeTotal.CopyFrom(otherQueuesAndBlocking._WastedTimeTotal)
            Me._EstimatedBlocking.CopyFrom(otherQueuesAndBlocking._EstimatedBlocking)
        End Sub

        ''' <summary>
        ''' Reads values into the items. For each item it looks for a child element of the given
        ''' node with the item's name and, when one is found, loads the item from it. A missing
        ''' element leaves that item's current value, so loading a partial block keeps existing or
        ''' default values for the absent items. A Nothing node throws NullReferenceException at the
        ''' first lookup.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode_QueuesAndBlocking As Xml.XmlNode) Implements IModelObject.WriteXml
            '   Attempt to read the InitialQueue data item
            Dim xmlNode_InitialQueue As Xml.XmlNode
            ' A bare name is a relative XPath that matches only direct child elements;
            ' SelectSingleNode returns the first match in document order, or Nothing when there is
            ' none.
            xmlNode_InitialQueue = xmlNode_QueuesAndBlocking.SelectSingleNode("InitialQueue")
            If Not (xmlNode_InitialQueue Is Nothing) Then
                ' The item is given its own element, not the enclosing block element.
                Me._InitialQueue.LoadFromXml(xmlNode_InitialQueue)
            End If

            '   Attempt to read the MeanMaxQueue data item
            Dim xmlNode_MeanMaxQueue As Xml.XmlNode
            xmlNode_MeanMaxQueue = xmlNode_QueuesAndBlocking.SelectSingleNode("MeanMaxQueue")
            If Not (xmlNode_MeanMaxQueue Is Nothing) Then
                Me._MeanMaxQueue.LoadFromXml(xmlNode_MeanMaxQueue)
            End If

            '   Attempt to read the MaxQueueStorage data item
            Dim xmlNode_MaxQueueStorage As Xml.XmlNode
            xmlNode_MaxQueueStorage = xmlNode_QueuesAndBlocking.SelectSingleNode("MaxQueueStorage")
            If Not (xmlNode_MaxQueueStorage Is Nothing) Then
                Me._MaxQueueStorage.LoadFromXml(xmlNode_MaxQueueStorage)
            End If

            '   Attempt to read the UtilisedStorage data item
            Dim xmlNode_UtilisedStorage As Xml.XmlNode
            xmlNode_UtilisedStorage = xmlNode_QueuesAndBlocking.SelectSingleNode("UtilisedStorage")
            If Not (xmlNode_UtilisedStorage Is Nothing) Then
                Me._UtilisedStorage.LoadFromXml(xmlNode_UtilisedStorage)
            End If

            '   Attempt to read the AverageLinkExcessQueue data item
            Dim xmlNode_AverageLinkExcessQueue As Xml.XmlNode
            xmlNode_AverageLinkExcessQueue = xmlNode_QueuesAndBlocking.SelectSingleNode("AverageLinkExcessQueue")
            If Not (xmlNode_AverageLinkExcessQueue Is Nothing) Then
                Me._AverageLinkExcessQueue.LoadFromXml(xmlNode_AverageLinkExcessQueue)
            End If

            '   Attempt to read the AverageLimitExcessQueue data item
            Dim xmlNode_AverageLimitExcessQueue As Xml.XmlNode
            xmlNode_AverageLimitExcessQueue = xmlNode_QueuesAndBlocking.SelectSingleNode("AverageLimitExcessQueue")
            If Not (xmlNode_AverageLimitExcessQueue Is Nothing) Then
                Me._AverageLimitExcessQueue.LoadFromXml(xmlNode_AverageLimitExcessQueue)
            End If

            '   Attempt to read the ExcessQueuePenalty data item
            Dim xmlNode_ExcessQueuePenalty As Xml.XmlNode
            xmlNode_ExcessQueuePenalty = xmlNode_QueuesAndBlocking.SelectSingleNode("ExcessQueuePenalty")
            If Not (xmlNode_ExcessQueuePenalty Is Nothing) Then
                Me._ExcessQueuePenalty.LoadFromXml(xmlNode_ExcessQueuePenalty)
            End If

            '   Attempt to read the MaxEndOfGreenQueue data item
            Dim xmlNode_MaxEndOfGreenQueue As Xml.XmlNode
            xmlNode_MaxEndOfGreenQueue = xmlNode_QueuesAndBlocking.SelectSingleNode("MaxEndOfGreenQueue")
            If Not (xmlNode_MaxEndOfGreenQueue Is Nothing) Then
                Me._MaxEndOfGreenQueue.LoadFromXml(xmlNode_MaxEndOfGreenQueue)
            End If

            '   Attempt to read the MaxEndOfRedQueue data item
            Dim xmlNode_MaxEndOfRedQueue As Xml.XmlNode
            xmlNode_MaxEndOfRedQueue = xmlNode_QueuesAndBlocking.SelectSingleNode("MaxEndOfRedQueue")
            If Not (xmlNode_MaxEndOfRedQueue Is Nothing) Then
                Me._MaxEndOfRedQueue.LoadFromXml(xmlNode_MaxEndOfRedQueue)
            End If

            '   Attempt to read the WastedTimeStarvation data item
            Dim xmlNode_WastedTimeStarvation As Xml.XmlNode
            xmlNode_WastedTimeStarvation = xmlNode_QueuesAndBlocking.SelectSingleNode("WastedTimeStarvation")
            If Not (xmlNode_WastedTimeStarvation Is Nothing) Then
                Me._WastedTimeStarvation.LoadFromXml(xmlNode_WastedTimeStarvation)
            End If

            '   Attempt to read the WastedTimeBlockingBack data item
            Dim xmlNode_WastedTimeBlockingBack As Xml.XmlNode
            xmlNode_WastedTimeBlockingBack = xmlNode_QueuesAndBlocking.SelectSingleNode("WastedTimeBlockingBack")
            If Not (xmlNode_WastedTimeBlockingBack Is Nothing) Then
                Me._WastedTimeBlockingBack.LoadFromXml(xmlNode_WastedTimeBlockingBack)
            End If

            '   Attempt to read the WastedTimeTotal data item
            Dim xmlNode_WastedTimeTotal As Xml.XmlNode
            xmlNode_WastedTimeTotal = xmlNode_QueuesAndBlocking.SelectSingleNode("WastedTimeTotal")
            If Not (xmlNode_WastedTimeTotal Is Nothing) Then
                Me._WastedTimeTotal.LoadFromXml(xmlNode_WastedTimeTotal)
            End If

            '   Attempt to read the EstimatedBlocking data item
            Dim xmlNode_EstimatedBlocking As Xml.XmlNode
            xmlNode_EstimatedBlocking = xmlNode_QueuesAndBlocking.SelectSingleNode("EstimatedBlocking")
            If Not (xmlNode_EstimatedBlocking Is Nothing) Then
                ' The BoolDataItem is loaded through ReadXml, unlike the other twelve items, which
                ' use LoadFromXml.
                Me._EstimatedBlocking.ReadXml(xmlNode_EstimatedBlocking)
            End If

        End Sub

        ''' <summary>
        ''' Writes the start tag on its own line, then every item element back to back with no line
        ''' breaks, then the end tag on the same line as the last item. For example, if InitialQueue
        ''' yields "2" and every other item yields "", the second line is
        ''' "&lt;InitialQueue&gt;2&lt;/InitialQueue&gt;&lt;MeanMaxQueue/&gt;...&lt;EstimatedBlocking/&gt;&lt;/QueuesAndBlocking&gt;".
        ''' Nothing at all is written when the schema check fails.
        ''' </summary>
        Public Sub WriteText(ByVal xstm_Prj As IO.StreamWriter) Implements IModelObject.WriteText
            '   Only output for nodes in the Schema
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
                '   Output a start tag
                xstm_Prj.WriteLine("<QueuesAndBlocking>")

                '   Attempt to output the InitialQueue data item if not set to defaults
                Dim strItemXML As String = Me._InitialQueue.ToXmlValue()
                ' An empty result produces a self-closing element, so each item's element always
                ' appears in the output. VB string equality also treats a Nothing result as empty
                ' here. Otherwise the value text is placed between the tags exactly as it was
                ' returned.
                If strItemXML = "" Then
                    xstm_Prj.Write("<InitialQueue/>")
                Else
                    xstm_Prj.Write("<InitialQueue>" & strItemXML & "</InitialQueue>")
                End If

                '   Attempt to output the MeanMaxQueue data item if not set to defaults
                strItemXML = Me._MeanMaxQueue.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<MeanMaxQueue/>")
                Else
                    xstm_Prj.Write("<MeanMaxQueue>" & strItemXML & "</MeanMaxQueue>")
                End If

                '   Attempt to output the MaxQueueStorage data item if not set to defaults
                strItemXML = Me._MaxQueueStorage.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<MaxQueueStorage/>")
                Else
                    xstm_Prj.Write("<MaxQueueStorage>" & strItemXML & "</MaxQueueStorage>")
                End If

                '   Attempt to output the UtilisedStorage data item if not set to defaults
                strItemXML = Me._UtilisedStorage.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<UtilisedStorage/>")
                Else
                    xstm_Prj.Write("<UtilisedStorage>" & strItemXML & "</UtilisedStorage>")
                End If

                '   Attempt to output the AverageLinkExcessQueue data item if not set to defaults
                strItemXML = Me._AverageLinkExcessQueue.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<AverageLinkExcessQueue/>")
                Else
                    xstm_Prj.Write("<AverageLinkExcessQueue>" & strItemXML & "</AverageLinkExcessQueue>")
                End If

                '   Attempt to output the AverageLimitExcessQueue data item if not set to defaults
                strItemXML = Me._AverageLimitExcessQueue.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<AverageLimitExcessQueue/>")
                Else
                    xstm_Prj.Write("<AverageLimitExcessQueue>" & strItemXML & "</AverageLimitExcessQueue>")
                End If

                '   Attempt to output the ExcessQueuePenalty data item if not set to defaults
                strItemXML = Me._ExcessQueuePenalty.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<ExcessQueuePenalty/>")
                Else
                    xstm_Prj.Write("<ExcessQueuePenalty>" & strItemXML & "</ExcessQueuePenalty>")
                End If

                '   Attempt to output the MaxEndOfGreenQueue data item if not set to defaults
                strItemXML = Me._MaxEndOfGreenQueue.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<MaxEndOfGreenQueue/>")
                Else
                    xstm_Prj.Write("<MaxEndOfGreenQueue>" & strItemXML & "</MaxEndOfGreenQueue>")
                End If

                '   Attempt to output the MaxEndOfRedQueue data item if not set to defaults
                strItemXML = Me._MaxEndOfRedQueue.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<MaxEndOfRedQueue/>")
                Else
                    xstm_Prj.Write("<MaxEndOfRedQueue>" & strItemXML & "</MaxEndOfRedQueue>")
                End If

                '   Attempt to output the WastedTimeStarvation data item if not set to defaults
                strItemXML = Me._WastedTimeStarvation.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<WastedTimeStarvation/>")
                Else
                    xstm_Prj.Write("<WastedTimeStarvation>" & strItemXML & "</WastedTimeStarvation>")
                End If

                '   Attempt to output the WastedTimeBlockingBack data item if not set to defaults
                strItemXML = Me._WastedTimeBlockingBack.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<WastedTimeBlockingBack/>")
                Else
                    xstm_Prj.Write("<WastedTimeBlockingBack>" & strItemXML & "</WastedTimeBlockingBack>")
                End If

                '   Attempt to output the WastedTimeTotal data item if not set to defaults
                strItemXML = Me._WastedTimeTotal.ToXmlValue()
                If strItemXML = "" Then
                    xstm_Prj.Write("<WastedTimeTotal/>")
                Else
                    xstm_Prj.Write("<WastedTimeTotal>" & strItemXML & "</WastedTimeTotal>")
                End If

                '   Attempt to output the EstimatedBlocking data item if not set to defaults
                strItemXML = Me._EstimatedBlocking.WriteXml()
                ' The BoolDataItem's text comes from its own WriteXml call rather than ToXmlValue,
                ' but it is wrapped in the same element form.
                If strItemXML = "" Then
                    xstm_Prj.Write("<EstimatedBlocking/>")
                Else
                    xstm_Prj.Write("<EstimatedBlocking>" & strItemXML & "</EstimatedBlocking>")
                End If
                ' Output an end tag
                xstm_Prj.WriteLine("</QueuesAndBlocking>")
            End If
        End Sub

        ''' <summary>
        ''' A single handler for all thirteen item events. It re-raises each event unchanged as this
        ''' object's DataChangedEvent, passing the originating item as node rather than Me, so
        ''' listeners can tell which item changed. It runs for an item only while the field still
        ''' holds that item; Dispose detaches it by setting the fields to Nothing.
        ''' </summary>
        Private Sub PropogateDataChangedEventToThisParent(ByVal node As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
            ' When nothing has subscribed to DataChangedEvent, RaiseEvent does nothing.
            RaiseEvent DataChangedEvent(node, e)
        End Sub
    End Class
End Namespace
