' Stores a set of queue, storage, wasted-time and blocking result values as child data fields, and
' moves them between the in-memory model, XML input and text output. The constructors build the
' fields either from the QueuesAndBlocking child of the parent's schema, optionally with default
' values, or from the field schemas of another instance. Merge pairs the cloning constructor with
' AddChild to make a full copy. WriteXml reads child elements into the fields, WriteText writes
' the same element names back out, and OnDataChanged relays each field's change event to this
' object's own listeners. After Dispose the field properties return Nothing, so the other methods
' cannot be used.
Imports System.IO
Imports System.Xml

Namespace TransytResults
    ''' <summary>
    ''' Holds the queue and blocking results for one PathSegmentResults. Thirteen fields are each kept
    ''' in step across construction, defaults, disposal, copying, XML loading, text writing and
    ''' change forwarding, so adding or removing a field means editing each of those places.
    ''' </summary>
    Public Class QueuesAndBlockingData
        Implements IDisposable
        Implements Core.IModelObject
        Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking

        ''' <summary>
        ''' Raised with the original field and its change arguments whenever any of the child fields
        ''' raises its own DataChangedEvent; see OnDataChanged.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set only by the constructors and cleared to Nothing by Dispose; the first constructor
        ''' reads Parent.Schema straight away, so it cannot be Nothing there.
        ''' </summary>
        Public ReadOnly Property Parent As PathSegmentResults
        ''' <summary>
        ''' Exposes the same parent through the IHierarchyNode contract, typed as Core.IModelObject,
        ''' so generic tree code can walk upward without knowing the concrete PathSegmentResults
        ''' type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Parent
            End Get
        End Property

        ''' <summary>
        ''' Fixed at construction: it is either the QueuesAndBlocking child of the parent's schema
        ''' or the schema of the object being cloned. WriteText passes it to the permission check.
        ''' </summary>
        Private ReadOnly _Schema As SchemaModel.SchemaElement

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so the Handles clause on OnDataChanged attaches to whatever instance
        ''' the field holds; assigning a new instance re-attaches, and assigning Nothing in Dispose
        ''' detaches.
        ''' </summary>
        Private WithEvents _InitialQueue As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property InitialQueue As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.InitialQueue
            Get
                Return _InitialQueue
            End Get
        End Property

        Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property

        Private WithEvents _MaxQueueStorage As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MaxQueueStorage As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxQueueStorage
            Get
                Return _MaxQueueStorage
            End Get
        End Property

        ''' <summary>
        ''' This field and the penalty and wasted-time values are DoubleField, while the queue
        ''' values are ScalarNode; both kinds are read with LoadFromXml and written with ToXmlValue.
        ''' </summary>
        Private WithEvents _UtilisedStorage As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UtilisedStorage As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.UtilisedStorage
            Get
                Return _UtilisedStorage
            End Get
        End Property

        Private WithEvents _AverageLinkExcessQueue As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AverageLinkExcessQueue As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLinkExcessQueue
            Get
                Return _AverageLinkExcessQueue
            End Get
        End Property

        Private WithEvents _AverageLimitExcessQueue As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AverageLimitExcessQueue As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLimitExcessQueue
            Get
                Return _AverageLimitExcessQueue
            End Get
        End Property

        Private WithEvents _ExcessQueuePenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ExcessQueuePenalty As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.ExcessQueuePenalty
            Get
                Return _ExcessQueuePenalty
            End Get
        End Property

        Private WithEvents _MaxEndOfGreenQueue As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfGreenQueue As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfGreenQueue
            Get
                Return _MaxEndOfGreenQueue
            End Get
        End Property

        Private WithEvents _MaxEndOfRedQueue As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfRedQueue As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfRedQueue
            Get
                Return _MaxEndOfRedQueue
            End Get
        End Property

        Private WithEvents _WastedTimeStarvation As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WastedTimeStarvation As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeStarvation
            Get
                Return _WastedTimeStarvation
            End Get
        End Property

        Private WithEvents _WastedTimeBlockingBack As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WastedTimeBlockingBack As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeBlockingBack
            Get
                Return _WastedTimeBlockingBack
            End Get
        End Property

        Private WithEvents _WastedTimeTotal As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WastedTimeTotal As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeTotal
            Get
                Return _WastedTimeTotal
            End Get
        End Property

        ''' <summary>
        ''' The only BoolDataItem field; it is read with ReadXml and written with WriteXml instead
        ''' of the LoadFromXml and ToXmlValue pair that the other twelve fields use.
        ''' </summary>
        Private WithEvents _EstimatedBlocking As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property EstimatedBlocking As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.EstimatedBlocking
            Get
                Return _EstimatedBlocking
            End Get
        End Property

        ''' <summary>
        ''' Convenience overload that always applies default values by passing SetDefaults as True.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Passing SetDefaults as False leaves every field exactly as its own constructor left it,
        ''' without running InitializeFieldValue.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentResults, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' parentIn must not be Nothing, and its schema must have a child called
            ' QueuesAndBlocking; a null parent throws NullReferenceException here, before any
            ' field exists.
            _Schema = Parent.Schema.Children("QueuesAndBlocking")

            ' Each field gets this object as owner and its element name. WriteXml uses the same
            ' thirteen names for lookup and WriteText uses them for tags, so a rename must be made
            ' in all three places.
            _InitialQueue = New DataTypes.ScalarNode(Me, "InitialQueue")
            _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
            _MaxQueueStorage = New DataTypes.ScalarNode(Me, "MaxQueueStorage")
            _UtilisedStorage = New DataTypes.DoubleField(Me, "UtilisedStorage")
            _AverageLinkExcessQueue = New DataTypes.ScalarNode(Me, "AverageLinkExcessQueue")
            _AverageLimitExcessQueue = New DataTypes.ScalarNode(Me, "AverageLimitExcessQueue")
            _ExcessQueuePenalty = New DataTypes.DoubleField(Me, "ExcessQueuePenalty")
            _MaxEndOfGreenQueue = New DataTypes.ScalarNode(Me, "MaxEndOfGreenQueue")
            _MaxEndOfRedQueue = New DataTypes.ScalarNode(Me, "MaxEndOfRedQueue")
            _WastedTimeStarvation = New DataTypes.DoubleField(Me, "WastedTimeStarvation")
            _WastedTimeBlockingBack = New DataTypes.DoubleField(Me, "WastedTimeBlockingBack")
            _WastedTimeTotal = New DataTypes.DoubleField(Me, "WastedTimeTotal")
            _EstimatedBlocking = New DataTypes.BoolDataItem(Me, "EstimatedBlocking")

            ' Defaults go in only after all thirteen fields exist, so the initializer never meets
            ' a field that is still Nothing.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue)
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

        ''' <summary>
        ''' Reuses the schema objects of itemToClone instead of looking them up again through
        ''' parentIn. It neither copies values nor sets defaults; Merge fills in the values
        ''' afterwards through AddChild.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentResults, itemToClone As QueuesAndBlockingData)
            _Parent = parentIn
            _Schema = itemToClone.Schema

            ' itemToClone must not be disposed: after Dispose its properties return Nothing, so
            ' reading .Schema here would throw NullReferenceException.
            _InitialQueue = New DataTypes.ScalarNode(Me, itemToClone.InitialQueue.Schema)
            _MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone.MeanMaxQueue.Schema)
            _MaxQueueStorage = New DataTypes.ScalarNode(Me, itemToClone.MaxQueueStorage.Schema)
            _UtilisedStorage = New DataTypes.DoubleField(Me, itemToClone.UtilisedStorage.Schema)
            _AverageLinkExcessQueue = New DataTypes.ScalarNode(Me, itemToClone.AverageLinkExcessQueue.Schema)
            _AverageLimitExcessQueue = New DataTypes.ScalarNode(Me, itemToClone.AverageLimitExcessQueue.Schema)
            _ExcessQueuePenalty = New DataTypes.DoubleField(Me, itemToClone.ExcessQueuePenalty.Schema)
            _MaxEndOfGreenQueue = New DataTypes.ScalarNode(Me, itemToClone.MaxEndOfGreenQueue.Schema)
            _MaxEndOfRedQueue = New DataTypes.ScalarNode(Me, itemToClone.MaxEndOfRedQueue.Schema)
            _WastedTimeStarvation = New DataTypes.DoubleField(Me, itemToClone.WastedTimeStarvation.Schema)
            _WastedTimeBlockingBack = New DataTypes.DoubleField(Me, itemToClone.WastedTimeBlockingBack.Schema)
            _WastedTimeTotal = New DataTypes.DoubleField(Me, itemToClone.WastedTimeTotal.Schema)
            _EstimatedBlocking = New DataTypes.BoolDataItem(Me, itemToClone.EstimatedBlocking.Schema)
        End Sub

#Region "IDisposable Support"
        ''' <summary>
        ''' Becomes True on the first Dispose call and stays True; Dispose checks it so that a
        ''' second call does nothing.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        ''' <summary>
        ''' With disposeManagedResources False the object is only marked disposed and the fields
        ''' stay in place. With True, each field is disposed through its property and then its
        ''' backing field is cleared, which also unhooks OnDataChanged.
        ''' </summary>
        Protected Overridable Sub Dispose(disposeManagedResources As Boolean)
            If Not IsDisposed Then
                If disposeManagedResources Then
                    ' Dispose goes through the property before the field is cleared, because once
                    ' the field is Nothing the property returns Nothing too.
                    InitialQueue.Dispose()
                    _InitialQueue = Nothing

                    MeanMaxQueue.Dispose()
                    _MeanMaxQueue = Nothing

                    MaxQueueStorage.Dispose()
                    _MaxQueueStorage = Nothing

                    UtilisedStorage.Dispose()
                    _UtilisedStorage = Nothing

                    AverageLinkExcessQueue.Dispose()
                    _AverageLinkExcessQueue = Nothing

                    AverageLimitExcessQueue.Dispose()
                    _AverageLimitExcessQueue = Nothing

                    ExcessQueuePenalty.Dispose()
                    _ExcessQueuePenalty = Nothing

                    MaxEndOfGreenQueue.Dispose()
                    _MaxEndOfGreenQueue = Nothing

                    MaxEndOfRedQueue.Dispose()
                    _MaxEndOfRedQueue = Nothing

                    WastedTimeStarvation.Dispose()
                    _WastedTimeStarvation = Nothing

                    WastedTimeBlockingBack.Dispose()
                    _WastedTimeBlockingBack = Nothing

                    WastedTimeTotal.Dispose()
                    _WastedTimeTotal = Nothing

                    EstimatedBlocking.Dispose()
                    _EstimatedBlocking = Nothing

                    ' Parent reads Nothing from here on, so code that walks upward from a disposed
                    ' object must check for Nothing.
                    _Parent = Nothing

                End If
            End If
            ' This is set outside both If blocks, so even Dispose(False) marks the object
            ' disposed, and a later Dispose(True) will then skip releasing the fields.
            _IsDisposed = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposeManagedResources As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Merge"
        ''' <summary>
        ''' Builds a copy under a new parent. The clone constructor only creates empty fields that
        ''' share this object's schemas, and AddChild then copies every value across. NewParent must
        ''' be a PathSegmentResults, or the cast throws an InvalidCastException.
        ''' </summary>
        Public Function Merge(NewParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim tParent = CType(NewParent, PathSegmentResults)
            Dim newClone As New QueuesAndBlockingData(tParent, Me)
            newClone.AddChild(Me)
            Return newClone
        End Function

        ''' <summary>
        ''' Copies every value from sourceItem into this object's fields, which must already exist.
        ''' Values are replaced, not added to. Because the fields are WithEvents, OnDataChanged
        ''' forwards any change event they raise during the copy.
        ''' </summary>
        Public Sub AddChild(sourceItem As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' sourceItem must be a QueuesAndBlockingData: any other IHierarchyNode throws
            ' InvalidCastException before any value is copied, and a Nothing source fails at the
            ' first CopyFrom.
            Dim tSourceItem = CType(sourceItem, QueuesAndBlockingData)

            InitialQueue.CopyFrom(tSourceItem.InitialQueue)
            MeanMaxQueue.CopyFrom(tSourceItem.MeanMaxQueue)
            MaxQueueStorage.CopyFrom(tSourceItem.MaxQueueStorage)
            UtilisedStorage.CopyFrom(tSourceItem.UtilisedStorage)
            AverageLinkExcessQueue.CopyFrom(tSourceItem.AverageLinkExcessQueue)
            AverageLimitExcessQueue.CopyFrom(tSourceItem.AverageLimitExcessQueue)
            ExcessQueuePenalty.CopyFrom(tSourceItem.ExcessQueuePenalty)
            MaxEndOfGreenQueue.CopyFrom(tSourceItem.MaxEndOfGreenQueue)
            MaxEndOfRedQueue.CopyFrom(tSourceItem.MaxEndOfRedQueue)
            WastedTimeStarvation.CopyFrom(tSourceItem.WastedTimeStarvation)
            WastedTimeBlockingBack.CopyFrom(tSourceItem.WastedTimeBlockingBack)
            WastedTimeTotal.CopyFrom(tSourceItem.WastedTimeTotal)
            EstimatedBlocking.CopyFrom(tSourceItem.EstimatedBlocking)
        End Sub
#End Region

#Region "WriteXml"
        ''' <summary>
        ''' Despite its name, this method reads. It fills the fields from the children of xmlNode,
        ''' which must be the element that holds the field elements directly, as WriteText writes
        ''' them under QueuesAndBlocking. An absent child leaves that field's current value, default
        ''' or previously loaded, unchanged.
        ''' </summary>
        Public Sub WriteXml(xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
            Dim xmlSubNode As XmlNode
            ' A bare name in SelectSingleNode is a relative XPath step, so only direct children
            ' match. Names are case-sensitive, and when elements are duplicated only the first one
            ' is read.
            xmlSubNode = xmlNode.SelectSingleNode("InitialQueue")
            If Not xmlSubNode Is Nothing Then
                InitialQueue.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("MeanMaxQueue")
            If Not xmlSubNode Is Nothing Then
                MeanMaxQueue.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("MaxQueueStorage")
            If Not xmlSubNode Is Nothing Then
                MaxQueueStorage.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("UtilisedStorage")
            If Not xmlSubNode Is Nothing Then
                UtilisedStorage.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("AverageLinkExcessQueue")
            If Not xmlSubNode Is Nothing Then
                AverageLinkExcessQueue.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("AverageLimitExcessQueue")
            If Not xmlSubNode Is Nothing Then
                AverageLimitExcessQueue.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("ExcessQueuePenalty")
            If Not xmlSubNode Is Nothing Then
                ExcessQueuePenalty.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("MaxEndOfGreenQueue")
            If Not xmlSubNode Is Nothing Then
                MaxEndOfGreenQueue.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("MaxEndOfRedQueue")
            If Not xmlSubNode Is Nothing Then
                MaxEndOfRedQueue.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("WastedTimeStarvation")
            If Not xmlSubNode Is Nothing Then
                WastedTimeStarvation.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("WastedTimeBlockingBack")
            If Not xmlSubNode Is Nothing Then
                WastedTimeBlockingBack.LoadFromXml(xmlSubNode)
            End If


            xmlSubNode = xmlNode.SelectSingleNode("WastedTimeTotal")
            If Not xmlSubNode Is Nothing Then
                WastedTimeTotal.LoadFromXml(xmlSubNode)
            End If

            xmlSubNode = xmlNode.SelectSingleNode("EstimatedBlocking")
            If Not xmlSubNode Is Nothing Then
                ' EstimatedBlocking uses ReadXml, which pairs with the WriteXml call that produces
                ' its text in WriteText.
                EstimatedBlocking.ReadXml(xmlSubNode)
            End If
        End Sub
#End Region

#Region "WriteText"
        ''' <summary>
        ''' Writes the result as XML-shaped text: the opening tag on its own line, then all thirteen
        ''' child elements and the closing tag together on the following line.
        ''' </summary>
        Public Sub WriteText(streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
            ' When the schema is not permitted for this object, nothing is written at all, not
            ' even an empty QueuesAndBlocking element, so a later read finds none of the fields
            ' and leaves them unchanged.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then
                Exit Sub
            End If

            streamWriter.WriteLine("<QueuesAndBlocking>")

            ' The value text is placed between the tags exactly as returned, with no escaping
            ' added here; a value of 2.5, for example, gives <InitialQueue>2.5</InitialQueue>.
            Dim xmlString As String = InitialQueue.ToXmlValue()
            ' In Visual Basic a Nothing string also compares equal to "", so both an empty and a
            ' missing value produce a self-closing tag such as <InitialQueue/>.
            If xmlString = "" Then
                streamWriter.Write("<InitialQueue/>")
            Else
                streamWriter.Write("<InitialQueue>" + xmlString + "</InitialQueue>")
            End If

            xmlString = MeanMaxQueue.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" + xmlString + "</MeanMaxQueue>")
            End If

            xmlString = MaxQueueStorage.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<MaxQueueStorage/>")
            Else
                streamWriter.Write("<MaxQueueStorage>" + xmlString + "</MaxQueueStorage>")
            End If

            xmlString = UtilisedStorage.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<UtilisedStorage/>")
            Else
                streamWriter.Write("<UtilisedStorage>" + xmlString + "</UtilisedStorage>")
            End If

            xmlString = AverageLinkExcessQueue.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<AverageLinkExcessQueue/>")
            Else
                streamWriter.Write("<AverageLinkExcessQueue>" + xmlString + "</AverageLinkExcessQueue>")
            End If

            xmlString = AverageLimitExcessQueue.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<AverageLimitExcessQueue/>")
            Else
                streamWriter.Write("<AverageLimitExcessQueue>" + xmlString + "</AverageLimitExcessQueue>")
            End If

            xmlString = ExcessQueuePenalty.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<ExcessQueuePenalty/>")
            Else
                streamWriter.Write("<ExcessQueuePenalty>" + xmlString + "</ExcessQueuePenalty>")
            End If

            xmlString = MaxEndOfGreenQueue.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<MaxEndOfGreenQueue/>")
            Else
                streamWriter.Write("<MaxEndOfGreenQueue>" + xmlString + "</MaxEndOfGreenQueue>")
            End If

            xmlString = MaxEndOfRedQueue.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<MaxEndOfRedQueue/>")
            Else
                streamWriter.Write("<MaxEndOfRedQueue>" + xmlString + "</MaxEndOfRedQueue>")
            End If

            xmlString = WastedTimeStarvation.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<WastedTimeStarvation/>")
            Else
                streamWriter.Write("<WastedTimeStarvation>" + xmlString + "</WastedTimeStarvation>")
            End If

            xmlString = WastedTimeBlockingBack.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<WastedTimeBlockingBack/>")
            Else
                streamWriter.Write("<WastedTimeBlockingBack>" + xmlString + "</WastedTimeBlockingBack>")
            End If

            xmlString = WastedTimeTotal.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<WastedTimeTotal/>")
            Else
                streamWriter.Write("<WastedTimeTotal>" + xmlString + "</WastedTimeTotal>")
            End If

            ' The Boolean text comes from WriteXml rather than ToXmlValue, but follows the same
            ' rule that an empty result becomes a self-closing tag.
            xmlString = EstimatedBlocking.WriteXml()
            If xmlString = "" Then
                streamWriter.Write("<EstimatedBlocking/>")
            Else
                streamWriter.Write("<EstimatedBlocking>" + xmlString + "</EstimatedBlocking>")
            End If

            ' WriteLine ends the single line that the preceding Write calls built up, so the
            ' output finishes with a newline after the closing tag.
            streamWriter.WriteLine("</QueuesAndBlocking>")

        End Sub
#End Region

        ''' <summary>
        ''' One handler serves all thirteen fields through its Handles clause. A field added to the
        ''' class must also be listed here, or its changes will not reach this object's listeners.
        ''' </summary>
        Private Sub OnDataChanged(objectChanged As Core.IHierarchyNode, data As Core.IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
            ' Passes on the field that changed, not Me, together with the original arguments, so
            ' listeners can tell which value moved.
            RaiseEvent DataChangedEvent(objectChanged, data)
        End Sub

    End Class
End Namespace
