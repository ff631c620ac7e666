' StageGroup holds the ResultantStage results under a parent ControllerStream. A group can start
' with one default stage, start empty, or start as a schema-only copy of another group. Merge
' builds that copy against a new parent and then fills it through AddChild, which swaps in merged
' copies of the source's stages. WriteXml reads stage nodes into fresh stages, and WriteText
' writes them inside a Stages element. Change events from the collection are raised again as this
' group's own event.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports BendContracts
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class StageGroup
    Implements IDisposable
    Implements IModelObject
    Implements IStages

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Properties"
    'Reference to the parent item
    Private _Parent As ControllerStream
    ReadOnly Property Parent As ControllerStream
        Get
            Return Me._Parent
        End Get
    End Property
    Private ReadOnly Property parent2 As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me._Parent
        End Get
    End Property
    Private ReadOnly _Schema As SchemaElement
    ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Me._Schema
        End Get
    End Property
    Private WithEvents _Stages As DataCollection(Of ResultantStage)
    Private ReadOnly Property stage As ISchemaEnumerable(Of IStage) Implements IStages.Stage
        Get
            Return Me._Stages
        End Get
    End Property
    <CollectionItem(True, True)>
    ReadOnly Property Stages As ISortableList(Of ResultantStage)
        Get
            Return Me._Stages
        End Get
    End Property

#End Region

#Region "Constructors"
    Sub New(parentIn As ControllerStream)
        Me.New(parentIn, True)
    End Sub
    Sub New(parentIn As ControllerStream, SetDefaults As Boolean)
        Me._Parent = parentIn
        ' The schema is looked up as the "Stages" child of the parent's schema, so the parent must
        ' not be Nothing.
        Me._Schema = Me._Parent.Schema.Children("Stages")

        Me._Stages = New DataCollection(Of ResultantStage)(Me, "Stage")
        If SetDefaults Then
            ' With defaults, the group starts with one stage, which is itself built with defaults.
            ' Without them it starts empty, ready for WriteXml to fill.
            Me._Stages.Add(New ResultantStage(Me, SetDefaults))
        End If
    End Sub
    Sub New(parentIn As ControllerStream, itemToClone As StageGroup)
        Me._Parent = parentIn
        Me._Schema = itemToClone.Schema
        ' Only the schemas are taken from the source here. The stage list stays empty until
        ' AddChild fills it, as Merge does.
        Me._Stages = New DataCollection(Of ResultantStage)(Me, itemToClone._Stages.Schema)
    End Sub
#End Region

#Region "Dispose"
    Private _IsDisposed As Boolean
    ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me._IsDisposed
        End Get
    End Property
    Protected Overridable Sub Dispose(Converted As Boolean)
        If Not Me._IsDisposed Then
            If Converted Then
                For Each resultantStag In Me._Stages
                    resultantStag.Dispose()
                Next

                Me._Stages.Clear()
                Me._Stages = Nothing

                Me._Parent = Nothing
            End If
        End If

        ' The flag is set even when Converted is False, so any later call skips the cleanup
        ' entirely.
        Me._IsDisposed = True
    End Sub
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    'Clone
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim _parent As ControllerStream = parentIn
        Dim td2 As New StageGroup(_parent, Me)
        td2.AddChild(Me)
        Return td2
    End Function
    Public Sub AddChild(T As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' The node is narrowed to StageGroup, so passing any other node type raises an
        ' InvalidCastException here.
        Dim targetStages As StageGroup = T

        'stages
        Me._Stages.Clear()
        ' The stages were cleared just above, so repeated calls replace the stages rather than
        ' append to them. Each source stage is merged with this group as its new parent.
        For Each sourceStage As ResultantStage In targetStages._Stages
            Me._Stages.Add(sourceStage.Merge(Me))
        Next
    End Sub

    'Read XML
    Public Sub WriteXml(xNodeIn As XmlNode) Implements IModelObject.WriteXml
        Me._Stages.Clear()
        ' The stage schema name is used as a relative path. If it is "Stage", each Stage child
        ' element becomes one new stage, and no matches leaves the group empty.
        For Each xn As XmlNode In xNodeIn.SelectNodes(Me._Stages.Schema.Name)
            Dim newStage As New ResultantStage(Me, False)
            newStage.WriteXml(xn)
            Me._Stages.Add(newStage)
        Next
    End Sub

    'Write XML
    Public Sub WriteText(SW As IO.StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, nothing is written at all, not even an empty Stages
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then
            SW.WriteLine("<Stages>")
            For Each s In Me._Stages
                s.WriteText(SW)
            Next
            SW.WriteLine("</Stages>")
        End If
    End Sub

    Private Sub Handler_Field_Change(sender As IHierarchyNode, e As IDataChangeArgs) Handles _Stages.DataChangedEvent
        ' The sender is passed on unchanged, so listeners see the stage that raised the change
        ' rather than this group.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
