' Keeps the list of conflict entries for one pedestrian crossing, reading them from XML nodes,
' writing them back out as XML text, copying them under a new parent, and passing their change
' events upward. The schema comes from the parent crossing's "Conflicts" child, or from an
' existing instance when cloning. Merge first builds an empty copy with the clone constructor,
' then fills it through AddChild, which merges each conflict against the new owner. Dispose tears
' down each child before dropping its references.
Imports System.Xml
Imports SchemaModel
Imports Core
Imports System.IO
Imports TRANSYTDataModel.TRANSYTData


Namespace TransytResults
Public Class PedestrianCrossingConflicts
	Implements IDisposable, IModelObject

	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

	Private parentCrossing As PedestrianCrossing

	Private ReadOnly schemaElement As SchemaElement

	''' <summary>
	''' Declared WithEvents so that change events raised by the collection reach
	''' OnConflictsDataChanged.
	''' </summary>
	Private WithEvents _Conflicts As DataCollection(Of ConflictsConflict)

	Private disposed As Boolean

	Public ReadOnly Property Parent() As PedestrianCrossing
		Get
			Return parentCrossing
		End Get
	End Property

	Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
		Get
			Return parentCrossing
		End Get
	End Property

	Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
		Get
			Return schemaElement
		End Get
	End Property

	<CollectionItem(True, True)> _
	Public ReadOnly Property Conflicts() As ISortableList(Of ConflictsConflict)
		Get
			Return _Conflicts
		End Get
	End Property

    Public Sub New(parentIn As PedestrianCrossing)
        Me.New(parentIn, True)
    End Sub
	Public Sub New(parentIn As PedestrianCrossing, SetDefaults As Boolean)
		parentCrossing = parentIn
		' Finds this node's schema by the child name "Conflicts", so the parent's schema must
		' already be set.
		schemaElement = parentCrossing.Schema.Children("Conflicts")
		_Conflicts = New DataCollection(Of ConflictsConflict)(DirectCast(Me, IModelObject), "Conflict")
        ' With defaults, the list starts with one default conflict. Without them it stays empty
        ' for WriteXml to fill.
        If SetDefaults Then
            _Conflicts.Add(New ConflictsConflict(Me, SetDefaults))
        End If
    End Sub

	Public Sub New(parentIn As PedestrianCrossing, itemToClone As PedestrianCrossingConflicts)
		parentCrossing = parentIn
		schemaElement = itemToClone.Schema
		' The clone constructor copies only the schemas and leaves the list empty. Merge fills it
		' afterwards.
		_Conflicts = New DataCollection(Of ConflictsConflict)(DirectCast(Me, IModelObject), itemToClone._Conflicts.Schema)
	End Sub

	Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
		Get
			Return disposed
		End Get
	End Property

	Protected Overridable Overloads Sub Dispose(disposing As Boolean)
		If disposed Then
			Return
		End If
		If disposing Then
			' Each child is disposed before the list is cleared and released.
			For Each childNode In _Conflicts
				childNode.Dispose()
			Next
			_Conflicts.Clear()
			_Conflicts = Nothing
			parentCrossing = Nothing
		End If
		' Set even when disposing is False, so any later call returns at once.
		disposed = True
	End Sub

	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		' Tell the CLR the object doesn't require finalization

		GC.SuppressFinalize(Me)
	End Sub

	Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
		Dim parentIn = DirectCast(newParent, PedestrianCrossing)
        Dim copy = New PedestrianCrossingConflicts(parentIn, Me)
        ' Children are copied only after the copy exists, so each merged conflict gets the copy as
        ' its parent.
        copy.AddChild(Me)
		Return copy
	End Function

    Public Sub AddChild(sourceNode As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim source = DirectCast(sourceNode, PedestrianCrossingConflicts)
        ' Clearing first means the source's conflicts replace the current ones instead of being
        ' appended.
        _Conflicts.Clear()
        For Each conflict In source._Conflicts
            _Conflicts.Add(DirectCast(conflict.Merge(Me), ConflictsConflict))
        Next
    End Sub


    Public Sub WriteXml(parentNode As XmlNode) Implements IModelObject.WriteXml
        _Conflicts.Clear()
        ' Despite its name, this method reads. Only direct "Conflict" children match, and each one
        ' is created with defaults off before it reads its own node.
        For Each conflictNode As XmlNode In parentNode.SelectNodes("Conflict")
            Dim conflictsConflict = New ConflictsConflict(Me, False)
            conflictsConflict.WriteXml(conflictNode)
            _Conflicts.Add(conflictsConflict)
        Next
    End Sub

    ''' <Summary>
    ''' Writes out the contents of this class as Xml to a Stream
    ''' </Summary>
    ''' <Param name="writer">The stream to write the Xml to</Param>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText

        ' If the schema is not permitted, nothing is written, not even the empty Conflicts
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
            writer.WriteLine("<Conflicts>")
            For Each conflict As ConflictsConflict In _Conflicts
                conflict.WriteText(writer)
            Next
            writer.WriteLine("</Conflicts>")
        End If
    End Sub

#Region "DataChangedSection"

    Private Sub OnConflictsDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Conflicts.DataChangedEvent
        ' Re-raised with the original sender, so listeners can tell which conflict changed.
        RaiseEvent DataChangedEvent(sender, e)

    End Sub

#End Region

End Class

End Namespace
