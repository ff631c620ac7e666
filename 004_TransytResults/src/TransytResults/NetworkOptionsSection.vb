' Holds six sub-sections of a network's options and builds them either fresh (optionally with
' defaults) or as copies of another section's children. Change events, XML writes and text output
' are passed down to those children or up from them. The schema node comes from the parent
' network's "NetworkOptions" child, or is shared with the section being copied. Merge builds a
' copy under a new parent and then merges this section's children into it. Option Strict Off lets
' Merge and AddChild narrow interface arguments to concrete types without an explicit cast.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class NetworkOptionsSection
    Implements IDisposable, Core.IModelObject

    ''' <summary>
    ''' Raised again with the child's own sender, so listeners can tell which sub-section changed
    ''' and not only that this section did.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by both constructors and cleared to Nothing by Dispose.
    ''' </summary>
    Private parentNetwork As Network = Nothing
    Public ReadOnly Property Parent() As Network
        Get
            Return parentNetwork
        End Get
    End Property

    ''' <summary>
    ''' Private interface implementation that returns the same network as Parent, typed as the
    ''' interface.
    ''' </summary>
    Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentNetwork
        End Get
    End Property

    ''' <summary>
    ''' Read in WriteText to decide whether anything is written at all.
    ''' </summary>
    Private ReadOnly schemaElement As SchemaModel.SchemaElement

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaElement
        End Get
    End Property


    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnChildDataChanged subscribes to it; assigning
    ''' a new object to the field moves the subscription to that object.
    ''' </summary>
    Private WithEvents _NetworkTimings As NetworkTimings

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NetworkTimings() As NetworkTimings
        Get
            Return _NetworkTimings
        End Get
    End Property

    Private WithEvents _SignalsOptions As SignalsOptions

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SignalsOptions() As SignalsOptions
        Get
            Return _SignalsOptions
        End Get
    End Property

    Private WithEvents _TrafficOptions As TrafficOptionsSection

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficOptions() As TrafficOptionsSection
        Get
            Return _TrafficOptions
        End Get
    End Property

    Private WithEvents _OptimisationOptions As OptimisationOptions

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property OptimisationOptions() As OptimisationOptions
        Get
            Return _OptimisationOptions
        End Get
    End Property

    Private WithEvents _Economics As EconomicsOptions

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Economics() As EconomicsOptions
        Get
            Return _Economics
        End Get
    End Property

    Private WithEvents _FuelConsumption As FuelConsumptionOptions

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumption() As FuelConsumptionOptions
        Get
            Return _FuelConsumption
        End Get
    End Property


    Public Sub New(ByVal parentIn As Network)
        MyClass.New(parentIn, True)
    End Sub


    ''' <summary>
    ''' parentIn must not be Nothing, because its schema is read at once. Each child gets Me as its
    ''' owner and the same SetDefaults flag.
    ''' </summary>
    Public Sub New(parentIn As Network, SetDefaults As Boolean)
        parentNetwork = parentIn

        schemaElement = parentNetwork.Schema.Children("NetworkOptions")

        _NetworkTimings = New NetworkTimings(Me, SetDefaults)
        _SignalsOptions = New SignalsOptions(Me, SetDefaults)
        _TrafficOptions = New TrafficOptionsSection(Me, SetDefaults)
        _OptimisationOptions = New OptimisationOptions(Me, SetDefaults)
        _Economics = New EconomicsOptions(Me, SetDefaults)
        _FuelConsumption = New FuelConsumptionOptions(Me, SetDefaults)
    End Sub

    ''' <summary>
    ''' The copy sits under parentIn, not under itemToClone's parent. Each child is built from its
    ''' counterpart in itemToClone, and the schema element is shared with it rather than looked up
    ''' again.
    ''' </summary>
    Public Sub New(parentIn As Network, itemToClone As NetworkOptionsSection)
        parentNetwork = parentIn
        schemaElement = itemToClone.Schema

        _NetworkTimings = New NetworkTimings(Me, itemToClone._NetworkTimings)
        _SignalsOptions = New SignalsOptions(Me, itemToClone._SignalsOptions)
        _TrafficOptions = New TrafficOptionsSection(Me, itemToClone._TrafficOptions)
        _OptimisationOptions = New OptimisationOptions(Me, itemToClone._OptimisationOptions)
        _Economics = New EconomicsOptions(Me, itemToClone._Economics)
        _FuelConsumption = New FuelConsumptionOptions(Me, itemToClone._FuelConsumption)

    End Sub


    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property


    ''' <summary>
    ''' Children are disposed and released only on the first call with Disposing True. disposedValue
    ''' is set even when Disposing is False, so a later Dispose(True) skips the children.
    ''' </summary>
    Protected Overridable Sub Dispose(Disposing As Boolean)
        If Not disposedValue AndAlso Disposing Then
            _NetworkTimings.Dispose() : _NetworkTimings = Nothing
            _SignalsOptions.Dispose() : _SignalsOptions = Nothing
            _TrafficOptions.Dispose() : _TrafficOptions = Nothing
            _OptimisationOptions.Dispose() : _OptimisationOptions = Nothing
            _Economics.Dispose() : _Economics = Nothing
            _FuelConsumption.Dispose() : _FuelConsumption = Nothing

            parentNetwork = Nothing
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' SuppressFinalize follows the usual dispose pattern, so the runtime does not finalize an
        ' object whose cleanup has already run.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' parentIn is narrowed to Network implicitly, so any other IModelObject type throws here. The
    ''' result is a copy of this section under parentIn, into which AddChild then merges this
    ''' section's children again.
    ''' </summary>
    Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim network As Network = parentIn
        Dim item As New NetworkOptionsSection(network, Me)
        item.AddChild(Me)

        Return item
    End Function


    Public Sub AddChild(itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' itemToCopy must be a NetworkOptionsSection, or the implicit cast throws. Each child copies
        ' from its counterpart.
        Dim item As NetworkOptionsSection = itemToCopy

        _NetworkTimings.AddChild(item._NetworkTimings)
        _SignalsOptions.AddChild(item._SignalsOptions)
        _TrafficOptions.AddChild(item._TrafficOptions)
        _OptimisationOptions.AddChild(item._OptimisationOptions)
        _Economics.AddChild(item._Economics)
        _FuelConsumption.AddChild(item._FuelConsumption)
    End Sub

    ''' <summary>
    ''' Each child element is found by name directly under node, and a missing one is skipped with
    ''' no error. For example, a node holding only NetworkTimings and Economics elements updates
    ''' just those two children and leaves the other four untouched.
    ''' </summary>
    Public Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
        Dim networkTimingsNode As XmlNode = node.SelectSingleNode("NetworkTimings")
        If networkTimingsNode IsNot Nothing Then
            _NetworkTimings.WriteXml(networkTimingsNode)
        End If
        Dim signalsOptionsNode As XmlNode = node.SelectSingleNode("SignalsOptions")
        If signalsOptionsNode IsNot Nothing Then
            _SignalsOptions.WriteXml(signalsOptionsNode)
        End If
        Dim trafficOptionsNode As XmlNode = node.SelectSingleNode("TrafficOptions")
        If trafficOptionsNode IsNot Nothing Then
            _TrafficOptions.WriteXml(trafficOptionsNode)
        End If
        Dim optimisationOptionsNode As XmlNode = node.SelectSingleNode("OptimisationOptions")
        If optimisationOptionsNode IsNot Nothing Then
            _OptimisationOptions.WriteXml(optimisationOptionsNode)
        End If
        Dim economicsNode As XmlNode = node.SelectSingleNode("Economics")
        If economicsNode IsNot Nothing Then
            _Economics.WriteXml(economicsNode)
        End If
        Dim fuelConsumptionNode As XmlNode = node.SelectSingleNode("FuelConsumption")
        If fuelConsumptionNode IsNot Nothing Then
            _FuelConsumption.WriteXml(fuelConsumptionNode)
        End If
    End Sub

    Public Sub WriteText(streamWriter As IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the schema check fails, nothing is written, not even the enclosing tags. When it
        ' passes, the children write in a fixed order between the tags.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
            streamWriter.WriteLine("<NetworkOptions>")
            _NetworkTimings.WriteText(streamWriter)
            _SignalsOptions.WriteText(streamWriter)
            _TrafficOptions.WriteText(streamWriter)
            _OptimisationOptions.WriteText(streamWriter)
            _Economics.WriteText(streamWriter)
            _FuelConsumption.WriteText(streamWriter)
            streamWriter.WriteLine("</NetworkOptions>")
        End If
    End Sub

    ''' <summary>
    ''' A single handler serves all six WithEvents children, so a child added later must also be
    ''' listed here for its changes to reach this section's listeners.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As Core.IHierarchyNode, info As Core.IDataChangeArgs) Handles _NetworkTimings.DataChangedEvent, _SignalsOptions.DataChangedEvent, _TrafficOptions.DataChangedEvent, _OptimisationOptions.DataChangedEvent, _Economics.DataChangedEvent, _FuelConsumption.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, info)
    End Sub

End Class
End Namespace
