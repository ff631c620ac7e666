' Holds the journey-time results under a tram results parent as five fields: distance travelled,
' time spent, mean journey speed, journey time per PCU and route journey time. It loads them from
' XML child elements, writes them back out as a <JourneyTimes> element, copies them between
' instances and disposes them. Each field is wired WithEvents, so its data-change events come out
' again as this object's DataChangedEvent. Merge depends on the cloning constructor building the
' fields first and AddChild copying the values in next.
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Every method below handles the same five fields in the same order; a new field has to be added
''' to each of them.
''' </summary>
Public Class TramJourneyTimesResults
    Implements IDisposable
    Implements IModelObject
    Implements IResultsJourneyTimes

    ''' <summary>
    ''' Raised only by Child_DataChanged; the sender is the child field that changed, not this
    ''' object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _Parent As TramResults
    Public ReadOnly Property Parent() As TramResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Gives IHierarchyNode callers the same TramResults as the public Parent property.
    ''' </summary>
    Private ReadOnly Property ParentNode() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    Private WithEvents _DistanceTravelled As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property DistanceTravelled() As DoubleField Implements IResultsJourneyTimes.DistanceTravelled
        Get
            Return _DistanceTravelled
        End Get
    End Property

    Private WithEvents _TimeSpent As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property TimeSpent() As DoubleField Implements IResultsJourneyTimes.TimeSpent
        Get
            Return _TimeSpent
        End Get
    End Property

    Private WithEvents _MeanJourneySpeed As SpeedNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanJourneySpeed() As SpeedNode Implements IResultsJourneyTimes.MeanJourneySpeed
        Get
            Return _MeanJourneySpeed
        End Get
    End Property

    Private WithEvents _JourneyTimePerPCU As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property JourneyTimePerPCU() As DoubleField Implements IResultsJourneyTimes.JourneyTimePerPCU
        Get
            Return _JourneyTimePerPCU
        End Get
    End Property

    Private WithEvents _RouteJourneyTime As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property RouteJourneyTime() As DoubleField Implements IResultsJourneyTimes.RouteJourneyTime
        Get
            Return _RouteJourneyTime
        End Get
    End Property

#Region "Constructors"
    ''' <summary>
    ''' Same as passing SetDefaults True, so all five fields get their initial values.
    ''' </summary>
    Public Sub New(parentIn As TramResults)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' With SetDefaults False the fields are created but left as their constructors made them.
    ''' </summary>
    Public Sub New(parentIn As TramResults, SetDefaults As Boolean)

        'Constructor is used when adding a new item

        _Parent = parentIn
        ' Needs a non-Nothing parent whose schema has a "JourneyTimes" child; the field names
        ' below are looked up under that element.
        _Schema = _Parent.Schema.Children("JourneyTimes")

        _DistanceTravelled = New DoubleField(Me, "DistanceTravelled")
        _TimeSpent = New DoubleField(Me, "TimeSpent")
        _MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")
        _JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")
        _RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")

      ' Initialization runs after all five WithEvents fields are assigned, so any change event it
      ' causes already reaches this object's handler.
      If SetDefaults Then
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_DistanceTravelled)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimeSpent)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanJourneySpeed)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_JourneyTimePerPCU)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_RouteJourneyTime)
      End If

    End Sub
    ''' <summary>
    ''' Shares the source's schema objects but copies no values; those come from AddChild in Merge.
    ''' </summary>
    Public Sub New(parentIn As TramResults, itemToClone As TramJourneyTimesResults)

        'Constructor is used when cloning an existing item

        _Parent = parentIn
        ' The schema is taken from itemToClone, so parentIn is not asked for a schema in this
        ' constructor.
        _Schema = itemToClone.Schema

        _DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)
        _TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)
        _MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
        _JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
        _RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)

    End Sub
#End Region
#Region "Dispose"
    ''' <summary>
    ''' Set permanently by the first Dispose call; IsDisposed reports it.
    ''' </summary>
    Private _isDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me._isDisposed
        End Get
    End Property
    ''' <summary>
    ''' The flag is set even for disposing False, and a later call then skips releasing the fields.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._isDisposed Then
            If disposing Then
                '
                ' Do any Explicit Dispose activity here, ALL "Managed" .NET members are used (other objects, components, etc)
                '

                _DistanceTravelled.Dispose()
                ' Assigning Nothing to a WithEvents field removes the Child_DataChanged handler
                ' from it.
                _DistanceTravelled = Nothing

                _TimeSpent.Dispose()
                _TimeSpent = Nothing

                _MeanJourneySpeed.Dispose()
                _MeanJourneySpeed = Nothing

                _JourneyTimePerPCU.Dispose()
                _JourneyTimePerPCU = Nothing

                _RouteJourneyTime.Dispose()
                _RouteJourneyTime = Nothing

                ' The parent is cleared last, after every child field has been released.
                _Parent = Nothing
            End If
        End If

        '
        '  Set Disposed state
        '
        Me._isDisposed = True
    End Sub
    ''' <summary>
    ''' Repeated calls do no more cleanup, because _isDisposed is already True.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        'Tell GC not to call the Finalizer anymore (since the Dispose method and any
        'class specific cleanup code was disposed of above).

        'note: This object has no UNMANAGED member (non.NET object).
        'If needed UNMANAGED objects should always be released in "Finalize" method (never in Dispose)
        '      UNMANAGED (non .NET objects) are extensions api's such as OS system calls, oter none .NET objects i.e: CreateFile(), _lopen() ...

        '[ doing this releases the object's entry in the Finalization queue sort of important for objects with Finalizers - but in this case -useless ]
        GC.SuppressFinalize(Me)

    End Sub
#End Region
#Region "Copy"
    ''' <summary>
    ''' parentIn must be a TramResults, or the cast throws InvalidCastException; the copy is
    ''' attached to parentIn, not to this object's parent.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Builds fields with matching schemas only; the next line supplies their values.
        Dim newClass As New TramJourneyTimesResults(CType(parentIn, TramResults), Me)      'create a new instance of our own type
        newClass.AddChild(Me)                                                           'copy ourselves into the new instance
        Return newClass                                                                 'normal return
    End Function
    ''' <summary>
    ''' Each field is overwritten with the matching field of source; nothing is added. source must
    ''' be a TramJourneyTimesResults, or the cast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Fields are overwritten one after another, so a failure partway through leaves a mix of
        ' old and copied values.
        Dim sourceItem = CType(source, TramJourneyTimesResults)

        _DistanceTravelled.CopyFrom(sourceItem._DistanceTravelled)
        _TimeSpent.CopyFrom(sourceItem._TimeSpent)
        _MeanJourneySpeed.CopyFrom(sourceItem._MeanJourneySpeed)
        _JourneyTimePerPCU.CopyFrom(sourceItem._JourneyTimePerPCU)
        _RouteJourneyTime.CopyFrom(sourceItem._RouteJourneyTime)

    End Sub
#End Region
#Region "XML In"
    ''' <summary>
    ''' Loads values despite its name. Only direct child elements of parentNode with these exact
    ''' names are read, and a missing element leaves that field unchanged.
    ''' </summary>
    Public Sub WriteXml(parentNode As XmlNode) Implements IModelObject.WriteXml

        ' SelectSingleNode takes the first match only, so a repeated element after the first is
        ' ignored.
        Dim myNode As XmlNode = parentNode.SelectSingleNode("DistanceTravelled") : If Not (myNode Is Nothing) Then _DistanceTravelled.LoadFromXml(myNode)
        myNode = parentNode.SelectSingleNode("TimeSpent") : If Not (myNode Is Nothing) Then _TimeSpent.LoadFromXml(myNode)
        myNode = parentNode.SelectSingleNode("MeanJourneySpeed") : If Not (myNode Is Nothing) Then _MeanJourneySpeed.LoadFromXml(myNode)
        myNode = parentNode.SelectSingleNode("JourneyTimePerPCU") : If Not (myNode Is Nothing) Then _JourneyTimePerPCU.LoadFromXml(myNode)
        myNode = parentNode.SelectSingleNode("RouteJourneyTime") : If Not (myNode Is Nothing) Then _RouteJourneyTime.LoadFromXml(myNode)

    End Sub
#End Region
#Region "XML Out"
    ''' <summary>
    ''' Emits the fields in the same order that AddChild copies them, each as a child element of
    ''' &lt;JourneyTimes&gt;.
    ''' </summary>
    Public Sub WriteText(streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, the method returns before writing anything.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = False Then Return

        ' The open and close tags end with line breaks, while the five field elements are written
        ' on one line between them.
        streamWriter.WriteLine("<JourneyTimes>")

        Dim iString As String

        iString = _DistanceTravelled.ToXmlValue()
        ' An empty string from ToXmlValue gives <DistanceTravelled/>, so every element is written
        ' whether or not it has a value.
        If iString = "" Then streamWriter.Write("<DistanceTravelled/>") Else streamWriter.Write("<DistanceTravelled>" & iString & "</DistanceTravelled>")

        iString = _TimeSpent.ToXmlValue()
        If iString = "" Then streamWriter.Write("<TimeSpent/>") Else streamWriter.Write("<TimeSpent>" & iString & "</TimeSpent>")

        iString = _MeanJourneySpeed.ToXmlValue()
        If iString = "" Then streamWriter.Write("<MeanJourneySpeed/>") Else streamWriter.Write("<MeanJourneySpeed>" & iString & "</MeanJourneySpeed>")

        iString = _JourneyTimePerPCU.ToXmlValue()
        If iString = "" Then streamWriter.Write("<JourneyTimePerPCU/>") Else streamWriter.Write("<JourneyTimePerPCU>" & iString & "</JourneyTimePerPCU>")

        iString = _RouteJourneyTime.ToXmlValue()
        If iString = "" Then streamWriter.Write("<RouteJourneyTime/>") Else streamWriter.Write("<RouteJourneyTime>" & iString & "</RouteJourneyTime>")

        streamWriter.WriteLine("</JourneyTimes>")

    End Sub
#End Region
#Region "Events"
    ''' <summary>
    ''' Shared handler for all five fields, passing the original sender and arguments straight
    ''' through.
    ''' </summary>
    Private Sub Child_DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

End Class
End Namespace
