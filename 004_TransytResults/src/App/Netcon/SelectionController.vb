' Keeps the diagram's selected elements in step with the data file's selected items in both
' directions. Diagram-side changes go through Select or SelectOne. These update element
' highlighting via SetSelection and then push the matching model objects to the data file. The
' _notifying flag makes OnActiveItemsChanged ignore the event raised by that push. Changes from
' elsewhere arrive in OnActiveItemsChanged, which maps data items back to view elements, replaces
' the selection and can frame the first element with the camera.
Imports Core
Imports DiagramRendering
Imports ActiveDataNavigation
Imports App.Common

Namespace App.Netcon
    Public Class SelectionController

        ''' <summary>
        ''' Because the field is WithEvents, setting it to Nothing in Dispose also detaches the
        ''' ActiveDataItemsChanged handler.
        ''' </summary>
        Private WithEvents _selectedItems As ActiveDataFieldNavigator

        Private _items As New List(Of DiagramElement)
        Private _notifying As Boolean = False
        Private _netconData As NetconDataBase

        Public FocusItem As DiagramElement

        Public ReadOnly Property SelectedRenderableItems As ICollection(Of DiagramElement)
            Get
                Return _items
            End Get
        End Property

        Public Sub New(netconDataIn As NetconDataBase)

            _netconData = netconDataIn
            _selectedItems = netconDataIn.DataFile.SelectedItems

        End Sub

        Public Sub Dispose()
            _items.Clear()
            _selectedItems = Nothing
        End Sub

        ''' <summary>
        ''' One data node can map to several view elements and a node with none adds nothing, so the
        ''' result can be shorter or longer than the input.
        ''' </summary>
        Private Function GetElements(activeElements As ICollection(Of ActiveElement)) As ICollection(Of DiagramElement)
            Dim result As New List(Of DiagramElement)
            For Each activeElement As ActiveElement In activeElements
                Dim found As List(Of DiagramElement) = _netconData.FindViewElements(activeElement.DataNode)
                If found.Count > 0 Then
                    result.AddRange(found)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Elements with no model object, or whose schema is hidden from the data outline, are
        ''' dropped, so the data file can receive fewer items than were selected.
        ''' </summary>
        Private Function GetActiveElements(elements As ICollection(Of DiagramElement)) As ICollection(Of ActiveElement)
            Dim result As New List(Of ActiveElement)
            For Each element As DiagramElement In elements
                Dim modelObject As IModelObject = _netconData.FindXDataNodeItem(element)
                If modelObject IsNot Nothing Then
                    If modelObject.Schema.VisibleInDataOutline Then
                        Dim activeElement As New ActiveElement(_netconData.DataFile, modelObject, False)
                        result.Add(activeElement)
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' With replace, only elements that leave the selection get DeselectElement. Kept elements get
        ''' SelectElement again. Nothing entries are skipped and duplicates are added once.
        ''' </summary>
        Public Sub SetSelection(elements As ICollection(Of DiagramElement), Optional selectFlag As Boolean = False, Optional replace As Boolean = True)
            If replace Then
                For Each element As DiagramElement In _items
                    If Not elements.Contains(element) Then
                        element.DeselectElement()
                    End If
                Next
                _items.Clear()
            End If
            For Each element As DiagramElement In elements
                If Not _items.Contains(element) Then
                    If element Is Nothing Then
                        Continue For
                    End If
                    element.SelectElement(selectFlag)
                    _items.Add(element)
                End If
            Next
        End Sub

        Public Sub NotifyDataFile(elements As ICollection(Of DiagramElement), flag As Boolean)
            Dim activeElements As ICollection(Of ActiveElement) = GetActiveElements(elements)
            ' Nothing is sent when no element maps to a visible model object. _notifying is set
            ' around AddItems so that OnActiveItemsChanged skips the event raised for this change.
            If activeElements.Count > 0 Then
                _notifying = True
                _netconData.DataFile.SelectedItems.AddItems(Me, activeElements, flag)
                _notifying = False
            End If
        End Sub

        Public Sub [Select](elements As List(Of DiagramElement), flag As Boolean)
            SetSelection(elements, False, True)
            NotifyDataFile(elements, flag)
        End Sub

        Public Sub SelectOne(element As DiagramElement, flag As Boolean)
            Dim elements As New List(Of DiagramElement)
            elements.Add(element)
            [Select](elements, flag)
        End Sub

        Public Sub OnActiveItemsChanged(sender As Object) Handles _selectedItems.ActiveDataItemsChanged
            If Not _notifying Then
                Dim elements As ICollection(Of DiagramElement) = GetElements(_netconData.DataFile.SelectedItems.ActiveDataItems)
                SetSelection(elements, False, True)
                ' The camera moves only when sync is on, at least one element was found and the
                ' change came from another sender. Changes sent by a SelectionController, by
                ' NetconDataBase or with no sender leave the view alone.
                If _netconData.Camera.AlwaysSyncWithSelectedDataItem AndAlso elements.Count > 0 AndAlso Not (TypeOf sender Is SelectionController Or TypeOf sender Is NetconDataBase Or sender Is Nothing) Then
                    Dim element As DiagramElement = elements.First()
                    _netconData.OpenGLView.InitializeView(False)
                    ' An element whose min and max are both at the origin is treated as having no
                    ' bounds and is not framed.
                    If Not (element.CollisionObject.min.Length() = 0 And element.CollisionObject.max.Length() = 0) Then
                        _netconData.Camera.FitToBounds(element.CollisionObject.min, element.CollisionObject.max, 4)
                    End If
                End If
                ' The status is reset for every external change, whether or not the camera moved.
                AppState.StatusManager.ResetStatus()
            End If
        End Sub

        ''' <summary>
        ''' Unlike Select, clearing is not reported to the data file.
        ''' </summary>
        Public Sub ClearSelection()
            For Each item As DiagramElement In _items
                item.DeselectElement()
            Next
            _items.Clear()
        End Sub

    End Class
End Namespace
