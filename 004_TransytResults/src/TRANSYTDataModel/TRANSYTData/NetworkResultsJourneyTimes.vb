' Holds the network-wide journey-time results as five child value nodes under a parent
' NetworkResults node, and moves them between XML, text output and copies. The constructor finds
' this node's schema under the parent and creates each child against it. Merge builds an empty
' copy with the clone constructor and then fills its values through AddChild. WriteXml loads child
' values from an XML element, and WriteText emits them as an XML fragment only when the
' permitted-traffic check passes. Every child's change event is re-raised from this node, so
' listeners above see a single stream.
Imports System.Xml

Namespace TRANSYTDataModel.TRANSYTData
Public Class NetworkResultsJourneyTimes
    Implements IDisposable,
               Core.IModelObject,
               IResultsJourneyTimes

    #Region "Events"
    ''' <summary>
    ''' Raised whenever any of the five child fields raises its own change event; the sender passed
    ''' on is that child, not this object.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    #End Region

    #Region "Parent Object"
    ''' <summary>
    ''' Set by each constructor and cleared to Nothing by Dispose(True), after which Parent returns
    ''' Nothing.
    ''' </summary>
    Private _parent As NetworkResults
    Public ReadOnly Property Parent() As NetworkResults
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Gives the same parent to code that walks the hierarchy through the interface rather than
    ''' through the concrete type.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property
    #End Region

    ''' <summary>
    ''' Fixed at construction: either the parent schema's child named JourneyTimes, or the very
    ''' schema object of the node being cloned.
    ''' </summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

    #Region "Sub Class Instances"
    ''' <summary>
    ''' Declared WithEvents so that OnChildDataChanged is attached on assignment and detached again
    ''' when Dispose sets the field to Nothing.
    ''' </summary>
    Private WithEvents _DistanceTravelled As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DistanceTravelled() As DataTypes.DoubleField Implements IResultsJourneyTimes.DistanceTravelled
        Get
            Return _DistanceTravelled
        End Get
    End Property

    Private WithEvents _TimeSpent As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TimeSpent() As DataTypes.DoubleField Implements IResultsJourneyTimes.TimeSpent
        Get
            Return _TimeSpent
        End Get
    End Property

    Private WithEvents _MeanJourneySpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MeanJourneySpeed() As DataTypes.SpeedNode Implements IResultsJourneyTimes.MeanJourneySpeed
        Get
            Return _MeanJourneySpeed
        End Get
    End Property

    Private WithEvents _JourneyTimePerPCU As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property JourneyTimePerPCU() As DataTypes.DoubleField Implements IResultsJourneyTimes.JourneyTimePerPCU
        Get
            Return _JourneyTimePerPCU
        End Get
    End Property

    Private WithEvents _RouteJourneyTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property RouteJourneyTime() As DataTypes.DoubleField Implements IResultsJourneyTimes.RouteJourneyTime
        Get
            Return _RouteJourneyTime
        End Get
    End Property
    #End Region

    #Region "private member variables"
    Private _disposed As Boolean
    #End Region

    #Region "Constructors"
    ''' <summary>
    ''' Shortcut for a node whose five fields are all run through InitializeFieldValue.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults)
        Call Me.New(parentIn, True)
    End Sub 'New


    ''' <summary>
    ''' parentIn must already carry its schema, because the JourneyTimes element is looked up among
    ''' its children before any field is made.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults, ByVal SetDefaults As Boolean)
        _parent = parentIn
        _schema = _parent.Schema.Children.Item("JourneyTimes")

        ' _schema is assigned above before these children are built, since each child receives
        ' this partly built node as its owner.
        _DistanceTravelled = New DataTypes.DoubleField(Me, "DistanceTravelled")
        _TimeSpent = New DataTypes.DoubleField(Me, "TimeSpent")
        _MeanJourneySpeed = New DataTypes.SpeedNode(Me, "MeanJourneySpeed")
        _JourneyTimePerPCU = New DataTypes.DoubleField(Me, "JourneyTimePerPCU")
        _RouteJourneyTime = New DataTypes.DoubleField(Me, "RouteJourneyTime")

        ' With SetDefaults False, InitializeFieldValue is skipped and the fields keep whatever
        ' state their own constructors gave them.
        If SetDefaults Then
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DistanceTravelled)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimeSpent)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanJourneySpeed)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_JourneyTimePerPCU)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RouteJourneyTime)
        End If
    End Sub


    ''' <summary>
    ''' Builds a shell that matches itemToClone: it reuses the source's schema objects but copies no
    ''' values. Merge follows it with AddChild to bring the values across.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults, ByVal itemToClone As NetworkResultsJourneyTimes)
        _parent = parentIn
        _schema = itemToClone.Schema

        _DistanceTravelled = New DataTypes.DoubleField(Me, itemToClone._DistanceTravelled.Schema)
        _TimeSpent = New DataTypes.DoubleField(Me, itemToClone._TimeSpent.Schema)
        _MeanJourneySpeed = New DataTypes.SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
        _JourneyTimePerPCU = New DataTypes.DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
        _RouteJourneyTime = New DataTypes.DoubleField(Me, itemToClone._RouteJourneyTime.Schema)

    End Sub
    #End Region

    #Region "Dispose"
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property 'IsDisposed


    ''' <summary>
    ''' The child disposals run only once and only when disposing is True. _disposed is set either
    ''' way, so any later call does nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                Call _DistanceTravelled.Dispose()
                _DistanceTravelled = Nothing

                Call _TimeSpent.Dispose()
                _TimeSpent = Nothing

                Call _MeanJourneySpeed.Dispose()
                _MeanJourneySpeed = Nothing

                Call _JourneyTimePerPCU.Dispose()
                _JourneyTimePerPCU = Nothing

                Call _RouteJourneyTime.Dispose()
                _RouteJourneyTime = Nothing


                '     Note that owner objects are responsible for disposing parent objects
                '     No need to call it here.
                _parent = Nothing
            End If
        End If
        _disposed = True
    End Sub 'Dispose


    ''' <summary>
    ''' After this call the five child properties and Parent all return Nothing.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub 'Dispose


    #End Region

    #Region "Clone"
    ''' <summary>
    ''' parentIn is converted to NetworkResults at run time, so passing any other IModelObject
    ''' throws InvalidCastException before a copy is made.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim newParent As NetworkResults = parentIn
        Dim newCopy As New NetworkResultsJourneyTimes(newParent, Me)
        ' The copy pulls its values from this object, which is left unchanged. The result is a new
        ' node attached to newParent.
        newCopy.AddChild(Me)
        Return newCopy
    End Function 'Merge


    ''' <summary>
    ''' Copies the values of all five fields from original into this node's existing fields and adds
    ''' no child. original must be a NetworkResultsJourneyTimes, or the conversion throws.
    ''' </summary>
    Public Sub AddChild(ByVal original As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim _original As NetworkResultsJourneyTimes = original
        Call _DistanceTravelled.CopyFrom(_original._DistanceTravelled)
        Call _TimeSpent.CopyFrom(_original._TimeSpent)
        Call _MeanJourneySpeed.CopyFrom(_original._MeanJourneySpeed)
        Call _JourneyTimePerPCU.CopyFrom(_original._JourneyTimePerPCU)
        Call _RouteJourneyTime.CopyFrom(_original._RouteJourneyTime)
    End Sub 'AddChild
    #End Region

    #Region "Setup with Xml"
    ''' <summary>
    ''' Reads rather than writes: each direct child element of parentNode found by name is loaded
    ''' into the matching field. A field whose element is absent keeps its current value.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements Core.IModelObject.WriteXml
        Dim node As XmlNode

        node = parentNode.SelectSingleNode("DistanceTravelled")
        If Not (node Is Nothing) Then
            Call _DistanceTravelled.LoadFromXml(node)
        End If

        node = parentNode.SelectSingleNode("TimeSpent")
        If Not (node Is Nothing) Then
            Call _TimeSpent.LoadFromXml(node)
        End If

        node = parentNode.SelectSingleNode("MeanJourneySpeed")
        If Not (node Is Nothing) Then
            Call _MeanJourneySpeed.LoadFromXml(node)
        End If

        node = parentNode.SelectSingleNode("JourneyTimePerPCU")
        If Not (node Is Nothing) Then
            Call _JourneyTimePerPCU.LoadFromXml(node)
        End If

        node = parentNode.SelectSingleNode("RouteJourneyTime")
        If Not (node Is Nothing) Then
            Call _RouteJourneyTime.LoadFromXml(node)
        End If
    End Sub 'WriteXml


    ''' <summary>
    ''' Emits nothing at all when the permitted-traffic check rejects this schema. Otherwise the
    ''' open and close tags each end a line, and the five children are written between them in a
    ''' fixed order with no line breaks.
    ''' </summary>
    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
        If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            '   Start the XML Node
            writer.WriteLine("<" & "JourneyTimes" & ">")

            '   Write the children
            Dim strChild As String
            strChild = _DistanceTravelled.ToXmlValue()
            ' An empty value becomes a self-closing element. For example, an empty distance and a
            ' time whose ToXmlValue is 12.5 give <DistanceTravelled/><TimeSpent>12.5</TimeSpent>.
            If strChild = "" Then
                writer.Write("<" & "DistanceTravelled" & "/>")
            Else
                writer.Write("<" & "DistanceTravelled" & ">" & strChild & "</" & "DistanceTravelled" & ">")
            End If

            strChild = _TimeSpent.ToXmlValue()
            If strChild = "" Then
                writer.Write("<" & "TimeSpent" & "/>")
            Else
                writer.Write("<" & "TimeSpent" & ">" & strChild & "</" & "TimeSpent" & ">")
            End If

            strChild = _MeanJourneySpeed.ToXmlValue()
            If strChild = "" Then
                writer.Write("<" & "MeanJourneySpeed" & "/>")
            Else
                writer.Write("<" & "MeanJourneySpeed" & ">" & strChild & "</" & "MeanJourneySpeed" & ">")
            End If

            strChild = _JourneyTimePerPCU.ToXmlValue()
            If strChild = "" Then
                writer.Write("<" & "JourneyTimePerPCU" & "/>")
            Else
                writer.Write("<" & "JourneyTimePerPCU" & ">" & strChild & "</" & "JourneyTimePerPCU" & ">")
            End If

            strChild = _RouteJourneyTime.ToXmlValue()
            If strChild = "" Then
                writer.Write("<" & "RouteJourneyTime" & "/>")
            Else
                writer.Write("<" & "RouteJourneyTime" & ">" & strChild & "</" & "RouteJourneyTime" & ">")
            End If

            '   End the XML node
            writer.WriteLine("</" & "JourneyTimes" & ">")
        End If
    End Sub 'WriteText
    #End Region

    #Region "Event Handlers"
    ''' <summary>
    ''' One handler serves all five children and forwards sender and args unchanged.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub 'OnChildDataChanged
    #End Region

End Class 'NetworkResultsJourneyTimes
End Namespace
