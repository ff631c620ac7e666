Imports App.Views
Imports App.NetconUpdates
Imports DiagramRendering

Namespace TRANSYTNetcon.Netcon.Highlighting
    ''' <summary>
    ''' Fades the diagram elements a highlighter picks out, so the network it highlights stands out.
    ''' A faded element holds state 1, which the views draw blended with white.
    ''' </summary>
    Public Class FadeManager

        ''' <summary>
        ''' The colours faded elements start from; the views blend them with white.
        ''' </summary>
        Public Enum FadableColours
            OriginalColour = 0
        End Enum

        Private Const FadedState As Integer = 1

        Private ReadOnly _view As TransytNetconView
        Private ReadOnly _faded As New List(Of DiagramElement)
        Private _fadeLevel As Integer

        Public Sub New(ByVal viewIn As TransytNetconView)
            _view = viewIn
        End Sub

        ''' <summary>
        ''' Fades every element the highlighter returns for the view's network and unfades the rest.
        ''' </summary>
        Public Sub ApplyHighlighter(ByVal colours As FadableColours, ByVal highlighter As IItemProvider)
            ClearFade(colours)
            For Each element As DiagramElement In highlighter.GetItems(_view.ViewWorldTransyt)
                If element IsNot Nothing Then
                    element.SetState(FadedState, False, _fadeLevel)
                    _faded.Add(element)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Unfades every element faded so far.
        ''' </summary>
        Public Sub ClearFade(ByVal colours As FadableColours)
            For Each element As DiagramElement In _faded
                element.ClearState(FadedState)
            Next
            _faded.Clear()
        End Sub

        ''' <summary>
        ''' The level stored with the faded state of elements faded from now on.
        ''' </summary>
        Public Sub SetFadeLevel(ByVal level As Integer)
            _fadeLevel = level
        End Sub

    End Class
End Namespace
