' Holds one route's journey-time result values under a PathSegmentResults and moves them between
' XML input, other records and text output. A record's five fields are built either against the
' parent schema's "JourneyTimes" child, with optional default values, or from a source record's
' field schemas when it is cloned. Merge builds such a clone and uses AddChild to copy values
' across. WriteXml reads values from an XML node, and WriteText writes them inside a
' <JourneyTimes> element.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults

    ''' <summary>
    ''' Result record for one route's journey times, held under a PathSegmentResults. Each value is a
    ''' child field whose DataChanged is passed on unchanged through this record's own DataChanged
    ''' event.
    ''' </summary>
    Public Class ResultsJourneyTimes
        Implements IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes

        ''' <summary>
        ''' Cleared by Dispose(True), after which Parent returns Nothing.
        ''' </summary>
        Private _parent As PathSegmentResults
        ''' <summary>
        ''' Taken from the parent schema's "JourneyTimes" child, or from the cloned record's schema.
        ''' </summary>
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Each field is in the Handles list of OnChildDataChanged. A new field also needs adding
        ''' to the constructors, Dispose, AddChild, WriteXml and WriteText.
        ''' </summary>
        Private WithEvents _DistanceTravelled As DoubleField
        Private WithEvents _TimeSpent As DoubleField
        Private WithEvents _MeanJourneySpeed As SpeedNode
        Private WithEvents _JourneyTimePerPCU As DoubleField
        Private WithEvents _RouteJourneyTime As DoubleField
        Private _isDisposed As Boolean

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As PathSegmentResults
            Get
                Return _parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

#Region "Properties"
        <CollectionItem(True, False)>
        Public ReadOnly Property DistanceTravelled As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.DistanceTravelled
            Get
                Return _DistanceTravelled
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TimeSpent As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.TimeSpent
            Get
                Return _TimeSpent
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanJourneySpeed As SpeedNode Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.MeanJourneySpeed
            Get
                Return _MeanJourneySpeed
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property JourneyTimePerPCU As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.JourneyTimePerPCU
            Get
                Return _JourneyTimePerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property RouteJourneyTime As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.RouteJourneyTime
            Get
                Return _RouteJourneyTime
            End Get
        End Property
#End Region

        Public Sub New(parentIn As PathSegmentResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must be non-null, because its schema is indexed by "JourneyTimes" before any
        ''' field is built. When SetDefaults is False the fields get no initial value from
        ''' InitializeFieldValue.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentResults, SetDefaults As Boolean)
            _parent = parentIn
            _schema = _parent.Schema.Children("JourneyTimes")
            _DistanceTravelled = New DoubleField(Me, "DistanceTravelled")
            _TimeSpent = New DoubleField(Me, "TimeSpent")
            _MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")
            _JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")
            _RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_DistanceTravelled)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimeSpent)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanJourneySpeed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_JourneyTimePerPCU)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_RouteJourneyTime)
            End If
        End Sub

        ''' <summary>
        ''' Shares the source fields' schema objects and copies no values; Merge follows this with
        ''' AddChild.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentResults, itemToClone As ResultsJourneyTimes)
            _parent = parentIn
            _schema = itemToClone.Schema
            _DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)
            _TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)
            _MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
            _JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
            _RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' A repeated call skips the release because _isDisposed is already True.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _isDisposed Then
                If disposing Then
                    _DistanceTravelled.Dispose()
                    _DistanceTravelled = Nothing
                    _TimeSpent.Dispose()
                    _TimeSpent = Nothing
                    _MeanJourneySpeed.Dispose()
                    _MeanJourneySpeed = Nothing
                    _JourneyTimePerPCU.Dispose()
                    _JourneyTimePerPCU = Nothing
                    _RouteJourneyTime.Dispose()
                    _RouteJourneyTime = Nothing
                    _parent = Nothing
                End If
            End If
            ' Set even for Dispose(False) or a second call, so the first call of any kind decides
            ' whether the fields are released.
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Throws InvalidCastException unless newParent is a PathSegmentResults. The result is a new
        ''' record under newParent with this record's values, and this record is left as it is.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' DirectCast throws InvalidCastException for any other parent type, before the clone
            ' is made.
            Dim parentSection As PathSegmentResults = DirectCast(newParent, PathSegmentResults)
            Dim clone As New ResultsJourneyTimes(parentSection, Me)
            ' Fills the empty clone from this record, field by field.
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Replaces each of the five values through CopyFrom with the same-named field of source. A
        ''' source of any other type throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As ResultsJourneyTimes = DirectCast(source, ResultsJourneyTimes)
            _DistanceTravelled.CopyFrom(other._DistanceTravelled)
            _TimeSpent.CopyFrom(other._TimeSpent)
            _MeanJourneySpeed.CopyFrom(other._MeanJourneySpeed)
            _JourneyTimePerPCU.CopyFrom(other._JourneyTimePerPCU)
            _RouteJourneyTime.CopyFrom(other._RouteJourneyTime)
        End Sub

        ''' <summary>
        ''' Despite its name, this loads values from node's children instead of writing them. Each
        ''' child is optional; a node with only &lt;TimeSpent&gt; updates TimeSpent and leaves the
        ''' other four as they were.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            Dim distanceNode As XmlNode = node.SelectSingleNode("DistanceTravelled")
            If distanceNode IsNot Nothing Then
                _DistanceTravelled.LoadFromXml(distanceNode)
            End If
            Dim timeNode As XmlNode = node.SelectSingleNode("TimeSpent")
            If timeNode IsNot Nothing Then
                _TimeSpent.LoadFromXml(timeNode)
            End If
            Dim speedNode As XmlNode = node.SelectSingleNode("MeanJourneySpeed")
            If speedNode IsNot Nothing Then
                _MeanJourneySpeed.LoadFromXml(speedNode)
            End If
            Dim perPcuNode As XmlNode = node.SelectSingleNode("JourneyTimePerPCU")
            If perPcuNode IsNot Nothing Then
                _JourneyTimePerPCU.LoadFromXml(perPcuNode)
            End If
            Dim routeNode As XmlNode = node.SelectSingleNode("RouteJourneyTime")
            If routeNode IsNot Nothing Then
                _RouteJourneyTime.LoadFromXml(routeNode)
            End If
        End Sub

        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            ' If the schema check fails, the record writes nothing, not even the <JourneyTimes>
            ' wrapper.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                ' Only the wrapper tags end their lines, so the five child elements are written
                ' together on a single line.
                writer.WriteLine("<JourneyTimes>")
                Dim value As String = _DistanceTravelled.ToXmlValue()
                ' An empty value is written as a self-closing tag. A value text of 120 gives
                ' <DistanceTravelled>120</DistanceTravelled>, while "" gives <DistanceTravelled/>.
                If value = "" Then
                    writer.Write("<DistanceTravelled/>")
                Else
                    writer.Write("<DistanceTravelled>" & value & "</DistanceTravelled>")
                End If
                value = _TimeSpent.ToXmlValue()
                If value = "" Then
                    writer.Write("<TimeSpent/>")
                Else
                    writer.Write("<TimeSpent>" & value & "</TimeSpent>")
                End If
                value = _MeanJourneySpeed.ToXmlValue()
                If value = "" Then
                    writer.Write("<MeanJourneySpeed/>")
                Else
                    writer.Write("<MeanJourneySpeed>" & value & "</MeanJourneySpeed>")
                End If
                value = _JourneyTimePerPCU.ToXmlValue()
                If value = "" Then
                    writer.Write("<JourneyTimePerPCU/>")
                Else
                    writer.Write("<JourneyTimePerPCU>" & value & "</JourneyTimePerPCU>")
                End If
                value = _RouteJourneyTime.ToXmlValue()
                If value = "" Then
                    writer.Write("<RouteJourneyTime/>")
                Else
                    writer.Write("<RouteJourneyTime>" & value & "</RouteJourneyTime>")
                End If
                writer.WriteLine("</JourneyTimes>")
            End If
        End Sub

        ''' <summary>
        ''' Listeners receive the changed field as sender, not this record.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
    End Class

End Namespace
