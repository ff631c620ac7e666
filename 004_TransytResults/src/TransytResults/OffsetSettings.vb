' Holds a controller stream's offset settings as five child data items: a relative-to string, a
' validity flag, positive and negative integer offsets, and an analysis set group. Construction
' looks up the parent's "Offsets" schema element, creates the items and can optionally initialize
' defaults. Merge builds a copy under a new parent in two steps: it creates fresh items from the
' source's schemas, then copies their values through AddChild. WriteXml reads child nodes from an
' XML node into the items, while WriteText serializes the items as an <Offsets> element to a
' stream. Change events from every item are re-raised as this object's own DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports BendContracts
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
    Public Class OffsetSettings
        Implements IDisposable, IModelObject, IOffsets

        ''' <summary>
        ''' Raised only from RedirectDataChangedEvent, which passes the child item's own sender
        ''' through, so handlers receive the changed item rather than this object as sender.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IModelObject.DataChangedEvent

        Private m_Parent As ControllerStream
        Public ReadOnly Property Parent() As ControllerStream
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same stored parent through the IHierarchyNode interface, typed as
        ''' IModelObject instead of ControllerStream.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Private ReadOnly m_Schema As SchemaElement
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return m_Schema
            End Get
        End Property

        'Offset relative to
        Private WithEvents _OffsetRelativeTo As MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property OffsetRelativeTo() As MetaString Implements IOffsets.OffsetRelativeTo
            Get
                Return _OffsetRelativeTo
            End Get
        End Property

        'Offset valid toggle
        Private WithEvents _OffsetValid As BoolDataItem
        <CollectionItem(True, False)> _
        Public ReadOnly Property OffsetValid() As BoolDataItem Implements IOffsets.OffsetValid
            Get
                Return _OffsetValid
            End Get
        End Property

        'Offset positive
        Private WithEvents _OffsetPositive As IntNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property OffsetPositive() As IntNode Implements IOffsets.OffsetPositive
            Get
                Return _OffsetPositive
            End Get
        End Property

        'Offset negative
        Private WithEvents _OffsetNegative As IntNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property OffsetNegative() As IntNode Implements IOffsets.OffsetNegative
            Get
                Return _OffsetNegative
            End Get
        End Property

        'Analysis sets
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        <CollectionItem(True, False)> _
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IOffsets.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        Public Sub New(parentIn As ControllerStream)
            ' Delegates with SetDefaults True, so this overload always yields initialized values.
            Me.New(parentIn, True)
        End Sub

        Public Sub New(parentIn As ControllerStream, SetDefaults As Boolean)

            m_Parent = parentIn

            ' The parent must be assigned first, because the schema is found by the child name
            ' "Offsets" under the parent's schema.
            m_Schema = m_Parent.Schema.Children("Offsets")

            'And instantiate all the items
            _OffsetRelativeTo = New MetaString(Me, "OffsetRelativeTo")
            _OffsetValid = New BoolDataItem(Me, "OffsetValid")
            _OffsetPositive = New IntNode(Me, "OffsetPositive")
            _OffsetNegative = New IntNode(Me, "OffsetNegative")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            'Set the defaults
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OffsetRelativeTo)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OffsetValid)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OffsetPositive)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OffsetNegative)
            End If

        End Sub

        ''' <summary>
        ''' Reuses the source's schema objects but copies no values: every item starts as freshly
        ''' constructed, and Merge fills them afterwards by calling AddChild.
        ''' </summary>
        Public Sub New(parentIn As ControllerStream, itemToClone As OffsetSettings)
            m_Parent = parentIn

            m_Schema = itemToClone.Schema

            'And instantiate all the items
            _OffsetRelativeTo = New MetaString(Me, itemToClone._OffsetRelativeTo.Schema)
            _OffsetValid = New BoolDataItem(Me, itemToClone._OffsetValid.Schema)
            _OffsetPositive = New IntNode(Me, itemToClone._OffsetPositive.Schema)
            _OffsetNegative = New IntNode(Me, itemToClone._OffsetNegative.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

#Region " IDisposable Support "
        Private m_IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The flag is set even when disposing is False, so a later Dispose(True) skips releasing
        ''' the items. A repeated call does nothing. After disposal, the item properties and Parent
        ''' return Nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_IsDisposed Then
                If disposing Then
                    'Dispose of the items
                    _OffsetRelativeTo.Dispose()
                    _OffsetRelativeTo = Nothing
                    _OffsetValid.Dispose()
                    _OffsetValid = Nothing
                    _OffsetPositive.Dispose()
                    _OffsetPositive = Nothing
                    _OffsetNegative.Dispose()
                    _OffsetNegative = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    m_Parent = Nothing

                End If
            End If
            m_IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the garbage collector not to run a finalizer for this instance, since cleanup
            ' has already been done here.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        'Clone method
        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' DirectCast throws InvalidCastException if the new parent is not a ControllerStream.
            Dim tempParent As ControllerStream = DirectCast(parent, ControllerStream)
            Dim r As New OffsetSettings(tempParent, Me)
            ' Copies this object's values into the new instance, so the result belongs to
            ' tempParent but mirrors this object's data.
            r.AddChild(Me)
            Return r
        End Function

        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' The source must be an OffsetSettings; any other IHierarchyNode causes DirectCast to
            ' throw InvalidCastException.
            Dim itemToCopy As OffsetSettings = DirectCast(source, OffsetSettings)

            _OffsetRelativeTo.CopyFrom(itemToCopy._OffsetRelativeTo)
            _OffsetValid.CopyFrom(itemToCopy._OffsetValid)
            _OffsetPositive.CopyFrom(itemToCopy._OffsetPositive)
            _OffsetNegative.CopyFrom(itemToCopy._OffsetNegative)
            ' The analysis set group is transferred with its own AddChild rather than CopyFrom,
            ' unlike the four value items above.
            _AnalysisSetDataGroup.AddChild(itemToCopy._AnalysisSetDataGroup)

        End Sub

        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

            'Find this object's node, and process the data in the node
            Dim tempNode As XmlNode

            'Find the node for the offset relative setting (MetaString)
            tempNode = xmlNode.SelectSingleNode("OffsetRelativeTo")
            ' A missing child node leaves that item untouched, so partial XML keeps the current or
            ' default values.
            If Not tempNode Is Nothing Then _OffsetRelativeTo.ReadXml(tempNode)

            'Find the node for the offset valid setting (Boolean)
            tempNode = xmlNode.SelectSingleNode("OffsetValid")
            If Not tempNode Is Nothing Then _OffsetValid.ReadXml(tempNode)

            'Find the node for the offset positive setting
            tempNode = xmlNode.SelectSingleNode("OffsetPositive")
            ' The integer items load through LoadFromXml, whereas the other items use ReadXml.
            If Not tempNode Is Nothing Then _OffsetPositive.LoadFromXml(tempNode)

            'Find the node for the offset negative setting
            tempNode = xmlNode.SelectSingleNode("OffsetNegative")
            If Not tempNode Is Nothing Then _OffsetNegative.LoadFromXml(tempNode)

            'Find the node for the analysis sets
            tempNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
            If Not tempNode Is Nothing Then _AnalysisSetDataGroup.ReadXml(tempNode)

        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

            'Don't write this node if we've nothing to say.
            If (PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = False) Then Exit Sub

            'Declare, until we use again...
            Dim s As String

            'Write out... the start of this section
            streamWriter.WriteLine("<Offsets>")

            'Write out... the offsets relative to setting
            s = _OffsetRelativeTo.GetXmlText()
            ' An empty value gives a self-closing tag. If GetXmlText returned "abc", the output
            ' would be <OffsetRelativeTo>abc</OffsetRelativeTo>. The text is inserted exactly as
            ' returned, with no escaping done here.
            If (s = "") Then
                ' The item tags are written with Write, so all five sit on one line between the
                ' start and end lines of the section.
                streamWriter.Write("<OffsetRelativeTo/>")
            Else
                streamWriter.Write("<OffsetRelativeTo>" & s & "</OffsetRelativeTo>")
            End If

            'Write out... the offsets valid setting
            s = _OffsetValid.WriteXml()
            If (s = "") Then
                streamWriter.Write("<OffsetValid/>")
            Else
                streamWriter.Write("<OffsetValid>" & s & "</OffsetValid>")
            End If

            'Write out... the offsets positive setting
            s = _OffsetPositive.SaveToXml()
            If (s = "") Then
                streamWriter.Write("<OffsetPositive/>")
            Else
                streamWriter.Write("<OffsetPositive>" & s & "</OffsetPositive>")
            End If

            'Write out... the offsets negative setting
            s = _OffsetNegative.SaveToXml()
            If (s = "") Then
                streamWriter.Write("<OffsetNegative/>")
            Else
                streamWriter.Write("<OffsetNegative>" & s & "</OffsetNegative>")
            End If

            'Write the analysis sets
            s = _AnalysisSetDataGroup.GetXmlText()
            If (s = "") Then
                streamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter.Write("<AnalysisSetDataGroup>" & s & "</AnalysisSetDataGroup>")
            End If

            'Write out... the end of this section
            streamWriter.WriteLine("</Offsets>")

        End Sub

        ''' <summary>
        ''' The Handles clause lists all five WithEvents fields. A new item only bubbles its changes
        ''' up the hierarchy if it is added both as a WithEvents field and to this list.
        ''' </summary>
        Private Sub RedirectDataChangedEvent(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _OffsetRelativeTo.DataChangedEvent, _OffsetValid.DataChangedEvent, _OffsetPositive.DataChangedEvent, _OffsetNegative.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            'We are effectively redirecting this event up the hierarchy...
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
