' Holds route strips and draws them in two passes: first every filled body in light grey, then
' every centre-line outline in a darker grey, so the lines lie over all the bodies.
Imports System.Collections.Generic
Imports Framework.GenericClasses.Geometry

Namespace RouteDrawing
Public Class RouteRenderer
    Private _strips As List(Of RouteStrip)
    Public Sub New()
        _strips = New List(Of RouteStrip)()
    End Sub

    Public Overloads Sub Dispose()
        _strips = Nothing
    End Sub

    Public Sub AddStrip(ByVal strip As RouteStrip)
        Me._strips.Add(strip)
    End Sub

    Public Sub Clear()
        Me._strips.Clear()
    End Sub

    Public Sub Draw()
        OpenGL.GL.GLColor3f(0.93F, 0.93F, 0.93F)
        For Each strip As RouteStrip In Me._strips
            strip.DrawBody()
        Next
        OpenGL.GL.GLColor3f(0.8F, 0.8F, 0.8F)
        For Each strip As RouteStrip In Me._strips
            strip.DrawOutline()
        Next
    End Sub


End Class
End Namespace
