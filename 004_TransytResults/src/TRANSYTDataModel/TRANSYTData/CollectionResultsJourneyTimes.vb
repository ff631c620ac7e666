' Holds the journey-time results block of a results collection: five numeric nodes, each built
' against a schema found under the parent's "JourneyTimes" schema child. An instance is created
' either from a parent, with optional default values, or as an empty copy of another instance,
' which Merge then fills through AddChild. WriteXml loads values from matching child elements of
' an XML node. WriteText emits a <JourneyTimes> element when the schema is permitted. Change
' events from every field are re-raised as this object's own DataChangedEvent, and Dispose
' releases the fields and the parent link.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Xml
Imports System.IO

Namespace TRANSYTDataModel.TRANSYTData
    Public Class CollectionResultsJourneyTimes
        Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes

        ''' <summary>
        ''' Raised by DataChangeEventHandler when any of the five child nodes reports a change; the
        ''' sender passed on is the child node, not this object.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set by each constructor and cleared only by Dispose; Merge attaches the copy to whatever
        ''' parent it is given, not to this one.
        ''' </summary>
        Private _Parent As CollectionResults

        Public ReadOnly Property Parent() As CollectionResults
            Get
                Return Me._Parent
            End Get
        End Property

        ''' <summary>
        ''' Private implementation of the interface Parent, so code that only sees IHierarchyNode
        ''' still gets the same CollectionResults reference that Parent returns.
        ''' </summary>
        Private ReadOnly Property Parent1() As Core.IModelObject _
        Implements Core.IHierarchyNode.Parent
            Get
                Return Me._Parent
            End Get
        End Property

        ''' <summary>
        ''' Fixed at construction, either by lookup under the parent's schema or by taking the
        ''' schema of the instance being cloned; WriteText passes it to PermittedTrafficChecker.
        ''' </summary>
        Private ReadOnly StaticSchema As SchemaModel.SchemaElement

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return Me.StaticSchema
            End Get
        End Property

        Private WithEvents _DistanceTravelled As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> Public ReadOnly Property DistanceTravelled() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.DistanceTravelled
            Get
                Return Me._DistanceTravelled
            End Get
        End Property

        Private WithEvents _TimeSpent As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> Public ReadOnly Property TimeSpent() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.TimeSpent
            Get
                Return Me._TimeSpent
            End Get
        End Property

        Private WithEvents _MeanJourneySpeed As DataTypes.SpeedNode
        <Core.CollectionItem(True, False)> Public ReadOnly Property MeanJourneySpeed() As DataTypes.SpeedNode Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.MeanJourneySpeed
            Get
                Return Me._MeanJourneySpeed
            End Get
        End Property

        Private WithEvents _JourneyTimePerPCU As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> Public ReadOnly Property JourneyTimePerPCU() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.JourneyTimePerPCU
            Get
                Return Me._JourneyTimePerPCU
            End Get
        End Property

        Private WithEvents _RouteJourneyTime As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> Public ReadOnly Property RouteJourneyTime() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.RouteJourneyTime
            Get
                Return Me._RouteJourneyTime
            End Get
        End Property

        ''' <summary>
        ''' Shortcut for the usual case, where every field starts from its initialized default
        ''' value.
        ''' </summary>
        Public Sub New(ByVal parentIn As CollectionResults)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As CollectionResults, ByVal SetDefaults As Boolean)

            Me._Parent = parentIn
            ' Requires parentIn to already expose a Schema with a child named "JourneyTimes".
            Me.StaticSchema = Me._Parent.Schema.Children.Item("JourneyTimes")

            ' Each node gets this object as owner and an element name; WriteXml and WriteText use
            ' the same names for the XML elements.
            Me._DistanceTravelled = New DataTypes.DoubleField(Me, "DistanceTravelled")
            Me._TimeSpent = New DataTypes.DoubleField(Me, "TimeSpent")
            Me._MeanJourneySpeed = New DataTypes.SpeedNode(Me, "MeanJourneySpeed")
            Me._JourneyTimePerPCU = New DataTypes.DoubleField(Me, "JourneyTimePerPCU")
            Me._RouteJourneyTime = New DataTypes.DoubleField(Me, "RouteJourneyTime")

            ' Passing False skips InitializeFieldValue, leaving each node as its constructor made
            ' it.
            If SetDefaults Then
                Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DistanceTravelled)
                Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TimeSpent)
                Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanJourneySpeed)
                Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._JourneyTimePerPCU)
                Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RouteJourneyTime)
            End If

        End Sub

        ''' <summary>
        ''' Builds an instance shaped like itemToClone but holding none of its values: it reuses the
        ''' source's schema objects instead of looking them up under parentIn, and leaves the
        ''' copying of values to AddChild, as Merge does.
        ''' </summary>
        Public Sub New(ByVal parentIn As CollectionResults, ByVal itemToClone As CollectionResultsJourneyTimes)

            Me._Parent = parentIn
            Me.StaticSchema = itemToClone.Schema

            ' Built from the source field schemas, so the new nodes have the same field
            ' definitions as itemToClone's nodes.
            Me._DistanceTravelled = New DataTypes.DoubleField(Me, itemToClone._DistanceTravelled.Schema)
            Me._TimeSpent = New DataTypes.DoubleField(Me, itemToClone._TimeSpent.Schema)
            Me._MeanJourneySpeed = New DataTypes.SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
            Me._JourneyTimePerPCU = New DataTypes.DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
            Me._RouteJourneyTime = New DataTypes.DoubleField(Me, itemToClone._RouteJourneyTime.Schema)

        End Sub

#Region " IDisposable Support "
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean _
        Implements Core.IModelObject.IsDisposed
            Get
                Return Me._IsDisposed
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag means only the first call disposes the children; later calls skip straight
            ' to setting the flag again.
            If Not Me._IsDisposed Then
                If disposing Then

                    Me._DistanceTravelled.Dispose()
                    Me._DistanceTravelled = Nothing
                    Me._TimeSpent.Dispose()
                    Me._TimeSpent = Nothing
                    Me._MeanJourneySpeed.Dispose()
                    Me._MeanJourneySpeed = Nothing
                    Me._JourneyTimePerPCU.Dispose()
                    Me._JourneyTimePerPCU = Nothing
                    Me._RouteJourneyTime.Dispose()
                    Me._RouteJourneyTime = Nothing

                    ' Clearing the reference makes Parent return Nothing after disposal.
                    Me._Parent = Nothing

                End If
            End If
            ' Set even when disposing is False, so a later Dispose(True) will not release the
            ' child nodes.
            Me._IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Produces a copy attached to the given parent in two steps: the clone constructor builds
        ''' empty nodes with matching schemas, then AddChild copies every value from this instance.
        ''' The argument must be a CollectionResults, or DirectCast throws InvalidCastException.
        ''' </summary>
        Public Function Merge(ByVal parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim CastParent As CollectionResults = DirectCast(parent, CollectionResults)
            Dim NewItem As New CollectionResultsJourneyTimes(CastParent, Me)
            NewItem.AddChild(Me)
            Return NewItem
        End Function

        ''' <summary>
        ''' Adds nothing: it overwrites all five field values with those of another
        ''' CollectionResultsJourneyTimes, field by field. Passing any other IHierarchyNode type
        ''' makes DirectCast throw InvalidCastException.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            Dim CastItemToCopy As CollectionResultsJourneyTimes = DirectCast(itemToCopy, CollectionResultsJourneyTimes)

            Me._DistanceTravelled.CopyFrom(CastItemToCopy._DistanceTravelled)
            Me._TimeSpent.CopyFrom(CastItemToCopy._TimeSpent)
            Me._MeanJourneySpeed.CopyFrom(CastItemToCopy._MeanJourneySpeed)
            Me._JourneyTimePerPCU.CopyFrom(CastItemToCopy._JourneyTimePerPCU)
            Me._RouteJourneyTime.CopyFrom(CastItemToCopy._RouteJourneyTime)

        End Sub

        ''' <summary>
        ''' Reads rather than writes: for each field it looks for a child element of the same name
        ''' directly under xmlNode and loads it. A missing element leaves that field's current value
        ''' unchanged.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml

            Dim xmlSubNode As XmlNode

            xmlSubNode = xmlNode.SelectSingleNode("DistanceTravelled")
            If Not xmlSubNode Is Nothing Then Me._DistanceTravelled.LoadFromXml(xmlSubNode)
            xmlSubNode = xmlNode.SelectSingleNode("TimeSpent")
            If Not xmlSubNode Is Nothing Then Me._TimeSpent.LoadFromXml(xmlSubNode)
            xmlSubNode = xmlNode.SelectSingleNode("MeanJourneySpeed")
            If Not xmlSubNode Is Nothing Then Me._MeanJourneySpeed.LoadFromXml(xmlSubNode)
            xmlSubNode = xmlNode.SelectSingleNode("JourneyTimePerPCU")
            If Not xmlSubNode Is Nothing Then Me._JourneyTimePerPCU.LoadFromXml(xmlSubNode)
            xmlSubNode = xmlNode.SelectSingleNode("RouteJourneyTime")
            If Not xmlSubNode Is Nothing Then Me._RouteJourneyTime.LoadFromXml(xmlSubNode)

        End Sub

        ''' <summary>
        ''' When PermittedTrafficChecker rejects this schema, nothing is written, not even an empty
        ''' wrapper element.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

            If Not (TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, StaticSchema)) Then
                Return
            End If

            Dim strValue As String

            ' Only the opening and closing tags end with a line break, so the five field elements
            ' share a line with the closing tag. For example, values "" and "12.5" for the first
            ' two fields give "<DistanceTravelled/><TimeSpent>12.5</TimeSpent>…</JourneyTimes>" on
            ' one line.
            streamWriter.WriteLine("<JourneyTimes>")

            strValue = Me._DistanceTravelled.ToXmlValue()
            ' An empty value string becomes a self-closing element, so each of the five field
            ' elements appears in the output whatever its value.
            If strValue = "" Then
                streamWriter.Write("<DistanceTravelled/>")
            Else
                streamWriter.Write("<DistanceTravelled>" & strValue & "</DistanceTravelled>")
            End If

            strValue = Me._TimeSpent.ToXmlValue()
            If strValue = "" Then
                streamWriter.Write("<TimeSpent/>")
            Else
                streamWriter.Write("<TimeSpent>" & strValue & "</TimeSpent>")
            End If

            strValue = Me._MeanJourneySpeed.ToXmlValue()
            If strValue = "" Then
                streamWriter.Write("<MeanJourneySpeed/>")
            Else
                streamWriter.Write("<MeanJourneySpeed>" & strValue & "</MeanJourneySpeed>")
            End If

            strValue = Me._JourneyTimePerPCU.ToXmlValue()
            If strValue = "" Then
                streamWriter.Write("<JourneyTimePerPCU/>")
            Else
                streamWriter.Write("<JourneyTimePerPCU>" & strValue & "</JourneyTimePerPCU>")
            End If

            strValue = Me._RouteJourneyTime.ToXmlValue()
            If strValue = "" Then
                streamWriter.Write("<RouteJourneyTime/>")
            Else
                streamWriter.Write("<RouteJourneyTime>" & strValue & "</RouteJourneyTime>")
            End If

            streamWriter.WriteLine("</JourneyTimes>")

        End Sub

        ''' <summary>
        ''' One handler serves all five WithEvents fields; forwarding the original sender lets
        ''' listeners tell which field changed.
        ''' </summary>
        Private Sub DataChangeEventHandler(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _
         _DistanceTravelled.DataChangedEvent, _
         _TimeSpent.DataChangedEvent, _
         _MeanJourneySpeed.DataChangedEvent, _
         _JourneyTimePerPCU.DataChangedEvent, _
         _RouteJourneyTime.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

    End Class
End Namespace
