' Holds post-run settings under a LinkSourceNode: four integer fields and a visualisation flag,
' each created with this object as its parent. A change to any field is re-raised unchanged as
' this object's DataChangedEvent. Merge builds a structural copy through the clone constructor,
' then AddChild copies values into it. WriteXml loads values from an existing PostRunSettings
' node, WriteText emits one as text when the schema is permitted, and Dispose releases every field
' and drops the parent link.
Imports System.ComponentModel
Imports System.Xml

Imports Core

Namespace TransytResults
    Public Class PostRunSettings
        Implements IModelObject, IDisposable

        ''' <summary>
        ''' Schema element for PostRunSettings. It is read from the parent's schema or shared with a
        ''' clone source, and is fixed after construction.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
#Region "Model"

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IModelObject.DataChangedEvent

        ''' <summary>
        ''' Owning LinkSourceNode. Each constructor sets it and Dispose clears it.
        ''' </summary>
        Private m_Parent As LinkSourceNode
        Public ReadOnly Property Parent() As LinkSourceNode
            Get
                Return Me.m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Private explicit implementation, so the interface sees the parent as an IModelObject
        ''' while Parent returns the typed LinkSourceNode.
        ''' </summary>
        Private ReadOnly Property Implements_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return Me.m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IModelObject.Schema
            Get
                Return Me.m_Schema
            End Get
        End Property

        ''' <summary>
        ''' WithEvents lets Item_DataChanged receive this field's changes. All four numeric fields
        ''' are IntNode and serialise through SaveToXml.
        ''' </summary>
        Private WithEvents _TimePeriod As DataTypes.IntNode

        <CollectionItem(True, False)>
        Public ReadOnly Property TimePeriod() As DataTypes.IntNode
            Get
                Return Me._TimePeriod
            End Get
        End Property

        Private WithEvents _Resolution As DataTypes.IntNode

        <CollectionItem(True, False)>
        Public ReadOnly Property Resolution() As DataTypes.IntNode
            Get
                Return Me._Resolution
            End Get
        End Property

        Private WithEvents _Speed As DataTypes.IntNode

        <CollectionItem(True, False)>
        Public ReadOnly Property Speed() As DataTypes.IntNode
            Get
                Return Me._Speed
            End Get
        End Property

        Private WithEvents _Seed As DataTypes.IntNode

        <CollectionItem(True, False)>
        Public ReadOnly Property Seed() As DataTypes.IntNode
            Get
                Return Me._Seed
            End Get
        End Property

        Private WithEvents _Visualisation As DataTypes.BoolDataItem

        <CollectionItem(True, False)>
        Public ReadOnly Property Visualisation() As DataTypes.BoolDataItem
            Get
                Return Me._Visualisation
            End Get
        End Property

        Public Sub New(ByVal parentIn As LinkSourceNode)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The parent's schema must already be set, because the PostRunSettings child is read from
        ''' it before the fields are built with Me as their parent.
        ''' </summary>
        Public Sub New(ByVal parentIn As LinkSourceNode, ByVal SetDefaults As Boolean)

            Me.m_Parent = parentIn

            Me.m_Schema = Me.m_Parent.Schema.Children("PostRunSettings")

            Me._TimePeriod = New DataTypes.IntNode(Me, "TimePeriod")
            Me._Resolution = New DataTypes.IntNode(Me, "Resolution")
            Me._Speed = New DataTypes.IntNode(Me, "Speed")
            Me._Seed = New DataTypes.IntNode(Me, "Seed")
            Me._Visualisation = New DataTypes.BoolDataItem(Me, "Visualisation")

            ' Defaults come only from InitializeFieldValue. When SetDefaults is False, the fields
            ' keep their constructed state.
            If (SetDefaults) Then

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TimePeriod)

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Resolution)

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Speed)

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Seed)

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Visualisation)

            End If

        End Sub

        ''' <summary>
        ''' Clone constructor. The new fields share the source's schema elements but hold no copied
        ''' values until AddChild runs, as it does inside Merge.
        ''' </summary>
        Public Sub New(ByVal parentIn As LinkSourceNode, ByVal itemToClone As PostRunSettings)

            Me.m_Parent = parentIn

            Me.m_Schema = itemToClone.Schema

            Me._TimePeriod = New DataTypes.IntNode(Me, itemToClone.TimePeriod.Schema)
            Me._Resolution = New DataTypes.IntNode(Me, itemToClone.Resolution.Schema)
            Me._Speed = New DataTypes.IntNode(Me, itemToClone.Speed.Schema)
            Me._Seed = New DataTypes.IntNode(Me, itemToClone.Seed.Schema)
            Me._Visualisation = New DataTypes.BoolDataItem(Me, itemToClone.Visualisation.Schema)

        End Sub

        ''' <summary>
        ''' Re-raises with the original sender, so listeners learn which field changed rather than
        ''' seeing this object.
        ''' </summary>
        Private Sub Item_DataChanged(ByVal sender As IHierarchyNode, ByVal eventData As IDataChangeArgs) Handles _TimePeriod.DataChangedEvent, _Resolution.DataChangedEvent, _Speed.DataChangedEvent, _Seed.DataChangedEvent, _Visualisation.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, eventData)
        End Sub

#End Region

#Region "IDisposable Support"

        ''' <summary>
        ''' Guards cleanup, so a second Dispose call does nothing.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me.disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then

                    ' Each field is disposed and then cleared, so property getters return Nothing
                    ' afterwards and any member call on them throws.
                    Me._TimePeriod.Dispose()
                    Me._TimePeriod = Nothing
                    Me._Resolution.Dispose()
                    Me._Resolution = Nothing
                    Me._Speed.Dispose()
                    Me._Speed = Nothing
                    Me._Seed.Dispose()
                    Me._Seed = Nothing
                    Me._Visualisation.Dispose()
                    Me._Visualisation = Nothing

                    m_Parent = Nothing

                End If

            End If
            ' This is set regardless of disposing, so a Dispose(False) call blocks any later
            ' cleanup by Dispose(True).
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose

            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)

            ' No finalizer is declared in this class, so this call only matters for a derived
            ' class that adds one.
            GC.SuppressFinalize(Me)

        End Sub

#End Region

#Region "Clone"

        ''' <summary>
        ''' parentIn must be a LinkSourceNode, or DirectCast throws InvalidCastException. The
        ''' returned copy belongs to parentIn and holds this object's values once AddChild has run.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

            Dim clone As PostRunSettings = New PostRunSettings(DirectCast(parentIn, LinkSourceNode), Me)

            clone.AddChild(Me)

            Return clone

        End Function

        ''' <summary>
        ''' The source must be a PostRunSettings. Each field copies its value from the matching
        ''' source field; despite the name, nothing is added to a collection.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

            Dim cloneSourceItem As PostRunSettings = DirectCast(itemToCloneFrom, PostRunSettings)

            Me.TimePeriod.CopyFrom(cloneSourceItem.TimePeriod)
            Me.Resolution.CopyFrom(cloneSourceItem.Resolution)
            Me.Speed.CopyFrom(cloneSourceItem.Speed)
            Me.Seed.CopyFrom(cloneSourceItem.Seed)
            Me.Visualisation.CopyFrom(cloneSourceItem.Visualisation)

        End Sub

#End Region

#Region "Load XML"

        ''' <summary>
        ''' Despite its name, this loads rather than writes. Each direct child element found is read
        ''' into its field, the integers through LoadFromXml and the flag through ReadXml. An absent
        ''' element leaves the current value in place, and only the first of several same-named
        ''' elements is used.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

            Dim childNode As XmlNode

            childNode = xmlNode.SelectSingleNode("TimePeriod")
            If (Not childNode Is Nothing) Then
                Me.TimePeriod.LoadFromXml(childNode)
            End If

            childNode = xmlNode.SelectSingleNode("Resolution")
            If (Not childNode Is Nothing) Then
                Me.Resolution.LoadFromXml(childNode)
            End If

            childNode = xmlNode.SelectSingleNode("Speed")
            If (Not childNode Is Nothing) Then
                Me.Speed.LoadFromXml(childNode)
            End If

            childNode = xmlNode.SelectSingleNode("Seed")
            If (Not childNode Is Nothing) Then
                Me.Seed.LoadFromXml(childNode)
            End If

            childNode = xmlNode.SelectSingleNode("Visualisation")
            If (Not childNode Is Nothing) Then
                Me.Visualisation.ReadXml(childNode)
            End If

        End Sub

        ''' <summary>
        ''' Emits the PostRunSettings element only if PermittedTrafficChecker permits this schema;
        ''' otherwise it writes nothing. Fields go out in a fixed order: time period, resolution,
        ''' speed, seed, visualisation.
        ''' </summary>
        Public Sub WriteText(XmlTextWriter As IO.StreamWriter) Implements IModelObject.WriteText

            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then

                System.Diagnostics.Debug.Assert(Not XmlTextWriter Is Nothing)

                ' The opening and closing tags end with a line break, but the field elements
                ' between them do not, so all five share one line.
                XmlTextWriter.WriteLine("<PostRunSettings>")

                'save time period
                Dim timePeriodBody As String = Me.TimePeriod.SaveToXml()

                ' An empty body gives a self-closing tag. Any other body is wrapped, so a body of
                ' 30 gives <TimePeriod>30</TimePeriod>.
                If (timePeriodBody = "") Then
                    XmlTextWriter.Write("<TimePeriod/>")
                Else
                    XmlTextWriter.Write("<TimePeriod>" & timePeriodBody & "</TimePeriod>")
                End If

                'save resolution
                Dim runDurationBody As String = Me.Resolution.SaveToXml()

                ' The same empty-or-wrapped rule, applied to the body from Resolution's SaveToXml.
                If (runDurationBody = "") Then
                    XmlTextWriter.Write("<Resolution/>")
                Else
                    XmlTextWriter.Write("<Resolution>" & runDurationBody & "</Resolution>")
                End If

                'save speed
                Dim speedBody As String = Me.Speed.SaveToXml()

                ' Speed follows the same rule; a body of 50 would be written as <Speed>50</Speed>.
                If (speedBody = "") Then
                    XmlTextWriter.Write("<Speed/>")
                Else
                    XmlTextWriter.Write("<Speed>" & speedBody & "</Speed>")
                End If


                'save seed
                Dim seedBody As String = Me.Seed.SaveToXml()

                If (seedBody = "") Then
                    XmlTextWriter.Write("<Seed/>")
                Else
                    XmlTextWriter.Write("<Seed>" & seedBody & "</Seed>")
                End If

                'save visualisation
                Dim visualisationBody As String = Me.Visualisation.WriteXml()

                ' The flag's body comes from WriteXml rather than SaveToXml, but it follows the
                ' same self-closing rule when empty.
                If (visualisationBody = "") Then
                    XmlTextWriter.Write("<Visualisation/>")
                Else
                    XmlTextWriter.Write("<Visualisation>" & visualisationBody & "</Visualisation>")
                End If

                XmlTextWriter.WriteLine("</PostRunSettings>")

            End If

        End Sub

#End Region
    End Class
End Namespace
