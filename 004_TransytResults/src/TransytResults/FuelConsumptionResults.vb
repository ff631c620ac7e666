' Holds eight fuel result values as children of a PathSegmentResults, under the parent schema's
' "FuelConsumption" element. Four of them are consumption values held as ExtraNodes, and four are
' economy values held as PlainNodes. The constructors build the nodes either by name, optionally
' initializing them, or from another instance's node schemas. Merge pairs that clone constructor
' with AddChild to copy the values across. WriteXml loads values from an XmlNode, while WriteText
' writes them out as XML text unless PermittedTrafficChecker rejects the schema. Each node's
' change event is forwarded through this object's own DataChangedEvent.
Imports TRANSYTDataModel.TRANSYTData
Imports System.Xml

Namespace TransytResults
    Public Class FuelConsumptionResults
        Implements IDisposable, Core.IModelObject, Core.IHierarchyNode, IResultsFuelConsumption

        ''' <summary>
        ''' Raised only from OnChildDataChanged, which passes the changed child node as sender, so
        ''' listeners see which of the eight values changed rather than this object.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        '--------------------------------------------
        ' Parent
        '--------------------------------------------

        Private parentSection As PathSegmentResults

        ''' <summary>
        ''' Assigned once in a constructor and cleared by Dispose(True), so it returns Nothing after
        ''' disposal.
        ''' </summary>
        Public ReadOnly Property Parent() As PathSegmentResults
            Get
                Parent = parentSection
            End Get
        End Property

        ''' <summary>
        ''' Implemented privately so that the public Parent can be typed as PathSegmentResults while
        ''' the hierarchy interface still sees an IModelObject.
        ''' </summary>
        Private ReadOnly Property HierarchyParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                HierarchyParent = parentSection
            End Get
        End Property

        ''' <summary>
        ''' Set from the parent's "FuelConsumption" child in the name-based constructor, or taken
        ''' directly from the source item in the clone constructor; WriteText passes it to the
        ''' permission check.
        ''' </summary>
        Private ReadOnly schemaElement As SchemaModel.SchemaElement
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Schema = schemaElement
            End Get
        End Property

        ''' <summary>
        ''' Each node field is declared WithEvents so the Handles clause on OnChildDataChanged can
        ''' attach to it; when Dispose sets a field to Nothing, that handler is detached from the
        ''' old node.
        ''' </summary>
        Private WithEvents _FuelConsumptionCruise As DataTypes.ExtraNode

        ''' <summary>
        ''' Returns the live node rather than a copy, so callers change this object's value through
        ''' it; after Dispose it returns Nothing.
        ''' </summary>
        <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionCruise As DataTypes.ExtraNode Implements IResultsFuelConsumption.FuelConsumptionCruise
            Get
                Return _FuelConsumptionCruise
            End Get
        End Property
        Private WithEvents _FuelConsumptionDelay As DataTypes.ExtraNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionDelay As DataTypes.ExtraNode Implements IResultsFuelConsumption.FuelConsumptionDelay
            Get
                Return _FuelConsumptionDelay
            End Get
        End Property
        Private WithEvents _FuelConsumptionStops As DataTypes.ExtraNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionStops As DataTypes.ExtraNode Implements IResultsFuelConsumption.FuelConsumptionStops
            Get
                Return _FuelConsumptionStops
            End Get
        End Property
        Private WithEvents _FuelConsumptionTotal As DataTypes.ExtraNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionTotal As DataTypes.ExtraNode Implements IResultsFuelConsumption.FuelConsumptionTotal
            Get
                Return _FuelConsumptionTotal
            End Get
        End Property
        ''' <summary>
        ''' The economy values use PlainNode where the consumption values use ExtraNode; otherwise
        ''' every one of the eight is created, loaded, copied, written and disposed in the same way.
        ''' </summary>
        Private WithEvents _FuelEconomyCruise As DataTypes.PlainNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyCruise As DataTypes.PlainNode Implements IResultsFuelConsumption.FuelEconomyCruise
            Get
                Return _FuelEconomyCruise
            End Get
        End Property
        Private WithEvents _FuelEconomyDelay As DataTypes.PlainNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyDelay As DataTypes.PlainNode Implements IResultsFuelConsumption.FuelEconomyDelay
            Get
                Return _FuelEconomyDelay
            End Get
        End Property
        Private WithEvents _FuelEconomyStops As DataTypes.PlainNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyStops As DataTypes.PlainNode Implements IResultsFuelConsumption.FuelEconomyStops
            Get
                Return _FuelEconomyStops
            End Get
        End Property
        Private WithEvents _FuelEconomyTotal As DataTypes.PlainNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyTotal As DataTypes.PlainNode Implements IResultsFuelConsumption.FuelEconomyTotal
            Get
                Return _FuelEconomyTotal
            End Get
        End Property
        '--------------------------------------------
        ' New
        '--------------------------------------------

        Public Sub New(ByVal parentIn As PathSegmentResults)
            ' Passes True for SetDefaults, so a parent-only construction always runs
            ' InitializeFieldValue on all eight nodes.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn is dereferenced immediately to read its Schema, so passing Nothing throws
        ''' NullReferenceException before any node exists.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentResults, ByVal SetDefaults As Boolean)
            parentSection = parentIn
            schemaElement = parentSection.Schema.Children("FuelConsumption")

            ' Each name string must match the element names that WriteXml selects and WriteText
            ' emits, because nothing else ties a node to its XML element.
            _FuelConsumptionCruise = New DataTypes.ExtraNode(Me, "FuelConsumptionCruise")
            _FuelConsumptionDelay = New DataTypes.ExtraNode(Me, "FuelConsumptionDelay")
            _FuelConsumptionStops = New DataTypes.ExtraNode(Me, "FuelConsumptionStops")
            _FuelConsumptionTotal = New DataTypes.ExtraNode(Me, "FuelConsumptionTotal")
            _FuelEconomyCruise = New DataTypes.PlainNode(Me, "FuelEconomyCruise")
            _FuelEconomyDelay = New DataTypes.PlainNode(Me, "FuelEconomyDelay")
            _FuelEconomyStops = New DataTypes.PlainNode(Me, "FuelEconomyStops")
            _FuelEconomyTotal = New DataTypes.PlainNode(Me, "FuelEconomyTotal")

            ' When False, InitializeFieldValue is skipped and each node keeps whatever state its
            ' constructor gives it.
            If SetDefaults Then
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

        '--------------------------------------------
        ' CloneAsChild
        '--------------------------------------------

        Public Sub New(ByVal parentIn As PathSegmentResults, ByVal itemToClone As FuelConsumptionResults)
            ' Copies only structure: the nodes are rebuilt from the source's schemas, but no
            ' values are copied here. Merge then calls AddChild to copy the values, and the new
            ' parent can differ from the source's parent.
            parentSection = parentIn
            schemaElement = itemToClone.Schema

            ' Building from the source node's Schema rather than from a name makes each cloned
            ' node share the exact schema element of its counterpart.
            _FuelConsumptionCruise = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
            _FuelConsumptionDelay = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
            _FuelConsumptionStops = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
            _FuelConsumptionTotal = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
            _FuelEconomyCruise = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
            _FuelEconomyDelay = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
            _FuelEconomyStops = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
            _FuelEconomyTotal = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)
        End Sub

        '--------------------------------------------
        ' IDisposable
        '--------------------------------------------

        Private disposedValue As Boolean
        ''' <summary>
        ''' Becomes True at the end of any Dispose(Boolean) call, even when disposing is False.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' The guard makes a second call skip all node cleanup. With disposing False, only the flag
        ''' is set and the nodes and parent are left in place.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    ' After this block every node field is Nothing, so any later call to AddChild,
                    ' WriteXml or WriteText on this instance throws NullReferenceException.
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

                    parentSection = Nothing
                End If
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Standard disposal pattern: cleanup has already run, so the runtime is told not to
            ' finalize this object.
            GC.SuppressFinalize(Me)
        End Sub

        '--------------------------------------------
        ' Merge
        '--------------------------------------------

        Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' CType throws InvalidCastException if newParent is not a PathSegmentResults.
            Dim parentItem As PathSegmentResults = CType(newParent, PathSegmentResults)
            ' The clone gets newParent and copies of this object's schemas, then AddChild(Me)
            ' copies each of the eight values into it. The result is a new object attached under
            ' newParent.
            Dim clone As New FuelConsumptionResults(parentItem, Me)
            clone.AddChild(Me)
            Return clone
        End Function

        '--------------------------------------------
        ' AddChild
        '--------------------------------------------

        Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' Throws InvalidCastException for any other IHierarchyNode type. Each node copies from
            ' its same-named counterpart, in a fixed order.
            Dim sourceItem As FuelConsumptionResults = CType(source, FuelConsumptionResults)
            _FuelConsumptionCruise.CopyFrom(sourceItem._FuelConsumptionCruise)
            _FuelConsumptionDelay.CopyFrom(sourceItem._FuelConsumptionDelay)
            _FuelConsumptionStops.CopyFrom(sourceItem._FuelConsumptionStops)
            _FuelConsumptionTotal.CopyFrom(sourceItem._FuelConsumptionTotal)
            _FuelEconomyCruise.CopyFrom(sourceItem._FuelEconomyCruise)
            _FuelEconomyDelay.CopyFrom(sourceItem._FuelEconomyDelay)
            _FuelEconomyStops.CopyFrom(sourceItem._FuelEconomyStops)
            _FuelEconomyTotal.CopyFrom(sourceItem._FuelEconomyTotal)
        End Sub

        '--------------------------------------------
        ' WriteXml / WriteText
        '--------------------------------------------

        Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
            ' Despite its name, this reads values in. Each name is an XPath relative to node that
            ' matches the first child element of that name. A missing element leaves its node
            ' untouched: for example, a node containing only FuelEconomyTotal updates only
            ' _FuelEconomyTotal.
            Dim childNode As XmlNode

            '------------------

            childNode = node.SelectSingleNode("FuelConsumptionCruise")
            If Not childNode Is Nothing Then _FuelConsumptionCruise.LoadFromXml(childNode)

            childNode = node.SelectSingleNode("FuelConsumptionDelay")
            If Not childNode Is Nothing Then _FuelConsumptionDelay.LoadFromXml(childNode)

            childNode = node.SelectSingleNode("FuelConsumptionStops")
            If Not childNode Is Nothing Then _FuelConsumptionStops.LoadFromXml(childNode)

            childNode = node.SelectSingleNode("FuelConsumptionTotal")
            If Not childNode Is Nothing Then _FuelConsumptionTotal.LoadFromXml(childNode)

            childNode = node.SelectSingleNode("FuelEconomyCruise")
            If Not childNode Is Nothing Then _FuelEconomyCruise.LoadFromXml(childNode)

            childNode = node.SelectSingleNode("FuelEconomyDelay")
            If Not childNode Is Nothing Then _FuelEconomyDelay.LoadFromXml(childNode)

            childNode = node.SelectSingleNode("FuelEconomyStops")
            If Not childNode Is Nothing Then _FuelEconomyStops.LoadFromXml(childNode)

            childNode = node.SelectSingleNode("FuelEconomyTotal")
            If Not childNode Is Nothing Then _FuelEconomyTotal.LoadFromXml(childNode)

            '------------------


        End Sub

        Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
            Dim xmlValue As String

            '--------------------------

            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then Return

            ' The opening and closing tags use WriteLine but the children use Write, so all eight
            ' child elements end up on one line between them.
            writer.WriteLine("<FuelConsumption>")

            ' An empty value produces a self-closing element. Because VB treats Nothing as equal
            ' to "", a Nothing value does too. For example, "12.5" gives
            ' <FuelConsumptionCruise>12.5</FuelConsumptionCruise>, while "" gives
            ' <FuelConsumptionCruise/>; the value is concatenated exactly as ToXmlValue returns
            ' it.
            xmlValue = _FuelConsumptionCruise.ToXmlValue
            If xmlValue = "" Then
                writer.Write("<FuelConsumptionCruise/>")
            Else
                writer.Write("<FuelConsumptionCruise>" & xmlValue & "</FuelConsumptionCruise>")
            End If

            xmlValue = _FuelConsumptionDelay.ToXmlValue
            If xmlValue = "" Then
                writer.Write("<FuelConsumptionDelay/>")
            Else
                writer.Write("<FuelConsumptionDelay>" & xmlValue & "</FuelConsumptionDelay>")
            End If

            xmlValue = _FuelConsumptionStops.ToXmlValue
            If xmlValue = "" Then
                writer.Write("<FuelConsumptionStops/>")
            Else
                writer.Write("<FuelConsumptionStops>" & xmlValue & "</FuelConsumptionStops>")
            End If

            xmlValue = _FuelConsumptionTotal.ToXmlValue
            If xmlValue = "" Then
                writer.Write("<FuelConsumptionTotal/>")
            Else
                writer.Write("<FuelConsumptionTotal>" & xmlValue & "</FuelConsumptionTotal>")
            End If

            ' Economy elements follow the four consumption elements, so the written order is fixed
            ' as Cruise, Delay, Stops, Total within each group.
            xmlValue = _FuelEconomyCruise.ToXmlValue
            If xmlValue = "" Then
                writer.Write("<FuelEconomyCruise/>")
            Else
                writer.Write("<FuelEconomyCruise>" & xmlValue & "</FuelEconomyCruise>")
            End If

            xmlValue = _FuelEconomyDelay.ToXmlValue
            If xmlValue = "" Then
                writer.Write("<FuelEconomyDelay/>")
            Else
                writer.Write("<FuelEconomyDelay>" & xmlValue & "</FuelEconomyDelay>")
            End If

            xmlValue = _FuelEconomyStops.ToXmlValue
            If xmlValue = "" Then
                writer.Write("<FuelEconomyStops/>")
            Else
                writer.Write("<FuelEconomyStops>" & xmlValue & "</FuelEconomyStops>")
            End If

            xmlValue = _FuelEconomyTotal.ToXmlValue
            If xmlValue = "" Then
                writer.Write("<FuelEconomyTotal/>")
            Else
                writer.Write("<FuelEconomyTotal>" & xmlValue & "</FuelEconomyTotal>")
            End If

            ' Closes the element opened above; this is reached only when the permission check
            ' passed.
            writer.WriteLine("</FuelConsumption>")

            '--------------------------

        End Sub

        ''' <summary>
        ''' A single handler covers all eight nodes, and sender and args are passed on unchanged, so
        ''' listeners of this object receive the original child's notification.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

    End Class

End Namespace
