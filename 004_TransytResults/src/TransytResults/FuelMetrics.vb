' Holds one fuel-consumption results group as eight child value nodes (four ExtraNode, four
' PlainNode), each created with this object as its owner and attached beneath a ResultsNode
' parent. The constructors build all eight children from the parent's "FuelConsumption" schema, or
' from another instance's child schemas when cloning. Values then come in by one of three routes:
' defaults, CopyFrom through AddChild/Merge, or LoadFromXml from matching child elements.
' WriteText streams the group out as a FuelConsumption element. Any change event from a child is
' re-raised from this object, so listeners need only subscribe here.
Imports System.Xml

Namespace TransytResults

    ''' <summary>
    ''' The eight child fields are set in every constructor and cleared only by Dispose, so every
    ''' other member assumes they are non-null until disposal.
    ''' </summary>
    Public Class FuelMetrics
        Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption

        ''' <summary>
        ''' Raised only by OnChildDataChanged, passing on the child's sender and arguments
        ''' unchanged; this object raises no change event of its own.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set by the constructors and cleared to Nothing by Dispose, after which Parent returns
        ''' Nothing.
        ''' </summary>
        Private _parent As ResultsNode

        Public ReadOnly Property Parent() As ResultsNode
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent through the hierarchy interface typed as Core.IModelObject;
        ''' being Private, it is reachable only through that interface.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Comes from the parent's schema in the normal constructors but is copied from the source
        ''' object in the clone constructor; WriteText uses it to decide whether anything is written
        ''' at all.
        ''' </summary>
        Private ReadOnly _schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' WithEvents lets the Handles clause on OnChildDataChanged attach to whichever node is
        ''' currently assigned, and assigning Nothing in Dispose detaches that handler.
        ''' </summary>
        Private WithEvents _FuelConsumptionCruise As DataTypes.ExtraNode
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumptionCruise() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
            Get
                Return _FuelConsumptionCruise
            End Get
        End Property

        Private WithEvents _FuelConsumptionDelay As DataTypes.ExtraNode
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumptionDelay() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
            Get
                Return _FuelConsumptionDelay
            End Get
        End Property

        Private WithEvents _FuelConsumptionStops As DataTypes.ExtraNode
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumptionStops() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
            Get
                Return _FuelConsumptionStops
            End Get
        End Property

        Private WithEvents _FuelConsumptionTotal As DataTypes.ExtraNode
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumptionTotal() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
            Get
                Return _FuelConsumptionTotal
            End Get
        End Property

        ''' <summary>
        ''' The FuelEconomy children are PlainNode rather than ExtraNode, but AddChild, WriteXml and
        ''' WriteText treat both kinds with identical calls.
        ''' </summary>
        Private WithEvents _FuelEconomyCruise As DataTypes.PlainNode
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelEconomyCruise() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
            Get
                Return _FuelEconomyCruise
            End Get
        End Property

        Private WithEvents _FuelEconomyDelay As DataTypes.PlainNode
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelEconomyDelay() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
            Get
                Return _FuelEconomyDelay
            End Get
        End Property

        Private WithEvents _FuelEconomyStops As DataTypes.PlainNode
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelEconomyStops() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
            Get
                Return _FuelEconomyStops
            End Get
        End Property

        Private WithEvents _FuelEconomyTotal As DataTypes.PlainNode
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelEconomyTotal() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
            Get
                Return _FuelEconomyTotal
            End Get
        End Property

        ''' <summary>
        ''' Equivalent to passing SetDefaults = True, so every child starts with its initialised
        ''' field value.
        ''' </summary>
        Public Sub New(ByVal parentIn As ResultsNode)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The parent must be non-null and already carry its schema, since both are read before any
        ''' child is created.
        ''' </summary>
        Public Sub New(ByVal parentIn As ResultsNode, SetDefaults As Boolean)
            _parent = parentIn

            ' The child schema is looked up by the fixed name "FuelConsumption", the same name
            ' WriteText uses for its enclosing element.
            _schema = _parent.Schema.Children("FuelConsumption")

            'construct children
            _FuelConsumptionCruise = New DataTypes.ExtraNode(Me, "FuelConsumptionCruise")
            ' Each child gets the element name it is read from in WriteXml and written to in
            ' WriteText.
            _FuelConsumptionDelay = New DataTypes.ExtraNode(Me, "FuelConsumptionDelay")
            _FuelConsumptionStops = New DataTypes.ExtraNode(Me, "FuelConsumptionStops")
            _FuelConsumptionTotal = New DataTypes.ExtraNode(Me, "FuelConsumptionTotal")
            _FuelEconomyCruise = New DataTypes.PlainNode(Me, "FuelEconomyCruise")
            _FuelEconomyDelay = New DataTypes.PlainNode(Me, "FuelEconomyDelay")
            _FuelEconomyStops = New DataTypes.PlainNode(Me, "FuelEconomyStops")
            _FuelEconomyTotal = New DataTypes.PlainNode(Me, "FuelEconomyTotal")

            ' Defaults are applied only after all eight children exist, because InitializeFieldValue
            ' works on the child objects. Pass False when values will be loaded straight away, for
            ' example from XML.
            If SetDefaults Then
                ' add defaults
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionCruise)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionDelay)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionTotal)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyCruise)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyDelay)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyTotal)
            End If
        End Sub

        ''' <summary>
        ''' Builds an empty copy of itemToClone's shape: the new children share the source's child
        ''' schemas, but no values are copied and no defaults are applied. Callers fill the values
        ''' afterwards, as Merge does through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As ResultsNode, ByVal itemToClone As FuelMetrics)
            _parent = parentIn
            ' Reuses the source's schema rather than looking it up again under parentIn, so the
            ' copy keeps the same schema even when the new parent differs.
            _schema = itemToClone.Schema
            'construct children
            _FuelConsumptionCruise = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
            _FuelConsumptionDelay = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
            _FuelConsumptionStops = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
            _FuelConsumptionTotal = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
            _FuelEconomyCruise = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
            _FuelEconomyDelay = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
            _FuelEconomyStops = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
            _FuelEconomyTotal = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)
        End Sub

        ''' <summary>
        ''' Becomes True on the first Dispose call and never returns to False.
        ''' </summary>
        Private disposedValue As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' A second call finds disposedValue already True and skips the child disposal, so children
        ''' are disposed at most once through this path.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If (Not disposedValue) Then
                ' When disposing is False, only the flag is set and the children and parent are
                ' left as they are.
                If disposing Then
                    _FuelConsumptionCruise.Dispose()
                    _FuelConsumptionCruise = Nothing
                    _FuelConsumptionDelay.Dispose()
                    _FuelConsumptionDelay = Nothing
                    _FuelConsumptionStops.Dispose()
                    _FuelConsumptionStops = Nothing
                    _FuelConsumptionTotal.Dispose()
                    _FuelConsumptionTotal = Nothing
                    _FuelEconomyCruise.Dispose()
                    _FuelEconomyCruise = Nothing
                    _FuelEconomyDelay.Dispose()
                    _FuelEconomyDelay = Nothing
                    _FuelEconomyStops.Dispose()
                    _FuelEconomyStops = Nothing
                    _FuelEconomyTotal.Dispose()
                    _FuelEconomyTotal = Nothing
                    ' Dropping the parent reference leaves this object detached from the tree once
                    ' its children are gone.
                    _parent = Nothing
                End If
            End If
            ' Set outside both If blocks, so the object counts as disposed whichever way disposing
            ' was passed.
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' There is no finalizer declared in this class; the call simply marks the object as
            ' needing no finalization.
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' parentIn is converted to ResultsNode, so any other model type fails the conversion and
        ''' throws before a clone is made.
        ''' </summary>
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim parentIn1 As ResultsNode = parentIn
            ' Builds the same-shaped empty copy first, because AddChild needs the eight target
            ' children to exist before it can copy into them.
            Dim clone As New FuelMetrics(parentIn1, Me)
            ' Fills the fresh clone with this object's values, making Merge produce a full copy
            ' under the new parent.
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Copies values rather than adding a node, overwriting all eight child values with those
        ''' of the given node.
        ''' </summary>
        Public Sub AddChild(ByVal node As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' node must be a FuelMetrics; any other type fails this conversion, and Nothing fails
            ' on the first field access below.
            Dim other As FuelMetrics = node
            ' Each child copies from the child of the same name in the source, so source and
            ' target must come from the same shape, as the clone constructor ensures.
            _FuelConsumptionCruise.CopyFrom(other._FuelConsumptionCruise)
            _FuelConsumptionDelay.CopyFrom(other._FuelConsumptionDelay)
            _FuelConsumptionStops.CopyFrom(other._FuelConsumptionStops)
            _FuelConsumptionTotal.CopyFrom(other._FuelConsumptionTotal)
            _FuelEconomyCruise.CopyFrom(other._FuelEconomyCruise)
            _FuelEconomyDelay.CopyFrom(other._FuelEconomyDelay)
            _FuelEconomyStops.CopyFrom(other._FuelEconomyStops)
            _FuelEconomyTotal.CopyFrom(other._FuelEconomyTotal)
        End Sub

        ''' <summary>
        ''' Reads values from the given node into the children rather than writing anything to it,
        ''' so this is the usual path for loading results after constructing with SetDefaults =
        ''' False.
        ''' </summary>
        Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            ' SelectSingleNode with a bare name matches a direct child element with that name; if
            ' there are several, only the first one is used.
            Dim fuelConsumptionCruiseNode As XmlNode = node.SelectSingleNode("FuelConsumptionCruise")
            ' A missing element leaves that child's current value (default or earlier load)
            ' unchanged rather than clearing it.
            If fuelConsumptionCruiseNode IsNot Nothing Then
                _FuelConsumptionCruise.LoadFromXml(fuelConsumptionCruiseNode)
            End If

            Dim fuelConsumptionDelayNode As XmlNode = node.SelectSingleNode("FuelConsumptionDelay")
            If fuelConsumptionDelayNode IsNot Nothing Then
                _FuelConsumptionDelay.LoadFromXml(fuelConsumptionDelayNode)
            End If

            Dim fuelConsumptionStopsNode As XmlNode = node.SelectSingleNode("FuelConsumptionStops")
            If fuelConsumptionStopsNode IsNot Nothing Then
                _FuelConsumptionStops.LoadFromXml(fuelConsumptionStopsNode)
            End If

            Dim fuelConsumptionTotalNode As XmlNode = node.SelectSingleNode("FuelConsumptionTotal")
            If fuelConsumptionTotalNode IsNot Nothing Then
                _FuelConsumptionTotal.LoadFromXml(fuelConsumptionTotalNode)
            End If

            Dim fuelEconomyCruiseNode As XmlNode = node.SelectSingleNode("FuelEconomyCruise")
            If fuelEconomyCruiseNode IsNot Nothing Then
                _FuelEconomyCruise.LoadFromXml(fuelEconomyCruiseNode)
            End If

            Dim fuelEconomyDelayNode As XmlNode = node.SelectSingleNode("FuelEconomyDelay")
            If fuelEconomyDelayNode IsNot Nothing Then
                _FuelEconomyDelay.LoadFromXml(fuelEconomyDelayNode)
            End If

            Dim fuelEconomyStopsNode As XmlNode = node.SelectSingleNode("FuelEconomyStops")
            If fuelEconomyStopsNode IsNot Nothing Then
                _FuelEconomyStops.LoadFromXml(fuelEconomyStopsNode)
            End If

            Dim fuelEconomyTotalNode As XmlNode = node.SelectSingleNode("FuelEconomyTotal")
            If fuelEconomyTotalNode IsNot Nothing Then
                _FuelEconomyTotal.LoadFromXml(fuelEconomyTotalNode)
            End If

        End Sub

        ''' <summary>
        ''' Writes the group as XML-shaped text; the enclosing tags use WriteLine, but the eight
        ''' inner elements use Write, so they all fall on a single line between the opening and
        ''' closing tags.
        ''' </summary>
        Public Sub WriteText(ByVal StreamWr As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            ' When the schema is not permitted, nothing at all is written, not even an empty
            ' FuelConsumption element, so readers must treat the whole group as optional.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                ' The element order here (four consumption values, then four economy values) is
                ' fixed and matches the order in which the children are constructed.
                StreamWr.WriteLine("<FuelConsumption>")

                ' The same value variable is reused for every child; each branch reassigns it
                ' before testing, so no earlier value carries over.
                Dim value As String = _FuelConsumptionCruise.ToXmlValue()
                ' An empty value is written as a self-closing tag, such as
                ' <FuelConsumptionCruise/>, so every child element always appears even when it has
                ' no value.
                If value = "" Then
                    StreamWr.Write("<FuelConsumptionCruise/>")
                Else
                    ' For example, a value of "12.5" is written as
                    ' <FuelConsumptionCruise>12.5</FuelConsumptionCruise>, with the text inserted
                    ' exactly as ToXmlValue returned it.
                    StreamWr.Write("<FuelConsumptionCruise>" & value & "</FuelConsumptionCruise>")
                End If

                value = _FuelConsumptionDelay.ToXmlValue()
                If value = "" Then
                    StreamWr.Write("<FuelConsumptionDelay/>")
                Else
                    StreamWr.Write("<FuelConsumptionDelay>" & value & "</FuelConsumptionDelay>")
                End If

                value = _FuelConsumptionStops.ToXmlValue()
                If value = "" Then
                    StreamWr.Write("<FuelConsumptionStops/>")
                Else
                    StreamWr.Write("<FuelConsumptionStops>" & value & "</FuelConsumptionStops>")
                End If

                value = _FuelConsumptionTotal.ToXmlValue()
                If value = "" Then
                    StreamWr.Write("<FuelConsumptionTotal/>")
                Else
                    StreamWr.Write("<FuelConsumptionTotal>" & value & "</FuelConsumptionTotal>")
                End If

                value = _FuelEconomyCruise.ToXmlValue()
                If value = "" Then
                    StreamWr.Write("<FuelEconomyCruise/>")
                Else
                    StreamWr.Write("<FuelEconomyCruise>" & value & "</FuelEconomyCruise>")
                End If

                value = _FuelEconomyDelay.ToXmlValue()
                If value = "" Then
                    StreamWr.Write("<FuelEconomyDelay/>")
                Else
                    StreamWr.Write("<FuelEconomyDelay>" & value & "</FuelEconomyDelay>")
                End If

                value = _FuelEconomyStops.ToXmlValue()
                If value = "" Then
                    StreamWr.Write("<FuelEconomyStops/>")
                Else
                    StreamWr.Write("<FuelEconomyStops>" & value & "</FuelEconomyStops>")
                End If

                value = _FuelEconomyTotal.ToXmlValue()
                If value = "" Then
                    StreamWr.Write("<FuelEconomyTotal/>")
                Else
                    StreamWr.Write("<FuelEconomyTotal>" & value & "</FuelEconomyTotal>")
                End If

                ' Closes the element opened inside the same permission check, so the opening and
                ' closing tags are always written together or not at all.
                StreamWr.WriteLine("</FuelConsumption>")
            End If
        End Sub

        ''' <summary>
        ''' One handler serves all eight children, so adding a new child field needs both a
        ''' WithEvents declaration and an entry in this Handles list for its changes to reach this
        ''' object's listeners.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) _
    Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _
            _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _
            _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _
            _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
            ' The child, not this object, is passed as sender, so handlers can tell which value
            ' changed.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
