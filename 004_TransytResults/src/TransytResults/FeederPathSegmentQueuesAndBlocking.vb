' Holds the thirteen queue, storage, wasted-time and blocking result values for one results node,
' each as its own child data node, under the schema element named QueuesAndBlocking in the
' parent's schema. Values come in three ways: the defaulting constructor; WriteXml, which reads
' child elements of an XML node; and AddChild, which copies from another instance. Merge combines
' the cloning constructor with AddChild to make a full copy under a new parent. WriteText emits
' the values as XML text using the same element names WriteXml looks up. Every child's change
' event is passed upward as this object's own DataChangedEvent, and Dispose releases the children
' and the parent link.
Option Strict Off

Namespace TransytResults
	''' <summary>
	''' Exposes each value node through a read-only property. Callers change values through the
	''' returned nodes and never replace them, because the backing fields are assigned only in the
	''' constructors and cleared only in Dispose.
	''' </summary>
	Public Class FeederPathSegmentQueuesAndBlocking
		Implements IDisposable
		Implements Core.IModelObject
		Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking
		
		''' <summary>
		''' Raised only from OnDataChanged. It carries the sender and arguments of whichever child
		''' node changed, so listeners see that child, not this object, as the source.
		''' </summary>
		Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
		
		''' <summary>
		''' ReadOnly, so it is fixed at construction. The defaulting constructors take it from the
		''' parent's schema child QueuesAndBlocking, while the cloning constructor shares the source
		''' object's element.
		''' </summary>
		Private ReadOnly Schema_Renamed As SchemaModel.SchemaElement
		''' <summary>
		''' Owning results node. Each constructor sets it once and Dispose clears it to Nothing,
		''' after which both Parent and the hierarchy Parent return Nothing.
		''' </summary>
		Private m_parent As ResultsNode
		
		Public ReadOnly Property Parent() As ResultsNode
            Get
				Return Me.m_parent
			End Get
		End Property
		
		''' <summary>
		''' Gives the same parent to code that only knows the hierarchy interface. It is private, so
		''' code holding this class directly goes through the typed Parent property instead.
		''' </summary>
		Private ReadOnly Property HierarchyParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
				Return Me.m_parent
			End Get
		End Property
		
		''' <summary>
		''' Also the schema that WriteText passes to the permission check, so a cloned object is
		''' judged by the element it shares with its source.
		''' </summary>
		Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
				Return Schema_Renamed
			End Get
		End Property
		
		''' <summary>
		''' Declared WithEvents, so assigning a node here attaches OnDataChanged to it and assigning
		''' Nothing in Dispose detaches it. The same holds for every child field below.
		''' </summary>
		Private WithEvents _InitialQueue As DataTypes.ScalarNode
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property InitialQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.InitialQueue
            Get
				Return _InitialQueue
			End Get
		End Property
		
		Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MeanMaxQueue
            Get
				Return _MeanMaxQueue
			End Get
		End Property
		
		Private WithEvents _MaxQueueStorage As DataTypes.ScalarNode
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property MaxQueueStorage() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxQueueStorage
            Get
				Return _MaxQueueStorage
			End Get
		End Property
		
		''' <summary>
		''' The first of five DoubleField values; ExcessQueuePenalty and the three wasted-time
		''' fields are the other four. The seven queue-related values are ScalarNode, and
		''' EstimatedBlocking is a BoolDataItem.
		''' </summary>
		Private WithEvents _UtilisedStorage As DataTypes.DoubleField
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property UtilisedStorage() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.UtilisedStorage
            Get
				Return _UtilisedStorage
			End Get
		End Property
		
		Private WithEvents _AverageLinkExcessQueue As DataTypes.ScalarNode
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property AverageLinkExcessQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLinkExcessQueue
            Get
				Return _AverageLinkExcessQueue
			End Get
		End Property
		
		Private WithEvents _AverageLimitExcessQueue As DataTypes.ScalarNode
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property AverageLimitExcessQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLimitExcessQueue
            Get
				Return _AverageLimitExcessQueue
			End Get
		End Property
		
		Private WithEvents _ExcessQueuePenalty As DataTypes.DoubleField
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property ExcessQueuePenalty() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.ExcessQueuePenalty
            Get
				Return _ExcessQueuePenalty
			End Get
		End Property
		
		Private WithEvents _MaxEndOfGreenQueue As DataTypes.ScalarNode
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property MaxEndOfGreenQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfGreenQueue
            Get
				Return _MaxEndOfGreenQueue
			End Get
		End Property
		
		Private WithEvents _MaxEndOfRedQueue As DataTypes.ScalarNode
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property MaxEndOfRedQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfRedQueue
            Get
				Return _MaxEndOfRedQueue
			End Get
		End Property
		
		Private WithEvents _WastedTimeStarvation As DataTypes.DoubleField
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property WastedTimeStarvation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeStarvation
            Get
				Return _WastedTimeStarvation
			End Get
		End Property
		
		Private WithEvents _WastedTimeBlockingBack As DataTypes.DoubleField
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property WastedTimeBlockingBack() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeBlockingBack
            Get
				Return _WastedTimeBlockingBack
			End Get
		End Property
		
		Private WithEvents _WastedTimeTotal As DataTypes.DoubleField
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property WastedTimeTotal() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeTotal
            Get
				Return _WastedTimeTotal
			End Get
		End Property
		
		''' <summary>
		''' The only boolean value. Unlike the other twelve, it is loaded with ReadXml and its text
		''' comes from WriteXml, not from LoadFromXml and ToXmlValue.
		''' </summary>
		Private WithEvents _EstimatedBlocking As DataTypes.BoolDataItem
		
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property EstimatedBlocking() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.EstimatedBlocking
            Get
				Return _EstimatedBlocking
			End Get
		End Property
		
		''' <summary>
		''' Shortcut that always applies default values to every field.
		''' </summary>
		Public Sub New(ByVal parentIn As ResultsNode)
			Me.New(parentIn, True)
		End Sub
		
		''' <summary>
		''' parentIn must not be Nothing, because its Schema is read straight away to find this
		''' object's schema and would throw a NullReferenceException otherwise.
		''' </summary>
		Public Sub New(ByVal parentIn As ResultsNode, ByVal SetDefaults As Boolean)
			MyBase.New()
			
			' Save the parent of this item
			Me.m_parent = parentIn
			
			' Save the schema for this object
			Me.Schema_Renamed = m_parent.Schema.Children("QueuesAndBlocking")
			
			' Create child collections (so we have the right schema)
			Me._InitialQueue = New DataTypes.ScalarNode(Me, "InitialQueue")
			' Each child gets Me as its owner and its name as a string. These strings are the same
			' names WriteXml selects and WriteText writes as element tags, so renaming one here
			' means renaming it in both methods.
			Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
			Me._MaxQueueStorage = New DataTypes.ScalarNode(Me, "MaxQueueStorage")
			Me._UtilisedStorage = New DataTypes.DoubleField(Me, "UtilisedStorage")
			Me._AverageLinkExcessQueue = New DataTypes.ScalarNode(Me, "AverageLinkExcessQueue")
			Me._AverageLimitExcessQueue = New DataTypes.ScalarNode(Me, "AverageLimitExcessQueue")
			Me._ExcessQueuePenalty = New DataTypes.DoubleField(Me, "ExcessQueuePenalty")
			Me._MaxEndOfGreenQueue = New DataTypes.ScalarNode(Me, "MaxEndOfGreenQueue")
			Me._MaxEndOfRedQueue = New DataTypes.ScalarNode(Me, "MaxEndOfRedQueue")
			Me._WastedTimeStarvation = New DataTypes.DoubleField(Me, "WastedTimeStarvation")
			Me._WastedTimeBlockingBack = New DataTypes.DoubleField(Me, "WastedTimeBlockingBack")
			Me._WastedTimeTotal = New DataTypes.DoubleField(Me, "WastedTimeTotal")
			Me._EstimatedBlocking = New DataTypes.BoolDataItem(Me, "EstimatedBlocking")
			
			' With SetDefaults False, InitializeFieldValue is skipped and every child stays as its
			' constructor left it. A caller passing False must then fill the values itself, for
			' example through WriteXml or AddChild.
			If SetDefaults Then
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._InitialQueue)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxQueueStorage)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UtilisedStorage)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AverageLinkExcessQueue)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AverageLimitExcessQueue)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ExcessQueuePenalty)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfGreenQueue)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfRedQueue)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeStarvation)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeBlockingBack)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeTotal)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._EstimatedBlocking)
			End If		
		End Sub
		
		''' <summary>
		''' Builds a copy with the same structure as itemToClone but none of its values. Values
		''' arrive only through a later AddChild, as Merge does. itemToClone must not be Nothing or
		''' disposed, since its schema and each child's schema are read.
		''' </summary>
		Public Sub New(ByVal parentIn As ResultsNode, ByVal itemToClone As FeederPathSegmentQueuesAndBlocking)
			' The schema comes from itemToClone rather than from parentIn, so the copy keeps the
			' source's schema whichever parent it is placed under. parentIn is stored but never
			' read here, so it may be Nothing.
			MyBase.New()
			
			' Save the parent of this item
			Me.m_parent = parentIn
			
			' Save the schema for this object
			Me.Schema_Renamed = itemToClone.Schema
			
			' Create child collections (so we have the right schema) and clone them
			Me._InitialQueue = New DataTypes.ScalarNode(Me, itemToClone._InitialQueue.Schema)
			' Each child reuses the source child's schema element instead of looking it up by
			' name. No values move in this constructor and no defaults are applied.
			Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
			Me._MaxQueueStorage = New DataTypes.ScalarNode(Me, itemToClone._MaxQueueStorage.Schema)
			Me._UtilisedStorage = New DataTypes.DoubleField(Me, itemToClone._UtilisedStorage.Schema)
			Me._AverageLinkExcessQueue = New DataTypes.ScalarNode(Me, itemToClone._AverageLinkExcessQueue.Schema)
			Me._AverageLimitExcessQueue = New DataTypes.ScalarNode(Me, itemToClone._AverageLimitExcessQueue.Schema)
			Me._ExcessQueuePenalty = New DataTypes.DoubleField(Me, itemToClone._ExcessQueuePenalty.Schema)
			Me._MaxEndOfGreenQueue = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfGreenQueue.Schema)
			Me._MaxEndOfRedQueue = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfRedQueue.Schema)
			Me._WastedTimeStarvation = New DataTypes.DoubleField(Me, itemToClone._WastedTimeStarvation.Schema)
			Me._WastedTimeBlockingBack = New DataTypes.DoubleField(Me, itemToClone._WastedTimeBlockingBack.Schema)
			Me._WastedTimeTotal = New DataTypes.DoubleField(Me, itemToClone._WastedTimeTotal.Schema)
			Me._EstimatedBlocking = New DataTypes.BoolDataItem(Me, itemToClone._EstimatedBlocking.Schema)
		End Sub
		
		''' <summary>
		''' Set by every call to Dispose(Boolean), including calls with disposing False.
		''' </summary>
		Private bIsDisposed As Boolean
		
		''' <summary>
		''' Once True, all thirteen value properties and Parent return Nothing, so code that may
		''' hold a disposed instance should check this first.
		''' </summary>
		Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
				Return bIsDisposed
			End Get
		End Property
		
		''' <summary>
		''' Children and the parent link are released only on the first call, and only if disposing
		''' is True. A first call with False sets the flag without touching the children, so a later
		''' call with True no longer disposes them. Setting each WithEvents field to Nothing also
		''' detaches OnDataChanged from that child.
		''' </summary>
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If Me.bIsDisposed = False Then
				' Dispose-time code
				
				If disposing Then
					' The first time Dispose is called
					
					Me._InitialQueue.Dispose()
					Me._InitialQueue = Nothing
                    Me._MeanMaxQueue.Dispose()
                    Me._MeanMaxQueue = Nothing
                    Me._MaxQueueStorage.Dispose()
					Me._MaxQueueStorage = Nothing
					Me._UtilisedStorage.Dispose()
					Me._UtilisedStorage = Nothing
                    Me._AverageLinkExcessQueue.Dispose()
                    Me._AverageLinkExcessQueue = Nothing
                    Me._AverageLimitExcessQueue.Dispose()
                    Me._AverageLimitExcessQueue = Nothing
                    Me._ExcessQueuePenalty.Dispose()
					Me._ExcessQueuePenalty = Nothing
                    Me._MaxEndOfGreenQueue.Dispose()
                    Me._MaxEndOfGreenQueue = Nothing
                    Me._MaxEndOfRedQueue.Dispose()
                    Me._MaxEndOfRedQueue = Nothing
                    Me._WastedTimeStarvation.Dispose()
                    Me._WastedTimeStarvation = Nothing
                    Me._WastedTimeBlockingBack.Dispose()
                    Me._WastedTimeBlockingBack = Nothing
                    Me._WastedTimeTotal.Dispose()
                    Me._WastedTimeTotal = Nothing
                    Me._EstimatedBlocking.Dispose()
					Me._EstimatedBlocking = Nothing
                    
					' Drops the owning node, so Parent and the hierarchy Parent both return
					' Nothing afterwards.
					Me.m_parent = Nothing
				End If
			End If
			' Outside both checks, so it runs on every call, repeated ones included.
			Me.bIsDisposed = True
		End Sub
		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			' Tells the runtime not to run a finalizer for this object, because Dispose(True) has
			' already released the children.
			GC.SuppressFinalize(Me)
		End Sub
		
		''' <summary>
		''' Returns a new instance under parentTRANSYT. The cloning constructor gives it matching
		''' schemas, then AddChild(Me) copies this object's values into it. parentTRANSYT must be a
		''' ResultsNode or Nothing, otherwise CType throws InvalidCastException. Nothing passes the
		''' cast and simply becomes the copy's parent, which the cloning constructor allows.
		''' </summary>
		Public Function Merge(ByVal parentTRANSYT As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
			Dim newQueuesAndBlocking As New FeederPathSegmentQueuesAndBlocking(CType(parentTRANSYT, ResultsNode), Me)
			
			' Here Me is the source: AddChild copies from its argument into the object it is
			' called on, which is the new instance.
			newQueuesAndBlocking.AddChild(Me)
			
			Return newQueuesAndBlocking
		End Function
		
		''' <summary>
		''' The argument must be a FeederPathSegmentQueuesAndBlocking, or CType throws. Nothing, or a disposed
		''' instance whose fields are Nothing, fails with NullReferenceException on the first
		''' CopyFrom. Both objects need all thirteen fields built.
		''' </summary>
		Public Sub AddChild(ByVal QueuesAndBlockingToClone As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' Values are copied from o into Me one field at a time, in declaration order. If one
            ' CopyFrom throws, the fields before it are already overwritten and the later ones
            ' keep their old values.
            Dim o As FeederPathSegmentQueuesAndBlocking = CType(QueuesAndBlockingToClone, FeederPathSegmentQueuesAndBlocking)

            Me._InitialQueue.CopyFrom(o._InitialQueue)
            Me._MeanMaxQueue.CopyFrom(o._MeanMaxQueue)
            Me._MaxQueueStorage.CopyFrom(o._MaxQueueStorage)
            Me._UtilisedStorage.CopyFrom(o._UtilisedStorage)
            Me._AverageLinkExcessQueue.CopyFrom(o._AverageLinkExcessQueue)
            Me._AverageLimitExcessQueue.CopyFrom(o._AverageLimitExcessQueue)
            Me._ExcessQueuePenalty.CopyFrom(o._ExcessQueuePenalty)
            Me._MaxEndOfGreenQueue.CopyFrom(o._MaxEndOfGreenQueue)
            Me._MaxEndOfRedQueue.CopyFrom(o._MaxEndOfRedQueue)
            Me._WastedTimeStarvation.CopyFrom(o._WastedTimeStarvation)
            Me._WastedTimeBlockingBack.CopyFrom(o._WastedTimeBlockingBack)
            Me._WastedTimeTotal.CopyFrom(o._WastedTimeTotal)
            Me._EstimatedBlocking.CopyFrom(o._EstimatedBlocking)
        End Sub
		
		''' <summary>
		''' Reads into this object rather than writing out. For each field it looks for a child
		''' element of xmlIn with the field's name and loads that element into the matching node. A
		''' missing element leaves the field as it was, such as its constructor default, so a
		''' partial node updates only the fields it contains.
		''' </summary>
		Public Sub WriteXml(ByVal xmlIn As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim linkNode As System.Xml.XmlNode

            ' InitialQueue (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("InitialQueue")
            ' SelectSingleNode takes an XPath relative to xmlIn. A plain name matches only direct
            ' child elements with that name, and only the first one if there are several.
            If (linkNode IsNot Nothing) Then
                Me._InitialQueue.LoadFromXml(linkNode)
            End If
            ' MeanMaxQueue (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("MeanMaxQueue")
            If (linkNode IsNot Nothing) Then
                Me._MeanMaxQueue.LoadFromXml(linkNode)
            End If
            ' MaxQueueStorage (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("MaxQueueStorage")
            If (linkNode IsNot Nothing) Then
                Me._MaxQueueStorage.LoadFromXml(linkNode)
            End If
            ' UtilisedStorage (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("UtilisedStorage")
            If (linkNode IsNot Nothing) Then
                Me._UtilisedStorage.LoadFromXml(linkNode)
            End If
            ' AverageLinkExcessQueue (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("AverageLinkExcessQueue")
            If (linkNode IsNot Nothing) Then
                Me._AverageLinkExcessQueue.LoadFromXml(linkNode)
            End If
            ' AverageLimitExcessQueue (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("AverageLimitExcessQueue")
            If (linkNode IsNot Nothing) Then
                Me._AverageLimitExcessQueue.LoadFromXml(linkNode)
            End If
            ' ExcessQueuePenalty (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("ExcessQueuePenalty")
            If (linkNode IsNot Nothing) Then
                Me._ExcessQueuePenalty.LoadFromXml(linkNode)
            End If
            ' MaxEndOfGreenQueue (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("MaxEndOfGreenQueue")
            If (linkNode IsNot Nothing) Then
                Me._MaxEndOfGreenQueue.LoadFromXml(linkNode)
            End If
            ' MaxEndOfRedQueue (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("MaxEndOfRedQueue")
            If (linkNode IsNot Nothing) Then
                Me._MaxEndOfRedQueue.LoadFromXml(linkNode)
            End If
            ' WastedTimeStarvation (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("WastedTimeStarvation")
            If (linkNode IsNot Nothing) Then
                Me._WastedTimeStarvation.LoadFromXml(linkNode)
            End If
            ' WastedTimeBlockingBack (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("WastedTimeBlockingBack")
            If (linkNode IsNot Nothing) Then
                Me._WastedTimeBlockingBack.LoadFromXml(linkNode)
            End If
            ' WastedTimeTotal (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("WastedTimeTotal")
            If (linkNode IsNot Nothing) Then
                Me._WastedTimeTotal.LoadFromXml(linkNode)
            End If
            ' EstimatedBlocking (CHILD Static)
            linkNode = xmlIn.SelectSingleNode("EstimatedBlocking")
            If (linkNode IsNot Nothing) Then
                ' The boolean node is loaded with its own ReadXml method instead of LoadFromXml,
                ' using the same found element.
                Me._EstimatedBlocking.ReadXml(linkNode)
            End If
        End Sub
		
		''' <summary>
		''' If PermittedTrafficChecker rejects Me with this schema, nothing is written at all, not
		''' even an empty wrapper element. Any reader then finds no values and keeps its defaults.
		''' </summary>
		Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            Dim data As String

            If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema_Renamed) Then
                ' WriteLine puts the opening tag on its own line. The thirteen field elements
                ' below use Write, so they run together on one line, and the closing WriteLine
                ' ends that line.
                streamWriterIn.WriteLine("<QueuesAndBlocking>")
                ' InitialQueue (CHILD COLLECTION)
                data = _InitialQueue.ToXmlValue()
                ' Empty value text becomes a self-closing tag. Otherwise the text is wrapped as it
                ' is: value text 12.5 gives <InitialQueue>12.5</InitialQueue>. Every field below
                ' follows the same pattern.
                If (data = "") Then
                    streamWriterIn.Write("<InitialQueue/>")
                Else
                    streamWriterIn.Write("<InitialQueue>" & data & "</InitialQueue>")
                End If
                ' MeanMaxQueue (CHILD COLLECTION)
                data = _MeanMaxQueue.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<MeanMaxQueue/>")
                Else
                    streamWriterIn.Write("<MeanMaxQueue>" & data & "</MeanMaxQueue>")
                End If
                ' MaxQueueStorage (CHILD COLLECTION)
                data = _MaxQueueStorage.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<MaxQueueStorage/>")
                Else
                    streamWriterIn.Write("<MaxQueueStorage>" & data & "</MaxQueueStorage>")
                End If
                ' UtilisedStorage (CHILD COLLECTION)
                data = _UtilisedStorage.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<UtilisedStorage/>")
                Else
                    streamWriterIn.Write("<UtilisedStorage>" & data & "</UtilisedStorage>")
                End If
                ' AverageLinkExcessQueue (CHILD COLLECTION)
                data = _AverageLinkExcessQueue.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<AverageLinkExcessQueue/>")
                Else
                    streamWriterIn.Write("<AverageLinkExcessQueue>" & data & "</AverageLinkExcessQueue>")
                End If
                ' AverageLimitExcessQueue (CHILD COLLECTION)
                data = _AverageLimitExcessQueue.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<AverageLimitExcessQueue/>")
                Else
                    streamWriterIn.Write("<AverageLimitExcessQueue>" & data & "</AverageLimitExcessQueue>")
                End If
                ' ExcessQueuePenalty (CHILD COLLECTION)
                data = _ExcessQueuePenalty.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<ExcessQueuePenalty/>")
                Else
                    streamWriterIn.Write("<ExcessQueuePenalty>" & data & "</ExcessQueuePenalty>")
                End If
                ' MaxEndOfGreenQueue (CHILD COLLECTION)
                data = _MaxEndOfGreenQueue.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<MaxEndOfGreenQueue/>")
                Else
                    streamWriterIn.Write("<MaxEndOfGreenQueue>" & data & "</MaxEndOfGreenQueue>")
                End If
                ' MaxEndOfRedQueue (CHILD COLLECTION)
                data = _MaxEndOfRedQueue.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<MaxEndOfRedQueue/>")
                Else
                    streamWriterIn.Write("<MaxEndOfRedQueue>" & data & "</MaxEndOfRedQueue>")
                End If
                ' WastedTimeStarvation (CHILD COLLECTION)
                data = _WastedTimeStarvation.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<WastedTimeStarvation/>")
                Else
                    streamWriterIn.Write("<WastedTimeStarvation>" & data & "</WastedTimeStarvation>")
                End If
                ' WastedTimeBlockingBack (CHILD COLLECTION)
                data = _WastedTimeBlockingBack.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<WastedTimeBlockingBack/>")
                Else
                    streamWriterIn.Write("<WastedTimeBlockingBack>" & data & "</WastedTimeBlockingBack>")
                End If
                ' WastedTimeTotal (CHILD COLLECTION)
                data = _WastedTimeTotal.ToXmlValue()
                If (data = "") Then
                    streamWriterIn.Write("<WastedTimeTotal/>")
                Else
                    streamWriterIn.Write("<WastedTimeTotal>" & data & "</WastedTimeTotal>")
                End If
                ' EstimatedBlocking (CHILD COLLECTION)
                data = _EstimatedBlocking.WriteXml()
                If (data = "") Then
                    streamWriterIn.Write("<EstimatedBlocking/>")
                Else
                    streamWriterIn.Write("<EstimatedBlocking>" & data & "</EstimatedBlocking>")
                End If
                streamWriterIn.WriteLine("</QueuesAndBlocking>")
            End If
        End Sub
		
		''' <summary>
		''' A single handler for all thirteen child nodes. It passes on the child's own sender and
		''' arguments unchanged, so a listener on this object hears about any value change below it.
		''' After Dispose clears the fields, no child events reach this handler.
		''' </summary>
		Private Sub OnDataChanged(ByVal interfaceIn As Core.IHierarchyNode, ByVal ChangedItemEventArgsIn As Core.IDataChangeArgs) _
			Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _
				_UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _
				_ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _
				_WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _
				_EstimatedBlocking.DataChangedEvent
			RaiseEvent DataChangedEvent(interfaceIn, ChangedItemEventArgsIn)
		End Sub
		
	End Class
End Namespace
