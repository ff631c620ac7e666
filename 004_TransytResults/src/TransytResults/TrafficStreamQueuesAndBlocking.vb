' Holds thirteen data items for one node in a hierarchy: seven ScalarNodes, five DoubleFields and
' one BoolDataItem, all owned by a TrafficStreamResults parent. The main constructor looks up its
' schema under the parent's "QueuesAndBlocking" child and creates every item with this object as
' owner. The copy constructor instead takes each schema from an existing instance. Merge combines
' the copy constructor with AddChild to produce a filled clone. The XML methods load items from
' named child elements and write them back as text. While the items are attached, each item's
' DataChangedEvent is raised again as this object's own event, until Dispose detaches the items
' and clears the parent.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml

Namespace TransytResults

    ''' <summary>
    ''' The interface properties return the item objects themselves rather than copies, so callers
    ''' read and change the values through those objects and this class only owns and wires them.
    ''' </summary>
    Public Class TrafficStreamQueuesAndBlocking
        Implements System.IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking

        ''' <summary>
        ''' Set by every constructor and cleared only when Dispose runs with disposing True, so both
        ''' Parent properties return Nothing after a full disposal.
        ''' </summary>
        Private _parent As TRANSYTDataModel.TRANSYTData.TrafficStreamResults
        ''' <summary>
        ''' ReadOnly, so only a constructor can set it: the main constructor looks it up through the
        ''' parent, and the copy constructor takes it from the instance being cloned. Dispose leaves
        ''' it in place.
        ''' </summary>
        Private ReadOnly thisSchema As SchemaModel.SchemaElement

        ''' <summary>
        ''' Raised only by OnChildDataChanged, which passes on the sender and arguments of the item
        ''' that changed, so listeners never see this object as the sender.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Typed access to the owner given at construction; Nothing after Dispose(True), or when
        ''' Merge was called with Nothing.
        ''' </summary>
        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.TrafficStreamResults
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the same reference as Parent, widened to IModelObject; being Private, it is
        ''' reachable only through the IHierarchyNode interface.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Besides outside callers, the copy constructor of a new instance reads this to share the
        ''' same schema element.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return thisSchema
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' constructor
        '------------------------------------------------------------------------
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults)
            ' Delegates with SetDefaults True, so a plain construction always runs
            ' InitializeFieldValue on every item.
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' parentIn must not be Nothing here, because its Schema is read straight away and a
        ''' Nothing reference would throw NullReferenceException before any item exists.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults, ByVal SetDefaults As Boolean)
            ' Stored first because the schema lookup on the next statement reads it through
            ' _parent.
            _parent = parentIn

            'Set the schema object
            thisSchema = _parent.Schema.Children("QueuesAndBlocking")

            '------------------------------------------------------------------------
            ' Create new DataItem objects
            '------------------------------------------------------------------------
            _InitialQueue = New DataTypes.ScalarNode(Me, "InitialQueue")
            ' Every item gets Me as owner and the same name that WriteText and the loader use as
            ' its element name. Assigning to a WithEvents field also attaches OnChildDataChanged,
            ' so from each assignment on, that item's changes reach this object's listeners.
            _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
            _MaxQueueStorage = New DataTypes.ScalarNode(Me, "MaxQueueStorage")
            ' UtilisedStorage is a DoubleField among ScalarNodes; this class calls Dispose,
            ' CopyFrom, LoadFromXml and ToXmlValue on both kinds in the same way.
            _UtilisedStorage = New DataTypes.DoubleField(Me, "UtilisedStorage")
            _AverageLinkExcessQueue = New DataTypes.ScalarNode(Me, "AverageLinkExcessQueue")
            _AverageLimitExcessQueue = New DataTypes.ScalarNode(Me, "AverageLimitExcessQueue")
            _ExcessQueuePenalty = New DataTypes.DoubleField(Me, "ExcessQueuePenalty")
            _MaxEndOfGreenQueue = New DataTypes.ScalarNode(Me, "MaxEndOfGreenQueue")
            _MaxEndOfRedQueue = New DataTypes.ScalarNode(Me, "MaxEndOfRedQueue")
            _WastedTimeStarvation = New DataTypes.DoubleField(Me, "WastedTimeStarvation")
            _WastedTimeBlockingBack = New DataTypes.DoubleField(Me, "WastedTimeBlockingBack")
            _WastedTimeTotal = New DataTypes.DoubleField(Me, "WastedTimeTotal")
            ' The only BoolDataItem; later code loads it with ReadXml and writes it with WriteXml
            ' instead of LoadFromXml and ToXmlValue.
            _EstimatedBlocking = New DataTypes.BoolDataItem(Me, "EstimatedBlocking")

            ' Passing False leaves every field exactly as constructed, which suits a caller that
            ' fills in the values straight afterwards. Every field must already exist before
            ' InitializeFieldValue runs on it.
            If SetDefaults Then
                '------------------------------------------------------------------------
                ' Set the default values
                '------------------------------------------------------------------------
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue)
                ' Each item gets the same call, in declaration order. This list must stay in step
                ' with the creations above: an item created there but left out here keeps only
                ' what its constructor set.
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxQueueStorage)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLinkExcessQueue)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLimitExcessQueue)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessQueuePenalty)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueue)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueue)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeStarvation)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeBlockingBack)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeTotal)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EstimatedBlocking)
            End If
        End Sub

        '------------------------------------------------------------------------        
        ' copy constructor (item, but no parent)
        '------------------------------------------------------------------------
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamResults, ByVal itemToClone As TrafficStreamQueuesAndBlocking)
            ' This constructor serves Merge. It copies schemas only, never values, and skips
            ' InitializeFieldValue, so the new items hold just what their constructors set until
            ' AddChild fills them. parentIn may be Nothing, because unlike the main constructor
            ' this path never reads the parent. itemToClone must not be Nothing or disposed, since
            ' its fields are read.
            _parent = parentIn

            'Set the schema object
            thisSchema = itemToClone.Schema

            '------------------------------------------------------------------------
            ' Create new DataItem objects
            '------------------------------------------------------------------------
            _InitialQueue = New DataTypes.ScalarNode(Me, itemToClone._InitialQueue.Schema)
            ' Each new item is built from the schema element of the matching item in itemToClone
            ' rather than from a name, so no lookup through any parent's schema takes place here.
            _MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            _MaxQueueStorage = New DataTypes.ScalarNode(Me, itemToClone._MaxQueueStorage.Schema)
            _UtilisedStorage = New DataTypes.DoubleField(Me, itemToClone._UtilisedStorage.Schema)
            _AverageLinkExcessQueue = New DataTypes.ScalarNode(Me, itemToClone._AverageLinkExcessQueue.Schema)
            _AverageLimitExcessQueue = New DataTypes.ScalarNode(Me, itemToClone._AverageLimitExcessQueue.Schema)
            _ExcessQueuePenalty = New DataTypes.DoubleField(Me, itemToClone._ExcessQueuePenalty.Schema)
            _MaxEndOfGreenQueue = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfGreenQueue.Schema)
            _MaxEndOfRedQueue = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfRedQueue.Schema)
            _WastedTimeStarvation = New DataTypes.DoubleField(Me, itemToClone._WastedTimeStarvation.Schema)
            _WastedTimeBlockingBack = New DataTypes.DoubleField(Me, itemToClone._WastedTimeBlockingBack.Schema)
            _WastedTimeTotal = New DataTypes.DoubleField(Me, itemToClone._WastedTimeTotal.Schema)
            ' Like the main constructor, assigning these WithEvents fields attaches
            ' OnChildDataChanged to the new items, not to the items of itemToClone.
            _EstimatedBlocking = New DataTypes.BoolDataItem(Me, itemToClone._EstimatedBlocking.Schema)

        End Sub

        '------------------------------------------------------------------------        
        ' Class level handling for disposing of the class
        '------------------------------------------------------------------------
        Private bIsDisposed As Boolean = False
        ''' <summary>
        ''' True after either Dispose overload has run, even when Dispose(False) released nothing.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return bIsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Overridable so a derived class can release its own state. The flag turns every call
        ''' after the first into a no-op, so calling Dispose twice never disposes an item twice.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If bIsDisposed = False Then
                ' With disposing False the items and the parent are left untouched and only the
                ' flag changes.
                If disposing Then
                    'Dispose the members of the class
                    _InitialQueue.Dispose()
                    ' Setting a WithEvents field to Nothing also detaches OnChildDataChanged from
                    ' that item, so a disposed item can no longer raise this object's event.
                    _InitialQueue = Nothing
                    _MeanMaxQueue.Dispose()
                    _MeanMaxQueue = Nothing
                    _MaxQueueStorage.Dispose()
                    _MaxQueueStorage = Nothing
                    _UtilisedStorage.Dispose()
                    _UtilisedStorage = Nothing
                    _AverageLinkExcessQueue.Dispose()
                    _AverageLinkExcessQueue = Nothing
                    _AverageLimitExcessQueue.Dispose()
                    _AverageLimitExcessQueue = Nothing
                    _ExcessQueuePenalty.Dispose()
                    _ExcessQueuePenalty = Nothing
                    _MaxEndOfGreenQueue.Dispose()
                    _MaxEndOfGreenQueue = Nothing
                    _MaxEndOfRedQueue.Dispose()
                    _MaxEndOfRedQueue = Nothing
                    _WastedTimeStarvation.Dispose()
                    _WastedTimeStarvation = Nothing
                    _WastedTimeBlockingBack.Dispose()
                    _WastedTimeBlockingBack = Nothing
                    _WastedTimeTotal.Dispose()
                    _WastedTimeTotal = Nothing
                    _EstimatedBlocking.Dispose()
                    _EstimatedBlocking = Nothing

                    'Set the parent to nothing
                    _parent = Nothing

                End If

            End If
            ' Outside both If blocks, so the flag ends True whichever path ran.
            bIsDisposed = True
        End Sub
        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            ' After this, every item property returns Nothing. AddChild and the XML loader would
            ' then throw NullReferenceException on the first item they touch, and so would
            ' WriteText once its permission check passes.
            Dispose(True)
            ' Tells the runtime that no finalizer needs to run for this object, because its
            ' cleanup has already been done here.
            GC.SuppressFinalize(Me)
        End Sub

        '------------------------------------------------------------------------        
        ' InitialQueue property
        '------------------------------------------------------------------------
        Private WithEvents _InitialQueue As DataTypes.ScalarNode
        ''' <summary>
        ''' Returns the live item. Any value set through it belongs to this object, and the item's
        ''' DataChangedEvent is forwarded by OnChildDataChanged.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property InitialQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.InitialQueue
            Get
                Return _InitialQueue
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' MeanMaxQueue property
        '------------------------------------------------------------------------
        Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
        ''' <summary>
        ''' Same pattern as InitialQueue: a ScalarNode created in the constructor, returned as is,
        ''' and Nothing after Dispose.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' MaxQueueStorage property
        '------------------------------------------------------------------------
        Private WithEvents _MaxQueueStorage As DataTypes.ScalarNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property MaxQueueStorage() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxQueueStorage
            Get
                Return _MaxQueueStorage
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' UtilisedStorage property
        '------------------------------------------------------------------------
        Private WithEvents _UtilisedStorage As DataTypes.DoubleField
        ''' <summary>
        ''' Declared as DoubleField, unlike the ScalarNode properties around it, so callers of the
        ''' results interface work with a different item type here.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property UtilisedStorage() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.UtilisedStorage
            Get
                Return _UtilisedStorage
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' AverageLinkExcessQueue property
        '------------------------------------------------------------------------
        Private WithEvents _AverageLinkExcessQueue As DataTypes.ScalarNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property AverageLinkExcessQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLinkExcessQueue
            Get
                Return _AverageLinkExcessQueue
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' AverageLimitExcessQueue property
        '------------------------------------------------------------------------
        Private WithEvents _AverageLimitExcessQueue As DataTypes.ScalarNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property AverageLimitExcessQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLimitExcessQueue
            Get
                Return _AverageLimitExcessQueue
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' ExcessQueuePenalty property
        '------------------------------------------------------------------------
        Private WithEvents _ExcessQueuePenalty As DataTypes.DoubleField
        ''' <summary>
        ''' A DoubleField, like UtilisedStorage and the three wasted-time items.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property ExcessQueuePenalty() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.ExcessQueuePenalty
            Get
                Return _ExcessQueuePenalty
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' MaxEndOfGreenQueue property
        '------------------------------------------------------------------------
        Private WithEvents _MaxEndOfGreenQueue As DataTypes.ScalarNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property MaxEndOfGreenQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfGreenQueue
            Get
                Return _MaxEndOfGreenQueue
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' MaxEndOfRedQueue property
        '------------------------------------------------------------------------
        Private WithEvents _MaxEndOfRedQueue As DataTypes.ScalarNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property MaxEndOfRedQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfRedQueue
            Get
                Return _MaxEndOfRedQueue
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' WastedTimeStarvation property
        '------------------------------------------------------------------------
        Private WithEvents _WastedTimeStarvation As DataTypes.DoubleField
        ''' <summary>
        ''' WastedTimeStarvation, WastedTimeBlockingBack and WastedTimeTotal are independent
        ''' DoubleFields that are stored, copied and serialised one by one.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property WastedTimeStarvation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeStarvation
            Get
                Return _WastedTimeStarvation
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' WastedTimeBlockingBack property
        '------------------------------------------------------------------------
        Private WithEvents _WastedTimeBlockingBack As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property WastedTimeBlockingBack() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeBlockingBack
            Get
                Return _WastedTimeBlockingBack
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' WastedTimeTotal property
        '------------------------------------------------------------------------
        Private WithEvents _WastedTimeTotal As DataTypes.DoubleField
        ''' <summary>
        ''' Nothing in this class computes this value from the starvation and blocking-back items.
        ''' It holds only what was initialised, set, loaded or copied.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property WastedTimeTotal() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeTotal
            Get
                Return _WastedTimeTotal
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' EstimatedBlocking property
        '------------------------------------------------------------------------
        Private WithEvents _EstimatedBlocking As DataTypes.BoolDataItem
        ''' <summary>
        ''' The only property typed as BoolDataItem; its XML handling differs from the other twelve
        ''' items.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property EstimatedBlocking() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.EstimatedBlocking
            Get
                Return _EstimatedBlocking
            End Get
        End Property

        '------------------------------------------------------------------------        
        ' Clone the item object in an existing branch
        '------------------------------------------------------------------------
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

            ' CType throws InvalidCastException if parentIn is not a TrafficStreamResults. A
            ' Nothing parentIn converts to Nothing and still yields a clone, whose Parent is then
            ' Nothing.
            Dim vParent As TRANSYTDataModel.TRANSYTData.TrafficStreamResults = CType(parentIn, TRANSYTDataModel.TRANSYTData.TrafficStreamResults)
            ' The copy constructor takes its schemas from Me, so the clone has this object's
            ' layout whatever parent it receives.
            Dim vNewInstance As New TrafficStreamQueuesAndBlocking(vParent, Me)

            'The result is an exact clone
            vNewInstance.AddChild(Me)

            ' The result is a separate object with its own items and event wiring, so the caller
            ' must dispose it on its own; this object is left unchanged.
            Return vNewInstance

        End Function

        '------------------------------------------------------------------------        
        ' Handling for copying from an existing item
        '------------------------------------------------------------------------
        Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            ' itemToCopy must be a TrafficStreamQueuesAndBlocking, or CType throws
            ' InvalidCastException. Values are copied into the existing fields, so this object
            ' keeps its own parent, schemas and event wiring.
            Dim vItemToCopyFrom As TrafficStreamQueuesAndBlocking = CType(itemToCopy, TrafficStreamQueuesAndBlocking)
            ' Each CopyFrom goes from an item to the item of the same kind and name in the source.
            ' A new item needs a line here as well as in both constructors, or Merge will produce
            ' a clone that lacks its value.
            _InitialQueue.CopyFrom(vItemToCopyFrom._InitialQueue)
            _MeanMaxQueue.CopyFrom(vItemToCopyFrom._MeanMaxQueue)
            _MaxQueueStorage.CopyFrom(vItemToCopyFrom._MaxQueueStorage)
            _UtilisedStorage.CopyFrom(vItemToCopyFrom._UtilisedStorage)
            _AverageLinkExcessQueue.CopyFrom(vItemToCopyFrom._AverageLinkExcessQueue)
            _AverageLimitExcessQueue.CopyFrom(vItemToCopyFrom._AverageLimitExcessQueue)
            _ExcessQueuePenalty.CopyFrom(vItemToCopyFrom._ExcessQueuePenalty)
            _MaxEndOfGreenQueue.CopyFrom(vItemToCopyFrom._MaxEndOfGreenQueue)
            _MaxEndOfRedQueue.CopyFrom(vItemToCopyFrom._MaxEndOfRedQueue)
            _WastedTimeStarvation.CopyFrom(vItemToCopyFrom._WastedTimeStarvation)
            _WastedTimeBlockingBack.CopyFrom(vItemToCopyFrom._WastedTimeBlockingBack)
            _WastedTimeTotal.CopyFrom(vItemToCopyFrom._WastedTimeTotal)
            ' The boolean item copies through the same CopyFrom call as the numeric items, unlike
            ' its XML handling.
            _EstimatedBlocking.CopyFrom(vItemToCopyFrom._EstimatedBlocking)

        End Sub

        '------------------------------------------------------------------------
        ' Handling for reading data in from XML
        '------------------------------------------------------------------------
        Public Sub WriteXml(ByVal itemNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            ' Note: XML children are read in the same order as the schema

            ' InitialQueue property
            Dim initialQueueNode As System.Xml.XmlNode = itemNode.SelectSingleNode("InitialQueue")
            ' Although named WriteXml, this method loads values into this object. Each child
            ' element is found by name with SelectSingleNode. A missing element leaves that item's
            ' current value in place, and when a name appears twice the first match is used. For
            ' example, a node whose only child is MeanMaxQueue changes just _MeanMaxQueue.
            ' itemNode itself must not be Nothing.
            If Not initialQueueNode Is Nothing Then _InitialQueue.LoadFromXml(initialQueueNode)

            ' MeanMaxQueue property
            Dim meanMaxQueueNode As System.Xml.XmlNode = itemNode.SelectSingleNode("MeanMaxQueue")
            If Not meanMaxQueueNode Is Nothing Then _MeanMaxQueue.LoadFromXml(meanMaxQueueNode)

            ' MaxQueueStorage property
            Dim maxQueueStorageNode As System.Xml.XmlNode = itemNode.SelectSingleNode("MaxQueueStorage")
            If Not maxQueueStorageNode Is Nothing Then _MaxQueueStorage.LoadFromXml(maxQueueStorageNode)

            ' UtilisedStorage property
            Dim utilisedStorageNode As System.Xml.XmlNode = itemNode.SelectSingleNode("UtilisedStorage")
            If Not utilisedStorageNode Is Nothing Then _UtilisedStorage.LoadFromXml(utilisedStorageNode)

            ' AverageLinkExcessQueue property
            Dim averageLinkExcessQueueNode As System.Xml.XmlNode = itemNode.SelectSingleNode("AverageLinkExcessQueue")
            If Not averageLinkExcessQueueNode Is Nothing Then _AverageLinkExcessQueue.LoadFromXml(averageLinkExcessQueueNode)

            ' AverageLimitExcessQueue property
            Dim averageLimitExcessQueueNode As System.Xml.XmlNode = itemNode.SelectSingleNode("AverageLimitExcessQueue")
            If Not averageLimitExcessQueueNode Is Nothing Then _AverageLimitExcessQueue.LoadFromXml(averageLimitExcessQueueNode)

            ' ExcessQueuePenalty property
            Dim excessQueuePenaltyNode As System.Xml.XmlNode = itemNode.SelectSingleNode("ExcessQueuePenalty")
            If Not excessQueuePenaltyNode Is Nothing Then _ExcessQueuePenalty.LoadFromXml(excessQueuePenaltyNode)

            ' MaxEndOfGreenQueue property
            Dim maxEndOfGreenQueueNode As System.Xml.XmlNode = itemNode.SelectSingleNode("MaxEndOfGreenQueue")
            If Not maxEndOfGreenQueueNode Is Nothing Then _MaxEndOfGreenQueue.LoadFromXml(maxEndOfGreenQueueNode)

            ' MaxEndOfRedQueue property
            Dim maxEndOfRedQueueNode As System.Xml.XmlNode = itemNode.SelectSingleNode("MaxEndOfRedQueue")
            If Not maxEndOfRedQueueNode Is Nothing Then _MaxEndOfRedQueue.LoadFromXml(maxEndOfRedQueueNode)

            ' WastedTimeStarvation property
            Dim wastedTimeStarvationNode As System.Xml.XmlNode = itemNode.SelectSingleNode("WastedTimeStarvation")
            If Not wastedTimeStarvationNode Is Nothing Then _WastedTimeStarvation.LoadFromXml(wastedTimeStarvationNode)

            ' WastedTimeBlockingBack property
            Dim wastedTimeBlockingBackNode As System.Xml.XmlNode = itemNode.SelectSingleNode("WastedTimeBlockingBack")
            If Not wastedTimeBlockingBackNode Is Nothing Then _WastedTimeBlockingBack.LoadFromXml(wastedTimeBlockingBackNode)

            ' WastedTimeTotal property
            Dim wastedTimeTotalNode As System.Xml.XmlNode = itemNode.SelectSingleNode("WastedTimeTotal")
            If Not wastedTimeTotalNode Is Nothing Then _WastedTimeTotal.LoadFromXml(wastedTimeTotalNode)

            ' EstimatedBlocking property
            Dim estimatedBlockingNode As System.Xml.XmlNode = itemNode.SelectSingleNode("EstimatedBlocking")
            ' The boolean item loads through ReadXml rather than LoadFromXml, on the same
            ' skip-if-missing rule.
            If Not estimatedBlockingNode Is Nothing Then _EstimatedBlocking.ReadXml(estimatedBlockingNode)

        End Sub

        '------------------------------------------------------------------------
        ' Handling for writing data in a branch to XML
        '------------------------------------------------------------------------
        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            ' When the check fails, nothing is written, not even the wrapper element. A later load
            ' then finds no children and, as the loader above shows, leaves every item unchanged.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, thisSchema) Then
                ' Only the wrapper tags end with a line break. The thirteen item elements are
                ' written with Write, so they run together on one line between the wrapper tags.
                writer.WriteLine("<QueuesAndBlocking>")

                ' Initial Queue property
                Dim xmlString As String = _InitialQueue.ToXmlValue()
                ' An empty value becomes a self-closing tag. For example, if ToXmlValue returns
                ' "12.5" the output is <InitialQueue>12.5</InitialQueue>, and if it returns "" the
                ' output is <InitialQueue/>. The value text goes out exactly as returned.
                If xmlString = "" Then
                    writer.Write("<InitialQueue/>")
                Else
                    writer.Write("<InitialQueue>" & xmlString & "</InitialQueue>")
                End If

                ' Mean Max Queue property
                xmlString = _MeanMaxQueue.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<MeanMaxQueue/>")
                Else
                    writer.Write("<MeanMaxQueue>" & xmlString & "</MeanMaxQueue>")
                End If

                ' Max Queue Storage property
                xmlString = _MaxQueueStorage.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<MaxQueueStorage/>")
                Else
                    writer.Write("<MaxQueueStorage>" & xmlString & "</MaxQueueStorage>")
                End If

                ' Utilised Storage property
                xmlString = _UtilisedStorage.ToXmlValue()
                ' Same empty-or-value rule applied to a DoubleField; this method treats both item
                ' kinds alike.
                If xmlString = "" Then
                    writer.Write("<UtilisedStorage/>")
                Else
                    writer.Write("<UtilisedStorage>" & xmlString & "</UtilisedStorage>")
                End If

                ' Average Link Excess Queue property
                xmlString = _AverageLinkExcessQueue.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<AverageLinkExcessQueue/>")
                Else
                    writer.Write("<AverageLinkExcessQueue>" & xmlString & "</AverageLinkExcessQueue>")
                End If

                ' Average Limit Excess Queue property
                xmlString = _AverageLimitExcessQueue.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<AverageLimitExcessQueue/>")
                Else
                    writer.Write("<AverageLimitExcessQueue>" & xmlString & "</AverageLimitExcessQueue>")
                End If

                ' Excess Queue Penalty property
                xmlString = _ExcessQueuePenalty.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<ExcessQueuePenalty/>")
                Else
                    writer.Write("<ExcessQueuePenalty>" & xmlString & "</ExcessQueuePenalty>")
                End If

                ' Max End of Green Queue property
                xmlString = _MaxEndOfGreenQueue.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<MaxEndOfGreenQueue/>")
                Else
                    writer.Write("<MaxEndOfGreenQueue>" & xmlString & "</MaxEndOfGreenQueue>")
                End If

                ' Max End of Red Queue property
                xmlString = _MaxEndOfRedQueue.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<MaxEndOfRedQueue/>")
                Else
                    writer.Write("<MaxEndOfRedQueue>" & xmlString & "</MaxEndOfRedQueue>")
                End If


                ' Wasted Time Starvation property
                xmlString = _WastedTimeStarvation.ToXmlValue()
                ' Elements are written in the same order in which the items are declared and
                ' loaded, so the text and the loader stay aligned item for item.
                If xmlString = "" Then
                    writer.Write("<WastedTimeStarvation/>")
                Else
                    writer.Write("<WastedTimeStarvation>" & xmlString & "</WastedTimeStarvation>")
                End If

                ' Wasted Time Blocking Back property
                xmlString = _WastedTimeBlockingBack.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<WastedTimeBlockingBack/>")
                Else
                    writer.Write("<WastedTimeBlockingBack>" & xmlString & "</WastedTimeBlockingBack>")
                End If

                ' Wasted Time Total property
                xmlString = _WastedTimeTotal.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<WastedTimeTotal/>")
                Else
                    writer.Write("<WastedTimeTotal>" & xmlString & "</WastedTimeTotal>")
                End If

                ' Estimated Blocking property
                xmlString = _EstimatedBlocking.WriteXml()
                ' The text comes from the item's WriteXml function rather than ToXmlValue, but the
                ' same empty-or-value rule wraps it.
                If xmlString = "" Then
                    writer.Write("<EstimatedBlocking/>")
                Else
                    writer.Write("<EstimatedBlocking>" & xmlString & "</EstimatedBlocking>")
                End If


                ' Closes the wrapper. The writer is neither flushed nor closed here, so the caller
                ' keeps control of the stream.
                writer.WriteLine("</QueuesAndBlocking>")

            End If

        End Sub

        '------------------------------------------------------------------------
        ' Pass on changes of the data items
        '------------------------------------------------------------------------
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
            ' Sender and args are passed on unchanged. The Handles clause lists all thirteen
            ' items, so a new item must be added to it as well, or its changes will not be
            ' forwarded.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

    End Class

End Namespace
