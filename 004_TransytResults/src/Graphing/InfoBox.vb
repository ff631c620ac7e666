' Keeps a list of name, value and unit entries and draws them as a compact text block on a graph.
' Entries come either as plain strings or from a data item, whose name, display text and units
' come from the field's presentation rules and editor. DrawEntries lays them out top-down from a
' given position.
Imports Core
Imports ItemEditors
Imports DataEditorFields

Namespace Graphing
Public Class InfoBox
    Private _items As New List(Of DataInfoItem)
    Private _FontFamily As New FontFamily("Tahoma")

    ReadOnly Property Items As List(Of DataInfoItem)
        Get
            Return Me._items
        End Get
    End Property

    Public Sub Add(ByVal Name As String, ByVal Value As String, Optional ByVal Unit As String = "")
        Me._items.Add(New DataInfoItem(Name, Value, Unit))
    End Sub

    ''' <summary>
    ''' An empty NameIn means the field's own display name is used; FieldPresentation.Value is
    ''' stored as the units text.
    ''' </summary>
    Public Sub Add(ByVal DataFileIn As Framework.DataFileNS.DataFile, ByVal ElementIn As Core.IDataItem, Optional ByVal NameIn As String = "")
        Dim ContentInfo As DataItemEditor = DataItemEditorFactory.Create(DataFileIn, ElementIn)
        Dim FieldPresentation As FieldDisplayState = PresentationRulesProvider.FieldPresentationStyleRules.BuildFieldFromItem(DataFileIn, ElementIn)

        Me._items.Add(New DataInfoItem(If(NameIn = "", FieldPresentation.DisplayName, NameIn), FieldPresentation.GetDisplayText(ContentInfo.DisplayValue), FieldPresentation.Value))
    End Sub

    ''' <summary>
    ''' Each entry takes a 30-unit row: the name in regular 7-point Tahoma, then the value and units
    ''' in bold 13 units lower. Both are centred vertically in a 30-high box, so for example the
    ''' third entry's name box starts 60 below YLocation.
    ''' </summary>
    Public Sub DrawEntries(ByVal XLocation As Double, ByVal YLocation As Double, ByVal GraphicsIn As Graphics)
        Dim Drawing As New StringFormat
        Dim LineSpacing As RectangleF = New RectangleF
        Dim BackgroundRectangle As Rectangle = New Rectangle
        Dim FontInfoNormal As Font = New Font(Me._FontFamily, 7, FontStyle.Regular)
        Dim FontInfoBold As Font = New Font(Me._FontFamily, 7, FontStyle.Bold)

        Drawing.Alignment = StringAlignment.Near
        Drawing.LineAlignment = StringAlignment.Center
        LineSpacing.Height = 30

        BackgroundRectangle.X = XLocation
        BackgroundRectangle.Y = YLocation
        BackgroundRectangle.Width = 90
        BackgroundRectangle.Height = Me.Items.Count * LineSpacing.Height + 9

        LineSpacing.X = BackgroundRectangle.X + 2
        LineSpacing.Y = BackgroundRectangle.Y
        LineSpacing.Width = BackgroundRectangle.Width
        LineSpacing.Height = 30

        Drawing.FormatFlags = StringFormatFlags.NoClip

        'print the lot.
        For Each ReportEntry As DataInfoItem In Me.Items

            GraphicsIn.DrawString(ReportEntry.Name & ":", FontInfoNormal, Brushes.Black, LineSpacing, Drawing)
            'line spacing 13 is because mixture of fonts gives a height of 33
            GraphicsIn.DrawString(ReportEntry.Value & " " & ReportEntry.Units, FontInfoBold, Brushes.Black, New RectangleF(LineSpacing.X, LineSpacing.Y + 13, LineSpacing.Width, LineSpacing.Height), Drawing)
            LineSpacing.Y += LineSpacing.Height

        Next

        ' The fonts and the string format are created on each call, so they are disposed here once
        ' drawing ends.
        FontInfoNormal.Dispose()
        FontInfoBold.Dispose()
        Drawing.Dispose()

    End Sub

End Class
End Namespace
