' Adds two things to the active selection: a single active data field and a back/forward
' navigation history. Each time the selection updates, UpdateActiveItems records the previous
' state on the back stack, clears the forward stack and resets the active field before the base
' comparison runs. GoToPrevious and GoToNext move snapshots between the two stacks and restore a
' selection from stored XPaths. They switch off history recording while restoring, so the restore
' itself is not recorded. Snapshots hold paths rather than object references, so a point can be
' restored after its nodes have been rebuilt; paths that no longer resolve are dropped.
Imports Framework.DataFileNS
Imports Core
Imports Utilities
Imports App.Common

Namespace ActiveDataNavigation
    Public Class ActiveDataFieldNavigator
        Inherits ActiveDataBase


        Public Event ActiveDataFieldChanged As ActiveDataFieldChangedHandler


        Public Sub New(ByVal dataFileIn As DataFile)
            MyBase.New(dataFileIn)
        End Sub

        Private f_ActiveDataField As IDataItem = Nothing

        ''' <summary>
        ''' Currently Selected Data Field (special case of ActiveItem)
        ''' </summary>
        Public ReadOnly Property ActiveDataField As IDataItem
            Get
                Return f_ActiveDataField
            End Get
        End Property

        Public Sub SetActiveDataField(ByVal sender As Object, ByVal field As IDataItem)

            ' A field outside the file's data root throws in debug mode and is otherwise treated
            ' as no field, so the event below still fires with the field cleared.
            If DataModelUtilities.UtilDataModel.IsOutsideDataRoot(CurrentDataFile, field) Then
                If AppState.DebugMode Then
                    Throw New Exception("Detached XML Node!")
                Else
                    field = Nothing
                End If
            End If

            If field Is Nothing Then
                AppHost.ElvitroApplication.Log.WriteEntry(String.Format("Active Data Field Changed to Nothing"), True)
            Else
                AppHost.ElvitroApplication.Log.WriteEntry(String.Format("Active Data Field Changed to: {0}", field.Schema.Name), True)
            End If
            f_ActiveDataField = field
            RaiseEvent ActiveDataFieldChanged(sender)
        End Sub

        ''' <summary>
        ''' True means selection updates are recorded in history; the navigation methods set it to
        ''' False while restoring.
        ''' </summary>
        Private f_DisableForwardHistory As Boolean = True
        ''' <summary>
        ''' Back stack, with the newest point on top; at most f_ForwardHistoryLimit points are kept.
        ''' </summary>
        Private f_PostBackForwardHistorystk As New Stack(Of NavigationPoint)
        Private f_ForwardHistoryStk As New Stack(Of NavigationPoint)
        Private f_CurrentState As NavigationPoint = Nothing
        Private f_ForwardHistoryLimit As Integer = 100

        ''' <summary>
        ''' Pushes the old current point onto the back stack and takes a new current point from the
        ''' present selection.
        ''' </summary>
        Private Sub AddToForwardHistory()
            If f_CurrentState IsNot Nothing Then
                f_PostBackForwardHistorystk.Push(f_CurrentState)
                ' When the stack reaches 101 points, the 100 newest are popped into a temporary
                ' stack in reversed order. The clear then drops the oldest one, and popping back
                ' restores the original order.
                If f_PostBackForwardHistorystk.Count > f_ForwardHistoryLimit Then

                    Dim stack As New Stack(Of NavigationPoint)
                    'need to now reduce the history limit 
                    While stack.Count < f_ForwardHistoryLimit
                        stack.Push(f_PostBackForwardHistorystk.Pop)
                    End While
                    f_PostBackForwardHistorystk.Clear()

                    'reversing to return to right order 
                    While stack.Count > 0
                        f_PostBackForwardHistorystk.Push(stack.Pop)
                    End While
                End If

            End If

            ' Any newly recorded change invalidates forward history. An empty selection leaves no
            ' current point, so it is never pushed as a back step.
            If ActiveDataItems.Count > 0 Then
                f_CurrentState = New NavigationPoint(Me)
                f_ForwardHistoryStk.Clear()
            Else
                f_CurrentState = Nothing
            End If
        End Sub

        Public ReadOnly Property CanGoToPrevious As Boolean

            Get
                If f_PostBackForwardHistorystk.Count > 0 Then

                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property CanGoToNext As Boolean
            Get
                If f_ForwardHistoryStk.Count > 0 Then

                    Return True
                Else
                    Return False
                End If

            End Get
        End Property

        Public Sub GoToPrevious()

            ' Outside debug mode, a call with no history does nothing.
            If f_PostBackForwardHistorystk.Count = 0 Then
                If AppState.DebugMode Then
                    Throw New Exception("No Previous Point")
                End If
            Else
                f_DisableForwardHistory = False
                f_CurrentState = f_PostBackForwardHistorystk.Pop()
                ' Saves the present selection for GoToNext before the popped point is restored.
                f_ForwardHistoryStk.Push(New NavigationPoint(Me))
                ' RestoreItems ends in AddItems and UpdateActiveItems; the flag set above keeps
                ' that update from pushing history or clearing the forward stack.
                f_CurrentState.RestoreItems(CurrentDataFile, Me)
                f_DisableForwardHistory = True
            End If
        End Sub

        Public Sub GoToNext()
            If f_ForwardHistoryStk.Count = 0 Then
                If AppState.DebugMode Then
                    Throw New Exception("No Next Point")
                End If
            Else
                f_DisableForwardHistory = False
                f_CurrentState = f_ForwardHistoryStk.Pop()
                f_PostBackForwardHistorystk.Push(New NavigationPoint(Me))
                f_CurrentState.RestoreItems(CurrentDataFile, Me)
                f_DisableForwardHistory = True
            End If
        End Sub

        Protected Overrides Sub UpdateActiveItems(ByVal sender As Object)
            If f_DisableForwardHistory Then
                AddToForwardHistory()
            End If

            ' Every update clears the active field and raises the field event, even when the base
            ' finds the node set unchanged.
            f_ActiveDataField = Nothing
            RaiseEvent ActiveDataFieldChanged(sender)
            MyBase.UpdateActiveItems(sender)
        End Sub


        Public Overrides Sub RemoveDetachedItems(ByVal remove As Boolean)
            MyBase.RemoveDetachedItems(remove)
            If f_ActiveDataField IsNot Nothing Then
                ' Clears a field whose parent is gone or disposed. The base call may already have
                ' cleared it through UpdateActiveItems if any element was refreshed.
                If (f_ActiveDataField.Parent Is Nothing) OrElse (f_ActiveDataField.Parent.IsDisposed) Then
                    f_ActiveDataField = Nothing
                End If
            End If
        End Sub

        Private Class NavigationPoint
            Private f_DataItemList As New List(Of String)

            Public Sub New(ByVal items As ActiveDataFieldNavigator)
                CaptureItems(items)
            End Sub

            Public Sub CaptureItems(ByVal navigator As ActiveDataFieldNavigator)
                For Each Item In navigator.ActiveDataItems
                    f_DataItemList.Add(Item.XPath)
                Next
            End Sub

            Public Sub RestoreItems(ByVal dataFile As DataFile, ByVal dataItems As ActiveDataFieldNavigator)
                Dim itemList As New List(Of IModelObject)
                For Each Item In f_DataItemList
                    ' Paths that no longer resolve are skipped, so a restored selection can be
                    ' smaller than when it was captured, or even empty.
                    Dim newItem = DataModelUtilities.UtilDataModelXPathHelper.FindNode(dataFile, Item)
                    If newItem IsNot Nothing Then itemList.Add(newItem)
                Next
                ' Setting Clear to True replaces the whole selection with the restored nodes.
                dataItems.AddDataNodes(Me, itemList, True)
            End Sub
        End Class

        Public Delegate Sub ActiveDataFieldChangedHandler(ByVal sender As Object)

    End Class
End Namespace
