' Describes one mode that a set of buttons can select. It holds the mode's enum name, the Level
' its buttons act on, two lists of button names with matching ModeButton lists, an optional
' activation callback and a context-menu flag. The cursor is either passed to a constructor or
' built on first read of Cursor from the first button that has an image. CursorFromImage does that
' conversion, and ModeButton also calls it when a drag starts.
Imports System.Windows.Forms
Imports System.Drawing
Namespace App.Modes
Public Class ButtonMode : Implements IDisposable
    Public Category As ModeCategory = ModeCategory.General
    Public ReadOnly Property EnumName As String
        Get
            Return _enumName
        End Get
    End Property
    Public ReadOnly Property ButtonType As Level
        Get
            Return _buttonType
        End Get
    End Property
    Public ReadOnly Property Controls As IList(Of ModeButton)
        Get
            Return _controls
        End Get
    End Property
    Public ReadOnly Property ControlNames As IList(Of String)
        Get
            Return _controlNames
        End Get
    End Property
    Public ReadOnly Property CheckingOnlyControls As IList(Of ModeButton)
        Get
            Return _checkingOnlyControls
        End Get
    End Property
    Public ReadOnly Property CheckingOnlyControlNames As IList(Of String)
        Get
            Return _checkingOnlyControlNames
        End Get
    End Property
    Public ReadOnly Property Cursor As Cursor
        Get
            ' If no button has an image, _cursor stays Nothing, so each read retries Build and
            ' returns Nothing.
            If _cursor Is Nothing Then Build()
            Return _cursor
        End Get
    End Property
    Private Sub Build()
        Dim img As Image = Nothing
        ' Uses the first button whose Image is set; ModeButton.Image is set only for tool strip
        ' items, so plain controls and menu items are passed over.
        For Each ctl In Controls
            img = ctl.Image
            If img IsNot Nothing Then Exit For
        Next
        If img Is Nothing Then Exit Sub
        _cursor = CursorFromImage(img)
    End Sub
    ''' <summary>
    ''' A cursor of the image, its hot spot in the middle, as Windows makes one from the image's icon
    ''' handle (GetHicon). Under Mono that handle is no X cursor, so the icon is written out and read
    ''' back as a cursor; Mono writes the icon's AND mask (the last rows of its data, bottom row first)
    ''' empty, so the image's transparent pixels are marked in it.
    ''' </summary>
    Public Shared Function CursorFromImage(ByVal img As Image) As Cursor
        Dim bm As New Bitmap(img)
        Dim data As New IO.MemoryStream()
        Icon.FromHandle(bm.GetHicon).Save(data)
        Dim bytes As Byte() = data.ToArray()
        ' Bytes per AND-mask row: one bit per pixel, padded to a 4-byte boundary; a width of 20
        ' gives ((20+31)\32)*4 = 4, a width of 40 gives 8.
        Dim maskRow As Integer = ((bm.Width + 31) \ 32) * 4
        For y As Integer = 0 To bm.Height - 1
            For x As Integer = 0 To bm.Width - 1
                ' Top row y=0 is the last mask row, so it starts maskRow bytes before the end; for
                ' width 32, pixel (10,0) lands at Length-4+1 and uses bit &H80>>2 = &H20.
                Dim i As Integer = bytes.Length - (y + 1) * maskRow + x \ 8
                ' Pixels under half opacity get their mask bit set, which marks them transparent
                ' in the cursor.
                If bm.GetPixel(x, y).A < 128 Then bytes(i) = bytes(i) Or CByte(&H80 >> (x Mod 8))
            Next
        Next
        Return New Cursor(New IO.MemoryStream(bytes))
    End Function
    Private _enumName As String, _cursor As Cursor, _controlNames As New List(Of String)
    Private _checkingOnlyControlNames As New List(Of String)
    Private _controls As New List(Of ModeButton)
    Private _checkingOnlyControls As New List(Of ModeButton)
    Private _buttonType As Level = Level.Segment
    Public ModeActivatedCallback As ModeActivatedHandler = Nothing
    Public Sub New(ByVal enumNameIn As String, ByVal controlsNamesIn As List(Of String), ByVal buttonTypeIn As Level)
        _enumName = enumNameIn
        ' The list passed in is kept by reference, so later changes the caller makes to it show
        ' through ControlNames.
        _controlNames = controlsNamesIn
        _buttonType = buttonTypeIn
    End Sub
    Public Sub New(ByVal enumNameIn As String, ByVal controlsNamesIn As List(Of String), ByVal buttonTypeIn As Level, ByVal cursorIn As Cursor)
        _enumName = enumNameIn
        _controlNames = controlsNamesIn
        _buttonType = buttonTypeIn
        _cursor = cursorIn
    End Sub
    Public Sub New(ByVal enumNameIn As String, ByVal controlsNamesIn As List(Of String), ByVal buttonTypeIn As Level, ByVal cursorIn As Cursor, ByVal checkingOnlyControlNamesIn As List(Of String))
        ' Chains to the cursor constructor, then replaces the second name list; only the last
        ' overload sets the context-menu flag, which otherwise stays False.
        Me.New(enumNameIn, controlsNamesIn, buttonTypeIn, cursorIn)
        _checkingOnlyControlNames = checkingOnlyControlNamesIn
    End Sub
    Public Sub New(ByVal enumNameIn As String, ByVal controlsNamesIn As List(Of String), ByVal buttonTypeIn As Level, ByVal cursorIn As Cursor, ByVal checkingOnlyControlNamesIn As List(Of String), ByVal allowDefaultContextMenuIn As Boolean)
        Me.New(enumNameIn, controlsNamesIn, buttonTypeIn, cursorIn)
        _checkingOnlyControlNames = checkingOnlyControlNamesIn
        _allowDefaultContextMenu = allowDefaultContextMenuIn
    End Sub
    Public Delegate Sub ModeActivatedHandler(ByVal sender As ModeButton)

    ''' <summary>
    ''' After Dispose, Controls and CheckingOnlyControls return Nothing, while the name lists,
    ''' cursor and flag are kept.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ModeActivatedCallback = Nothing
        _controls = Nothing
        _checkingOnlyControls = Nothing
    End Sub

    Private _allowDefaultContextMenu As Boolean = False
    Public ReadOnly Property AllowDefaultContextMenu As Boolean
        Get
            Return _allowDefaultContextMenu
        End Get
    End Property

End Class
End Namespace
