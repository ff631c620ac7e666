' Models a flow matrix inside an assignment result: AssignmentFlowMatrix owns a list of
' FlowElement items, and each FlowElement holds a from-location, a to-location and a
' time-segmented collection of AssignmentFlowResult. Both classes follow the same pattern. A
' constructor takes the parent and looks up its own schema by child name. A clone constructor
' copies only schemas, and Merge builds that clone and then calls AddChild to copy the content.
' WriteXml rebuilds children from XML nodes, and WriteText emits tagged text only when
' PermittedTrafficChecker allows the schema. DataChangedEvent from any location field or result is
' relayed up through FlowElement to the matrix, and Dispose works downward, disposing children
' before dropping the parent reference.
Option Strict On
Option Explicit On


Imports System.Xml
Imports System.IO

Namespace TransytResults

''' <summary>
''' The FlowMatrix node under an AssignmentMatrix, holding one FlowElement per from/to location pair
''' read from or copied into it.
''' </summary>
Public Class AssignmentFlowMatrix
    Implements IDisposable, Core.IModelObject, IFlowMatrix

#Region " DataChanged event "

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

#End Region

    ''' <summary>
    ''' Back-reference to the owning matrix, exposed both as the typed Parent and through
    ''' IHierarchyNode.Parent; Dispose sets it to Nothing.
    ''' </summary>
    Private parentMatrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix

    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.AssignmentMatrix
        Get
            Return parentMatrix
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentMatrix
        End Get
    End Property

    Private ReadOnly schemaElement As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaElement
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so OnChildDataChanged can relay changes raised by the collection.
    ''' </summary>
    Private WithEvents _Flowelements As Core.CollectionNode(Of FlowElement)
    ''' <summary>
    ''' Gives IFlowMatrix callers a read-only enumerable of IFlowElement over the same collection
    ''' that Flowelements exposes as a typed list.
    ''' </summary>
    Private ReadOnly Property IFlowMatrix_Flowelement As Core.ISchemaEnumerable(Of IFlowElement) Implements IFlowMatrix.Flowelement
        Get
            Return _Flowelements
        End Get
    End Property
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Flowelements As Core.ISchemaList(Of FlowElement)
        Get
            Return _Flowelements
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrix)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The schema is found by the child name "FlowMatrix" under the parent's schema, so parentIn
    ''' must already carry a schema with that child; the element collection starts empty.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrix, ByVal SetDefaults As Boolean)

        '  Set reference back to parent
        parentMatrix = parentIn

        ' Get schema
        schemaElement = parentMatrix.Schema.Children("FlowMatrix")

        _Flowelements = New Core.CollectionNode(Of FlowElement)(Me, "Flowelement")
    End Sub

    ''' <summary>
    ''' Copies only the schema of the source, leaving the element collection empty; AddChild, called
    ''' from Merge, fills it.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrix, ByVal itemToClone As AssignmentFlowMatrix)

        '  Set reference back to parent
        parentMatrix = parentIn

        schemaElement = itemToClone.Schema

        ' Reuses the source collection's schema object instead of looking it up by name again.
        _Flowelements = New Core.CollectionNode(Of FlowElement)(Me, itemToClone._Flowelements.Schema)
    End Sub

#Region " Disposing "

    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Runs its body at most once, because disposedValue is checked first; with disposing False
    ''' nothing is released, but the object is still marked disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then

                ' Each element is disposed before the collection is cleared, so every child
                ' releases its own locations and results before the matrix lets go of it.
                For Each element As FlowElement In _Flowelements
                    element.Dispose()
                Next
                _Flowelements.Clear()
                _Flowelements = Nothing

                parentMatrix = Nothing

            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Cloning "

    ''' <summary>
    ''' Builds an independent copy under a new parent. For example, a matrix with two elements
    ''' yields a new matrix whose collection holds two newly merged FlowElement objects parented to
    ''' the copy. parentIn must be an AssignmentMatrix, or CType throws.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim newParent As TRANSYTDataModel.TRANSYTData.AssignmentMatrix = CType(parentIn, TRANSYTDataModel.TRANSYTData.AssignmentMatrix)
        Dim returnObject As AssignmentFlowMatrix = New AssignmentFlowMatrix(newParent, Me)
        returnObject.AddChild(Me)
        Return returnObject
    End Function

    ''' <summary>
    ''' Replaces this matrix's elements with merged copies of the elements in dataClass, which must
    ''' be an AssignmentFlowMatrix.
    ''' </summary>
    Public Sub AddChild(ByVal dataClass As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim FlowMatrixIn As AssignmentFlowMatrix = CType(dataClass, AssignmentFlowMatrix)

        ' Clearing first makes AddChild a replacement rather than an append, so repeated calls do
        ' not duplicate elements.
        _Flowelements.Clear()
        For Each element As FlowElement In FlowMatrixIn._Flowelements
            ' Merging each element with Me as the parent makes every copy point back to this
            ' matrix instead of the source matrix.
            _Flowelements.Add(CType(element.Merge(Me), FlowElement))
        Next

    End Sub

#End Region

#Region " Loading "

    ''' <summary>
    ''' Loads from XML, despite its name: existing elements are cleared, then one FlowElement is
    ''' built per "Flowelement" child node. The False flag stops the default flow result from being
    ''' added before the loaded ones.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        _Flowelements.Clear()
        Dim childNode As XmlNode
        For Each childNode In node.SelectNodes("Flowelement")
            Dim newFlowelement As FlowElement = New FlowElement(Me, False)
            newFlowelement.WriteXml(childNode)
            _Flowelements.Add(newFlowelement)

        Next
    End Sub

#End Region

#Region " Saving "

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the schema is not permitted, nothing is written, not even the enclosing FlowMatrix
        ' tags.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
            writer.WriteLine("<FlowMatrix>")
            For Each element As FlowElement In _Flowelements
                element.WriteText(writer)
            Next
            writer.WriteLine("</FlowMatrix>")
        End If
    End Sub

#End Region
#Region "Preserve data changed event from parents"

    ''' <summary>
    ''' Re-raises element and collection changes as this matrix's own event, so listeners on the
    ''' matrix see edits made anywhere below it.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _Flowelements.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

#End Region

End Class

''' <summary>
''' One origin–destination entry of the matrix, with its flows and results split by time segment.
''' </summary>
Public Class FlowElement
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, IFlowElement

#Region " DataChanged event "

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

#End Region

    Private parentFlowMatrix As AssignmentFlowMatrix

    Public ReadOnly Property Parent As AssignmentFlowMatrix
        Get
            Return parentFlowMatrix
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentFlowMatrix
        End Get
    End Property

    Private ReadOnly schemaElement As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaElement
        End Get
    End Property

    ''' <summary>
    ''' Membership flag required by IMembershipItem; this class only stores it, and nothing here
    ''' sets it.
    ''' </summary>
    Private isInCollectionValue As Boolean = False
    Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
        Get
            Return isInCollectionValue
        End Get
        Set(ByVal value As Boolean)
            isInCollectionValue = value
        End Set
    End Property

    ''' <summary>
    ''' Both location fields are WithEvents, so their value changes reach OnChildDataChanged.
    ''' </summary>
    Private WithEvents _FromLocation As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FromLocation As Framework.DataModel.Types.MetaString Implements IFlowElement.FromLocation
        Get
            Return _FromLocation
        End Get
    End Property
    Private WithEvents _ToLocation As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ToLocation As Framework.DataModel.Types.MetaString Implements IFlowElement.ToLocation
        Get
            Return _ToLocation
        End Get
    End Property


    ''' <summary>
    ''' Time-segmented results; WithEvents lets changes to the collection be relayed upward.
    ''' </summary>
    Private WithEvents _FlowsAndResultss As Core.TimeSegmentCollection(Of AssignmentFlowResult)

    Private ReadOnly Property IFlowElement_FlowsAndResults As Core.ISchemaEnumerable(Of IFlowMatrixFlowAndResult) Implements IFlowElement.FlowsAndResults
        Get
            Return _FlowsAndResultss
        End Get
    End Property
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property FlowsAndResultss As Core.ITimeSegmentList(Of AssignmentFlowResult)
        Get
            Return _FlowsAndResultss
        End Get
    End Property

    Public Sub New(ByVal parentIn As AssignmentFlowMatrix)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As AssignmentFlowMatrix, ByVal SetDefaults As Boolean)


        ' Must be assigned before the schema lookup below, which reads the parent's schema.
        parentFlowMatrix = parentIn

        ' Get schema
        schemaElement = parentFlowMatrix.Schema.Children("Flowelement")

        ' Create objects for string type
        _FromLocation = New Framework.DataModel.Types.MetaString(Me, "FromLocation")
        _ToLocation = New Framework.DataModel.Types.MetaString(Me, "ToLocation")

        ' The collection starts empty; only the defaults branch adds a first result.
        _FlowsAndResultss = New Core.TimeSegmentCollection(Of AssignmentFlowResult)(Me, "FlowsAndResults")


        ' With defaults, the element gets one default AssignmentFlowResult, and both locations get
        ' their initial field values. Without defaults, such as when loading from XML, both stay
        ' unset and the result list stays empty.
        If SetDefaults Then

            _FlowsAndResultss.Add(New AssignmentFlowResult(Me, SetDefaults))
            ' Set default properties
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FromLocation)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ToLocation)


        End If


    End Sub

    ''' <summary>
    ''' As with AssignmentFlowMatrix, this copies only the schemas. The values and results are copied by
    ''' AddChild through Merge.
    ''' </summary>
    Public Sub New(ByVal parentIn As AssignmentFlowMatrix, ByVal itemToClone As FlowElement)

        parentFlowMatrix = parentIn
        schemaElement = itemToClone.Schema
        ' Create objects for string type
        _FromLocation = New Framework.DataModel.Types.MetaString(Me, itemToClone._FromLocation.Schema)
        ' Location values are not copied here; AddChild copies them with CopyFrom.
        _ToLocation = New Framework.DataModel.Types.MetaString(Me, itemToClone._ToLocation.Schema)


        _FlowsAndResultss = New Core.TimeSegmentCollection(Of AssignmentFlowResult)(Me, itemToClone._FlowsAndResultss.Schema)

    End Sub

#Region " Disposing "

    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Disposes the two location fields, then each result, then clears the result collection and
    ''' drops the parent reference, all at most once.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then

                _FromLocation.Dispose()
                _FromLocation = Nothing
                _ToLocation.Dispose()
                _ToLocation = Nothing

                For Each flowResult As AssignmentFlowResult In _FlowsAndResultss
                    flowResult.Dispose()
                Next
                _FlowsAndResultss.Clear()
                _FlowsAndResultss = Nothing

                parentFlowMatrix = Nothing

            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Cloning "

    ''' <summary>
    ''' Same clone-then-fill sequence as the matrix's Merge; parentIn must be an
    ''' AssignmentFlowMatrix.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim newParent As AssignmentFlowMatrix = CType(parentIn, AssignmentFlowMatrix)
        Dim returnObject As FlowElement = New FlowElement(newParent, Me)
        returnObject.AddChild(Me)
        Return returnObject
    End Function

    ''' <summary>
    ''' Copies both location values from the source, then replaces all results with copies merged
    ''' under this element; dataClass must be a FlowElement.
    ''' </summary>
    Public Sub AddChild(ByVal dataClass As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim source As FlowElement = CType(dataClass, FlowElement)
        _FromLocation.CopyFrom(source._FromLocation)
        _ToLocation.CopyFrom(source._ToLocation)

        _FlowsAndResultss.Clear()
        For Each flowResult As AssignmentFlowResult In source._FlowsAndResultss
            _FlowsAndResultss.Add(CType(flowResult.Merge(Me), AssignmentFlowResult))
        Next


    End Sub

#End Region

#Region " Loading "

    ''' <summary>
    ''' Reads from XML; a missing FromLocation or ToLocation node leaves that field's current value
    ''' as it is, while results are always rebuilt from the "FlowsAndResults" nodes.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml


        Dim fromNode As XmlNode
        fromNode = node.SelectSingleNode("FromLocation")

        If fromNode IsNot Nothing Then
            _FromLocation.ReadXml(fromNode)
        End If

        Dim toNode As XmlNode
        toNode = node.SelectSingleNode("ToLocation")

        If toNode IsNot Nothing Then
            _ToLocation.ReadXml(toNode)
        End If


        ' Clearing before the loop keeps a reload from adding to earlier results.
        _FlowsAndResultss.Clear()

        For Each resultNode As Xml.XmlNode In node.SelectNodes("FlowsAndResults")

            ' Built without defaults so that only values present in resultNode are applied.
            Dim newFlowsAndResults As AssignmentFlowResult = New AssignmentFlowResult(Me, False)
            newFlowsAndResults.WriteXml(resultNode)
            _FlowsAndResultss.Add(newFlowsAndResults)

        Next


    End Sub

#End Region

#Region " Saving "

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' The element, including its locations and results, is skipped entirely when its schema is
        ' not permitted.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
            writer.WriteLine("<Flowelement>")
            Dim myString As String

            myString = _FromLocation.GetXmlText()
            ' An empty value is written as a self-closing tag. For example, an empty FromLocation
            ' gives "<FromLocation/>", while a value of A gives "<FromLocation>A</FromLocation>".
            If myString = "" Then
                writer.Write("<FromLocation/>")

            Else
                ' Uses Write rather than WriteLine, so both location tags land on the same line,
                ' with no line break before the first result.
                writer.Write("<FromLocation>" & myString & "</FromLocation>")

            End If

            myString = _ToLocation.GetXmlText()
            If myString = "" Then
                writer.Write("<ToLocation/>")

            Else
                writer.Write("<ToLocation>" & myString & "</ToLocation>")

            End If

            For Each flowResult As AssignmentFlowResult In _FlowsAndResultss
                flowResult.WriteText(writer)
            Next
            writer.WriteLine("</Flowelement>")
        End If


    End Sub

#End Region
#Region "Preserve Data Changed Event from parent object incase reference object has no collection"
    ''' <summary>
    ''' One handler relays changes from both locations and the result collection as this element's
    ''' event, which the matrix in turn relays through its collection.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _FromLocation.DataChangedEvent, _ToLocation.DataChangedEvent, _FlowsAndResultss.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)

    End Sub
#End Region

    ''' <summary>
    ''' Indexes into the time-segment list; FlowAtIndex returns the same item, and out-of-range
    ''' behavior is whatever the collection's indexer does.
    ''' </summary>
    Public Function FlowAt(index As Integer) As AssignmentFlowResult
        Return FlowsAndResultss(index)
    End Function

    Public Function FlowAtIndex(index As Integer) As AssignmentFlowResult
        Return FlowsAndResultss(index)
    End Function

End Class

End Namespace
