' Turns an OpenGL feedback-mode render of the display window into calls on an IGeometryDrawer.
' Export renders the hidden control at the requested size, ParseBuffer decodes the returned buffer
' token by token into DrawElement objects, and DrawElements replays them in the SortedList's
' order. A pass-through marker sets a value that every element read after it carries, so token
' order matters.
Imports OpenGL
Imports InteractionEvents
Imports App.Elements
Imports App.Textures
Namespace App.Export
Friend Class FeedbackExporter
    ''' <summary>
    ''' Keyed by the element itself, so elements must be comparable. Their ordering fixes the draw
    ''' order, and an element comparing equal to one already stored makes Add throw.
    ''' </summary>
    Private _elements As SortedList = New SortedList()
    Private _passThroughValue As Integer

    Public Function Export(ByVal imageExporterBase As IGeometryDrawer, ByVal displayWindow As OpenGLControl, ByVal imageWidth As Integer, ByVal imageheight As Integer) As Boolean


        _elements = New SortedList
        displayWindow.Visible = False
        displayWindow.Dock = System.Windows.Forms.DockStyle.None
        ' Sizing the control to the image makes feedback coordinates come out in image pixels. The
        ' control's normal layout is restored once the render has filled the buffer.
        displayWindow.Bounds = New System.Drawing.Rectangle(0, 0, imageWidth, imageheight)
        displayWindow.ResetPerspective()
        displayWindow.FeedbackMode = True
        displayWindow.PrintMode = True
        displayWindow.Render()
        Dim buffer2 As IAudioBuffer = displayWindow.FeedbackBuffer
        displayWindow.PrintMode = False
        displayWindow.FeedbackMode = False
        displayWindow.Dock = System.Windows.Forms.DockStyle.Fill
        displayWindow.ResetPerspective()
        displayWindow.Visible = True
        ParseBuffer(displayWindow, buffer2)
        DrawElements(imageExporterBase, displayWindow.FontManager, displayWindow.TextureManager, imageWidth, imageheight)
        Return True
    End Function

    Private Function ReadPassThrough(ByVal buffer As IAudioBuffer) As DrawElement
        ' The entry after a pass-through token selects its kind. A 2 starts a text item, while a 3
        ' takes the value two entries ahead as the one attached to later elements and then skips
        ' three entries.
        Select Case CStr(buffer.Buffer(buffer.BufferPosition))
            Case "2"
                Return New TextFeedbackItem(buffer, _passThroughValue)
            Case "3"
                _passThroughValue = CInt(buffer.Buffer(buffer.BufferPosition + 2))
                buffer.BufferPosition = (buffer.BufferPosition + 3)
                Return Nothing
            Case Else
                Throw New Exception(String.Format("OGL Export: Invalid Pass Thu Token, Full Details ({0})", FeedbackExporter.FormatBuffer(buffer)))
        End Select
    End Function

    Private Function ReadToken(ByVal buffer As IAudioBuffer) As DrawElement
        ' Advances past the token first, so element constructors see the buffer positioned at the
        ' token's data.
        buffer.BufferPosition += 1
        Dim y As Single = buffer.Buffer(buffer.BufferPosition - 1)
        Select Case y
            Case GL.gl_POLYGON_TOKEN

                Return New PolygonElement(buffer, _passThroughValue)

            Case GL.gl_LINE_TOKEN

                Return New LineElement(buffer, _passThroughValue)


            Case GL.gl_LINE_RESET_TOKEN
                Return New LineElement(buffer, _passThroughValue)

            Case GL.gl_POINT_TOKEN

                Return New PointElement(buffer, _passThroughValue)

            Case GL.gl_PASS_THROUGH_TOKEN

                Return ReadPassThrough(buffer)

            Case Else
                Throw New Exception(String.Format("OGL Export: Unsupported Token Encountered Error, Full Details ({0})", FeedbackExporter.FormatBuffer(buffer)))
        End Select
    End Function

    Private Sub ParseBuffer(ByVal displayWindow As OpenGLControl, ByVal buffer As IAudioBuffer)
        ' Each read must move BufferPosition forward, or this loop never ends.
        Do While buffer.BufferPosition < buffer.BufferCount
            Dim element As DrawElement = Me.ReadToken(buffer)
            If Not element Is Nothing Then
                Me._elements.Add(element, element)
            End If
        Loop
    End Sub

    Private Sub DrawElements(ByVal imageExporterBase As IGeometryDrawer, ByVal fontManager As OpenGLFont.FontManager, ByVal textureCache As TextureCache, ByVal width As Integer, ByVal height As Integer)
        ' GL window coordinates count y from the bottom. Every drawer except DxfWriter therefore
        ' gets y flipped against the image height, while DXF keeps y pointing up.
        If Not TypeOf imageExporterBase Is DxfWriter Then
            For Each element As DrawElement In Me._elements.Values

                element.FlipY(height)

            Next
        End If
        For Each element As DrawElement In Me._elements.Values
            element.Draw(imageExporterBase, fontManager, textureCache)

        Next
    End Sub

    Public Shared Function FormatBuffer(ByVal buffer As IAudioBuffer) As String
        ' Lists every buffer entry followed by a comma, for the exception messages above.
        Dim text = ""
        For i = 0 To buffer.BufferCount - 1

            text &= CStr(buffer.Buffer(i)) & ","
        Next
        Return text


    End Function


End Class
End Namespace
