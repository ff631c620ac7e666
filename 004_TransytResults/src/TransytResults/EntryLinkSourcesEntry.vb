' Holds one entry of a link's source list: a traffic type enumeration, two time fields, two speed
' nodes and an analysis set data group, each a child node created against this entry's schema.
' Constructors either build fresh children, optionally giving five of them default values, or
' build empty children that reuse another entry's child schemas. Merge pairs that cloning
' constructor with AddChild to produce a filled copy under a new parent. WriteXml loads values
' from a matching XML node into the children, WriteText emits an Entry element by hand, and change
' events from any child are re-raised from this entry.
Imports System.IO
Imports System.Xml
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Public Class EntryLinkSourcesEntry
        Implements IModelObject
        Implements IEntry
        Implements IDisposable

        Public Event DataChangedEvent(ByVal SenderIn As IHierarchyNode, ByVal DetailsIn As IDataChangeArgs) Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Set only by the constructors and cleared by Dispose, so Parent returns Nothing once the
        ''' entry has been disposed.
        ''' </summary>
        Private m_parent As EntryLinkSources
        Public ReadOnly Property Parent As EntryLinkSources
            Get
                Return m_parent
            End Get
        End Property
        ''' <summary>
        ''' Exposes the same parent through IHierarchyNode as a plain IModelObject, while callers
        ''' using the class itself get the typed Parent property.
        ''' </summary>
        Private ReadOnly Property ParentInterface() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return m_parent
            End Get
        End Property
        Private ReadOnly m_ItemSchema As SchemaElement
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_ItemSchema
            End Get
        End Property
        ''' <summary>
        ''' Guards Dispose so its work runs at most once.
        ''' </summary>
        Private m_IsDisposed As Boolean
        Public Sub New(ByVal parentIn As EntryLinkSources)
            ' A plain construction always applies defaults.
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Needs parentIn and its Schema to be non-null with an "Entry" child, or the lookup fails
        ''' before any field is built; each child receives its element name as a string.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkSources, ByVal SetDefaults As Boolean)
            m_parent = parentIn
            m_ItemSchema = m_parent.Schema.Children.Item("Entry")
            Me._SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")

            Me._CruiseTime = New DoubleField(Me, "CruiseTime")

            Me._CruiseSpeed = New SpeedNode(Me, "CruiseSpeed")

            Me._FreeRunningSpeed = New SpeedNode(Me, "FreeRunningSpeed")

            Me._StationaryTime = New DoubleField(Me, "StationaryTime")

            Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Only five fields get defaults; AnalysisSetDataGroup is left as its constructor makes
            ' it whether or not SetDefaults is True.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SourceTrafficType)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CruiseTime)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CruiseSpeed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FreeRunningSpeed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StationaryTime)
            End If

        End Sub

        ''' <summary>
        ''' Copies no values: the children are built from itemToClone's schema objects rather than
        ''' looked up by name, so the copy keeps the source's schemas even under a different parent;
        ''' Merge fills the values afterwards through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As EntryLinkSources, ByVal itemToClone As EntryLinkSourcesEntry)
            m_parent = parentIn
            m_ItemSchema = itemToClone.Schema
            Me._SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)

            Me._CruiseTime = New DoubleField(Me, itemToClone._CruiseTime.Schema)

            Me._CruiseSpeed = New SpeedNode(Me, itemToClone._CruiseSpeed.Schema)

            Me._FreeRunningSpeed = New SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)

            Me._StationaryTime = New DoubleField(Me, itemToClone._StationaryTime.Schema)

            Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

        End Sub

        ''' <summary>
        ''' With Disposing True each child is disposed and its field set to Nothing, which also
        ''' unhooks the WithEvents handler. m_IsDisposed is set in either branch, so any second call
        ''' returns without doing anything.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
            If Me.m_IsDisposed = False Then
                If Disposing Then
                    'fields have been added so we'll call them all
                    Me._SourceTrafficType.Dispose()
                    Me._SourceTrafficType = Nothing

                    Me._CruiseTime.Dispose()
                    Me._CruiseTime = Nothing

                    Me._CruiseSpeed.Dispose()
                    Me._CruiseSpeed = Nothing

                    Me._FreeRunningSpeed.Dispose()
                    Me._FreeRunningSpeed = Nothing

                    Me._StationaryTime.Dispose()
                    Me._StationaryTime = Nothing

                    Me._AnalysisSetDataGroup.Dispose()
                    Me._AnalysisSetDataGroup = Nothing

                    Me.m_parent = Nothing
                End If
            End If
            Me.m_IsDisposed = True
        End Sub
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_IsDisposed
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Follows the standard dispose pattern so the finalizer queue skips this object once
            ' its children are released.
            GC.SuppressFinalize(Me)
        End Sub
        ''' <summary>
        ''' parentIn must be an EntryLinkSources or the CType throws; this entry is left unchanged
        ''' and the returned entry is a separate copy attached to parentIn.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            'updates objects with information from this one
            Dim itemOut As New EntryLinkSourcesEntry(CType(parentIn, EntryLinkSources), Me)
            itemOut.AddChild(Me)
            Return itemOut
        End Function
        ''' <summary>
        ''' sourceItem must be a EntryLinkSourcesEntry or the CType throws. The enumeration and the analysis
        ''' set group are copied with AddChild, the other four fields with CopyFrom.
        ''' </summary>
        Public Overloads Sub AddChild(ByVal sourceItem As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Five fields, the enumeration included, go through CopyFrom and only the analysis set
            ' group goes through AddChild; every value comes from sourceObject and replaces what
            ' this entry held.
            Dim sourceObject As EntryLinkSourcesEntry = CType(sourceItem, EntryLinkSourcesEntry)
            'copy all the fields
            _SourceTrafficType.CopyFrom(sourceObject._SourceTrafficType)
            _CruiseTime.CopyFrom(sourceObject._CruiseTime)
            _CruiseSpeed.CopyFrom(sourceObject._CruiseSpeed)
            _FreeRunningSpeed.CopyFrom(sourceObject._FreeRunningSpeed)
            _StationaryTime.CopyFrom(sourceObject._StationaryTime)
            _AnalysisSetDataGroup.AddChild(sourceObject._AnalysisSetDataGroup)
        End Sub

        ''' <summary>
        ''' Reads values in despite the name. Each child is looked up by element name directly under
        ''' currentNode, and an element that is absent leaves that field untouched. The group is
        ''' read with ReadXml where the other fields use LoadFromXml.
        ''' </summary>
        Public Sub WriteXml(ByVal currentNode As XmlNode) Implements IModelObject.WriteXml
            Dim CurrentSubNode As XmlNode

            CurrentSubNode = currentNode.SelectSingleNode("SourceTrafficType")
            If Not (CurrentSubNode Is Nothing) Then
                Me._SourceTrafficType.LoadFromXml(CurrentSubNode)
            End If

            CurrentSubNode = currentNode.SelectSingleNode("CruiseTime")
            If Not (CurrentSubNode Is Nothing) Then
                Me._CruiseTime.LoadFromXml(CurrentSubNode)
            End If

            CurrentSubNode = currentNode.SelectSingleNode("CruiseSpeed")
            If Not (CurrentSubNode Is Nothing) Then
                Me._CruiseSpeed.LoadFromXml(CurrentSubNode)
            End If

            CurrentSubNode = currentNode.SelectSingleNode("FreeRunningSpeed")
            If Not (CurrentSubNode Is Nothing) Then
                Me._FreeRunningSpeed.LoadFromXml(CurrentSubNode)
            End If

            CurrentSubNode = currentNode.SelectSingleNode("StationaryTime")
            If Not (CurrentSubNode Is Nothing) Then
                Me._StationaryTime.LoadFromXml(CurrentSubNode)
            End If

            CurrentSubNode = currentNode.SelectSingleNode("AnalysisSetDataGroup")
            If Not (CurrentSubNode Is Nothing) Then
                Me._AnalysisSetDataGroup.ReadXml(CurrentSubNode)
            End If

        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            Dim CurrentValue As String
            ' When the checker refuses this schema nothing is written at all, not even an empty
            ' Entry element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_ItemSchema) Then
                ' The opening and closing tags end with line breaks but the fields use Write, so
                ' all six field elements land on one line.
                streamWriter.WriteLine("<Entry>")

                ' Returned text is inserted between the tags as it stands. An empty result gives a
                ' self-closing tag, so a CruiseTime value of "" writes <CruiseTime/>, while "12.5"
                ' writes <CruiseTime>12.5</CruiseTime>.
                CurrentValue = Me._SourceTrafficType.SaveToXml()
                If CurrentValue = "" Then
                    streamWriter.Write("<SourceTrafficType/>")
                Else
                    streamWriter.Write("<SourceTrafficType>" + CurrentValue + "</SourceTrafficType>")
                End If


                CurrentValue = Me._CruiseTime.ToXmlValue()
                If CurrentValue = "" Then
                    streamWriter.Write("<CruiseTime/>")
                Else
                    streamWriter.Write("<CruiseTime>" + CurrentValue + "</CruiseTime>")
                End If


                CurrentValue = Me._CruiseSpeed.ToXmlValue()
                If CurrentValue = "" Then
                    streamWriter.Write("<CruiseSpeed/>")
                Else
                    streamWriter.Write("<CruiseSpeed>" + CurrentValue + "</CruiseSpeed>")
                End If


                CurrentValue = Me._FreeRunningSpeed.ToXmlValue()
                If CurrentValue = "" Then
                    streamWriter.Write("<FreeRunningSpeed/>")
                Else
                    streamWriter.Write("<FreeRunningSpeed>" + CurrentValue + "</FreeRunningSpeed>")
                End If


                CurrentValue = Me._StationaryTime.ToXmlValue()
                If CurrentValue = "" Then
                    streamWriter.Write("<StationaryTime/>")
                Else
                    streamWriter.Write("<StationaryTime>" + CurrentValue + "</StationaryTime>")
                End If


                ' The group supplies its own text through GetXmlText, which is nested inside the
                ' AnalysisSetDataGroup element in the same way as the scalar values.
                CurrentValue = Me._AnalysisSetDataGroup.GetXmlText()
                If CurrentValue = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" + CurrentValue + "</AnalysisSetDataGroup>")
                End If


                streamWriter.WriteLine("</Entry>")
            End If
        End Sub

        ''' <summary>
        ''' Handles all six child fields. The original sender is passed on unchanged, so a listener
        ''' on this entry can tell which child changed.
        ''' </summary>
        Private Shadows Sub ChildDataChanged(ByVal SenderIn As IHierarchyNode, ByVal EventDetails As IDataChangeArgs) Handles _SourceTrafficType.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _FreeRunningSpeed.DataChangedEvent, _StationaryTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(SenderIn, EventDetails)
        End Sub


        ''' <summary>
        ''' Declared WithEvents so the Handles clause above is wired on assignment; setting the
        ''' field to Nothing in Dispose detaches it.
        ''' </summary>
        Private WithEvents _SourceTrafficType As MetaEnumerationSourceTrafficType
        <CollectionItem(True, False)>
        Public ReadOnly Property SourceTrafficType() As MetaEnumerationSourceTrafficType Implements IEntry.SourceTrafficType
            Get
                Return _SourceTrafficType
            End Get
        End Property


        Private WithEvents _CruiseTime As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property CruiseTime() As DoubleField Implements IEntry.CruiseTime
            Get
                Return _CruiseTime
            End Get
        End Property


        Private WithEvents _CruiseSpeed As SpeedNode
        <CollectionItem(True, False)>
        Public ReadOnly Property CruiseSpeed() As SpeedNode Implements IEntry.CruiseSpeed
            Get
                Return _CruiseSpeed
            End Get
        End Property


        Private WithEvents _FreeRunningSpeed As SpeedNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FreeRunningSpeed() As SpeedNode Implements IEntry.FreeRunningSpeed
            Get
                Return _FreeRunningSpeed
            End Get
        End Property


        Private WithEvents _StationaryTime As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property StationaryTime() As DoubleField Implements IEntry.StationaryTime
            Get
                Return _StationaryTime
            End Get
        End Property


        ''' <summary>
        ''' Unlike the other five fields, the group gets no default and is copied with AddChild,
        ''' read with ReadXml and written with GetXmlText.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IEntry.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property


    End Class 'EntryLinkSourcesEntry
End Namespace
