Imports Core
Imports DataTypes
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    ''' <summary>
    ''' Class for 'JourneyTimes' from the schema
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TrafficStreamJourneyTimesResults
        Implements IDisposable
        Implements IModelObject
        Implements IResultsJourneyTimes

#Region " Constructors "

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' This is not ReadOnly, because Dispose clears it.
        ''' </summary>
        Private mParent As TrafficStreamResults
        Private ReadOnly mSchema As SchemaElement

        Public ReadOnly Property Parent() As TrafficStreamResults
            Get
                Return mParent
            End Get
        End Property

        ''' <summary>
        ''' The interface sees the same parent as the public Parent property, typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return mParent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return mSchema
            End Get
        End Property

        ''' <summary>
        ''' Constructor.  Required for containment.
        ''' </summary>
        ''' <param name="parentIn">Parent for this containment</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parentIn As TrafficStreamResults)
            ' This overload always applies the schema defaults.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Constructor.  Required for containment.
        ''' </summary>
        ''' <param name="parentIn">Parent for this containment</param>
        ''' <param name="SetDefaults">True to set the default values</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parentIn As TrafficStreamResults, ByVal SetDefaults As Boolean)
            Me.mParent = parentIn
            ' parentIn must not be Nothing, and its schema must have a JourneyTimes child. The
            ' fields below take their own schemas by name from this object, so the schema has to
            ' be set before they are created.
            Me.mSchema = mParent.Schema.Children("JourneyTimes")

            Me._DistanceTravelled = New DoubleField(Me, "DistanceTravelled")
            Me._TimeSpent = New DoubleField(Me, "TimeSpent")
            Me._MeanJourneySpeed = New SpeedNode(Me, "MeanJourneySpeed")
            Me._JourneyTimePerPCU = New DoubleField(Me, "JourneyTimePerPCU")
            Me._RouteJourneyTime = New DoubleField(Me, "RouteJourneyTime")

            ' The fields must exist before defaults are applied. Because they are WithEvents, any
            ' change raised by InitializeFieldValue already goes through OnDataChanged, but no outside
            ' listener can be subscribed yet. With False, each field keeps whatever state its own
            ' constructor gives it.
            If SetDefaults Then
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DistanceTravelled)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TimeSpent)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanJourneySpeed)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._JourneyTimePerPCU)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RouteJourneyTime)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor.
        ''' </summary>
        ''' <param name="parentIn">The parent object</param>
        ''' <param name="itemToClone">The item to clone</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parentIn As TrafficStreamResults, ByVal itemToClone As TrafficStreamJourneyTimesResults)
            Me.mParent = parentIn
            ' The clone shares the source's schema object instead of looking it up again from
            ' parentIn. No defaults are applied here, so every field stays unset until AddChild
            ' copies values in.
            Me.mSchema = itemToClone.Schema

            'NEED TO GO ROUND AND SET A SCHEMA REFERENCE ON ANY OBJECTS
            Me._DistanceTravelled = New DoubleField(Me, itemToClone._DistanceTravelled.Schema)
            Me._TimeSpent = New DoubleField(Me, itemToClone._TimeSpent.Schema)
            Me._MeanJourneySpeed = New SpeedNode(Me, itemToClone._MeanJourneySpeed.Schema)
            Me._JourneyTimePerPCU = New DoubleField(Me, itemToClone._JourneyTimePerPCU.Schema)
            Me._RouteJourneyTime = New DoubleField(Me, itemToClone._RouteJourneyTime.Schema)
        End Sub

#End Region

#Region " IDisposable Support "
        ''' <summary>
        ''' This stays True after the first Dispose, whichever path cleared it.
        ''' </summary>
        Private mbDisposed As Boolean

        ''' <summary>
        ''' Checks that the Dispose() method has already been called.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me.mbDisposed
            End Get
        End Property

        ''' <summary>
        ''' Performs the disposing of the item.
        ''' </summary>
        ''' <param name="disposing">True to release the contained items.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second call does nothing, because the flag is set on every call, even when
            ' disposing is False. After disposal, every field property and Parent return Nothing.
            If Not Me.mbDisposed Then
                If disposing Then
                    ' In Visual Basic, assigning Nothing to a WithEvents field also unhooks its
                    ' Handles clause. So once disposed, a field can no longer reach OnDataChanged.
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

                    Me.mParent = Nothing
                End If
            End If
            Me.mbDisposed = True
        End Sub

        ''' <summary>
        ''' Disposes of the item.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Every field's change event is relayed unchanged, so a listener on this object sees the
        ''' original sender and arguments. A field added to the class has to be listed in this
        ''' Handles clause, or its changes will not propagate.
        ''' </summary>
        Private Sub OnDataChanged(ByVal changed As IHierarchyNode, ByVal change As IDataChangeArgs) Handles _DistanceTravelled.DataChangedEvent, _TimeSpent.DataChangedEvent, _MeanJourneySpeed.DataChangedEvent, _JourneyTimePerPCU.DataChangedEvent, _RouteJourneyTime.DataChangedEvent
            RaiseEvent DataChangedEvent(changed, change)
        End Sub

#Region " DistanceTravelled "

        Private WithEvents _DistanceTravelled As DoubleField

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property DistanceTravelled() As DoubleField Implements IResultsJourneyTimes.DistanceTravelled
            Get
                Return _DistanceTravelled
            End Get
        End Property
#End Region

#Region " TimeSpent "

        Private WithEvents _TimeSpent As DoubleField

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property TimeSpent() As DoubleField Implements IResultsJourneyTimes.TimeSpent
            Get
                Return _TimeSpent
            End Get
        End Property
#End Region

#Region " MeanJourneySpeed "

        Private WithEvents _MeanJourneySpeed As SpeedNode

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property MeanJourneySpeed() As SpeedNode Implements IResultsJourneyTimes.MeanJourneySpeed
            Get
                Return _MeanJourneySpeed
            End Get
        End Property
#End Region

#Region " JourneyTimePerPCU "

        Private WithEvents _JourneyTimePerPCU As DoubleField

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property JourneyTimePerPCU() As DoubleField Implements IResultsJourneyTimes.JourneyTimePerPCU
            Get
                Return _JourneyTimePerPCU
            End Get
        End Property
#End Region

#Region " RouteJourneyTime "

        Private WithEvents _RouteJourneyTime As DoubleField

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property RouteJourneyTime() As DoubleField Implements IResultsJourneyTimes.RouteJourneyTime
            Get
                Return _RouteJourneyTime
            End Get
        End Property
#End Region

#Region " Interface Functions "
        ''' <summary>
        ''' Create a copy of this container under the given parent
        ''' </summary>
        ''' <param name="parentIn">The parent object</param>
        ''' <returns>The new container</returns>
        ''' <remarks></remarks>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

            ' Merge is a two-step copy. The clone constructor builds empty fields that share the
            ' source's schema, and AddChild then copies the values across. The new object hangs
            ' under parentIn. The CType throws InvalidCastException unless parentIn is a
            ' TrafficStreamResults.
            Dim toReturn As New TrafficStreamJourneyTimesResults(CType(parentIn, TrafficStreamResults), Me)

            'SET THE VALUE OF THE CONTAINER
            Call toReturn.AddChild(Me)

            Return toReturn
        End Function

        ''' <summary>
        ''' Set the values in this container as per the incoming container
        ''' </summary>
        ''' <param name="itemToCloneFrom">The incoming container</param>
        ''' <remarks></remarks>
        Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' The cast throws InvalidCastException for anything other than a TrafficStreamJourneyTimesResults.
            ' Copying is field by field into the existing field objects, so WithEvents handlers
            ' stay attached and each copy can raise DataChangedEvent through OnDataChanged.
            Dim toClone As TrafficStreamJourneyTimesResults = CType(itemToCloneFrom, TrafficStreamJourneyTimesResults)

            _DistanceTravelled.CopyFrom(toClone._DistanceTravelled)
            _TimeSpent.CopyFrom(toClone._TimeSpent)
            _MeanJourneySpeed.CopyFrom(toClone._MeanJourneySpeed)
            _JourneyTimePerPCU.CopyFrom(toClone._JourneyTimePerPCU)
            _RouteJourneyTime.CopyFrom(toClone._RouteJourneyTime)

        End Sub

        ''' <summary>
        ''' Populate this object from the supplied xml node
        ''' </summary>
        ''' <param name="xmlNode">The node to read from</param>
        ''' <remarks></remarks>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

            ' This reads from XML despite its name. SelectSingleNode with a bare name matches only
            ' the first direct child of that name. If an element is absent, the current value is
            ' left untouched rather than reset.
            Dim xmlNode_DistanceTravelled = xmlNode.SelectSingleNode("DistanceTravelled")
            If xmlNode_DistanceTravelled IsNot Nothing Then
                Call _DistanceTravelled.LoadFromXml(xmlNode_DistanceTravelled)
            End If

            Dim xmlNode_TimeSpent = xmlNode.SelectSingleNode("TimeSpent")
            If xmlNode_TimeSpent IsNot Nothing Then
                Call _TimeSpent.LoadFromXml(xmlNode_TimeSpent)
            End If

            Dim xmlNode_MeanJourneySpeed = xmlNode.SelectSingleNode("MeanJourneySpeed")
            If xmlNode_MeanJourneySpeed IsNot Nothing Then
                Call _MeanJourneySpeed.LoadFromXml(xmlNode_MeanJourneySpeed)
            End If

            Dim xmlNode_JourneyTimePerPCU = xmlNode.SelectSingleNode("JourneyTimePerPCU")
            If xmlNode_JourneyTimePerPCU IsNot Nothing Then
                Call _JourneyTimePerPCU.LoadFromXml(xmlNode_JourneyTimePerPCU)
            End If

            Dim xmlNode_RouteJourneyTime = xmlNode.SelectSingleNode("RouteJourneyTime")
            If xmlNode_RouteJourneyTime IsNot Nothing Then
                Call _RouteJourneyTime.LoadFromXml(xmlNode_RouteJourneyTime)
            End If

        End Sub

        ''' <summary>
        ''' Output this object as XML to the Stream Writer
        ''' </summary>
        ''' <param name="streamWriter">The incoming stream writer</param>
        ''' <remarks></remarks>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted, nothing is written at all, not even an empty
            ' JourneyTimes element. A reader of the output must therefore treat the whole block as
            ' optional.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) = True Then

                ' The child elements are written with Write, not WriteLine. All five therefore
                ' land on the line after the opening tag, followed by the closing tag. They always
                ' appear in this fixed order, and each one is always present, either full or
                ' self-closing.
                streamWriter.WriteLine("<JourneyTimes>")

                Dim strData = _DistanceTravelled.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<DistanceTravelled/>")
                Else
                    streamWriter.Write("<DistanceTravelled>" & strData & "</DistanceTravelled>")
                End If

                strData = _TimeSpent.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<TimeSpent/>")
                Else
                    streamWriter.Write("<TimeSpent>" & strData & "</TimeSpent>")
                End If

                strData = _MeanJourneySpeed.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<MeanJourneySpeed/>")
                Else
                    streamWriter.Write("<MeanJourneySpeed>" & strData & "</MeanJourneySpeed>")
                End If

                strData = _JourneyTimePerPCU.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<JourneyTimePerPCU/>")
                Else
                    streamWriter.Write("<JourneyTimePerPCU>" & strData & "</JourneyTimePerPCU>")
                End If

                strData = _RouteJourneyTime.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<RouteJourneyTime/>")
                Else
                    streamWriter.Write("<RouteJourneyTime>" & strData & "</RouteJourneyTime>")
                End If

                streamWriter.WriteLine("</JourneyTimes>")
            End If
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Class for 'Flare' from the schema
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TrafficStreamFlareResults
        Implements IDisposable
        Implements IModelObject
        Implements IResultsFlare

#Region " Constructors "

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        Private mParent As TrafficStreamResults
        Private ReadOnly mSchema As SchemaElement

        ''' <summary>
        ''' This returns Nothing once the object has been disposed.
        ''' </summary>
        Public ReadOnly Property Parent() As TrafficStreamResults
            Get
                Return mParent
            End Get
        End Property

        ''' <summary>
        ''' The interface sees the same parent as Parent, typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return mParent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return mSchema
            End Get
        End Property

        ''' <summary>
        ''' Constructor.  Required for containment.
        ''' </summary>
        ''' <param name="parentIn">Parent for this containment</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parentIn As TrafficStreamResults)
            ' This overload always applies the schema defaults.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Constructor.  Required for containment.
        ''' </summary>
        ''' <param name="parentIn">Parent for this containment</param>
        ''' <param name="SetDefaults">True to set the default values</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parentIn As TrafficStreamResults, ByVal SetDefaults As Boolean)
            Me.mParent = parentIn
            ' parentIn must not be Nothing, and its schema must have a Flare child, before any
            ' field can resolve its own schema by name.
            Me.mSchema = mParent.Schema.Children("Flare")

            ' Each field takes its schema from this object by the given name.
            Me._FlarePresent = New BoolDataItem(Me, "FlarePresent")
            Me._FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
            Me._DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
            Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
            Me._CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
            Me._PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")

            ' All six fields must exist before defaults are applied. With False, each keeps its
            ' constructor state.
            If SetDefaults Then
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlarePresent)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlareComponents)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedCapacity)
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor.
        ''' </summary>
        ''' <param name="parentIn">The parent object</param>
        ''' <param name="itemToClone">The item to clone</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parentIn As TrafficStreamResults, ByVal itemToClone As TrafficStreamFlareResults)
            Me.mParent = parentIn
            ' As in the journey-time clone, the schema is shared with the source and no defaults
            ' are applied. AddChild fills in the values afterwards.
            Me.mSchema = itemToClone.Schema

            'NEED TO GO ROUND AND SET A SCHEMA REFERENCE ON ANY OBJECTS
            Me._FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)
            Me._FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
            Me._DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            Me._CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
            Me._PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        End Sub

#End Region

#Region " IDisposable Support "
        Private mbDisposed As Boolean

        ''' <summary>
        ''' Checks that the Dispose() method has already been called.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me.mbDisposed
            End Get
        End Property

        ''' <summary>
        ''' Performs the disposing of the item.
        ''' </summary>
        ''' <param name="disposing">True to release the contained items.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A repeated call does nothing, and the flag is set even when disposing is False.
            ' Clearing the WithEvents fields also detaches them from OnDataChanged.
            If Not Me.mbDisposed Then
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

                    Me.mParent = Nothing
                End If
            End If
            Me.mbDisposed = True
        End Sub

        ''' <summary>
        ''' Disposes of the item.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Adding a field means adding it to this Handles clause, or its changes will not reach
        ''' listeners of this object.
        ''' </summary>
        Private Sub OnDataChanged(ByVal changed As IHierarchyNode, ByVal change As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
            RaiseEvent DataChangedEvent(changed, change)
        End Sub

#Region " FlarePresent "

        Private WithEvents _FlarePresent As BoolDataItem

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FlarePresent() As BoolDataItem Implements IResultsFlare.FlarePresent
            Get
                Return _FlarePresent
            End Get
        End Property
#End Region

#Region " FlareComponents "

        Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FlareComponents() As Framework.DataModel.Types.MetaString Implements IResultsFlare.FlareComponents
            Get
                Return _FlareComponents
            End Get
        End Property
#End Region

#Region " DegreeOfSaturation "

        Private WithEvents _DegreeOfSaturation As DoubleField

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsFlare.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property
#End Region

#Region " MeanMaxQueue "

        Private WithEvents _MeanMaxQueue As ScalarNode

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsFlare.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property
#End Region

#Region " CalculatedCapacity "

        Private WithEvents _CalculatedCapacity As FlowPcuNode

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements IResultsFlare.CalculatedCapacity
            Get
                Return _CalculatedCapacity
            End Get
        End Property
#End Region

#Region " PracticalReserveCapacity "

        Private WithEvents _PracticalReserveCapacity As DoubleField

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsFlare.PracticalReserveCapacity
            Get
                Return _PracticalReserveCapacity
            End Get
        End Property
#End Region

#Region " Interface Functions "
        ''' <summary>
        ''' Create a copy of this container under the given parent
        ''' </summary>
        ''' <param name="parentIn">The parent object</param>
        ''' <returns>The new container</returns>
        ''' <remarks></remarks>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

            ' Same two-step copy as in the journey-time class. The CType fails unless parentIn is
            ' a TrafficStreamResults.
            Dim toReturn As New TrafficStreamFlareResults(CType(parentIn, TrafficStreamResults), Me)

            'SET THE VALUE OF THE CONTAINER
            Call toReturn.AddChild(Me)

            Return toReturn
        End Function

        ''' <summary>
        ''' Set the values in this container as per the incoming container
        ''' </summary>
        ''' <param name="itemToCloneFrom">The incoming container</param>
        ''' <remarks></remarks>
        Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' The cast throws InvalidCastException for anything other than a TrafficStreamFlareResults.
            Dim toClone As TrafficStreamFlareResults = CType(itemToCloneFrom, TrafficStreamFlareResults)

            Me._FlarePresent.CopyFrom(toClone._FlarePresent)
            _FlareComponents.CopyFrom(toClone._FlareComponents)
            _DegreeOfSaturation.CopyFrom(toClone._DegreeOfSaturation)
            _MeanMaxQueue.CopyFrom(toClone._MeanMaxQueue)
            _CalculatedCapacity.CopyFrom(toClone._CalculatedCapacity)
            _PracticalReserveCapacity.CopyFrom(toClone._PracticalReserveCapacity)

        End Sub

        ''' <summary>
        ''' Populate this object from the supplied xml node
        ''' </summary>
        ''' <param name="xmlNode">The node to read from</param>
        ''' <remarks></remarks>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

            ' This reads from XML. Only the first direct child with each name is used. A missing
            ' element leaves that value unchanged.
            Dim xmlNode_FlarePresent = xmlNode.SelectSingleNode("FlarePresent")
            If xmlNode_FlarePresent IsNot Nothing Then
                ' BoolDataItem is loaded through ReadXml, not LoadFromXml, unlike the other five
                ' fields.
                Call _FlarePresent.ReadXml(xmlNode_FlarePresent)
            End If

            Dim xmlNode_FlareComponents = xmlNode.SelectSingleNode("FlareComponents")
            If xmlNode_FlareComponents IsNot Nothing Then
                Call _FlareComponents.ReadXml(xmlNode_FlareComponents)
            End If

            Dim xmlNode_DegreeOfSaturation = xmlNode.SelectSingleNode("DegreeOfSaturation")
            If xmlNode_DegreeOfSaturation IsNot Nothing Then
                Call _DegreeOfSaturation.LoadFromXml(xmlNode_DegreeOfSaturation)
            End If

            Dim xmlNode_MeanMaxQueue = xmlNode.SelectSingleNode("MeanMaxQueue")
            If xmlNode_MeanMaxQueue IsNot Nothing Then
                Call _MeanMaxQueue.LoadFromXml(xmlNode_MeanMaxQueue)
            End If

            Dim xmlNode_CalculatedCapacity = xmlNode.SelectSingleNode("CalculatedCapacity")
            If xmlNode_CalculatedCapacity IsNot Nothing Then
                Call _CalculatedCapacity.LoadFromXml(xmlNode_CalculatedCapacity)
            End If

            Dim xmlNode_PracticalReserveCapacity = xmlNode.SelectSingleNode("PracticalReserveCapacity")
            If xmlNode_PracticalReserveCapacity IsNot Nothing Then
                Call _PracticalReserveCapacity.LoadFromXml(xmlNode_PracticalReserveCapacity)
            End If

        End Sub

        ''' <summary>
        ''' Output this object as XML to the Stream Writer
        ''' </summary>
        ''' <param name="streamWriter">The incoming stream writer</param>
        ''' <remarks></remarks>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' If the schema is not permitted, the Flare block is omitted entirely.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) = True Then

                ' The six children go onto one line after the opening tag, in this fixed order.
                ' Each is always present, either full or self-closing.
                streamWriter.WriteLine("<Flare>")

                ' For BoolDataItem, the text value comes from WriteXml, not ToXmlValue. An empty
                ' result is handled the same way as for the other fields.
                Dim strData = _FlarePresent.WriteXml()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<FlarePresent/>")
                Else
                    streamWriter.Write("<FlarePresent>" & strData & "</FlarePresent>")
                End If

                strData = _FlareComponents.GetXmlText()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<FlareComponents/>")
                Else
                    streamWriter.Write("<FlareComponents>" & strData & "</FlareComponents>")
                End If

                strData = _DegreeOfSaturation.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<DegreeOfSaturation/>")
                Else
                    streamWriter.Write("<DegreeOfSaturation>" & strData & "</DegreeOfSaturation>")
                End If

                strData = _MeanMaxQueue.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<MeanMaxQueue/>")
                Else
                    streamWriter.Write("<MeanMaxQueue>" & strData & "</MeanMaxQueue>")
                End If

                strData = _CalculatedCapacity.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<CalculatedCapacity/>")
                Else
                    streamWriter.Write("<CalculatedCapacity>" & strData & "</CalculatedCapacity>")
                End If

                strData = _PracticalReserveCapacity.ToXmlValue()
                'TEST FOR THE CASE WHERE THERE IS NO VALUE, BUT THERE IS A DEFAULT TO SET A BLANK, RATHER THAN DEFAULT
                If strData = "" Then
                    streamWriter.Write("<PracticalReserveCapacity/>")
                Else
                    streamWriter.Write("<PracticalReserveCapacity>" & strData & "</PracticalReserveCapacity>")
                End If

                streamWriter.WriteLine("</Flare>")
            End If
        End Sub
#End Region

    End Class

End Namespace
