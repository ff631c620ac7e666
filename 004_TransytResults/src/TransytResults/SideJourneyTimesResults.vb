' Holds the journey-time results for one side result: distance travelled, time spent, mean journey
' speed, journey time per PCU and route journey time. Each value is a data item that this object
' owns. The schema is the parent's "JourneyTimes" child, or the source's schema when cloning.
' Merge first builds a copy with empty fields, then fills it through AddChild. WriteXml loads
' values from matching child elements. WriteText emits a <JourneyTimes> element only when the
' permission check passes. Each field's change event is re-raised as this object's
' DataChangedEvent.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class SideJourneyTimesResults
    Implements IDisposable, IModelObject, IResultsJourneyTimes
#Region " Private Data "
    ''' <summary>
    ''' The owning side result, which supplies the schema in the defaulting constructor. Dispose
    ''' clears this reference but does not dispose the parent.
    ''' </summary>
    Private _Parent As SideResults
    ''' <summary>
    ''' All five fields are declared WithEvents so that the Handles clause on OnDataChanged can
    ''' subscribe to them. A field left out of that clause would not pass its changes upward.
    ''' </summary>
    Private WithEvents _DistanceTravelled As DoubleField
    Private WithEvents _TimeSpent As DoubleField
    Private WithEvents _MeanJourneySpeed As SpeedNode
    Private WithEvents _JourneyTimePerPCU As DoubleField
    Private WithEvents _RouteJourneyTime As DoubleField
#End Region
#Region " Public interface  "
    Public ReadOnly Property Parent() As SideResults
        Get
            Return Me._Parent
        End Get
    End Property

    ''' <summary>
    ''' Interface-facing Parent for IHierarchyNode, returning the same object as the typed Parent
    ''' property.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me._Parent
        End Get
    End Property

    ''' <summary>
    ''' The getters return the live field objects, so callers change values in place on the field
    ''' rather than through a setter here.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property DistanceTravelled() As DoubleField Implements IResultsJourneyTimes.DistanceTravelled
        Get
            Return _DistanceTravelled
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property TimeSpent() As DoubleField Implements IResultsJourneyTimes.TimeSpent
        Get
            Return _TimeSpent
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanJourneySpeed() As SpeedNode Implements IResultsJourneyTimes.MeanJourneySpeed
        Get
            Return _MeanJourneySpeed
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property JourneyTimePerPCU() As DoubleField Implements IResultsJourneyTimes.JourneyTimePerPCU
        Get
            Return _JourneyTimePerPCU
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property RouteJourneyTime() As DoubleField Implements IResultsJourneyTimes.RouteJourneyTime
        Get
            Return _RouteJourneyTime
        End Get
    End Property
#End Region
#Region " Constructors "

    ''' <summary>
    ''' Chains to the two-argument constructor with SetDefaults True.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As SideResults, ByVal SetDefaults As Boolean)

        ' Init parent
        Me._Parent = parentIn
        ' Requires the parent's schema to have a "JourneyTimes" child. The schema is set before
        ' the fields receive Me.
        Me._Schema = Me._Parent.Schema.Children("JourneyTimes")

        ' Create list
        Me._DistanceTravelled = New DoubleField(Me, "DistanceTravelled")
        Me._TimeSpent = New DoubleField(Me, "TimeSpent")
        Me._MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")
        Me._JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")
        Me._RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")

        ' InitializeFieldValue runs for each field only when SetDefaults is True. Otherwise the
        ' fields keep whatever state their own constructors give them.
        If (SetDefaults) Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DistanceTravelled)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TimeSpent)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanJourneySpeed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._JourneyTimePerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RouteJourneyTime)
        End If

    End Sub

    '----------------------------------------------------------------------------------

    Public Sub New(ByVal parentIn As SideResults, ByVal itemToClone As SideJourneyTimesResults)

        ' Init parent
        Me._Parent = parentIn
        ' Clone path: there is no parent schema lookup, no defaulting and no value copy. The new
        ' fields only take the source fields' schemas, and Merge copies the values afterwards.
        Me._Schema = itemToClone.Schema

        ' Create list
        Me._DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)
        Me._TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)
        Me._MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
        Me._JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
        Me._RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)

    End Sub

#End Region
#Region " XML "

    ''' <summary>
    ''' Reads rather than writes: each field looks for a child element named after it and loads from
    ''' it when that element is present.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

        Dim XmlNode_DistanceTravelled As System.Xml.XmlNode
        Dim XmlNode_TimeSpent As System.Xml.XmlNode
        Dim XmlNode_MeanJourneySpeed As System.Xml.XmlNode
        Dim XmlNode_JourneyTimePerPCU As System.Xml.XmlNode
        Dim XmlNode_RouteJourneyTime As System.Xml.XmlNode

        ' Try to find data
        XmlNode_DistanceTravelled = xmlNode.SelectSingleNode("DistanceTravelled")
        XmlNode_TimeSpent = xmlNode.SelectSingleNode("TimeSpent")
        XmlNode_MeanJourneySpeed = xmlNode.SelectSingleNode("MeanJourneySpeed")
        XmlNode_JourneyTimePerPCU = xmlNode.SelectSingleNode("JourneyTimePerPCU")
        XmlNode_RouteJourneyTime = xmlNode.SelectSingleNode("RouteJourneyTime")

        ' Process data if found
        If (Not XmlNode_DistanceTravelled Is Nothing) Then Me._DistanceTravelled.LoadFromXml(XmlNode_DistanceTravelled)
        ' Absent elements are skipped. For example, a node holding only <TimeSpent> changes
        ' TimeSpent and leaves the other four fields as they were.
        If (Not XmlNode_TimeSpent Is Nothing) Then Me._TimeSpent.LoadFromXml(XmlNode_TimeSpent)
        If (Not XmlNode_MeanJourneySpeed Is Nothing) Then Me._MeanJourneySpeed.LoadFromXml(XmlNode_MeanJourneySpeed)
        If (Not XmlNode_JourneyTimePerPCU Is Nothing) Then Me._JourneyTimePerPCU.LoadFromXml(XmlNode_JourneyTimePerPCU)
        If (Not XmlNode_RouteJourneyTime Is Nothing) Then Me._RouteJourneyTime.LoadFromXml(XmlNode_RouteJourneyTime)

    End Sub

    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText

        ' When the schema is not permitted for this object, the method returns without writing
        ' anything.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then

            Dim strData As String

            ' Start element
            streamWriter.WriteLine("<JourneyTimes>")

            ' Fields go out in a fixed order, all on one line. An empty value gives a self-closing
            ' tag such as <DistanceTravelled/>. Otherwise the text is wrapped as is, so "12.5"
            ' becomes <DistanceTravelled>12.5</DistanceTravelled>.
            strData = Me._DistanceTravelled.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<DistanceTravelled/>")
            Else
                streamWriter.Write("<DistanceTravelled>" & strData & "</DistanceTravelled>")
            End If

            strData = Me._TimeSpent.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<TimeSpent/>")
            Else
                streamWriter.Write("<TimeSpent>" & strData & "</TimeSpent>")
            End If

            ' MeanJourneySpeed is a SpeedNode, but it is written the same way, through ToXmlValue.
            strData = Me._MeanJourneySpeed.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<MeanJourneySpeed/>")
            Else
                streamWriter.Write("<MeanJourneySpeed>" & strData & "</MeanJourneySpeed>")
            End If

            strData = Me._JourneyTimePerPCU.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<JourneyTimePerPCU/>")
            Else
                streamWriter.Write("<JourneyTimePerPCU>" & strData & "</JourneyTimePerPCU>")
            End If

            strData = Me._RouteJourneyTime.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<RouteJourneyTime/>")
            Else
                streamWriter.Write("<RouteJourneyTime>" & strData & "</RouteJourneyTime>")
            End If

            ' End Element
            streamWriter.WriteLine("</JourneyTimes>")

        End If

    End Sub

#End Region
#Region " Add Item + Reset + Schema "

    ''' <summary>
    ''' Assigned once in a constructor. Clones share the same SchemaElement as their source.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Me._Schema
        End Get
    End Property

#End Region
#Region " Dispose  "
    Private _isdisposed As Boolean = False

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me._isdisposed
        End Get
    End Property

    ''' <summary>
    ''' Releases the owned fields only when _disposing is True. IsDisposed becomes True in either
    ''' case, and later calls skip the body.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal _disposing As Boolean)

        If Not Me._isdisposed Then

            If (_disposing) Then

                ' Call Dispose on dispose of any owned data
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

                ' Drops the link to the parent without disposing it, since the parent is not owned
                ' by this object.
                Me._Parent = Nothing

            End If

        End If

        Me._isdisposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal _disposing As Boolean) above.
        Dispose(True)
        ' The explicit cleanup has already run, so no finalizer call is needed for this object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#Region " Clone_ "

    ''' <summary>
    ''' NewParent must be a SideResults, or DirectCast throws. The cloning constructor makes empty
    ''' fields with the right schemas, and AddChild(Me) then copies each value across. Without that
    ''' second step the returned copy would hold no values.
    ''' </summary>
    Public Function Merge(ByVal NewParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim NewParentResults As SideResults = DirectCast(NewParent, SideResults)
        Dim NewJourneyTimes As New SideJourneyTimesResults(NewParentResults, Me)
        NewJourneyTimes.AddChild(Me)
        Return NewJourneyTimes
    End Function

    '----------------------------------------------------------------------------------

    Public Sub AddChild(ByVal CopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' CopyFrom must be a SideJourneyTimesResults, or DirectCast throws. Each field takes its
        ' value from the matching field, and nothing is added as a new child.
        With DirectCast(CopyFrom, SideJourneyTimesResults)

            Me._DistanceTravelled.CopyFrom(._DistanceTravelled)
            Me._TimeSpent.CopyFrom(._TimeSpent)
            Me._MeanJourneySpeed.CopyFrom(._MeanJourneySpeed)
            Me._JourneyTimePerPCU.CopyFrom(._JourneyTimePerPCU)
            Me._RouteJourneyTime.CopyFrom(._RouteJourneyTime)

        End With
    End Sub

#End Region

#Region "DataChanged Event"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Re-raises each field's change with the field as sender. For example, a change to TimeSpent
    ''' reaches this object's listeners with the TimeSpent field and its original arguments.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

#End Region


End Class
End Namespace
