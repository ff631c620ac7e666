' Reads a text label out of an OpenGL feedback buffer and draws it. The constructor calls Read,
' which takes a fixed run of marker-and-value pairs: alignment, font index and string index. A
' line with two corner vertices and their colours may follow. FlipY and ComputeDepth then adjust
' or summarise those corners. Draw looks up the font and string by index and passes the label to
' the geometry drawer. The namespace below adds two event-argument classes that pair the previous
' and current pick input.
Namespace App.Elements
Friend Class TextFeedbackItem
    Inherits DrawElement
    Private vvUL1 As Framework.GenericClasses.Geometry.Vector3D, vvUL2 As Framework.GenericClasses.Geometry.Vector3D
    Private cc1 As App.Utilities.Colour, cc2 As App.Utilities.Colour
    Private fontIdx As Integer
    Private stringIdx As Integer
    Private shouldDraw As Boolean = True
    Private alignment As Integer = 0
    ''' <summary>
    ''' Parsing happens straight away, so the buffer position must sit just before this item's first
    ''' pass-through token; afterwards it points past the item.
    ''' </summary>
    Public Sub New(buffer As InteractionEvents.IAudioBuffer, texture As Integer)
        MyBase.New()
        Read(buffer, texture)
    End Sub
    ''' <summary>
    ''' Mirrors both corners vertically within the given height, e.g. y 30 with height 200 becomes
    ''' 170; only y changes, so two calls restore the original.
    ''' </summary>
    Public Overrides Sub FlipY(height As Double)
        vvUL1.y = height - vvUL1.y
        vvUL2.y = height - vvUL2.y
    End Sub
    ''' <summary>
    ''' Depth is the mean z of the two corners, e.g. z values 0.2 and 0.4 give 0.3.
    ''' </summary>
    Public Overrides Sub ComputeDepth()
        _depth = (vvUL1.z + vvUL2.z) / 2
    End Sub

    ''' <summary>
    ''' A label read without corner geometry is skipped. Only the first corner's colour is passed,
    ''' together with the alignment value taken from the buffer.
    ''' </summary>
    Public Overrides Sub Draw(interfaceOgl As App.Export.IGeometryDrawer, fontManager As OpenGLFont.FontManager, textureCache As App.Textures.TextureCache)
        If Not shouldDraw Then Return

        Dim font = fontManager.getFont(fontIdx)
        Dim theString As String = font.getString(stringIdx)
        interfaceOgl.DrawLabel(vvUL1, vvUL2, cc1, theString, font.GdiFont, alignment)
    End Sub
    Public Overrides Sub Read(buffer As InteractionEvents.IAudioBuffer, texture As Integer)

        ' Each marker is a pass-through token followed by one value, read in this order:
        ' alignment, font index, string index. Any missing token aborts, and the exception message
        ' includes the formatted buffer.
        buffer.BufferPosition += 1
        If buffer.Buffer(buffer.BufferPosition) <> OpenGL.GL.gl_PASS_THROUGH_TOKEN Then Throw New System.Exception("OGL Export: Invalid Token when reading text (Expects Pass Thu A): " + buffer.Buffer(buffer.BufferPosition).ToString() + ", Full Details(" + App.Export.FeedbackExporter.FormatBuffer(buffer) + ")")

        buffer.BufferPosition += 1
        alignment = CInt(buffer.Buffer(buffer.BufferPosition))

        buffer.BufferPosition += 1
        If buffer.Buffer(buffer.BufferPosition) <> OpenGL.GL.gl_PASS_THROUGH_TOKEN Then Throw New System.Exception("OGL Export: Invalid Token when reading text (Expects Pass Thu A): " + buffer.Buffer(buffer.BufferPosition).ToString() + ", Full Details(" + App.Export.FeedbackExporter.FormatBuffer(buffer) + ")")

        buffer.BufferPosition += 1
        fontIdx = CInt(buffer.Buffer(buffer.BufferPosition))

        buffer.BufferPosition += 1
        If buffer.Buffer(buffer.BufferPosition) <> OpenGL.GL.gl_PASS_THROUGH_TOKEN Then Throw New System.Exception("OGL Export: Invalid Token when reading text (Expects Pass Thu B): " + buffer.Buffer(buffer.BufferPosition).ToString() + ", Full Details(" + App.Export.FeedbackExporter.FormatBuffer(buffer) + ")")

        buffer.BufferPosition += 1
        stringIdx = CInt(buffer.Buffer(buffer.BufferPosition))

        ' The position now sits on the token after the string index, which decides whether corner
        ' geometry follows.
        buffer.BufferPosition += 1
        'Check for line
        shouldDraw = True
        ' Without a line token nothing is consumed here, so the current value must itself be the
        ' closing pass-through token checked below; the zeroed corners keep FlipY and ComputeDepth
        ' usable on an undrawn label.
        If Not (buffer.Buffer(buffer.BufferPosition) = OpenGL.GL.gl_LINE_TOKEN Or buffer.Buffer(buffer.BufferPosition) = OpenGL.GL.gl_LINE_RESET_TOKEN) Then
            shouldDraw = False
            vvUL1 = New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
            cc1 = New App.Utilities.Colour(0, 0, 0)
            vvUL2 = New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0)
            cc2 = New App.Utilities.Colour(0, 0, 0)
        Else
            ' Each vertex spans eleven values: three coordinates, four colour components and four
            ' more that are skipped. So the line token plus two vertices covers 23 values.
            buffer.BufferPosition += 1

            vvUL1 = New Framework.GenericClasses.Geometry.Vector3D(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2))
            buffer.BufferPosition += 3
            cc1 = New App.Utilities.Colour(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2), buffer.Buffer(buffer.BufferPosition + 3), App.Utilities.Colour.ColourSpace.OpenGl)
            buffer.BufferPosition += 4

            buffer.BufferPosition += 4

            vvUL2 = New Framework.GenericClasses.Geometry.Vector3D(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2))
            buffer.BufferPosition += 3
            cc2 = New App.Utilities.Colour(buffer.Buffer(buffer.BufferPosition + 0), buffer.Buffer(buffer.BufferPosition + 1), buffer.Buffer(buffer.BufferPosition + 2), buffer.Buffer(buffer.BufferPosition + 3), App.Utilities.Colour.ColourSpace.OpenGl)
            buffer.BufferPosition += 4

            buffer.BufferPosition += 4

        End If
        ' The closing marker must be followed by the same string index read earlier, which ties
        ' the end of the item to its start.
        If buffer.Buffer(buffer.BufferPosition) <> OpenGL.GL.gl_PASS_THROUGH_TOKEN Then Throw New System.Exception("OGL Export: Invalid Token when reading text (Expects Pass Thu C): " + buffer.Buffer(buffer.BufferPosition).ToString() + ", Full Details(" + App.Export.FeedbackExporter.FormatBuffer(buffer) + ")")

        buffer.BufferPosition += 1

        If buffer.Buffer(buffer.BufferPosition) <> stringIdx Then Throw New System.Exception("OGL Export: Error with string")
        buffer.BufferPosition += 1
    End Sub

End Class
End Namespace

Namespace InteractionEvents

''' <summary>
''' Drag notification carrying the drag arguments together with the pick input before and after the
''' movement.
''' </summary>
Public Class MouseDragEventArgs
    Inherits EventArgs
    Private _dragEventArgs As DragEventArgs
    Public ReadOnly Property DragArgs() As DragEventArgs
        Get
            Return _dragEventArgs
        End Get
    End Property
    Public ReadOnly Property OldMouseData() As ArrowStyling.PickInput
        Get
            Return _OldMouseData
        End Get
    End Property


    Public ReadOnly Property MouseData() As ArrowStyling.PickInput
        Get
            Return _MouseData
        End Get
    End Property


    Private _OldMouseData As ArrowStyling.PickInput
    Private _MouseData As ArrowStyling.PickInput


    Public Sub New(eIn As DragEventArgs, oldMouseDataIn As ArrowStyling.PickInput, mouseDataIn As ArrowStyling.PickInput)
        MyBase.New()
        _dragEventArgs = eIn
        _OldMouseData = oldMouseDataIn
        _MouseData = mouseDataIn
    End Sub
End Class

''' <summary>
''' Same pairing of previous and current pick input as for drags, without drag arguments.
''' </summary>
Public Class MouseMoveEventArgs
    Inherits EventArgs


    Public ReadOnly Property OldMouseData() As ArrowStyling.PickInput
        Get
            Return _OldMouseData
        End Get
    End Property


    Public ReadOnly Property MouseData() As ArrowStyling.PickInput
        Get
            Return _MouseData
        End Get
    End Property


    Private _OldMouseData As ArrowStyling.PickInput
    Private _MouseData As ArrowStyling.PickInput


    Public Sub New(oldMouseDataIn As ArrowStyling.PickInput, mouseDataIn As ArrowStyling.PickInput)
        MyBase.New()

        _OldMouseData = oldMouseDataIn
        _MouseData = mouseDataIn
    End Sub
End Class
End Namespace
