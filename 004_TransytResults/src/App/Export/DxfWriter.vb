' Streams drawn geometry into an ASCII DXF file as pairs of lines, a group code followed by its
' value. The constructor opens the file and starts the ENTITIES section, each Draw call appends
' one entity, and Finish closes the section and the file. Finish must therefore be the last call
' for the file to be complete.
Imports System.IO
Imports App.Utilities
Imports App.Textures
Namespace App.Export
Friend Class DxfWriter
    Implements IGeometryDrawer
    Private _fileStream As FileStream
    Private _writer As StreamWriter

    ''' <summary>
    ''' DXF readers take numbers with a decimal point, whatever the user's culture.
    ''' </summary>
    Private Class InvariantStreamWriter
        Inherits StreamWriter
        Public Sub New(ByVal stream As Stream)
            MyBase.New(stream)
        End Sub
        ''' <summary>
        ''' TextWriter's numeric WriteLine overloads format through this provider, so overriding it
        ''' covers every coordinate written below.
        ''' </summary>
        Public Overrides ReadOnly Property FormatProvider As IFormatProvider
            Get
                Return Globalization.CultureInfo.InvariantCulture
            End Get
        End Property
    End Class


    Public Sub New(ByVal filename As String)
        ' FileMode.Create replaces any existing file of that name.
        Me._fileStream = New FileStream(filename, FileMode.Create)
        Me._writer = New InvariantStreamWriter(_fileStream)
        Me._writer.WriteLine("0")
        Me._writer.WriteLine("SECTION")
        Me._writer.WriteLine("2")
        Me._writer.WriteLine("ENTITIES")
    End Sub

    Public Sub DrawEdge(ByVal PosA As Framework.GenericClasses.Geometry.Vector3D, ByVal PosB As Framework.GenericClasses.Geometry.Vector3D, ByVal color1 As Colour, ByVal color2 As Colour) Implements IGeometryDrawer.DrawEdge

        ' Group 0 names the entity and group 8 its layer. Groups 10/20 and 11/21 are the x and y
        ' of the two end points, so z and both colours are not written.
        _writer.WriteLine("0")
        _writer.WriteLine("LINE")
        _writer.WriteLine("8")
        _writer.WriteLine("Lines")

        _writer.WriteLine("10")
        _writer.WriteLine(PosA.x)
        _writer.WriteLine("20")
        _writer.WriteLine(PosA.y)
        _writer.WriteLine("11")
        _writer.WriteLine(PosB.x)
        _writer.WriteLine("21")
        _writer.WriteLine(PosB.y)
    End Sub

    ''' <summary>
    ''' Points are not exported, so this writes nothing.
    ''' </summary>
    Public Sub DrawPoint(ByVal pos As Framework.GenericClasses.Geometry.Vector3D, ByVal color As Colour) Implements IGeometryDrawer.DrawPoint
    End Sub

    Public Sub DrawLabel(ByVal pos1 As Framework.GenericClasses.Geometry.Vector3D, ByVal pos2 As Framework.GenericClasses.Geometry.Vector3D, ByVal col1 As Colour, ByVal fonttext As String, ByVal font As Font, ByVal textIndex As Integer) Implements IGeometryDrawer.DrawLabel

        Dim length = (pos2 - pos1).Length()
        Dim textsize = App.FileLoading.ColorPalette.MeasureText(fonttext, font)
        Dim vNorth = New Framework.GenericClasses.Geometry.Vector3D(1, 0, 0)

        ' Gives the rotation in degrees, negated, and mirrored to 360 minus itself when the label
        ' runs toward positive y. For an AngleTo of π/2 with positive y this gives 360 - (-90) =
        ' 450, and the value written under group 50 is 450 - 90 = 360.
        Dim dAngle = -(pos2 - pos1).AngleTo(vNorth) * 180.0 / Math.PI



        If (pos2 - pos1).y > 0 Then
            dAngle = 360.0 - dAngle
        End If
        ' textIndex is passed ByVal, so the increment only changes the value written under group
        ' 72, not the caller's copy.
        textIndex += 1
        Me._writer.WriteLine("0")
        Me._writer.WriteLine("TEXT")
        Me._writer.WriteLine("8")
        Me._writer.WriteLine("Text")
        Me._writer.WriteLine("10")
        Me._writer.WriteLine(pos1.x)
        Me._writer.WriteLine("20")
        Me._writer.WriteLine(pos1.y)
        Me._writer.WriteLine("40")
        ' Text height is 60% of the distance from pos1 to pos2, so a length of 10 gives a height
        ' of 6.
        Me._writer.WriteLine(length * 0.6)
        Me._writer.WriteLine("1")
        Me._writer.WriteLine(fonttext)
        Me._writer.WriteLine("50")
        Me._writer.WriteLine(dAngle - 90.0)

        ' Group 7 carries the font name as the text style.
        _writer.WriteLine("7")
        _writer.WriteLine(font.Name)
        _writer.WriteLine("72")
        _writer.WriteLine(textIndex)

        ' The second alignment point repeats the insertion point.
        _writer.WriteLine("11")
        _writer.WriteLine(pos1.x)
        _writer.WriteLine("21")
        _writer.WriteLine(pos1.y)
        _writer.WriteLine("73")
        _writer.WriteLine("0")

    End Sub

    Public Sub DrawFace(ByVal pos1 As Framework.GenericClasses.Geometry.Vector3D, ByVal pos2 As Framework.GenericClasses.Geometry.Vector3D, ByVal pos3 As Framework.GenericClasses.Geometry.Vector3D, ByVal col1 As Colour, ByVal col2 As Colour, ByVal col3 As Colour, ByVal textureIDIn As Integer, ByVal textureManager As TextureCache) Implements IGeometryDrawer.DrawFace
        ' Writes a SOLID on layer Polygons with colour 1. Its fourth corner (13/23/33) repeats the
        ' third, which makes the shape a triangle. Vertex colours and the texture are not written.
        Me._writer.WriteLine("0")
        Me._writer.WriteLine("SOLID")
        Me._writer.WriteLine("8")
        Me._writer.WriteLine("Polygons")
        Me._writer.WriteLine("62")
        Me._writer.WriteLine("1")
        Me._writer.WriteLine("10")
        Me._writer.WriteLine(pos1.x)
        Me._writer.WriteLine("20")
        Me._writer.WriteLine(pos1.y)
        Me._writer.WriteLine("30")
        Me._writer.WriteLine(pos1.z)
        Me._writer.WriteLine("11")
        Me._writer.WriteLine(pos2.x)
        Me._writer.WriteLine("21")
        Me._writer.WriteLine(pos2.y)
        Me._writer.WriteLine("31")
        Me._writer.WriteLine(pos2.z)
        Me._writer.WriteLine("12")
        Me._writer.WriteLine(pos3.x)
        Me._writer.WriteLine("22")
        Me._writer.WriteLine(pos3.y)
        Me._writer.WriteLine("32")
        Me._writer.WriteLine(pos3.z)

        Me._writer.WriteLine("13")
        Me._writer.WriteLine(pos3.x)
        Me._writer.WriteLine("23")
        Me._writer.WriteLine(pos3.y)
        Me._writer.WriteLine("33")
        Me._writer.WriteLine(pos3.z)

    End Sub

    Public Sub Finish()

        ' Closing the writer before the stream flushes its buffered text first.
        Me._writer.WriteLine("0")
        Me._writer.WriteLine("ENDSEC")
        Me._writer.WriteLine("0")
        Me._writer.WriteLine("EOF")
        _writer.Close()
        _fileStream.Close()
    End Sub

End Class
End Namespace
