' Links a wide-area location to a local location. The base class draws it as a band with a pair of
' opposed arrows, because IsEntry keeps its default of Nothing. The start is the parent wide-area
' location's position and the end is the local location's position. The view returns no drag
' requests. Removing it clears the OD matrix and location IDs in the parent's assignment data
' instead of editing an entry or exit list.
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Framework.GenericClasses.Geometry
Imports Framework.GenericClasses
Imports App.Interaction
Imports ArrowStyling
Imports DiagramNodes
Imports DiagramRendering
Imports TransytDiagram

Namespace App.Views
Class WideAreaConnectionView
    Inherits ConnectionViewBase

#Region "Parent WideAreaLocation"
    Private _parentWideAreaLocation As LocationViewObject
    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentWideAreaLocation
        End Get
    End Property
    Public ReadOnly Property ParentWideAreaLocation As LocationViewObject
        Get
            Return Me._parentWideAreaLocation
        End Get
    End Property
#End Region


#Region "Attached Link or Traffic Stream"
    ''' <summary>
    ''' This is the local location at the far end, which the constructor requires. It is also the
    ''' attached node whose type the base class tests when shaping the arrow.
    ''' </summary>
    Private _location As LocalLocation

    Public Overrides ReadOnly Property AttachedLinkOrTrafficStream As DiagramNode
        Get
            Return Me._location
        End Get
    End Property
#End Region

    Public Sub New(ByVal viewDataIn As TransytNetconView, ByVal parentIn As LocationViewObject, ByVal diagramObjectIn As WideAreaLocalLocation)
        MyBase.New(viewDataIn, diagramObjectIn)
        Me._parentWideAreaLocation = parentIn

        If (diagramObjectIn.Location Is Nothing) Then Throw New ArgumentNullException
        Me._location = diagramObjectIn.Location
    End Sub
    Protected Overrides Sub ClearReferences()
        Me._parentWideAreaLocation = Nothing
    End Sub
    Protected Overrides Sub ComputeLayout()
        'Nothing needed
    End Sub

    ''' <summary>
    ''' An empty list means a drag starting on this connector requests no moves.
    ''' </summary>
    Public Overrides Function GetDragItems(flag As Boolean, previousPick As PickInput, currentPick As PickInput) As List(Of MoveRequest)
        Return New List(Of MoveRequest)

    End Function

    Protected Overrides Sub ShowContextMenu(ByVal pick As PickInput)
        With DirectCast(Me.NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)
            ' The text names the local location plus the parent's wide-area matrix ID and location
            ' ID. The Tag carries this view with the shared menu.
            .ctxODConnectionRemove.Text = String.Format(Localisation.Translator.Translate("Remove {0} from Wide-Area Location {1}-{2}"), Me.GetDisplayName, Me.ParentWideAreaLocation.ParentWideAreaMatrix.matrix.ID, Me.ParentWideAreaLocation.location.ID)
            .ctxODConnection.Tag = Me
            Me.NetconData.ContextMenu.SetPendingContextMenu(.ctxODConnection)
        End With
    End Sub
    Public Function GetLinkId() As String
        Return Me._location.ID
    End Function
    Public Function GetDisplayName() As String

        If (Me._location IsNot Nothing) Then
            Return String.Format(Localisation.Translator.Translate("Local Location {0}"), Me.GetLinkId())
        Else
            Return ""
        End If

    End Function

    Public Overrides Function GetStartPosition() As Framework.GenericClasses.Geometry.Vector3D
        Return Me.ParentWideAreaLocation.location.position.value
    End Function

    Public Overrides Function GetEndPosition() As Framework.GenericClasses.Geometry.Vector3D
        If (Me._location IsNot Nothing) Then
            Return Me._location.Position.Value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Both IDs are set to empty strings. Only the parent's assignment data is changed; the local
    ''' location's own data is left as it was.
    ''' </summary>
    Protected Overrides Sub RemoveFromData()
        Me.ParentWideAreaLocation.location.xDataNodeItemAssignmentMatrixLocation.ODMatrixID.Value = ""
        Me.ParentWideAreaLocation.location.xDataNodeItemAssignmentMatrixLocation.ODLocationID.Value = ""
    End Sub


End Class
End Namespace
