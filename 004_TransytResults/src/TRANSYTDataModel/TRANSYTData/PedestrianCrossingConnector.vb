' Holds one pedestrian crossing connector in the results data model. It keeps an index, two
' crossing references, a length, a cruise time, a cruise speed, an analysis-set group and a nested
' PedestrianNetcon, all parented to a CrossingContainer. Values are loaded from an XML node,
' copied between instances by Merge and AddChild, and streamed back out as XML text by WriteText.
' Change events from every child field are re-raised from this object, so a listener on the
' connector hears about edits to any of its parts.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Framework.DataModel

Namespace TRANSYTDataModel.TRANSYTData
    Public Class PedestrianCrossingConnector
        Implements IDisposable, Core.IModelObject, IHasIndex, Core.IMembershipItem

        ''' <summary>
        ''' Set by the constructors and cleared on dispose, so Parent returns Nothing once the
        ''' object is disposed.
        ''' </summary>
        Private _parent As TransytResults.CrossingContainer
        Private ReadOnly _schema As SchemaModel.SchemaElement
        ''' <summary>
        ''' Plain stored flag; changing it has no side effects inside this class.
        ''' </summary>
        Private _isInCollection As Boolean = False
        ''' <summary>
        ''' Every field below is WithEvents so OnChildDataChanged can relay its change events;
        ''' assigning Nothing in Dispose also detaches those handlers.
        ''' </summary>
        Private WithEvents _AttIndex As DataTypes.ResultIntField
        Private WithEvents _PedestrianCrossing1 As MetaString
        Private WithEvents _PedestrianCrossing2 As MetaString
        Private WithEvents _Length As DataTypes.DistanceNode
        Private WithEvents _CruiseTime As DataTypes.DoubleField
        Private WithEvents _CruiseSpeed As DataTypes.SpeedNode
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
        Private WithEvents _Netcon As TransytResults.PedestrianNetcon
        ''' <summary>
        ''' Set at the end of Dispose(Boolean), even on the non-disposing path, so a second Dispose
        ''' call does nothing.
        ''' </summary>
        Private _disposed As Boolean

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As TransytResults.CrossingContainer
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Private explicit implementation that exposes the typed parent through the hierarchy
        ''' interface as an IModelObject.
        ''' </summary>
        Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
            Get
                Return _schema
            End Get
        End Property

        Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return _isInCollection
            End Get
            Set(value As Boolean)
                _isInCollection = value
            End Set
        End Property

        <Core.CollectionItem(True, False)>
        Private ReadOnly Property Index As DataTypes.ResultIntField Implements IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PedestrianCrossing1 As MetaString
            Get
                Return _PedestrianCrossing1
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PedestrianCrossing2 As MetaString
            Get
                Return _PedestrianCrossing2
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Length As DataTypes.DistanceNode
            Get
                Return _Length
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CruiseTime As DataTypes.DoubleField
            Get
                Return _CruiseTime
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CruiseSpeed As DataTypes.SpeedNode
            Get
                Return _CruiseSpeed
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Netcon As TransytResults.PedestrianNetcon
            Get
                Return _Netcon
            End Get
        End Property

        ''' <summary>
        ''' Builds a connector with default field values. It delegates with SetDefaults = True.
        ''' </summary>
        Public Sub New(parentIn As TransytResults.CrossingContainer)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, because its schema is read at once to find the
        ''' "PedestrianCrossingConnector" child element.
        ''' </summary>
        Public Sub New(parentIn As TransytResults.CrossingContainer, SetDefaults As Boolean)
            _parent = parentIn
            ' Each field below is created against this schema by its element name, so the names
            ' must match the schema's child names.
            _schema = _parent.Schema.Children("PedestrianCrossingConnector")
            _AttIndex = New DataTypes.ResultIntField(Me, "Index")
            _PedestrianCrossing1 = New MetaString(Me, "PedestrianCrossing1")
            _PedestrianCrossing2 = New MetaString(Me, "PedestrianCrossing2")
            _Length = New DataTypes.DistanceNode(Me, "Length")
            _CruiseTime = New DataTypes.DoubleField(Me, "CruiseTime")
            _CruiseSpeed = New DataTypes.SpeedNode(Me, "CruiseSpeed")
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
            ' The nested Netcon receives the same SetDefaults flag, so it decides for itself
            ' whether to initialise its own values.
            _Netcon = New TransytResults.PedestrianNetcon(Me, SetDefaults)
            ' Only the six scalar fields get defaults here; AnalysisSetDataGroup is created but
            ' not initialised by this constructor.
            If SetDefaults Then
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCrossing1)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCrossing2)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Length)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor that copies structure only: it reuses the schemas of itemToClone and
        ''' its fields, but copies no values. Merge fills the values afterwards through AddChild.
        ''' itemToClone must not be disposed, because its fields would be Nothing and reading their
        ''' Schema would throw.
        ''' </summary>
        Public Sub New(parentIn As TransytResults.CrossingContainer, itemToClone As PedestrianCrossingConnector)
            _parent = parentIn
            _schema = itemToClone.Schema
            _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
            _PedestrianCrossing1 = New MetaString(Me, itemToClone._PedestrianCrossing1.Schema)
            _PedestrianCrossing2 = New MetaString(Me, itemToClone._PedestrianCrossing2.Schema)
            _Length = New DataTypes.DistanceNode(Me, itemToClone._Length.Schema)
            _CruiseTime = New DataTypes.DoubleField(Me, itemToClone._CruiseTime.Schema)
            _CruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
            _Netcon = New TransytResults.PedestrianNetcon(Me, itemToClone._Netcon)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes each child and clears the reference, which also unhooks the WithEvents
        ''' handlers. After this, the public properties return Nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _PedestrianCrossing1.Dispose()
                    _PedestrianCrossing1 = Nothing
                    _PedestrianCrossing2.Dispose()
                    _PedestrianCrossing2 = Nothing
                    _Length.Dispose()
                    _Length = Nothing
                    _CruiseTime.Dispose()
                    _CruiseTime = Nothing
                    _CruiseSpeed.Dispose()
                    _CruiseSpeed = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _Netcon.Dispose()
                    _Netcon = Nothing
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Makes a copy of this connector under newParent in two steps. The clone constructor first
        ''' builds empty fields with matching schemas, then AddChild copies this object's values
        ''' into them. newParent must be a CrossingContainer, or DirectCast throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function Merge(newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim container As TransytResults.CrossingContainer = DirectCast(newParent, TransytResults.CrossingContainer)
            Dim clone As New PedestrianCrossingConnector(container, Me)
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Merges source into this instance. source must be a PedestrianCrossingConnector, or the
        ''' cast throws.
        ''' </summary>
        Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim other As PedestrianCrossingConnector = DirectCast(source, PedestrianCrossingConnector)
            ' The scalar fields are overwritten with CopyFrom.
            _AttIndex.CopyFrom(other._AttIndex)
            _PedestrianCrossing1.CopyFrom(other._PedestrianCrossing1)
            _PedestrianCrossing2.CopyFrom(other._PedestrianCrossing2)
            _Length.CopyFrom(other._Length)
            _CruiseTime.CopyFrom(other._CruiseTime)
            _CruiseSpeed.CopyFrom(other._CruiseSpeed)
            ' The group and the Netcon are composite, so they are merged through their own
            ' AddChild instead of being copied directly.
            _AnalysisSetDataGroup.AddChild(other._AnalysisSetDataGroup)
            _Netcon.AddChild(other._Netcon)
        End Sub

        ''' <summary>
        ''' Despite the name, this loads values from the given node into this object. Index comes
        ''' from an attribute; the other values come from child elements of the same names. A
        ''' missing attribute or element is skipped, so the field keeps its current value instead of
        ''' being reset.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
            Dim indexNode As XmlNode = node.SelectSingleNode("@Index")
            If indexNode IsNot Nothing Then
                _AttIndex.LoadFromXml(indexNode)
            End If
            Dim crossing1Node As XmlNode = node.SelectSingleNode("PedestrianCrossing1")
            If crossing1Node IsNot Nothing Then
                _PedestrianCrossing1.ReadXml(crossing1Node)
            End If
            Dim crossing2Node As XmlNode = node.SelectSingleNode("PedestrianCrossing2")
            If crossing2Node IsNot Nothing Then
                _PedestrianCrossing2.ReadXml(crossing2Node)
            End If
            Dim lengthNode As XmlNode = node.SelectSingleNode("Length")
            If lengthNode IsNot Nothing Then
                _Length.LoadFromXml(lengthNode)
            End If
            Dim cruiseTimeNode As XmlNode = node.SelectSingleNode("CruiseTime")
            If cruiseTimeNode IsNot Nothing Then
                _CruiseTime.LoadFromXml(cruiseTimeNode)
            End If
            Dim cruiseSpeedNode As XmlNode = node.SelectSingleNode("CruiseSpeed")
            If cruiseSpeedNode IsNot Nothing Then
                _CruiseSpeed.LoadFromXml(cruiseSpeedNode)
            End If
            Dim groupNode As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If groupNode IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(groupNode)
            End If
            Dim netconNode As XmlNode = node.SelectSingleNode("Netcon")
            If netconNode IsNot Nothing Then
                ' Delegates to the Netcon's own method of the same name, which receives the Netcon
                ' element to load from.
                _Netcon.WriteXml(netconNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes nothing at all unless the permission check accepts this connector's schema, so
        ''' the parent's output then has no element for it.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements Core.IModelObject.WriteText
            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                ' Index is written as an attribute on the opening tag, and only the opening tag
                ' ends with a newline. The child elements that follow are written back to back on
                ' one line.
                writer.Write("<PedestrianCrossingConnector")
                writer.Write(" Index=""")
                writer.Write(_AttIndex.ToXmlValue())
                writer.Write("""")
                writer.WriteLine(">")
                Dim text As String = _PedestrianCrossing1.GetXmlText()
                ' An empty value is written as a self-closing element. For example, a blank first
                ' crossing reference produces "<PedestrianCrossing1/>" rather than an open and
                ' close pair.
                If text = "" Then
                    writer.Write("<PedestrianCrossing1/>")
                Else
                    writer.Write("<PedestrianCrossing1>" & text & "</PedestrianCrossing1>")
                End If
                text = _PedestrianCrossing2.GetXmlText()
                If text = "" Then
                    writer.Write("<PedestrianCrossing2/>")
                Else
                    writer.Write("<PedestrianCrossing2>" & text & "</PedestrianCrossing2>")
                End If
                ' Numeric fields use ToXmlValue, while the string and group fields above and below
                ' use GetXmlText, and every one goes through the same empty check.
                text = _Length.ToXmlValue()
                If text = "" Then
                    writer.Write("<Length/>")
                Else
                    writer.Write("<Length>" & text & "</Length>")
                End If
                text = _CruiseTime.ToXmlValue()
                If text = "" Then
                    writer.Write("<CruiseTime/>")
                Else
                    writer.Write("<CruiseTime>" & text & "</CruiseTime>")
                End If
                text = _CruiseSpeed.ToXmlValue()
                If text = "" Then
                    writer.Write("<CruiseSpeed/>")
                Else
                    writer.Write("<CruiseSpeed>" & text & "</CruiseSpeed>")
                End If
                text = _AnalysisSetDataGroup.GetXmlText()
                If text = "" Then
                    writer.Write("<AnalysisSetDataGroup/>")
                Else
                    writer.Write("<AnalysisSetDataGroup>" & text & "</AnalysisSetDataGroup>")
                End If
                ' The Netcon writes its own element between the group and the closing tag, which
                ' keeps the element order the same as the order the load method reads.
                _Netcon.WriteText(writer)
                writer.WriteLine("</PedestrianCrossingConnector>")
            End If
        End Sub

        ''' <summary>
        ''' Re-raises each child's change unchanged, passing the original sender, so a handler
        ''' further up can tell which field actually changed.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As Core.IHierarchyNode, args As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _PedestrianCrossing1.DataChangedEvent, _PedestrianCrossing2.DataChangedEvent, _Length.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _Netcon.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
    End Class
End Namespace
