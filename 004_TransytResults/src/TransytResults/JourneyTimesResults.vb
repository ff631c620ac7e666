' Holds five journey-time result values for one parent results node and moves them between the
' data model and XML. Construction looks up the "JourneyTimes" schema under the parent's schema
' and builds each field against this object; the default constructor then initialises every field.
' WriteXml fills the fields from child elements of an XML node, and WriteText writes a
' <JourneyTimes> block only when the schema is permitted for this object. Merge pairs the cloning
' constructor with AddChild to copy the values under a new parent. Field change events are
' re-raised as this object's DataChangedEvent, and Dispose releases the fields and the parent
' link.
Imports TRANSYTDataModel
Imports Framework.DataModel.Types
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
Public Class JourneyTimesResults
    Implements IDisposable
    Implements IModelObject
    Implements TRANSYTData.IResultsJourneyTimes


#Region "Class-Level Declarations"
    ''' <summary>
    ''' Re-raised by OnItemDataChanged with the field that changed as sender.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Owning results node; Dispose sets it to Nothing, so Parent returns Nothing afterwards.
    ''' </summary>
    Private myParentResultsLink As ResultsNode
    ''' <summary>
    ''' Fixed at construction: either the parent's "JourneyTimes" child schema or the schema of the
    ''' object being cloned. WriteText checks it before writing.
    ''' </summary>
    Private ReadOnly mySchema As SchemaElement
#End Region

#Region "Accessors (properties)"

    Public ReadOnly Property Parent() As ResultsNode
        Get
            Parent = myParentResultsLink
        End Get
    End Property

    ''' <summary>
    ''' Explicit IHierarchyNode member that returns the same parent as the public Parent, typed as
    ''' IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return myParentResultsLink
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements TRANSYTData.IResultsJourneyTimes.Schema
        Get
            Schema = mySchema
        End Get
    End Property

    'VARIABLES************************************

    Private WithEvents _DistanceTravelled As DoubleField
    ''' <summary>
    ''' Each backing field is WithEvents, so assigning it attaches OnItemDataChanged to its
    ''' DataChangedEvent and setting it to Nothing detaches it.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property DistanceTravelled() As DoubleField Implements TRANSYTData.IResultsJourneyTimes.DistanceTravelled
        Get
            DistanceTravelled = _DistanceTravelled
        End Get
    End Property


    Private WithEvents _TimeSpent As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property TimeSpent() As DoubleField Implements TRANSYTData.IResultsJourneyTimes.TimeSpent
        Get
            TimeSpent = _TimeSpent
        End Get
    End Property

    Private WithEvents _MeanJourneySpeed As SpeedNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanJourneySpeed() As SpeedNode Implements TRANSYTData.IResultsJourneyTimes.MeanJourneySpeed
        Get
            MeanJourneySpeed = _MeanJourneySpeed
        End Get
    End Property

    Private WithEvents _JourneyTimePerPCU As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property JourneyTimePerPCU() As DoubleField Implements TRANSYTData.IResultsJourneyTimes.JourneyTimePerPCU
        Get
            JourneyTimePerPCU = _JourneyTimePerPCU
        End Get
    End Property

    Private WithEvents _RouteJourneyTime As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property RouteJourneyTime() As DoubleField Implements TRANSYTData.IResultsJourneyTimes.RouteJourneyTime
        Get
            RouteJourneyTime = _RouteJourneyTime
        End Get
    End Property

#End Region

#Region "Constructors and Cloning Method"
    ''' <summary>
    ''' Equivalent to passing SetDefaults True, so all five fields are initialised.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsNode)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing and its schema must contain a "JourneyTimes" child, which is
    ''' looked up first. The parent link and schema are assigned before the fields are created, so
    ''' both exist by the time each field constructor is handed Me.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsNode, ByVal SetDefaults As Boolean)
        myParentResultsLink = parentIn
        Me.mySchema = myParentResultsLink.Schema.Children("JourneyTimes")

        'VARIABLES**********************************

        'Variable DistanceTravelled---------------------------------- 
        Me._DistanceTravelled = New DoubleField(Me, "DistanceTravelled")

        'Variable TimeSpent---------------------------------- 
        Me._TimeSpent = New DoubleField(Me, "TimeSpent")

        'Variable MeanJourneySpeed---------------------------------- 
        Me._MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")

        'Variable JourneyTimePerPCU---------------------------------- 
        Me._JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")

        'Variable RouteJourneyTime---------------------------------- 
        Me._RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")

        ' With SetDefaults False, InitializeFieldValue is skipped and each field keeps the state its
        ' constructor gave it.
        If SetDefaults Then
            'VARIABLES**********************************

            'Variable DistanceTravelled---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DistanceTravelled)

            'Variable TimeSpent---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TimeSpent)

            'Variable MeanJourneySpeed---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanJourneySpeed)

            'Variable JourneyTimePerPCU---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._JourneyTimePerPCU)

            'Variable RouteJourneyTime---------------------------------- 
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RouteJourneyTime)

        End If
    End Sub

    ''' <summary>
    ''' Shapes a copy for Merge. The schema comes from itemToClone instead of a lookup under
    ''' parentIn, and each field is built from the matching source field's schema. Values are
    ''' neither copied nor defaulted here; Merge copies them straight afterwards with AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsNode, ByVal itemToClone As JourneyTimesResults)
        myParentResultsLink = parentIn
        Me.mySchema = itemToClone.Schema

        'VARIABLES**********************************

        'Variable DistanceTravelled----------------------------------
        Me._DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)

        'Variable TimeSpent----------------------------------
        Me._TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)

        'Variable MeanJourneySpeed----------------------------------
        Me._MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)

        'Variable JourneyTimePerPCU----------------------------------
        Me._JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)

        'Variable RouteJourneyTime----------------------------------
        Me._RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)
    End Sub

    ''' <summary>
    ''' Creates a new object under parent with the cloning constructor, then copies this object's
    ''' five values into it with AddChild; Me is left as it was. parent must be a ResultsNode,
    ''' otherwise DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parentNode As ResultsNode = DirectCast(parent, ResultsNode)
        Dim cloned As New JourneyTimesResults(parentNode, Me)
        cloned.AddChild(Me)
        Return cloned
    End Function

#End Region

#Region "Copy Method"

    Public Sub AddChild(ByVal other As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Any other type makes DirectCast throw InvalidCastException. Nothing passes the cast,
        ' then raises NullReferenceException when the first CopyFrom reads its field.
        Dim otherNode As JourneyTimesResults = DirectCast(other, JourneyTimesResults)

        'VARIABLES**************************************************
        Me._DistanceTravelled.CopyFrom(otherNode._DistanceTravelled)
        Me._TimeSpent.CopyFrom(otherNode._TimeSpent)
        Me._MeanJourneySpeed.CopyFrom(otherNode._MeanJourneySpeed)
        Me._JourneyTimePerPCU.CopyFrom(otherNode._JourneyTimePerPCU)
        Me._RouteJourneyTime.CopyFrom(otherNode._RouteJourneyTime)
    End Sub
#End Region

#Region "XML Load Method"
    ''' <summary>
    ''' Loads rather than writes: each of the five fields is filled through LoadFromXml from the
    ''' direct child of xmlNode with the same name. A field whose element is missing keeps its
    ''' current value, so a node holding only TimeSpent changes only TimeSpent.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

        'VARIABLES**************************************************

        'Variable DistanceTravelled---------------------------------- 
        Dim cDistanceTravelledNode As XmlNode = xmlNode.SelectSingleNode("DistanceTravelled")
        If IsNothing(cDistanceTravelledNode) = False Then
            _DistanceTravelled.LoadFromXml(cDistanceTravelledNode)
        End If

        'Variable TimeSpent---------------------------------- 
        Dim cTimeSpentNode As XmlNode = xmlNode.SelectSingleNode("TimeSpent")
        If IsNothing(cTimeSpentNode) = False Then
            _TimeSpent.LoadFromXml(cTimeSpentNode)
        End If

        'Variable MeanJourneySpeed---------------------------------- 
        Dim cMeanJourneySpeedNode As XmlNode = xmlNode.SelectSingleNode("MeanJourneySpeed")
        If IsNothing(cMeanJourneySpeedNode) = False Then
            _MeanJourneySpeed.LoadFromXml(cMeanJourneySpeedNode)
        End If

        'Variable JourneyTimePerPCU---------------------------------- 
        Dim cJourneyTimePerPCUNode As XmlNode = xmlNode.SelectSingleNode("JourneyTimePerPCU")
        If IsNothing(cJourneyTimePerPCUNode) = False Then
            _JourneyTimePerPCU.LoadFromXml(cJourneyTimePerPCUNode)
        End If

        'Variable RouteJourneyTime---------------------------------- 
        Dim cRouteJourneyTimeNode As XmlNode = xmlNode.SelectSingleNode("RouteJourneyTime")
        If IsNothing(cRouteJourneyTimeNode) = False Then
            _RouteJourneyTime.LoadFromXml(cRouteJourneyTimeNode)
        End If
    End Sub
#End Region

#Region "XML Save Method"
    ''' <summary>
    ''' Writes nothing unless PermittedTrafficChecker allows mySchema for this object. Otherwise it
    ''' writes &lt;JourneyTimes&gt; and its closing tag on their own lines, with the five value
    ''' elements on one line between them. The fixed order and element names match what WriteXml
    ''' reads.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.mySchema) Then

            streamWriter.WriteLine("<JourneyTimes>")

            'VARIABLES************************************************** 

            'Variable DistanceTravelled---------------------------------- 
            Dim DistanceTravelledValue As String = _DistanceTravelled.ToXmlValue()
            ' An empty value becomes a self-closing tag, so every element appears in the output.
            ' Non-empty text is inserted between the tags as ToXmlValue returns it.
            If DistanceTravelledValue = "" Then
                streamWriter.Write("<DistanceTravelled/>")                'empty tag
            Else
                streamWriter.Write("<DistanceTravelled>" & DistanceTravelledValue & "</DistanceTravelled>")
            End If

            'Variable TimeSpent---------------------------------- 
            Dim TimeSpentValue As String = _TimeSpent.ToXmlValue()
            If TimeSpentValue = "" Then
                streamWriter.Write("<TimeSpent/>")                'empty tag
            Else
                streamWriter.Write("<TimeSpent>" & TimeSpentValue & "</TimeSpent>")
            End If

            'Variable MeanJourneySpeed---------------------------------- 
            Dim MeanJourneySpeedValue As String = _MeanJourneySpeed.ToXmlValue()
            ' For example, a value of "32.5" gives <MeanJourneySpeed>32.5</MeanJourneySpeed>, and
            ' "" gives <MeanJourneySpeed/>.
            If MeanJourneySpeedValue = "" Then
                streamWriter.Write("<MeanJourneySpeed/>")                'empty tag
            Else
                streamWriter.Write("<MeanJourneySpeed>" & MeanJourneySpeedValue & "</MeanJourneySpeed>")
            End If

            'Variable JourneyTimePerPCU---------------------------------- 
            Dim JourneyTimePerPCUValue As String = _JourneyTimePerPCU.ToXmlValue()
            If JourneyTimePerPCUValue = "" Then
                streamWriter.Write("<JourneyTimePerPCU/>")                'empty tag
            Else
                streamWriter.Write("<JourneyTimePerPCU>" & JourneyTimePerPCUValue & "</JourneyTimePerPCU>")
            End If

            'Variable RouteJourneyTime---------------------------------- 
            Dim RouteJourneyTimeValue As String = _RouteJourneyTime.ToXmlValue()
            If RouteJourneyTimeValue = "" Then
                streamWriter.Write("<RouteJourneyTime/>")                'empty tag
            Else
                streamWriter.Write("<RouteJourneyTime>" & RouteJourneyTimeValue & "</RouteJourneyTime>")
            End If

            ' Both tags lie inside the permission check, so the block is written whole or not at
            ' all.
            streamWriter.WriteLine("</JourneyTimes>")
        End If

    End Sub

#End Region

#Region "Change Notification"
    ''' <summary>
    ''' The handler for all five fields; it passes sender and args through unchanged so listeners on
    ''' this object see which field changed.
    ''' </summary>
    Private Sub OnItemDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
#End Region

#Region "Implementation of IDisposable"

    ''' <summary>
    ''' Becomes True on the first Dispose(Boolean) call, whatever the disposing argument.
    ''' </summary>
    Private _IsDisposed As Boolean 'for IDisposable

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            IsDisposed = _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' A repeat call does nothing because of the _IsDisposed guard. With disposing True, the fields
    ''' are disposed and cleared, which also unhooks their WithEvents handlers, and the parent link
    ''' is released; the value properties and Parent then return Nothing. With disposing False, only
    ''' the flag changes.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean) 'for IDisposable

        If Not _IsDisposed Then 'not already been disposed
            If disposing Then

                'disposable member variables need explicit disposal.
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

                myParentResultsLink = Nothing

            End If

        End If
        _IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Follows the usual IDisposable pattern: once Dispose(True) has cleaned up, the runtime
        ' skips any finalizer for this object.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
