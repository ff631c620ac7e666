' Holds the journey-time results of one NormalResults parent in five fields and moves them between
' XML, text output and other instances. The normal constructor finds the "JourneyTimes" schema
' under the parent and creates the fields, applying defaults unless told not to. WriteXml loads
' the fields from child elements, and WriteText emits a <JourneyTimes> element when the schema is
' permitted. Merge copies the whole object to a new parent in two steps: the clone constructor,
' then AddChild. A change in any field reaches listeners through this object's DataChangedEvent,
' which NotifyParent raises.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
    ''' <summary>
    ''' The properties return the live field objects, so edits made through them change this
    ''' instance and fire its DataChangedEvent.
    ''' </summary>
    Public Class NormalJourneyTimesResults
        Implements System.IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes

        ''' <summary>
        ''' Strongly typed owner; it is Nothing after Dispose(True).
        ''' </summary>
        Public ReadOnly Property Parent() As NormalResults
            Get
                Return _Parent
            End Get
        End Property
        Private _Parent As NormalResults

        ''' <summary>
        ''' Exposes _Parent only through IHierarchyNode.Parent; it is kept private so the typed
        ''' Parent is the only public parent property.
        ''' </summary>
        Private ReadOnly Property ParentNode() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property
        ''' <summary>
        ''' Fixed at construction: either the parent's "JourneyTimes" child or, when cloning, the
        ''' source's schema.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' DoubleField Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property DistanceTravelled() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.DistanceTravelled
            Get
                Return _DistanceTravelled
            End Get
        End Property
        ''' <summary>
        ''' WithEvents ties this field to NotifyParent; reassigning or clearing the field rewires or
        ''' removes that handler.
        ''' </summary>
        Private WithEvents _DistanceTravelled As DoubleField

        ''' <summary>
        ''' DoubleField Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TimeSpent() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.TimeSpent
            Get
                Return _TimeSpent
            End Get
        End Property
        Private WithEvents _TimeSpent As DoubleField

        ''' <summary>
        ''' SpeedNode Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanJourneySpeed() As SpeedNode Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.MeanJourneySpeed
            Get
                Return _MeanJourneySpeed
            End Get
        End Property
        Private WithEvents _MeanJourneySpeed As SpeedNode

        ''' <summary>
        ''' DoubleField Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property JourneyTimePerPCU() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.JourneyTimePerPCU
            Get
                Return _JourneyTimePerPCU
            End Get
        End Property
        Private WithEvents _JourneyTimePerPCU As DoubleField

        ''' <summary>
        ''' DoubleField Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property RouteJourneyTime() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.RouteJourneyTime
            Get
                Return _RouteJourneyTime
            End Get
        End Property
        Private WithEvents _RouteJourneyTime As DoubleField

        Public Sub New(ByVal parentIn As NormalResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Fails if parentIn is Nothing or its schema has no "JourneyTimes" child, since both are
        ''' read first; each field is named after the element it maps to in WriteXml and WriteText.
        ''' </summary>
        Public Sub New(ByVal parentIn As NormalResults, ByVal SetDefaults As Boolean)
            _Parent = parentIn

            _Schema = _Parent.Schema.Children("JourneyTimes")

            ' Create New Object Properties
            _DistanceTravelled = New DoubleField(Me, "DistanceTravelled")
            _TimeSpent = New DoubleField(Me, "TimeSpent")
            _MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")
            _JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")
            _RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")

            ' When SetDefaults is False, no field value is set here.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_DistanceTravelled)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimeSpent)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanJourneySpeed)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_JourneyTimePerPCU)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_RouteJourneyTime)            'Set the default value against the default context
            End If

        End Sub

        ''' <summary>
        ''' Clone constructor: only schema elements are shared with the source, so every field
        ''' starts without values or defaults until AddChild copies them in, as Merge does.
        ''' </summary>
        Public Sub New(ByVal parentIn As NormalResults, ByVal itemToClone As NormalJourneyTimesResults)
            ' Constructor used when cloning from another object of the same type

            _Parent = parentIn

            ' Reuses the source's schema; parentIn's schema is not consulted.
            _Schema = itemToClone.Schema

            _DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)
            _TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)
            _MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
            _JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
            _RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)

        End Sub

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Becomes True on the first Dispose(Boolean) call and stays True.
        ''' </summary>
        Private _IsDisposed As Boolean

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Repeat calls skip the release block, so Dispose is never called on fields that have
            ' already been cleared.
            If Not _IsDisposed Then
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

                    ' From here on, Parent reads Nothing.
                    _Parent = Nothing
                End If
            End If
            ' Set whatever the value of disposing, though only a call with True releases the
            ' fields.
            _IsDisposed = True
        End Sub

        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a copy of this object attached to parentIn; the source is not modified and keeps
        ''' its own parent.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' Throws InvalidCastException when parentIn is some other IModelObject.
            Dim parentResults As NormalResults = DirectCast(parentIn, NormalResults)
            Dim NewJourneyTimes As NormalJourneyTimesResults = New NormalJourneyTimesResults(parentResults, Me)
            ' Copies the five values from Me into the new object; without this step the copy would
            ' have schemas but no values.
            NewJourneyTimes.AddChild(Me)
            Return NewJourneyTimes
        End Function

        ''' <summary>
        ''' Overwrites every field with the values from itemToCopy and adds no child. itemToCopy
        ''' must be a NormalJourneyTimesResults, or DirectCast throws.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim copyJourneyTimes As NormalJourneyTimesResults = DirectCast(itemToCopy, NormalJourneyTimesResults)
            _DistanceTravelled.CopyFrom(copyJourneyTimes._DistanceTravelled)
            _TimeSpent.CopyFrom(copyJourneyTimes._TimeSpent)
            _MeanJourneySpeed.CopyFrom(copyJourneyTimes._MeanJourneySpeed)
            _JourneyTimePerPCU.CopyFrom(copyJourneyTimes._JourneyTimePerPCU)
            _RouteJourneyTime.CopyFrom(copyJourneyTimes._RouteJourneyTime)
        End Sub

        ''' <summary>
        ''' Loads the fields from the matching child elements of xmlNode, all five through
        ''' LoadFromXml; it writes nothing to the node.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            ' Process nodes
            Dim nodeDistanceTravelled As System.Xml.XmlNode = xmlNode.SelectSingleNode("DistanceTravelled")
            ' A child element that is absent leaves its field unchanged; for example, a node with
            ' only <TimeSpent> updates TimeSpent and nothing else.
            If nodeDistanceTravelled IsNot Nothing Then _DistanceTravelled.LoadFromXml(nodeDistanceTravelled)
            Dim nodeTimeSpent As System.Xml.XmlNode = xmlNode.SelectSingleNode("TimeSpent")
            If nodeTimeSpent IsNot Nothing Then _TimeSpent.LoadFromXml(nodeTimeSpent)
            Dim nodeMeanJourneySpeed As System.Xml.XmlNode = xmlNode.SelectSingleNode("MeanJourneySpeed")
            If nodeMeanJourneySpeed IsNot Nothing Then _MeanJourneySpeed.LoadFromXml(nodeMeanJourneySpeed)
            Dim nodeJourneyTimePerPCU As System.Xml.XmlNode = xmlNode.SelectSingleNode("JourneyTimePerPCU")
            If nodeJourneyTimePerPCU IsNot Nothing Then _JourneyTimePerPCU.LoadFromXml(nodeJourneyTimePerPCU)
            Dim nodeRouteJourneyTime As System.Xml.XmlNode = xmlNode.SelectSingleNode("RouteJourneyTime")
            If nodeRouteJourneyTime IsNot Nothing Then _RouteJourneyTime.LoadFromXml(nodeRouteJourneyTime)

        End Sub

        ''' <summary>
        ''' Emits the results as text markup, or nothing when PermittedTrafficChecker refuses the
        ''' schema.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                ' Only the tags use WriteLine, so the output is two lines: <JourneyTimes>, then
                ' the five children run together and followed directly by </JourneyTimes>.
                streamWriter.WriteLine("<JourneyTimes>")

                ' Child Elements
                Dim ymlDistanceTravelled As String = _DistanceTravelled.ToXmlValue()
                ' When ToXmlValue returns "", the result is the empty tag <DistanceTravelled/>; a
                ' value such as "12.5" gives <DistanceTravelled>12.5</DistanceTravelled>, written
                ' exactly as returned.
                If ymlDistanceTravelled = "" Then
                    streamWriter.Write("<DistanceTravelled/>")
                Else
                    streamWriter.Write("<DistanceTravelled>" & ymlDistanceTravelled & "</DistanceTravelled>")
                End If
                Dim ymlTimeSpent As String = _TimeSpent.ToXmlValue()
                If ymlTimeSpent = "" Then
                    streamWriter.Write("<TimeSpent/>")
                Else
                    streamWriter.Write("<TimeSpent>" & ymlTimeSpent & "</TimeSpent>")
                End If
                Dim ymlMeanJourneySpeed As String = _MeanJourneySpeed.ToXmlValue()
                If ymlMeanJourneySpeed = "" Then
                    streamWriter.Write("<MeanJourneySpeed/>")
                Else
                    streamWriter.Write("<MeanJourneySpeed>" & ymlMeanJourneySpeed & "</MeanJourneySpeed>")
                End If
                Dim ymlJourneyTimePerPCU As String = _JourneyTimePerPCU.ToXmlValue()
                If ymlJourneyTimePerPCU = "" Then
                    streamWriter.Write("<JourneyTimePerPCU/>")
                Else
                    streamWriter.Write("<JourneyTimePerPCU>" & ymlJourneyTimePerPCU & "</JourneyTimePerPCU>")
                End If
                Dim ymlRouteJourneyTime As String = _RouteJourneyTime.ToXmlValue()
                If ymlRouteJourneyTime = "" Then
                    streamWriter.Write("<RouteJourneyTime/>")
                Else
                    streamWriter.Write("<RouteJourneyTime>" & ymlRouteJourneyTime & "</RouteJourneyTime>")
                End If

                streamWriter.WriteLine("</JourneyTimes>")
            End If

        End Sub

        ''' <summary>
        ''' Raised whenever one of the five fields reports a change.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Private Sub NotifyParent(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
            ' Passes on the field as the sender, with its arguments untouched, so listeners can
            ' tell which value changed.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
