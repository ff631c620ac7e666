' Holds eight fuel result values for one BusResults parent under its "FuelConsumption" schema
' element: four consumption values as ExtraNode and four economy values as PlainNode, each for
' cruise, delay, stops and total. The constructors build the nodes bound to this object, taking
' their schema either by name from the parent's schema or from an existing instance being cloned.
' Merge makes such a clone under a new parent and then fills its values through AddChild. WriteXml
' loads values from child XML elements, and WriteText writes them back out as an XML fragment when
' the schema is permitted. A change event from any of the eight nodes is raised again as this
' object's own DataChangedEvent.
Namespace TransytResults
Public Class FuelEconomyResults
    Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption


    ''' <summary>
    ''' Raised only from OnItemDataChanged, passing on the child node as sender, so listeners see
    ''' edits to any of the eight values through this single event.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by every constructor and cleared to Nothing by Dispose(True), so Parent returns Nothing
    ''' once the object is disposed.
    ''' </summary>
    Private mParent As TransytResults.BusResults
    ''' <summary>
    ''' Assigned once in a constructor. The main constructor takes the "FuelConsumption" child of
    ''' the parent's schema, and the clone constructor takes the same reference the source instance
    ''' holds.
    ''' </summary>
    Private ReadOnly mSchema As SchemaModel.SchemaElement

    Public ReadOnly Property Parent() As BusResults
        Get
            Return mParent
        End Get
    End Property

    ''' <summary>
    ''' Gives the same parent typed as Core.IModelObject. Being Private, it is reachable only
    ''' through the IHierarchyNode interface.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return mParent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return mSchema
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on OnItemDataChanged attach whenever this field is
    ''' assigned. Setting the field to Nothing in Dispose detaches the handler again; the same holds
    ''' for the other seven node fields.
    ''' </summary>
    Private WithEvents _FuelConsumptionCruise As DataTypes.ExtraNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionCruise() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
        Get
            Return _FuelConsumptionCruise
        End Get
    End Property
    Private WithEvents _FuelConsumptionDelay As DataTypes.ExtraNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionDelay() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
        Get
            Return _FuelConsumptionDelay
        End Get
    End Property
    Private WithEvents _FuelConsumptionStops As DataTypes.ExtraNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionStops() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
        Get
            Return _FuelConsumptionStops
        End Get
    End Property
    Private WithEvents _FuelConsumptionTotal As DataTypes.ExtraNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionTotal() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
        Get
            Return _FuelConsumptionTotal
        End Get
    End Property
    ''' <summary>
    ''' The economy values use PlainNode, while the four consumption values above use ExtraNode.
    ''' Both kinds are handled the same way everywhere in this class.
    ''' </summary>
    Private WithEvents _FuelEconomyCruise As DataTypes.PlainNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyCruise() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
        Get
            Return _FuelEconomyCruise
        End Get
    End Property
    Private WithEvents _FuelEconomyDelay As DataTypes.PlainNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyDelay() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
        Get
            Return _FuelEconomyDelay
        End Get
    End Property
    Private WithEvents _FuelEconomyStops As DataTypes.PlainNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyStops() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
        Get
            Return _FuelEconomyStops
        End Get
    End Property
    Private WithEvents _FuelEconomyTotal As DataTypes.PlainNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyTotal() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
        Get
            Return _FuelEconomyTotal
        End Get
    End Property


    ''' <summary>
    ''' Delegates with SetDefaults True, so every node is given its initial value.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults)
        MyClass.New(parentIn, True)
    End Sub


    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read straight away to find the
    ''' "FuelConsumption" element.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults, ByVal SetDefaults As Boolean)
        mParent = parentIn

        mSchema = mParent.Schema.Children("FuelConsumption")

        ' Each node gets this object as owner plus its own element name. These names match the XML
        ' element names that WriteXml reads and WriteText writes.
        Me._FuelConsumptionCruise = New DataTypes.ExtraNode(Me, "FuelConsumptionCruise")
        Me._FuelConsumptionDelay = New DataTypes.ExtraNode(Me, "FuelConsumptionDelay")
        Me._FuelConsumptionStops = New DataTypes.ExtraNode(Me, "FuelConsumptionStops")
        Me._FuelConsumptionTotal = New DataTypes.ExtraNode(Me, "FuelConsumptionTotal")
        Me._FuelEconomyCruise = New DataTypes.PlainNode(Me, "FuelEconomyCruise")
        Me._FuelEconomyDelay = New DataTypes.PlainNode(Me, "FuelEconomyDelay")
        Me._FuelEconomyStops = New DataTypes.PlainNode(Me, "FuelEconomyStops")
        Me._FuelEconomyTotal = New DataTypes.PlainNode(Me, "FuelEconomyTotal")

        ' With False the InitializeFieldValue calls are skipped, leaving each node exactly as its
        ' constructor made it.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FuelConsumptionCruise)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FuelConsumptionDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FuelConsumptionStops)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FuelConsumptionTotal)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FuelEconomyCruise)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FuelEconomyDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FuelEconomyStops)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FuelEconomyTotal)
        End If
    End Sub

    ''' <summary>
    ''' Reuses the schema of itemToClone and of each of its nodes but copies no values; Merge calls
    ''' AddChild afterwards for that. itemToClone must not be disposed, since its node fields would
    ''' then be Nothing.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults, ByVal itemToClone As FuelEconomyResults)
        mParent = parentIn

        mSchema = itemToClone.Schema

        Me._FuelConsumptionCruise = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
        Me._FuelConsumptionDelay = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
        Me._FuelConsumptionStops = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
        Me._FuelConsumptionTotal = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
        Me._FuelEconomyCruise = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
        Me._FuelEconomyDelay = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
        Me._FuelEconomyStops = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
        Me._FuelEconomyTotal = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by Dispose whatever the disposing argument, and checked first so cleanup runs at most
    ''' once.
    ''' </summary>
    Private mDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return Me.mDisposed
        End Get
    End Property

    ''' <summary>
    ''' A second call does nothing. With disposing False only the flag is set, and the nodes and
    ''' parent are left as they are.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.mDisposed Then
            If disposing Then
                ' Each node is disposed and then set to Nothing. After this, AddChild, WriteXml
                ' and WriteText would dereference Nothing, so they need an undisposed object.
                Me._FuelConsumptionCruise.Dispose()
                Me._FuelConsumptionCruise = Nothing
                Me._FuelConsumptionDelay.Dispose()
                Me._FuelConsumptionDelay = Nothing
                Me._FuelConsumptionStops.Dispose()
                Me._FuelConsumptionStops = Nothing
                Me._FuelConsumptionTotal.Dispose()
                Me._FuelConsumptionTotal = Nothing
                Me._FuelEconomyCruise.Dispose()
                Me._FuelEconomyCruise = Nothing
                Me._FuelEconomyDelay.Dispose()
                Me._FuelEconomyDelay = Nothing
                Me._FuelEconomyStops.Dispose()
                Me._FuelEconomyStops = Nothing
                Me._FuelEconomyTotal.Dispose()
                Me._FuelEconomyTotal = Nothing

                Me.mParent = Nothing

            End If
        End If
        Me.mDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already done all the cleanup, so the runtime need not call a finalizer
        ' for this object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "Interfaces"


    ' The clone constructor
    Public Function Merge(ByVal parentObject As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' parentObject must be a BusResults, otherwise CType throws InvalidCastException.
        Dim classObject_Parent As TransytResults.BusResults = CType(parentObject, TransytResults.BusResults)
        ' The clone constructor copies only the schemas. The next line copies the values from this
        ' object into the new one, so the result matches this object but hangs under
        ' classObject_Parent.
        Dim Clone As New TransytResults.FuelEconomyResults(classObject_Parent, Me)

        Clone.AddChild(Me)
        Return Clone
    End Function

    ' Copy code for the specified data type
    Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' itemToCopy must be a FuelEconomyResults. No child is added here: each of the eight
        ' values is copied into this object's existing nodes through CopyFrom, so both objects
        ' keep separate nodes.
        Dim castItemToCopy As TransytResults.FuelEconomyResults = CType(itemToCopy, TransytResults.FuelEconomyResults)

        Me._FuelConsumptionCruise.CopyFrom(castItemToCopy._FuelConsumptionCruise)
        Me._FuelConsumptionDelay.CopyFrom(castItemToCopy._FuelConsumptionDelay)
        Me._FuelConsumptionStops.CopyFrom(castItemToCopy._FuelConsumptionStops)
        Me._FuelConsumptionTotal.CopyFrom(castItemToCopy._FuelConsumptionTotal)
        Me._FuelEconomyCruise.CopyFrom(castItemToCopy._FuelEconomyCruise)
        Me._FuelEconomyDelay.CopyFrom(castItemToCopy._FuelEconomyDelay)
        Me._FuelEconomyStops.CopyFrom(castItemToCopy._FuelEconomyStops)
        Me._FuelEconomyTotal.CopyFrom(castItemToCopy._FuelEconomyTotal)
    End Sub


    ' Read code for the specified data type
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ' Each value is looked up as a direct child element by name. A missing element leaves that
        ' node unchanged, so partial XML updates only the values it contains, and the order of
        ' elements in the input does not matter.
        Dim FuelConsumptionCruiseNode As System.Xml.XmlNode = node.SelectSingleNode("FuelConsumptionCruise")
        If (Not (FuelConsumptionCruiseNode) Is Nothing) Then
            Me._FuelConsumptionCruise.LoadFromXml(FuelConsumptionCruiseNode)
        End If
        Dim FuelConsumptionDelayNode As System.Xml.XmlNode = node.SelectSingleNode("FuelConsumptionDelay")
        If (Not (FuelConsumptionDelayNode) Is Nothing) Then
            Me._FuelConsumptionDelay.LoadFromXml(FuelConsumptionDelayNode)
        End If
        Dim FuelConsumptionStopsNode As System.Xml.XmlNode = node.SelectSingleNode("FuelConsumptionStops")
        If (Not (FuelConsumptionStopsNode) Is Nothing) Then
            Me._FuelConsumptionStops.LoadFromXml(FuelConsumptionStopsNode)
        End If
        Dim FuelConsumptionTotalNode As System.Xml.XmlNode = node.SelectSingleNode("FuelConsumptionTotal")
        If (Not (FuelConsumptionTotalNode) Is Nothing) Then
            Me._FuelConsumptionTotal.LoadFromXml(FuelConsumptionTotalNode)
        End If
        Dim FuelEconomyCruiseNode As System.Xml.XmlNode = node.SelectSingleNode("FuelEconomyCruise")
        If (Not (FuelEconomyCruiseNode) Is Nothing) Then
            Me._FuelEconomyCruise.LoadFromXml(FuelEconomyCruiseNode)
        End If
        Dim FuelEconomyDelayNode As System.Xml.XmlNode = node.SelectSingleNode("FuelEconomyDelay")
        If (Not (FuelEconomyDelayNode) Is Nothing) Then
            Me._FuelEconomyDelay.LoadFromXml(FuelEconomyDelayNode)
        End If
        Dim FuelEconomyStopsNode As System.Xml.XmlNode = node.SelectSingleNode("FuelEconomyStops")
        If (Not (FuelEconomyStopsNode) Is Nothing) Then
            Me._FuelEconomyStops.LoadFromXml(FuelEconomyStopsNode)
        End If
        Dim FuelEconomyTotalNode As System.Xml.XmlNode = node.SelectSingleNode("FuelEconomyTotal")
        If (Not (FuelEconomyTotalNode) Is Nothing) Then
            Me._FuelEconomyTotal.LoadFromXml(FuelEconomyTotalNode)
        End If
    End Sub


    ' Write code for the specified data type
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the schema is not permitted nothing is written at all, not even an empty
        ' FuelConsumption element.
        If (PermittedTrafficChecker.IsSchemaPermitted(Me, Me.mSchema) = True) Then
            ' The opening and closing tags use WriteLine, but the eight child elements use Write,
            ' so all of them end up on one line between the two tags.
            writer.WriteLine("<FuelConsumption>")
            ' An empty value is written as a self-closing element. For example, "" gives
            ' <FuelConsumptionCruise/>, while "12.5" gives
            ' <FuelConsumptionCruise>12.5</FuelConsumptionCruise>. ToXmlValue's text is put in as
            ' it is, with no escaping done here.
            Dim FuelConsumptionCruiseString As String = Me._FuelConsumptionCruise.ToXmlValue
            If (FuelConsumptionCruiseString = "") Then
                writer.Write("<FuelConsumptionCruise/>")
            Else
                writer.Write(("<FuelConsumptionCruise>" _
                                + (FuelConsumptionCruiseString + "</FuelConsumptionCruise>")))
            End If
            Dim FuelConsumptionDelayString As String = Me._FuelConsumptionDelay.ToXmlValue
            If (FuelConsumptionDelayString = "") Then
                writer.Write("<FuelConsumptionDelay/>")
            Else
                writer.Write(("<FuelConsumptionDelay>" _
                                + (FuelConsumptionDelayString + "</FuelConsumptionDelay>")))
            End If
            Dim FuelConsumptionStopsString As String = Me._FuelConsumptionStops.ToXmlValue
            If (FuelConsumptionStopsString = "") Then
                writer.Write("<FuelConsumptionStops/>")
            Else
                writer.Write(("<FuelConsumptionStops>" _
                                + (FuelConsumptionStopsString + "</FuelConsumptionStops>")))
            End If
            Dim FuelConsumptionTotalString As String = Me._FuelConsumptionTotal.ToXmlValue
            If (FuelConsumptionTotalString = "") Then
                writer.Write("<FuelConsumptionTotal/>")
            Else
                writer.Write(("<FuelConsumptionTotal>" _
                                + (FuelConsumptionTotalString + "</FuelConsumptionTotal>")))
            End If
            ' The economy values follow the four consumption values in a fixed order, the same
            ' order WriteXml reads them in.
            Dim FuelEconomyCruiseString As String = Me._FuelEconomyCruise.ToXmlValue
            If (FuelEconomyCruiseString = "") Then
                writer.Write("<FuelEconomyCruise/>")
            Else
                writer.Write(("<FuelEconomyCruise>" _
                                + (FuelEconomyCruiseString + "</FuelEconomyCruise>")))
            End If
            Dim FuelEconomyDelayString As String = Me._FuelEconomyDelay.ToXmlValue
            If (FuelEconomyDelayString = "") Then
                writer.Write("<FuelEconomyDelay/>")
            Else
                writer.Write(("<FuelEconomyDelay>" _
                                + (FuelEconomyDelayString + "</FuelEconomyDelay>")))
            End If
            Dim FuelEconomyStopsString As String = Me._FuelEconomyStops.ToXmlValue
            If (FuelEconomyStopsString = "") Then
                writer.Write("<FuelEconomyStops/>")
            Else
                writer.Write(("<FuelEconomyStops>" _
                                + (FuelEconomyStopsString + "</FuelEconomyStops>")))
            End If
            Dim FuelEconomyTotalString As String = Me._FuelEconomyTotal.ToXmlValue
            If (FuelEconomyTotalString = "") Then
                writer.Write("<FuelEconomyTotal/>")
            Else
                writer.Write(("<FuelEconomyTotal>" _
                                + (FuelEconomyTotalString + "</FuelEconomyTotal>")))
            End If
            ' Closes the element opened above. It is written only inside the permitted branch, so
            ' the tags always come as a pair.
            writer.WriteLine("</FuelConsumption>")
        End If
    End Sub


#End Region


    ''' <summary>
    ''' One handler serves all eight nodes through its Handles clause. It forwards sender unchanged,
    ''' so a listener can tell from sender which value changed.
    ''' </summary>
    Private Sub OnItemDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub


End Class
End Namespace
