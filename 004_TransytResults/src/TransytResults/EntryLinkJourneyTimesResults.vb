' Two result nodes sit under an EntryLinkResults: one keeps five journey-time fields and the other
' keeps six flare fields. Both follow the same life cycle. A constructor builds the fields against
' the parent's schema child and may set defaults, WriteXml fills them from matching child
' elements, and WriteText emits them as element text. Merge clones a node by building fresh fields
' and then copying values through AddChild. Each node re-raises every field's DataChangedEvent
' with the field as sender, and Dispose releases the fields and drops the parent link.
Imports System.IO
Imports System.Xml

Namespace TransytResults
    ''' <summary>
    ''' Holds the five journey-time results under a EntryLinkResults. It can load them from XML,
    ''' write them as XML text, copy them, and pass on change notices from each field.
    ''' </summary>
    Public Class EntryLinkJourneyTimesResults : Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes

#Region "Node-specific code"


#End Region

#Region "Routine members"

        ''' <summary>
        ''' Set once in a constructor and cleared by Dispose, so both Parent getters return Nothing
        ''' after disposal.
        ''' </summary>
        Private m_Parent As EntryLinkResults
        ''' <summary>
        ''' ReadOnly, so only a constructor sets it: from the parent's "JourneyTimes" schema child
        ''' on a fresh build, or shared with the source node when cloning. WriteText passes it to
        ''' the permission check.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
        ''' <summary>
        ''' WithEvents lets the Handles clause on OnDataChanged hook each field as soon as it is
        ''' assigned and unhook it when the field is set to Nothing.
        ''' </summary>
        Private WithEvents _DistanceTravelled As DataTypes.DoubleField
        Private WithEvents _TimeSpent As DataTypes.DoubleField
        ''' <summary>
        ''' The one member whose type differs from the other four, yet it is created, loaded, copied
        ''' and written in the same way.
        ''' </summary>
        Private WithEvents _MeanJourneySpeed As DataTypes.SpeedNode
        Private WithEvents _JourneyTimePerPCU As DataTypes.DoubleField
        Private WithEvents _RouteJourneyTime As DataTypes.DoubleField

        ''' <summary>
        ''' Typed view of the parent; the private interface version below returns the same object as
        ''' the wider IModelObject type.
        ''' </summary>
        Public ReadOnly Property Parent() As EntryLinkResults
            Get
                Return Me.m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Private, so it is reached only through an IHierarchyNode reference.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Me.m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return Me.m_Schema
            End Get
        End Property

        ''' <summary>
        ''' Each accessor hands out the live field object, not a copy held by this node. When that
        ''' field raises DataChangedEvent, OnDataChanged re-raises it from this node.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DistanceTravelled() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.DistanceTravelled
            Get
                Return Me._DistanceTravelled
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TimeSpent() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.TimeSpent
            Get
                Return Me._TimeSpent
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanJourneySpeed() As DataTypes.SpeedNode Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.MeanJourneySpeed
            Get
                Return Me._MeanJourneySpeed
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property JourneyTimePerPCU() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.JourneyTimePerPCU
            Get
                Return Me._JourneyTimePerPCU
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property RouteJourneyTime() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes.RouteJourneyTime
            Get
                Return Me._RouteJourneyTime
            End Get
        End Property

        ''' <summary>
        ''' Builds a node with default values by delegating with setDefaults set to True.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema lookup runs on parentIn before any field exists, so a Nothing parent throws
        ''' NullReferenceException here. Fields are created by name, and those names match the child
        ''' elements that WriteXml reads and WriteText writes.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults, ByVal setDefaults As Boolean)

            ' Set the parent.
            Me.m_Parent = parentIn

            ' Set the Schema property.
            Me.m_Schema = m_Parent.Schema.Children("JourneyTimes")

            ' Create the data member objects.
            Me._DistanceTravelled = New DataTypes.DoubleField(Me, "DistanceTravelled")
            Me._TimeSpent = New DataTypes.DoubleField(Me, "TimeSpent")
            Me._MeanJourneySpeed = New DataTypes.SpeedNode(Me, "MeanJourneySpeed")
            Me._JourneyTimePerPCU = New DataTypes.DoubleField(Me, "JourneyTimePerPCU")
            Me._RouteJourneyTime = New DataTypes.DoubleField(Me, "RouteJourneyTime")

            ' Set default values.
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DistanceTravelled)
            ' Defaults are applied only after all five fields exist; with setDefaults False no
            ' field is initialised here.
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TimeSpent)
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanJourneySpeed)
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._JourneyTimePerPCU)
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RouteJourneyTime)
        End Sub

        ''' <summary>
        ''' Takes the schema from itemToClone rather than from the parent, so parentIn may be
        ''' Nothing. Field schemas come from the source's fields, and no defaults are applied.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults, ByVal itemToClone As EntryLinkJourneyTimesResults)

            ' Set the parent.
            Me.m_Parent = parentIn

            ' Set the Schema property.
            Me.m_Schema = itemToClone.Schema

            ' Create the data member objects, based on the clone's.
            Me._DistanceTravelled = New DataTypes.DoubleField(Me, itemToClone._DistanceTravelled.Schema)
            Me._TimeSpent = New DataTypes.DoubleField(Me, itemToClone._TimeSpent.Schema)
            Me._MeanJourneySpeed = New DataTypes.SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
            Me._JourneyTimePerPCU = New DataTypes.DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
            Me._RouteJourneyTime = New DataTypes.DoubleField(Me, itemToClone._RouteJourneyTime.Schema)
        End Sub

#Region "IDisposable support"

        ''' <summary>
        ''' Set by the first Dispose call. Later calls skip the release block, so a second Dispose
        ''' never calls Dispose on fields that are already Nothing.
        ''' </summary>
        Private m_IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return Me.m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' With disposing True, each field is disposed and then set to Nothing, which also detaches
        ''' OnDataChanged because the fields are WithEvents. The flag is set even when disposing is
        ''' False. Afterwards AddChild, WriteXml and WriteText throw NullReferenceException on the
        ''' cleared fields.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_IsDisposed Then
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
                    ' Drops the upward link so both Parent getters return Nothing after disposal.
                    Me.m_Parent = Nothing
                End If
            End If
            Me.m_IsDisposed = True
        End Sub

        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the garbage collector not to run a finalizer for this object.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Copy members"

        ' Do a deep copy.
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' Order matters here. The clone constructor only builds empty fields from the source's
            ' schemas and copies no values. AddChild must run afterwards to fill them. A Nothing
            ' parent gets through DirectCast, but any other type that is not EntryLinkResults
            ' throws InvalidCastException.
            Dim copy As New EntryLinkJourneyTimesResults(DirectCast(parentIn, EntryLinkResults), Me)
            ' The copy shares this node's field schemas and ends up holding its five values. It is
            ' returned as IModelObject, so callers cast it back to use the typed properties.
            copy.AddChild(Me)
            Return copy
        End Function

        ' Copy the data of the argument to this.
        Public Sub AddChild(ByVal copyFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' Throws InvalidCastException unless the argument is a EntryLinkJourneyTimesResults. Despite
            ' the name, no child is added: the five field values are copied over this object's own
            ' fields.
            Dim source As EntryLinkJourneyTimesResults = DirectCast(copyFrom, EntryLinkJourneyTimesResults)
            ' Fields are copied one by one in declaration order, so an exception partway leaves
            ' the earlier fields already overwritten.
            Me._DistanceTravelled.CopyFrom(source._DistanceTravelled)
            Me._TimeSpent.CopyFrom(source._TimeSpent)
            Me._MeanJourneySpeed.CopyFrom(source._MeanJourneySpeed)
            Me._JourneyTimePerPCU.CopyFrom(source._JourneyTimePerPCU)
            Me._RouteJourneyTime.CopyFrom(source._RouteJourneyTime)

        End Sub

#End Region

#Region "Xml load/save"

        ''' <summary>
        ''' Reads rather than writes. It looks up each field's child element by name under xmlNode
        ''' and loads it into that field. A missing child leaves that field unchanged and element
        ''' order does not matter; for example, a node holding only a TimeSpent child changes
        ''' TimeSpent alone. xmlNode must not be Nothing.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml

            ' A bare name in SelectSingleNode matches only direct child elements in no namespace
            ' and returns the first, so a duplicated child contributes only its first occurrence.
            Dim dataNode As XmlNode = xmlNode.SelectSingleNode("DistanceTravelled")
            If dataNode IsNot Nothing Then Me._DistanceTravelled.LoadFromXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("TimeSpent")
            If dataNode IsNot Nothing Then Me._TimeSpent.LoadFromXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("MeanJourneySpeed")
            If dataNode IsNot Nothing Then Me._MeanJourneySpeed.LoadFromXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("JourneyTimePerPCU")
            If dataNode IsNot Nothing Then Me._JourneyTimePerPCU.LoadFromXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("RouteJourneyTime")
            If dataNode IsNot Nothing Then Me._RouteJourneyTime.LoadFromXml(dataNode)

        End Sub

        ''' <summary>
        ''' When the permission check on this node's schema fails, nothing is written at all, not
        ''' even an empty element. Otherwise the opening tag goes on its own line, then the five
        ''' fields on one line in a fixed order, then the closing tag.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
                streamWriter.WriteLine("<JourneyTimes>")
                Dim stringValue As String = ""
                ' An empty value becomes a self-closing tag, and any other value is placed between
                ' tags exactly as returned. For example, if DistanceTravelled gives "12.5" and
                ' TimeSpent gives "", the line so far reads
                ' <DistanceTravelled>12.5</DistanceTravelled><TimeSpent/>.
                stringValue = Me._DistanceTravelled.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<DistanceTravelled/>")
                Else
                    streamWriter.Write("<DistanceTravelled>" & stringValue & "</DistanceTravelled>")
                End If
                stringValue = Me._TimeSpent.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<TimeSpent/>")
                Else
                    streamWriter.Write("<TimeSpent>" & stringValue & "</TimeSpent>")
                End If
                stringValue = Me._MeanJourneySpeed.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<MeanJourneySpeed/>")
                Else
                    streamWriter.Write("<MeanJourneySpeed>" & stringValue & "</MeanJourneySpeed>")
                End If
                stringValue = Me._JourneyTimePerPCU.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<JourneyTimePerPCU/>")
                Else
                    streamWriter.Write("<JourneyTimePerPCU>" & stringValue & "</JourneyTimePerPCU>")
                End If
                stringValue = Me._RouteJourneyTime.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<RouteJourneyTime/>")
                Else
                    streamWriter.Write("<RouteJourneyTime>" & stringValue & "</RouteJourneyTime>")
                End If
                ' WriteLine here also ends the line of field elements.
                streamWriter.WriteLine("</JourneyTimes>")
            End If
        End Sub
#End Region

#End Region

#Region "Non-generated member variables"


#End Region

#Region "Non-generated routine members"


#End Region

#Region "Member code"
#Region "Math support"

#End Region
#Region "Validation support"

#End Region
#End Region

#Region "DataChanged event"

        ''' <summary>
        ''' Raised for a change in any of the five fields; the sender passed on is the field that
        ''' changed, not this node.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' One handler serves all five fields through the Handles list and re-raises sender and
        ''' args unchanged.
        ''' </summary>
        Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
#End Region

    End Class
End Namespace


Namespace TransytResults
    ''' <summary>
    ''' Holds the six flare results under a EntryLinkResults. Loading, text output, copying and
    ''' change forwarding follow the same rules as EntryLinkJourneyTimesResults.
    ''' </summary>
    Public Class EntryLinkFlareResults : Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsFlare

#Region "Node-specific code"


#End Region

#Region "Routine members"

        ''' <summary>
        ''' Cleared by Dispose, after which both Parent getters return Nothing.
        ''' </summary>
        Private m_Parent As EntryLinkResults
        ''' <summary>
        ''' Taken from the parent's "Flare" schema child on a fresh build, or shared with the source
        ''' when cloning; WriteText checks this schema before writing anything.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
        ''' <summary>
        ''' The six fields span five types, and loading and writing call different methods on them.
        ''' The Boolean item uses ReadXml and WriteXml, the MetaString uses ReadXml and GetXmlText,
        ''' and the other four use LoadFromXml and ToXmlValue.
        ''' </summary>
        Private WithEvents _FlarePresent As DataTypes.BoolDataItem
        Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString
        Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
        Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
        Private WithEvents _CalculatedCapacity As DataTypes.FlowPcuNode
        Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField

        ''' <summary>
        ''' Typed access to the parent.
        ''' </summary>
        Public ReadOnly Property Parent() As EntryLinkResults
            Get
                Return Me.m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Reached only through an IHierarchyNode reference; it returns the same object as Parent.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Me.m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return Me.m_Schema
            End Get
        End Property

        ''' <summary>
        ''' As in the journey-time node, each accessor returns the live field, and this node
        ''' re-raises that field's change events.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlarePresent() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlarePresent
            Get
                Return Me._FlarePresent
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlareComponents() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlareComponents
            Get
                Return Me._FlareComponents
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.DegreeOfSaturation
            Get
                Return Me._DegreeOfSaturation
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.MeanMaxQueue
            Get
                Return Me._MeanMaxQueue
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CalculatedCapacity() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.CalculatedCapacity
            Get
                Return Me._CalculatedCapacity
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.PracticalReserveCapacity
            Get
                Return Me._PracticalReserveCapacity
            End Get
        End Property

        ''' <summary>
        ''' Delegates with setDefaults True, so all six fields get their default values.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The "Flare" schema lookup goes through the parent, so parentIn must not be Nothing.
        ''' Field names here match the element names that WriteXml looks up and WriteText writes.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults, ByVal setDefaults As Boolean)

            ' Set the parent.
            Me.m_Parent = parentIn

            ' Set the Schema property.
            Me.m_Schema = m_Parent.Schema.Children("Flare")

            ' Create the data member objects.
            Me._FlarePresent = New DataTypes.BoolDataItem(Me, "FlarePresent")
            Me._FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
            Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
            Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
            Me._CalculatedCapacity = New DataTypes.FlowPcuNode(Me, "CalculatedCapacity")
            Me._PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")

            ' Set default values.
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlarePresent)
            ' Each field is initialised separately behind the same flag check, so with setDefaults
            ' False none of the six is touched.
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlareComponents)
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedCapacity)
            If setDefaults Then Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)
        End Sub

        ''' <summary>
        ''' The schema comes from itemToClone, so parentIn can be Nothing. Field schemas are taken
        ''' from the source fields, and no defaults are applied.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkResults, ByVal itemToClone As EntryLinkFlareResults)

            ' Set the parent.
            Me.m_Parent = parentIn

            ' Set the Schema property.
            Me.m_Schema = itemToClone.Schema

            ' Create the data member objects, based on the clone's.
            Me._FlarePresent = New DataTypes.BoolDataItem(Me, itemToClone._FlarePresent.Schema)
            Me._FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
            Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            Me._CalculatedCapacity = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
            Me._PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        End Sub

#Region "IDisposable support"

        ''' <summary>
        ''' Once True, any further Dispose call skips the release block.
        ''' </summary>
        Private m_IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return Me.m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes and clears each of the six fields, which also unhooks OnDataChanged from them,
        ''' then drops the parent. The flag is set whether or not disposing is True. Afterwards
        ''' AddChild, WriteXml and WriteText throw NullReferenceException on the cleared fields.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_IsDisposed Then
                If disposing Then
                    Me._FlarePresent.Dispose()
                    Me._FlarePresent = Nothing
                    Me._FlareComponents.Dispose()
                    Me._FlareComponents = Nothing
                    Me._DegreeOfSaturation.Dispose()
                    Me._DegreeOfSaturation = Nothing
                    Me._MeanMaxQueue.Dispose()
                    Me._MeanMaxQueue = Nothing
                    Me._CalculatedCapacity.Dispose()
                    Me._CalculatedCapacity = Nothing
                    Me._PracticalReserveCapacity.Dispose()
                    Me._PracticalReserveCapacity = Nothing
                    Me.m_Parent = Nothing
                End If
            End If
            Me.m_IsDisposed = True
        End Sub

        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the garbage collector not to run a finalizer for this object.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Copy members"

        ' Do a deep copy.
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' The clone constructor builds empty fields only; AddChild must follow to copy the
            ' values. A parent that is not a EntryLinkResults throws InvalidCastException, but
            ' Nothing is allowed.
            Dim copy As New EntryLinkFlareResults(DirectCast(parentIn, EntryLinkResults), Me)
            ' The copy shares this node's schemas and receives its six values.
            copy.AddChild(Me)
            Return copy
        End Function

        ' Copy the data of the argument to this.
        Public Sub AddChild(ByVal copyFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' Throws InvalidCastException unless the argument is a EntryLinkFlareResults. The six source
            ' values overwrite this object's fields.
            Dim source As EntryLinkFlareResults = DirectCast(copyFrom, EntryLinkFlareResults)
            ' Fields are copied in declaration order, so an exception partway leaves the earlier
            ' ones already overwritten.
            Me._FlarePresent.CopyFrom(source._FlarePresent)
            Me._FlareComponents.CopyFrom(source._FlareComponents)
            Me._DegreeOfSaturation.CopyFrom(source._DegreeOfSaturation)
            Me._MeanMaxQueue.CopyFrom(source._MeanMaxQueue)
            Me._CalculatedCapacity.CopyFrom(source._CalculatedCapacity)
            Me._PracticalReserveCapacity.CopyFrom(source._PracticalReserveCapacity)

        End Sub

#End Region

#Region "Xml load/save"

        ''' <summary>
        ''' Reads rather than writes. Each field is filled from the first direct child element of
        ''' xmlNode with its name, and a missing child leaves that field unchanged. The Boolean and
        ''' MetaString fields load through ReadXml, the other four through LoadFromXml.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml

            ' For example, a node holding only a DegreeOfSaturation child updates that field and
            ' leaves FlarePresent and the rest as they were.
            Dim dataNode As XmlNode = xmlNode.SelectSingleNode("FlarePresent")
            If dataNode IsNot Nothing Then Me._FlarePresent.ReadXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("FlareComponents")
            If dataNode IsNot Nothing Then Me._FlareComponents.ReadXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
            If dataNode IsNot Nothing Then Me._DegreeOfSaturation.LoadFromXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("MeanMaxQueue")
            If dataNode IsNot Nothing Then Me._MeanMaxQueue.LoadFromXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("CalculatedCapacity")
            If dataNode IsNot Nothing Then Me._CalculatedCapacity.LoadFromXml(dataNode)
            dataNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
            If dataNode IsNot Nothing Then Me._PracticalReserveCapacity.LoadFromXml(dataNode)

        End Sub

        ''' <summary>
        ''' Writes nothing when this node's schema is not permitted. Otherwise it writes an opening
        ''' line, then the six elements on one line in declaration order, then a closing line.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
                streamWriter.WriteLine("<Flare>")
                Dim stringValue As String = ""
                ' The Boolean item's text comes from its WriteXml function, which returns a string
                ' here; an empty string yields <FlarePresent/>.
                stringValue = Me._FlarePresent.WriteXml()
                If stringValue = "" Then
                    streamWriter.Write("<FlarePresent/>")
                Else
                    streamWriter.Write("<FlarePresent>" & stringValue & "</FlarePresent>")
                End If
                ' The MetaString supplies its text through GetXmlText. As with the other fields,
                ' an empty result gives a self-closing tag and any other value is placed between
                ' tags as returned.
                stringValue = Me._FlareComponents.GetXmlText()
                If stringValue = "" Then
                    streamWriter.Write("<FlareComponents/>")
                Else
                    streamWriter.Write("<FlareComponents>" & stringValue & "</FlareComponents>")
                End If
                stringValue = Me._DegreeOfSaturation.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<DegreeOfSaturation/>")
                Else
                    streamWriter.Write("<DegreeOfSaturation>" & stringValue & "</DegreeOfSaturation>")
                End If
                stringValue = Me._MeanMaxQueue.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<MeanMaxQueue/>")
                Else
                    streamWriter.Write("<MeanMaxQueue>" & stringValue & "</MeanMaxQueue>")
                End If
                stringValue = Me._CalculatedCapacity.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<CalculatedCapacity/>")
                Else
                    streamWriter.Write("<CalculatedCapacity>" & stringValue & "</CalculatedCapacity>")
                End If
                stringValue = Me._PracticalReserveCapacity.ToXmlValue()
                If stringValue = "" Then
                    streamWriter.Write("<PracticalReserveCapacity/>")
                Else
                    streamWriter.Write("<PracticalReserveCapacity>" & stringValue & "</PracticalReserveCapacity>")
                End If
                ' WriteLine here also ends the line of field elements.
                streamWriter.WriteLine("</Flare>")
            End If
        End Sub
#End Region

#End Region

#Region "Non-generated member variables"


#End Region

#Region "Non-generated routine members"


#End Region

#Region "Member code"
#Region "Math support"

#End Region
#Region "Validation support"

#End Region

#End Region

#Region "DataChanged event"

        ''' <summary>
        ''' Raised whenever any of the six fields raises its own change event; the sender is that
        ''' field, not this node.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Forwards sender and args unchanged, and one handler serves all six fields.
        ''' </summary>
        Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
#End Region

    End Class
End Namespace
