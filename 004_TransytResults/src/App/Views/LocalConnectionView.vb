' Connects a local location to exactly one link, traffic stream or pedestrian crossing, drawing a
' single arrow between the location and the chosen end of that item. The constructor fixes which
' item is attached and the direction. GetEndPosition, GetLinkId and GetDisplayName each branch in
' the same order: link, then traffic stream, then crossing. RemoveFromData edits the location's
' Entries and Exits lists. ShowContextMenu labels the shared connection menu with this view's name
' before queuing it.
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Framework.GenericClasses.Geometry
Imports Framework.GenericClasses
Imports DiagramNodes
Imports DiagramRendering
Imports TransytDiagram
Imports ArrowStyling
Namespace App.Views
Friend Class LocalConnectionView
    Inherits ConnectionViewBase

#Region "Parent OD Connection"

    Private _parentLocalLocation As ViewObjectLocalLocation
    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentLocalLocation
        End Get
    End Property
    Public ReadOnly Property ParentLocalLocation As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLocalLocation
        Get
            Return Me._parentLocalLocation
        End Get
    End Property

#End Region

#Region "Attached Link or Traffic Stream"

    ''' <summary>
    ''' Returns the single item chosen in the constructor. The base class tests its type to pick the
    ''' arrow shape.
    ''' </summary>
    Public Overrides ReadOnly Property AttachedLinkOrTrafficStream As DiagramNode
        Get
            If (Me._link IsNot Nothing) Then
                Return Me._link
            ElseIf (Me._trafficStream IsNot Nothing) Then
                Return Me._trafficStream
            ElseIf (Me._pedestrianCrossing IsNot Nothing) Then
                Return Me._pedestrianCrossing
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

    Protected Overrides ReadOnly Property IsEntry As Boolean?
        Get
            ' This is never Nothing, so a local connection always draws a single arrow. Only
            ' Entry counts as an entry.
            Return Me._direction = ConnectionDirection.Entry
        End Get
    End Property

    Private _link As DiagramLink
    Private _trafficStream As TrafficstreamDiagramItem
    Private _direction As ConnectionDirection
    Private _pedestrianCrossing As TransytDiagram.PedestrianCrossingView
    ''' <summary>
    ''' Set only for pedestrian crossings. GetEndPosition maps "1" to the crossing's start bend and
    ''' "2" to its end bend; any other value, including this default, gives Nothing.
    ''' </summary>
    Private _crossingSide As String = "?"
    Public Sub New(ByVal viewDataIn As TransytNetconView, ByVal parentIn As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLocalLocation, ByVal diagramObjectIn As Global.TRANSYT.Netcon.DiagramDataNS.DiagramObjectLocalConnnection, ByVal entryOrExit As ConnectionDirection)

        MyBase.New(viewDataIn, diagramObjectIn)

        Me._parentLocalLocation = parentIn

        ' The first non-null source wins, and the other two fields are set to Nothing so later
        ' branches see one item. A diagram object with none of the three throws
        ' ArgumentNullException before the direction is stored.
        If (diagramObjectIn.Link IsNot Nothing) Then
            Me._link = diagramObjectIn.Link : Me._trafficStream = Nothing : Me._pedestrianCrossing = Nothing
        ElseIf diagramObjectIn.TrafficStream IsNot Nothing Then
            Me._link = Nothing : Me._trafficStream = diagramObjectIn.TrafficStream : Me._pedestrianCrossing = Nothing
        ElseIf diagramObjectIn.PedestrianCrossing IsNot Nothing Then
            Me._link = Nothing : Me._trafficStream = Nothing : Me._pedestrianCrossing = diagramObjectIn.PedestrianCrossing
            Me._crossingSide = diagramObjectIn.PedestrianCrossingSide
        Else
            Throw New ArgumentNullException
        End If

        Me._direction = entryOrExit

    End Sub
    ''' <summary>
    ''' After this all three item fields are Nothing. GetLinkId and GetDisplayName then return "",
    ''' and GetEndPosition throws NotSupportedException.
    ''' </summary>
    Protected Overrides Sub ClearReferences()

        Me._parentLocalLocation = Nothing
        Me._link = Nothing
        Me._trafficStream = Nothing
        Me._pedestrianCrossing = Nothing

    End Sub
    Protected Overrides Sub ComputeLayout()

        'Nothing needed

    End Sub

    Protected Overrides Sub ShowContextMenu(ByVal pick As PickInput)

        With DirectCast(Me.NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)

            ' The text names this item plus the parent matrix ID and location ID. The Tag carries
            ' this view with the menu, and the menu is queued through SetPendingContextMenu rather
            ' than shown directly.
            .ctxODConnectionRemove.Text = String.Format(Localisation.Translator.Translate("Remove {0} from Local Location {1}-{2}"), Me.GetDisplayName, Me.ParentLocalLocation.ParentLocalMatrix.Matrix.ID, Me.ParentLocalLocation.Location.ID)

            .ctxODConnection.Tag = Me
            Me.NetconData.ContextMenu.SetPendingContextMenu(.ctxODConnection)

        End With

    End Sub

    ''' <summary>
    ''' Traffic streams use DisplayIDString while links and crossings use ID. The same string is the
    ''' key RemoveFromData removes from the location's lists.
    ''' </summary>
    Public Function GetLinkId() As String

        If (Me._link IsNot Nothing) Then
            Return Me._link.ID
        ElseIf (Me._trafficStream IsNot Nothing) Then
            Return Me._trafficStream.DisplayIDString
        ElseIf (Me._pedestrianCrossing IsNot Nothing) Then
            Return Me._pedestrianCrossing.ID
        Else
            Return ""
        End If

    End Function

    Public Function GetDisplayName() As String

        If (Me._link IsNot Nothing) Then
            Return String.Format(Localisation.Translator.Translate("Link {0}"), Me.GetLinkId())
        ElseIf (Me._trafficStream IsNot Nothing) Then
            Return String.Format(Localisation.Translator.Translate("Traffic Stream {0}"), Me.GetLinkId())
        ElseIf (Me._pedestrianCrossing IsNot Nothing) Then
            Return String.Format(Localisation.Translator.Translate("Pedestrian Crossing {0}"), Me.GetLinkId())
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' The start is the parent location's position. For an Entry the arrow runs from the location
    ''' to the item's start bend. For an Exit, Draw swaps the ends so the arrow runs from the item's
    ''' end bend into the location.
    ''' </summary>
    Public Overrides Function GetStartPosition() As Vector3D
        Return Me.ParentLocalLocation.Location.Position.Value
    End Function

    Public Overrides Function GetEndPosition() As Vector3D

        If (Me._link IsNot Nothing) Then
            ' For links and traffic streams, direction chooses the end. Any direction other than
            ' Entry or Exit falls through and returns Nothing.
            If Me._direction = ConnectionDirection.Entry Then
                Return Me._link.line.StartBend.Position.Value
            ElseIf Me._direction = ConnectionDirection.[Exit] Then
                Return Me._link.line.EndBend.Position.Value
            End If
        ElseIf (Me._trafficStream IsNot Nothing) Then
            If Me._direction = ConnectionDirection.Entry Then
                Return Me._trafficStream.Line.StartBend.Position
            ElseIf Me._direction = ConnectionDirection.[Exit] Then
                Return Me._trafficStream.Line.EndBend.Position
            End If
        ElseIf (Me._pedestrianCrossing IsNot Nothing) Then
            ' A crossing's end is chosen by its side alone; the connection direction plays no part
            ' here.
            Select Case Me._crossingSide
                Case "1"
                    Return Me._pedestrianCrossing.Line.StartBend.Position.Value
                Case "2"
                    Return Me._pedestrianCrossing.Line.EndBend.Position.Value
            End Select
        Else
            Throw New NotSupportedException
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Entry connections edit Entries, Exit connections edit Exits, and a pedestrian crossing edits
    ''' both lists whatever its direction. Each list is read, edited and assigned back through
    ''' ValueCsv.
    ''' </summary>
    Protected Overrides Sub RemoveFromData()

        Dim isPedXing As Boolean = Me._pedestrianCrossing IsNot Nothing

        If Me._direction = ConnectionDirection.Entry Or isPedXing Then
            With Me.ParentLocalLocation.Location.XDataNodeItemLocation.Entries
                Dim entriesCsv As List(Of String) = .ValueCsv
                entriesCsv.Remove(GetLinkId())
                ' Crossings also drop a side-tagged value. For crossing P1 on side 2 this removes
                ' "P1" and "P1:2E" from Entries, and the block below removes "P1" and "P1:2X" from
                ' Exits. List.Remove drops only the first match and does nothing when the value is
                ' absent.
                If isPedXing Then entriesCsv.Remove(Me._pedestrianCrossing.ID & ":" & Me._crossingSide & "E")
                .ValueCsv = entriesCsv
            End With
        End If

        If Me._direction = ConnectionDirection.[Exit] Or isPedXing Then
            With Me.ParentLocalLocation.Location.XDataNodeItemLocation.Exits
                Dim exitsCsv As List(Of String) = .ValueCsv
                exitsCsv.Remove(GetLinkId())
                If isPedXing Then exitsCsv.Remove(Me._pedestrianCrossing.ID & ":" & Me._crossingSide & "X")
                .ValueCsv = exitsCsv
            End With
        End If

    End Sub

End Class
End Namespace
