' Holds the run settings of the AIMSUN link as five value fields plus an owned results section,
' all created with this object as their parent. Each child's change event is re-raised unchanged,
' so listeners higher up see an edit to any field. Cloning takes two steps: Merge builds a
' structural copy through the clone constructor, and AddChild then copies the values across.
' WriteXml reads values from an existing RunSettings node, WriteText emits a RunSettings element
' as text, and Dispose releases every child and the parent link.
Imports System.ComponentModel
Imports System.Xml

Imports Core

Namespace TransytResults
    Public Class AimsunRunSettings
        Implements IModelObject, IDisposable

#Region "Model"
        ''' <summary>
        ''' Schema element for RunSettings. A fresh build takes it from the parent's schema, and a
        ''' clone shares it with the source. It is read-only, so it is fixed for the object's life.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IModelObject.DataChangedEvent

        ''' <summary>
        ''' Owning AimsunSettings. Dispose clears it, so Parent returns Nothing afterwards.
        ''' </summary>
        Private m_Parent As AimsunSettings
        Public ReadOnly Property Parent() As AimsunSettings
            Get
                Return Me.m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Private explicit implementation, so the interface sees the parent as an IModelObject
        ''' while public callers get the typed AimsunSettings from Parent.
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
        ''' WithEvents lets Item_DataChanged handle this field's DataChangedEvent. Reassigning the
        ''' field, as Dispose does with Nothing, moves or drops that hook automatically.
        ''' </summary>
        Private WithEvents _TimePeriod As DataTypes.IntNode

        <CollectionItem(True, False)>
        Public ReadOnly Property TimePeriod() As DataTypes.IntNode
            Get
                Return Me._TimePeriod
            End Get
        End Property

        ''' <summary>
        ''' Unlike TimePeriod, resolution is a DoubleField, so WriteText serialises it with
        ''' ToXmlValue rather than SaveToXml.
        ''' </summary>
        Private WithEvents _Resolution As DataTypes.DoubleField

        <CollectionItem(True, False)>
        Public ReadOnly Property Resolution() As DataTypes.DoubleField
            Get
                Return Me._Resolution
            End Get
        End Property

        Private WithEvents _Seeds As Framework.DataModel.Types.MetaCSV

        <CollectionItem(True, False)>
        Public ReadOnly Property Seeds() As Framework.DataModel.Types.MetaCSV
            Get
                Return Me._Seeds
            End Get
        End Property

        Private WithEvents _Visualisation As DataTypes.BoolDataItem

        <CollectionItem(True, False)>
        Public ReadOnly Property Visualisation() As DataTypes.BoolDataItem
            Get
                Return Me._Visualisation
            End Get
        End Property

        Private WithEvents _StandardPI As DataTypes.BoolDataItem

        <CollectionItem(True, False)>
        Public ReadOnly Property StandardPI() As DataTypes.BoolDataItem
            Get
                Return Me._StandardPI
            End Get
        End Property

        ''' <summary>
        ''' The nested results section is built before defaults are applied and receives SetDefaults
        ''' itself, so its defaulting does not depend on the If block in the constructor.
        ''' </summary>
        Private WithEvents _AResults As ResultsSection

        <CollectionItem(True, False)>
        Public ReadOnly Property AResults() As ResultsSection
            Get
                Return Me._AResults
            End Get
        End Property


        ''' <summary>
        ''' Convenience constructor that always applies defaults.
        ''' </summary>
        Public Sub New(ByVal parentIn As AimsunSettings)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Builds a new node and names each field after its element. parentIn must already have its
        ''' schema set, because the RunSettings child is looked up from it before any field exists.
        ''' </summary>
        Public Sub New(ByVal parentIn As AimsunSettings, ByVal SetDefaults As Boolean)

            Me.m_Parent = parentIn

            ' This is set first so that Schema is already available when the child fields are
            ' created with Me as their parent.
            Me.m_Schema = Me.m_Parent.Schema.Children("RunSettings")

            Me._TimePeriod = New DataTypes.IntNode(Me, "TimePeriod")
            Me._Resolution = New DataTypes.DoubleField(Me, "Resolution")
            Me._Seeds = New Framework.DataModel.Types.MetaCSV(Me, "Seeds")
            Me._Visualisation = New DataTypes.BoolDataItem(Me, "Visualisation")
            Me._StandardPI = New DataTypes.BoolDataItem(Me, "StandardPI")

            Me._AResults = New ResultsSection(Me, SetDefaults)

            ' When SetDefaults is False, the five value fields keep whatever their constructors
            ' gave them; only InitializeFieldValue assigns defaults here.
            If (SetDefaults) Then

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TimePeriod)

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Resolution)

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Seeds)

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Visualisation)

                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StandardPI)

            End If

        End Sub

        ''' <summary>
        ''' Clone constructor. It reuses the source's schema elements but copies no field values;
        ''' Merge follows it with AddChild to fill them. parentIn becomes the new owner, so the
        ''' clone is not tied to the source's parent.
        ''' </summary>
        Public Sub New(ByVal parentIn As AimsunSettings, ByVal itemToClone As AimsunRunSettings)

            Me.m_Parent = parentIn

            Me.m_Schema = itemToClone.Schema

            Me._TimePeriod = New DataTypes.IntNode(Me, itemToClone.TimePeriod.Schema)
            Me._Resolution = New DataTypes.DoubleField(Me, itemToClone.Resolution.Schema)
            Me._Seeds = New Framework.DataModel.Types.MetaCSV(Me, itemToClone.Seeds.Schema)
            Me._Visualisation = New DataTypes.BoolDataItem(Me, itemToClone.Visualisation.Schema)
            Me._StandardPI = New DataTypes.BoolDataItem(Me, itemToClone.StandardPI.Schema)

            ' The results section is built through its own clone constructor from the source's
            ' section.
            Me._AResults = New ResultsSection(Me, itemToClone.AResults)

        End Sub

        ''' <summary>
        ''' Forwards the original sender and arguments, so a listener sees the leaf field rather
        ''' than this object as the source of the change.
        ''' </summary>
        Private Sub Item_DataChanged(ByVal sender As IHierarchyNode, ByVal eventData As IDataChangeArgs) Handles _TimePeriod.DataChangedEvent, _Resolution.DataChangedEvent, _Seeds.DataChangedEvent, _Visualisation.DataChangedEvent, _StandardPI.DataChangedEvent, _AResults.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, eventData)
        End Sub

#End Region

#Region "IDisposable Support"

        ''' <summary>
        ''' The first Dispose call sets this to True; later calls skip the cleanup, so children are
        ''' never disposed twice.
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

                    ' Each child is disposed and then cleared. After disposal every field property
                    ' returns Nothing, and calling a member on it throws NullReferenceException.
                    Me._TimePeriod.Dispose()
                    Me._TimePeriod = Nothing
                    Me._Resolution.Dispose()
                    Me._Resolution = Nothing
                    Me._Seeds.Dispose()
                    Me._Seeds = Nothing
                    Me._Visualisation.Dispose()
                    Me._Visualisation = Nothing
                    Me._StandardPI.Dispose()
                    Me._StandardPI = Nothing

                    Me._AResults.Dispose()
                    Me._AResults = Nothing

                    Me.m_Parent = Nothing

                End If

            End If
            ' The flag is set whether or not disposing was True. After a Dispose(False), a later
            ' Dispose(True) finds it set and releases nothing.
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose

            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Clone"

        ''' <summary>
        ''' parentIn must be an AimsunSettings, or DirectCast throws InvalidCastException. The clone
        ''' constructor sets up structure only. AddChild(Me) then copies each value from this object
        ''' into the clone, which belongs to parentIn.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

            Dim clone As AimsunRunSettings = New AimsunRunSettings(DirectCast(parentIn, AimsunSettings), Me)

            clone.AddChild(Me)

            Return clone

        End Function

        ''' <summary>
        ''' Despite its name, this copies values rather than adding a node. The source must be an
        ''' AimsunRunSettings. Each field takes its value from the matching field of the source, and
        ''' the results section is passed its counterpart through its own AddChild.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

            Dim cloneSourceItem As AimsunRunSettings = DirectCast(itemToCloneFrom, AimsunRunSettings)

            Me.TimePeriod.CopyFrom(cloneSourceItem.TimePeriod)
            Me.Resolution.CopyFrom(cloneSourceItem.Resolution)
            Me.Seeds.CopyFrom(cloneSourceItem.Seeds)
            Me.Visualisation.CopyFrom(cloneSourceItem.Visualisation)
            Me.StandardPI.CopyFrom(cloneSourceItem.StandardPI)
            Me.AResults.AddChild(cloneSourceItem.AResults)


        End Sub

#End Region

#Region "Load XML"

        ''' <summary>
        ''' Despite its name, this reads rather than writes: each expected child element under
        ''' xmlNode is loaded into the matching field. SelectSingleNode with a bare name matches
        ''' only direct children and takes the first match, so later duplicates are ignored. A
        ''' missing element leaves that field's current value unchanged.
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

            childNode = xmlNode.SelectSingleNode("Seeds")
            If (Not childNode Is Nothing) Then
                Me.Seeds.ReadXml(childNode)
            End If

            childNode = xmlNode.SelectSingleNode("Visualisation")
            If (Not childNode Is Nothing) Then
                Me.Visualisation.ReadXml(childNode)
            End If

            childNode = xmlNode.SelectSingleNode("StandardPI")
            If (Not childNode Is Nothing) Then
                Me.StandardPI.ReadXml(childNode)
            End If

            ' The results section parses its own node through its WriteXml method.
            childNode = xmlNode.SelectSingleNode("AResults")
            If (Not childNode Is Nothing) Then
                Me.AResults.WriteXml(childNode)
            End If
        End Sub


#End Region

#Region "Save As XML"

        ''' <summary>
        ''' Writes the RunSettings element only when PermittedTrafficChecker permits this schema;
        ''' otherwise nothing is written, including the results section. Children are written in a
        ''' fixed order: time period, resolution, seeds, visualisation, standard PI, then results.
        ''' </summary>
        Public Sub WriteText(XmlTextWriter As IO.StreamWriter) Implements IModelObject.WriteText

            If (PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema)) Then

                System.Diagnostics.Debug.Assert(Not XmlTextWriter Is Nothing)

                ' The opening and closing tags use WriteLine, but the field elements use Write, so
                ' all five fields land on one line between them.
                XmlTextWriter.WriteLine("<RunSettings>")

                'save time period
                Dim timePeriodBody As String = Me.TimePeriod.SaveToXml()

                ' An empty body gives a self-closing tag. Any other body is wrapped, so a body of
                ' 15 gives <TimePeriod>15</TimePeriod>. The other four fields follow the same
                ' rule.
                If (timePeriodBody = "") Then
                    XmlTextWriter.Write("<TimePeriod/>")
                Else
                    XmlTextWriter.Write("<TimePeriod>" & timePeriodBody & "</TimePeriod>")
                End If

                'save resolution

                Dim runDurationBody As String = Me.Resolution.ToXmlValue()

                If (runDurationBody = "") Then
                    XmlTextWriter.Write("<Resolution/>")
                Else
                    XmlTextWriter.Write("<Resolution>" & runDurationBody & "</Resolution>")
                End If

                'save Seeds
                Dim SeedsBody As String = Me.Seeds.WriteXml()

                If (SeedsBody = "") Then
                    XmlTextWriter.Write("<Seeds/>")
                Else
                    XmlTextWriter.Write("<Seeds>" & SeedsBody & "</Seeds>")
                End If

                'save visualisation
                Dim visualisationBody As String = Me.Visualisation.WriteXml()

                If (visualisationBody = "") Then
                    XmlTextWriter.Write("<Visualisation/>")
                Else
                    XmlTextWriter.Write("<Visualisation>" & visualisationBody & "</Visualisation>")
                End If

                'save standard PI
                Dim standardPIBody As String = Me.StandardPI.WriteXml()

                If (standardPIBody = "") Then
                    XmlTextWriter.Write("<StandardPI/>")
                Else
                    XmlTextWriter.Write("<StandardPI>" & standardPIBody & "</StandardPI>")
                End If

                'save Aresults
                AResults.WriteText(XmlTextWriter)

                XmlTextWriter.WriteLine("</RunSettings>")

            End If

        End Sub

#End Region

    End Class
End Namespace
