' Collects small shared helpers for results display. Colour stores each channel as a 0–255 Double,
' offers a 0–1 OpenGL view of the same values, and does clamped arithmetic. DocumentFile holds an
' optional path and raises an event whenever it is assigned. CommaSeparatedList wraps a string
' list with parsing, clamping and joining. SortableBindingList sorts by a named property and
' re-sorts after list changes; SetSortKey must run before ResumeSorting. The rest are localised
' attributes, plain read-only records for summary tables and results, and a units adjuster that
' returns values unchanged.
Imports System.ComponentModel
Imports System.Xml
Imports Localisation

Namespace App.Utilities
Public Class Colour
    ''' <summary>
    ''' Each channel is a Double on the 0–255 scale, so fractional values survive until GetColor
    ''' rounds them. Every setter runs Clamp, which keeps stored values between 0 and 255.
    ''' </summary>
    Private _red As Double
    Private _green As Double
    Private _blue As Double
    Private _alpha As Double

    Public Property RedGdi As Double
        Get
            Return _red
        End Get
        Set(value As Double)
            _red = Clamp(value)
        End Set
    End Property

    Public Property GreenGdi As Double
        Get
            Return _green
        End Get
        Set(value As Double)
            _green = Clamp(value)
        End Set
    End Property

    Public Property BlueGdi As Double
        Get
            Return _blue
        End Get
        Set(value As Double)
            _blue = Clamp(value)
        End Set
    End Property

    Public Property AlphaGdi As Double
        Get
            Return _alpha
        End Get
        Set(value As Double)
            _alpha = Clamp(value)
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same stored channel on the 0–1 scale. Setting 0.5 stores 127.5, and
    ''' reading then returns 0.5. An input of 1.2 becomes 306, which clamps to 255.
    ''' </summary>
    Public Property RedOpenGL As Double
        Get
            Return _red / 255
        End Get
        Set(value As Double)
            _red = Clamp(value * 255)
        End Set
    End Property

    Public Property GreenOpenGL As Double
        Get
            Return _green / 255
        End Get
        Set(value As Double)
            _green = Clamp(value * 255)
        End Set
    End Property

    Public Property BlueOpenGL As Double
        Get
            Return _blue / 255
        End Get
        Set(value As Double)
            _blue = Clamp(value * 255)
        End Set
    End Property

    Public Property AlphaOpenGL As Double
        Get
            Return _alpha / 255
        End Get
        Set(value As Double)
            _alpha = Clamp(value * 255)
        End Set
    End Property

    Public ReadOnly Property GetColor As Color
        Get
            ' CInt rounds to the nearest integer, with ties going to the even number. A stored
            ' 127.5 gives 128 and 126.5 gives 126.
            Return Color.FromArgb(CInt(AlphaGdi), CInt(RedGdi), CInt(GreenGdi), CInt(BlueGdi))
        End Get
    End Property

    ''' <summary>
    ''' The named colour space decides which setters interpret the inputs. A ColourSpace value
    ''' outside the two cases sets nothing, so every channel stays 0.
    ''' </summary>
    Public Sub New(redIn As Double, greenIn As Double, blueIn As Double, alphaIn As Double, typeIn As ColourSpace)
        Select Case typeIn
            Case ColourSpace.OpenGl
                RedOpenGL = redIn
                GreenOpenGL = greenIn
                BlueOpenGL = blueIn
                AlphaOpenGL = alphaIn
            Case ColourSpace.Gdi
                RedGdi = redIn
                GreenGdi = greenIn
                BlueGdi = blueIn
                AlphaGdi = alphaIn
        End Select
    End Sub

    Public Sub New(redIn As Double, greenIn As Double, blueIn As Double, alphaIn As Double)
        Me.New(redIn, greenIn, blueIn, alphaIn, ColourSpace.Gdi)
    End Sub

    ''' <summary>
    ''' Alpha defaults to 255, which is fully opaque on the GDI scale.
    ''' </summary>
    Public Sub New(redIn As Double, greenIn As Double, blueIn As Double)
        Me.New(redIn, greenIn, blueIn, 255, ColourSpace.Gdi)
    End Sub

    Public Sub New(redIn As Double, greenIn As Double, blueIn As Double, typeIn As ColourSpace)
        ' The literal 255 still goes through the OpenGL setter when typeIn is OpenGl: 255 × 255 =
        ' 65025, which clamps to 255, so the colour is still opaque.
        Me.New(redIn, greenIn, blueIn, 255, typeIn)
    End Sub

    Public Sub New(c As Color)
        Me.New(CDbl(c.R), CDbl(c.G), CDbl(c.B), CDbl(c.A), ColourSpace.Gdi)
    End Sub

    Public Sub New(c As Colour)
        ' Copies through the 0–1 view. Each channel is divided and then multiplied by 255, so the
        ' copy matches the source up to floating-point rounding.
        Me.New(c.RedOpenGL, c.GreenOpenGL, c.BlueOpenGL, c.AlphaOpenGL, ColourSpace.OpenGl)
    End Sub

    Private Function Clamp(value As Double) As Double
        If value > 255 Then
            value = 255
        End If
        If value < 0 Then
            value = 0
        End If
        Return value
    End Function

    ''' <summary>
    ''' Alpha is left untouched. A red of 200 becomes 55.
    ''' </summary>
    Public Sub Invert()
        RedGdi = 255 - RedGdi
        GreenGdi = 255 - GreenGdi
        BlueGdi = 255 - BlueGdi
    End Sub

    ''' <summary>
    ''' The alpha argument goes to OpenGL as given, on the 0–1 scale and without clamping. The
    ''' stored alpha is ignored.
    ''' </summary>
    Public Sub ApplyGlColorWithAlpha(alpha As Double)
        OpenGL.GL.GLColor4d(RedOpenGL, GreenOpenGL, BlueOpenGL, alpha)
    End Sub

    Public Sub ApplyGlColor()
        OpenGL.GL.GLColor4d(RedOpenGL, GreenOpenGL, BlueOpenGL, AlphaOpenGL)
    End Sub

    Public Shared Operator +(first As Colour, second As Colour) As Colour
        ' The result is built on the GDI scale, so each channel sum clamps. 200 + 100 gives 255,
        ' and two opaque colours stay at alpha 255.
        Return New Colour(first.RedGdi + second.RedGdi, first.GreenGdi + second.GreenGdi, first.BlueGdi + second.BlueGdi, first.AlphaGdi + second.AlphaGdi)
    End Operator

    Public Shared Operator +(baseColour As Colour, amount As Integer) As Colour
        ' The amount is applied to alpha as well as the colour channels. Adding 10 to alpha 250
        ' clamps it to 255.
        Return New Colour(baseColour.RedGdi + amount, baseColour.GreenGdi + amount, baseColour.BlueGdi + amount, baseColour.AlphaGdi + amount)
    End Operator

    Public Shared Operator +(baseColour As Colour, amount As Double) As Colour
        Return New Colour(baseColour.RedGdi + amount, baseColour.GreenGdi + amount, baseColour.BlueGdi + amount, baseColour.AlphaGdi + amount)
    End Operator

    Public Shared Operator -(first As Colour, second As Colour) As Colour
        Return New Colour(first.RedGdi - second.RedGdi, first.GreenGdi - second.GreenGdi, first.BlueGdi - second.BlueGdi, first.AlphaGdi - second.AlphaGdi)
    End Operator

    Public Shared Operator -(baseColour As Colour, amount As Integer) As Colour
        Return New Colour(baseColour.RedGdi - amount, baseColour.GreenGdi - amount, baseColour.BlueGdi - amount, baseColour.AlphaGdi - amount)
    End Operator

    Public Shared Operator -(baseColour As Colour, amount As Double) As Colour
        Return New Colour(baseColour.RedGdi - amount, baseColour.GreenGdi - amount, baseColour.BlueGdi - amount, baseColour.AlphaGdi - amount)
    End Operator

    Public Shared Operator *(first As Colour, second As Colour) As Colour
        ' Channels are multiplied on the 0–255 scale, not as fractions, so results clamp quickly.
        ' 128 × 128 = 16384 becomes 255, while 10 × 10 = 100.
        Return New Colour(first.RedGdi * second.RedGdi, first.GreenGdi * second.GreenGdi, first.BlueGdi * second.BlueGdi, first.AlphaGdi * second.AlphaGdi)
    End Operator

    Public Shared Operator *(baseColour As Colour, amount As Integer) As Colour
        Return New Colour(baseColour.RedGdi * amount, baseColour.GreenGdi * amount, baseColour.BlueGdi * amount, baseColour.AlphaGdi * amount)
    End Operator

    Public Shared Operator *(baseColour As Colour, amount As Double) As Colour
        Return New Colour(baseColour.RedGdi * amount, baseColour.GreenGdi * amount, baseColour.BlueGdi * amount, baseColour.AlphaGdi * amount)
    End Operator

    Public Shared Operator /(first As Colour, second As Colour) As Colour
        ' Double division does not throw on zero. A positive channel divided by a zero channel
        ' gives positive infinity, which Clamp turns into 255.
        Return New Colour(first.RedGdi / second.RedGdi, first.GreenGdi / second.GreenGdi, first.BlueGdi / second.BlueGdi, first.AlphaGdi / second.AlphaGdi)
    End Operator

    Public Shared Operator /(baseColour As Colour, amount As Integer) As Colour
        Return New Colour(baseColour.RedGdi / amount, baseColour.GreenGdi / amount, baseColour.BlueGdi / amount, baseColour.AlphaGdi / amount)
    End Operator

    Public Shared Operator /(baseColour As Colour, amount As Double) As Colour
        Return New Colour(baseColour.RedGdi / amount, baseColour.GreenGdi / amount, baseColour.BlueGdi / amount, baseColour.AlphaGdi / amount)
    End Operator

    Public Function BlendWithWhite(amount As Double) As Colour
        ' Mixes the colour with white, where amount is the weight of the colour out of 255. With
        ' amount 30, a channel of 0 becomes 225 and 255 stays 255. An amount of 255 returns the
        ' colour unchanged. Alpha resets to 255 through the three-argument constructor.
        Return New Colour(255 - amount + RedGdi / 255 * amount, 255 - amount + GreenGdi / 255 * amount, 255 - amount + BlueGdi / 255 * amount)
    End Function

    Public Function BlendWithWhite() As Colour
        Return BlendWithWhite(30)
    End Function

    ''' <summary>
    ''' Selects which scale the constructor inputs use: 0–1 for OpenGl, 0–255 for Gdi.
    ''' </summary>
    Public Enum ColourSpace As Integer
        OpenGl = 0
        Gdi = 1
    End Enum
End Class

''' <summary>
''' A Nothing file name marks a document with no file. GetAbbreviatedFileName shows it as a
''' translated "[New File]", and Present reports False.
''' </summary>
Public Class DocumentFile
    Private _fileName As String

    Public Sub New()
        _fileName = Nothing
    End Sub

    ''' <summary>
    ''' Raised on every assignment to FileName, including a repeat of the same value or Nothing.
    ''' </summary>
    Public Event FileNameChanged As FileNameChangedHandler

    ''' <summary>
    ''' True for any non-Nothing name, including an empty string.
    ''' </summary>
    Public ReadOnly Property Present As Boolean
        Get
            Dim isPresent As Boolean
            If _fileName Is Nothing Then
                isPresent = False
            Else
                isPresent = True
            End If
            Return isPresent
        End Get
    End Property

    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
            ' Raised after the field is stored, so handlers that read FileName see the new value.
            RaiseEvent FileNameChanged(Me)
        End Set
    End Property

    Public ReadOnly Property FileNameNoPath As String
        Get
            ' System.IO.Path returns Nothing for a Nothing path, so these derived properties give
            ' Nothing when no file is set.
            Return System.IO.Path.GetFileName(_fileName)
        End Get
    End Property

    Public ReadOnly Property FileNameNoExtensionOrPath As String
        Get
            Return System.IO.Path.GetFileNameWithoutExtension(_fileName)
        End Get
    End Property

    Public ReadOnly Property FileNameExtension As String
        Get
            Return System.IO.Path.GetExtension(_fileName)
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            ' GetDirectoryName gives Nothing both for Nothing and for a root path such as "C:\".
            Return System.IO.Path.GetDirectoryName(FileName)
        End Get
    End Property

    ''' <summary>
    ''' Keeps the first segment, the parent folder and the file name when the path is deep or long.
    ''' </summary>
    Public Function GetAbbreviatedFileName(maxLength As Integer) As String
        Dim result As String
        If FileName Is Nothing Then
            result = Translator.Translate("[New File]")
        Else
            ' The leading "\" makes parts(0) empty, so parts(1) is always the first real segment.
            ' For "C:\a\b\c\d\e.tsy", parts has 7 entries, which exceeds 6, and the result is
            ' "C:\..\d\e.tsy".
            Dim parts As String() = Split(String.Format("\{0}", FileName), "\", -1, CompareMethod.Text)
            If parts.Length > 6 Or FileName.Length > maxLength Then
                Dim firstPart As String = parts(1)
                Dim parentFolder As String = parts(parts.Length - 2)
                Dim lastPart As String = parts(parts.Length - 1)
                result = String.Format("{0}\..\{1}\{2}", firstPart, parentFolder, lastPart)
            Else
                result = FileName
            End If
        End If
        Return result
    End Function

    Public Shared Function GetExecutableFolder() As String
        Dim exePath As String = Application.ExecutablePath
        ' Cuts at the last backslash, giving the folder without a trailing separator.
        Return exePath.Substring(0, exePath.LastIndexOf("\"))
    End Function

    Public ReadOnly Property FileNameNoExtension As String
        Get
            ' Unlike FileNameNoExtensionOrPath, this keeps the directory: "C:\x\run.tsy" gives
            ' "C:\x\run". With no file set, it gives an empty string rather than Nothing.
            Return StripExtension(_fileName)
        End Get
    End Property

    Private Function StripExtension(name As String) As String
        ' The leading "/" guarantees a separator index of at least 0. It also turns a Nothing name
        ' into "/", which ends up as an empty string after Substring(1).
        name = "/" & name
        Dim dotIndex As Integer = name.LastIndexOf(".")
        Dim slashIndex As Integer = Math.Max(name.LastIndexOf("/"), name.LastIndexOf("\"))
        ' A dot counts as an extension only when it comes after the last separator. "C:\v1.2\run"
        ' is returned whole, while "/a.b" yields "a".
        If dotIndex > slashIndex And dotIndex > 0 Then
            name = name.Substring(1, dotIndex - 1)
        Else
            name = name.Substring(1)
        End If
        Return name
    End Function

    ''' <summary>
    ''' Handlers receive the DocumentFile itself, so they can read any of its name properties.
    ''' </summary>
    Public Delegate Sub FileNameChangedHandler(filename As DocumentFile)
End Class

''' <summary>
''' Holds string items parsed from comma-separated text, an XML node's text, integers or an existing
''' list. Items keep their spacing when split, and blank items are dropped only when the list is
''' joined back.
''' </summary>
Friend Class CommaSeparatedList
    Private _items As List(Of String)

    Public Sub New(Optional sort As Boolean = False)
        Me.New(New List(Of String)(), sort)
    End Sub

    ''' <summary>
    ''' The chained constructor sorted an empty list, so sorting has to be repeated here after the
    ''' items are added.
    ''' </summary>
    Public Sub New(data As String, Optional sort As Boolean = False)
        Me.New(New List(Of String)(), sort)
        AddFromString(data)
        If sort Then
            _items.Sort()
        End If
    End Sub

    Public Sub New(xnode As XmlNode, Optional sort As Boolean = False)
        ' Parses the node's InnerText, so text from child nodes is included.
        Me.New(xnode.InnerText, sort)
    End Sub

    ''' <summary>
    ''' Replaces the current items. Sorting compares strings, so "10" sorts before "9".
    ''' </summary>
    Public Sub SetFromIntegers(values As List(Of Integer), Optional sort As Boolean = False)
        Dim newItems As New List(Of String)
        For Each value As Integer In values
            newItems.Add(value.ToString())
        Next
        If newItems.Count > 0 Then
            If sort Then
                newItems.Sort()
            End If
        End If
        _items = newItems
    End Sub

    Private Sub AddFromString(data As String)
        ' In Visual Basic a Nothing string equals "", so both add nothing. Split keeps empty
        ' pieces: "1,,2" adds "1", "", "2".
        If data <> "" Then
            For Each item As String In Split(data, ",")
                Add(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The given list is stored, not copied. Sorting reorders the caller's list, and later edits
    ''' through this object also show in the caller's list.
    ''' </summary>
    Public Sub New(items As List(Of String), Optional sort As Boolean = False)
        If items Is Nothing Then
            items = New List(Of String)
        End If
        If items.Count > 0 Then
            If sort Then
                items.Sort()
            End If
        End If
        _items = items
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _items.Count
        End Get
    End Property

    ''' <summary>
    ''' Items and ListItems both hand out the backing list itself, so callers can change the
    ''' contents directly.
    ''' </summary>
    Public ReadOnly Property Items As IList(Of String)
        Get
            Return _items
        End Get
    End Property

    Public ReadOnly Property ListItems As List(Of String)
        Get
            Return _items
        End Get
    End Property

    Public Sub Add(item As String)
        _items.Add(item)
    End Sub

    ''' <summary>
    ''' The arguments come in the order item, then index, which is the reverse of List.Insert.
    ''' </summary>
    Public Sub InsertAt(item As String, index As Integer)
        _items.Insert(index, item)
    End Sub

    Public Function IndexOfItem(item As String) As Integer
        Return _items.IndexOf(item)
    End Function

    Public Sub RemoveAt(index As Integer)
        _items.RemoveAt(index)
    End Sub

    Public Sub RemoveItem(item As String)
        ' List.Remove removes only the first matching item.
        _items.Remove(item)
    End Sub

    ''' <summary>
    ''' With neither flag set, items are only trimmed in place. Otherwise each item is parsed as a
    ''' Double and clamped, then the list is replaced. With bounds 0 and 255, the items "abc", "300"
    ''' and " 5" become "0", "255" and "5".
    ''' </summary>
    Public Sub ConvertAndClamp(clampMin As Boolean, minValue As Double, clampMax As Boolean, maxValue As Double)
        Dim newItems As New List(Of String)
        If Not (clampMin Or clampMax) Then
            For i As Integer = 0 To _items.Count - 1
                _items(i) = _items(i).Trim()
            Next
            Return
        End If
        For Each item As String In _items
            ' An item that fails to parse keeps minValue, even when clampMin is False.
            Dim value As Double = minValue
            Try
                value = CDbl(item)
            Catch ex As Exception
            End Try
            If clampMin And value < minValue Then
                value = minValue
            End If
            If clampMax And value > maxValue Then
                value = maxValue
            End If
            ' CStr formats with the current culture, so the decimal separator may differ from the
            ' input text.
            newItems.Add(CStr(value))
        Next
        _items = newItems
    End Sub

    ''' <summary>
    ''' Skips items that are empty or whitespace. Other items are appended untrimmed, so "a", " ",
    ''' "b " join to "a,b ".
    ''' </summary>
    Private Function JoinItems(separator As String) As String
        Dim result As String = ""
        Dim isFirst As Boolean = True
        For Each item As String In _items
            If item.Trim().Length > 0 Then
                If Not isFirst Then
                    result &= separator
                End If
                isFirst = False
                result &= item
            End If
        Next
        Return result
    End Function

    Public Overrides Function ToString() As String
        Return JoinItems(",")
    End Function

    Public Function JoinWithSpaces() As String
        Return JoinItems(", ")
    End Function

    ''' <summary>
    ''' Appends the parsed items to those already held; nothing is cleared first.
    ''' </summary>
    Public Sub SetFromDelimited(data As String)
        AddFromString(data)
    End Sub

    ''' <summary>
    ''' Replaces every exact match. A new list is built, so a list obtained earlier from Items no
    ''' longer reflects this object.
    ''' </summary>
    Public Sub ReplaceItem(oldValue As String, newValue As String)
        Dim newItems As New List(Of String)
        For Each item As String In _items
            If item <> oldValue Then
                newItems.Add(item)
            Else
                newItems.Add(newValue)
            End If
        Next
        _items = newItems
    End Sub

    ''' <summary>
    ''' Returns a new list and leaves values unchanged.
    ''' </summary>
    Public Shared Function ReplaceItems(values As List(Of String), oldValue As String, newValue As String) As List(Of String)
        Dim newItems As New List(Of String)
        For Each item As String In values
            If item <> oldValue Then
                newItems.Add(item)
            Else
                newItems.Add(newValue)
            End If
        Next
        Return newItems
    End Function

    ''' <summary>
    ''' Without flags, the input list is trimmed in place and returned as the same object. Otherwise
    ''' a new list is returned. CInt rounds ties to even, so "2.5" becomes 2, and text that cannot
    ''' be parsed keeps minValue.
    ''' </summary>
    Public Shared Function ConvertAndClampIntegers(values As List(Of String), clampMin As Boolean, minValue As Integer, clampMax As Boolean, maxValue As Integer) As List(Of String)
        Dim newItems As New List(Of String)
        Dim result As List(Of String)
        If Not (clampMin Or clampMax) Then
            For i As Integer = 0 To values.Count - 1
                values(i) = values(i).Trim()
            Next
            result = values
        Else
            For Each item As String In values
                Dim value As Integer = minValue
                Try
                    value = CInt(item)
                Catch ex As Exception
                End Try
                If clampMin And value < minValue Then
                    value = minValue
                End If
                If clampMax And value > maxValue Then
                    value = maxValue
                End If
                newItems.Add(CStr(value))
            Next
            result = newItems
        End If
        Return result
    End Function
End Class

''' <summary>
''' Sorts the backing List(Of T) by one property of T. While sorting is enabled, it re-sorts after
''' each list change except deletions.
''' </summary>
Public Class SortableBindingList(Of T)
    Inherits BindingList(Of T)

    Private _isSorted As Boolean = False
    Private _sortingEnabled As Boolean = False
    Private _sortDirection As ListSortDirection = ListSortDirection.Ascending
    Private _sortFilter As String = ""
    Private _sortProperty As PropertyDescriptor = Nothing
    ''' <summary>
    ''' Property descriptors for T are read once per instance, and SetSortKey searches them.
    ''' </summary>
    Private _itemType As Type = GetType(T)
    Private _itemProperties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(_itemType)
    ''' <summary>
    ''' Starts True, and each constructor clears it when it finishes. This blocks re-sorting until
    ''' construction is complete.
    ''' </summary>
    Private _isResorting As Boolean = True

    Protected Overrides Sub ApplySortCore(prop As PropertyDescriptor, direction As ListSortDirection)
        ' The parameterless constructors create a List(Of T) inside BindingList. A list passed to
        ' the IList constructor that is not a List(Of T), such as an array, cannot be sorted, and
        ' the list reports itself unsorted.
        Dim itemList As List(Of T) = TryCast(Me.Items, List(Of T))
        If itemList IsNot Nothing Then
            _sortDirection = direction
            _sortProperty = prop
            Dim comparer As New PropertyComparer(Of T)(prop, direction)
            itemList.Sort(comparer)
            _isSorted = True
        Else
            _isSorted = False
        End If
        ' A Reset event makes bound controls redraw every row. It also reaches
        ' ResortOnListChanged, where the guard flags stop it from looping.
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub

    Protected Overrides Sub RemoveSortCore()
        ' Clears only the flag. The current order stays, and automatic re-sorting continues if it
        ' is enabled.
        _isSorted = False
    End Sub

    Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore As Boolean
        Get
            Return _isSorted
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore As ListSortDirection
        Get
            Return _sortDirection
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore As PropertyDescriptor
        Get
            Return _sortProperty
        End Get
    End Property

    Private Sub ResortOnListChanged(sender As Object, e As ListChangedEventArgs) Handles MyBase.ListChanged
        ' Deleting an item does not disturb the order of the others, so it is skipped.
        ' _isResorting stops the Reset raised by ApplySortCore from starting another sort.
        If Not _isResorting AndAlso _sortingEnabled AndAlso e.ListChangedType <> ListChangedType.ItemDeleted Then
            _isResorting = True
            ApplySortCore(_sortProperty, _sortDirection)
            _isResorting = False
        End If
    End Sub

    Public Sub New()
        _sortingEnabled = False
        _isResorting = False
    End Sub

    ''' <summary>
    ''' Sets the key and enables sorting, but the list is not sorted until its first change. The
    ''' direction defaults to ascending. An unknown property name throws.
    ''' </summary>
    Public Sub New(PropertyName As String)
        SetSortKey(PropertyName)
        _sortingEnabled = True
        _isResorting = False
    End Sub

    ''' <summary>
    ''' Wraps the given list with sorting disabled and no key.
    ''' </summary>
    Public Sub New(list As IList(Of T))
        MyBase.New(list)
        _isResorting = False
    End Sub

    Public Sub SetSortKey(propertyName As String)
        ' The search is case-sensitive because ignoreCase is False.
        Dim descriptor As PropertyDescriptor = _itemProperties.Find(propertyName, False)
        If descriptor Is Nothing Then
            Throw New ArgumentOutOfRangeException(String.Format("Cannot set sortation key to property {0} because type {1} has no such property.", propertyName, _itemType.Name), CType(Nothing, Exception))
        End If
        _sortProperty = descriptor
    End Sub

    ''' <summary>
    ''' Takes effect only at the next sort.
    ''' </summary>
    Public Sub SetSortDirection(direction As ListSortDirection)
        _sortDirection = direction
    End Sub

    Public Sub PauseSorting()
        _sortingEnabled = False
        ' Also clears the sorted flag, so IsSortedCore reports False until sorting resumes.
        _isSorted = False
    End Sub

    Public Sub ResumeSorting()
        If _sortProperty Is Nothing Then
            Throw New InvalidOperationException(String.Format("Cannot resume sorting because no property (of those in type {0}) is set as the sortation key.", _itemType.Name), Nothing)
        End If
        ' The sort runs before sorting is enabled. The Reset it raises therefore does not re-enter
        ' ResortOnListChanged.
        ApplySortCore(_sortProperty, _sortDirection)
        _sortingEnabled = True
    End Sub

    Public Function GetSortFilter() As String
        Return _sortFilter
    End Function

    Public Function GetSortDirection() As ListSortDirection
        Return _sortDirection
    End Function

    Public Function IsSortingEnabled() As Boolean
        Return _sortingEnabled
    End Function

    Public Function IsSorted() As Boolean
        Return _isSorted
    End Function

    Private Class PropertyComparer(Of U)
        Inherits Comparer(Of U)

        Private _sortProperty As PropertyDescriptor
        Private _sortDirection As ListSortDirection

        Public Sub New(SortKey As PropertyDescriptor, SortDirection As ListSortDirection)
            _sortProperty = SortKey
            _sortDirection = SortDirection
        End Sub

        ''' <summary>
        ''' Values are read by property name through reflection on each item's runtime type. A
        ''' runtime type without that property makes GetProperty return Nothing and the call throw.
        ''' </summary>
        Public Overrides Function Compare(x As U, y As U) As Integer
            Dim result As Integer
            Dim xValue As Object = GetPropertyValue(x, _sortProperty.Name)
            Dim yValue As Object = GetPropertyValue(y, _sortProperty.Name)
            If _sortDirection = ListSortDirection.Ascending Then
                result = CompareAscending(xValue, yValue)
            Else
                result = CompareDescending(xValue, yValue)
            End If
            Return result
        End Function

        Public Overloads Function Equals(x As U, y As U) As Boolean
            Return x.Equals(y)
        End Function

        Public Overloads Function GetHashCode(item As U) As Integer
            Return item.GetHashCode()
        End Function

        ''' <summary>
        ''' Nothing sorts before any value. An IComparable value is compared directly against the
        ''' other; for example, Integer.CompareTo(Nothing) returns 1. Other values fall back to
        ''' comparing their ToString text.
        ''' </summary>
        Private Function CompareAscending(xValue As Object, yValue As Object) As Integer
            Dim result As Integer
            If xValue Is Nothing Then
                result = If(yValue Is Nothing, 0, -1)
            ElseIf TypeOf xValue Is IComparable Then
                result = DirectCast(xValue, IComparable).CompareTo(yValue)
            ElseIf yValue Is Nothing Then
                result = 1
            ElseIf xValue.Equals(yValue) Then
                result = 0
            Else
                result = xValue.ToString().CompareTo(yValue.ToString())
            End If
            Return result
        End Function

        Private Function CompareDescending(xValue As Object, yValue As Object) As Integer
            ' Negates the ascending result, so Nothing values sort last.
            Return CompareAscending(xValue, yValue) * -1
        End Function

        Private Function GetPropertyValue(item As U, propertyName As String) As Object
            Return item.GetType().GetProperty(propertyName).GetValue(item, Nothing)
        End Function
    End Class
End Class
End Namespace

Namespace Annotations
''' <summary>
''' The display name is translated each time it is read, so it follows the language that is current
''' at that moment.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Friend Class LocalisedDisplayNameAttribute
    Inherits DisplayNameAttribute

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Translator.Translate(MyBase.DisplayName)
        End Get
    End Property

    Public Sub New(displayNameIn As String)
        MyBase.New(displayNameIn)
    End Sub
End Class

<AttributeUsage(AttributeTargets.Property)>
Friend Class LocalisedDescriptionAttribute
    Inherits DescriptionAttribute

    Public Overrides ReadOnly Property Description As String
        Get
            Return Translator.Translate(MyBase.Description)
        End Get
    End Property

    Public Sub New(descriptionIn As String)
        MyBase.New(descriptionIn)
    End Sub
End Class

''' <summary>
''' The category is translated once, when the attribute instance is constructed.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Friend Class LocalisedCategoryAttribute
    Inherits CategoryAttribute

    Public Sub New(catagoryIn As String)
        MyBase.New(Translator.Translate(catagoryIn))
    End Sub
End Class
End Namespace

Namespace SummaryTables
''' <summary>
''' Represents a a column of results to be shown on a table, combining an XPath and a title to display as a tooltip.
''' </summary>
Public Class ColumnDefinition
    ''' <summary>
    ''' Public read-only fields fixed by the constructor. Instances have no Equals override, so they
    ''' compare by reference.
    ''' </summary>
    Public ReadOnly _columnTitle As String
    Public ReadOnly _resultKind As ResultKind
    Public ReadOnly _xpath As SummaryResultColumn
    Public ReadOnly _isVisible As Boolean

    Public Sub New(columnTitleIn As String, typeIn As ResultKind, xpathIn As SummaryResultColumn, isVisibleColumnIn As Boolean)
        _columnTitle = columnTitleIn
        _resultKind = typeIn
        _xpath = xpathIn
        _isVisible = isVisibleColumnIn
    End Sub
End Class

''' <summary>
''' Represents a single result and defines the formattting to be used when displaying on a table.
''' </summary>
Public Class CellValue
    ''' <summary>
    ''' The result to be displayed in the table cell
    ''' </summary>
    Public _value As String
    ''' <summary>
    ''' Is the text colour to be used?
    ''' </summary>
    Public _useForeColour As Boolean
    ''' <summary>
    ''' The text colour to be used
    ''' </summary>
    Public _foreColour As Color
    ''' <summary>
    ''' Is the background colour to be used?
    ''' </summary>
    Public _useBackColour As Boolean
    ''' <summary>
    ''' The background colour to be used
    ''' </summary>
    Public _backColour As Color

    ''' <summary>
    ''' Initilise a new isntance of the <see cref="CellValue"/> class
    ''' </summary>
    ''' <param name="valueIn">The value to use within the table cell</param>
    ''' <param name="UseForeColourIn">Whether to use a specified text colour</param>
    ''' <param name="foreColourIn">The specified text colour to use</param>
    ''' <param name="UseBackColourIn">Whether to use a specified background colour</param>
    ''' <param name="backColourIn">The specified background colour to use</param>
    Public Sub New(valueIn As String, UseForeColourIn As Boolean, foreColourIn As Color, UseBackColourIn As Boolean, backColourIn As Color)
        _value = valueIn
        _useForeColour = UseForeColourIn
        _foreColour = foreColourIn
        _useBackColour = UseBackColourIn
        _backColour = backColourIn
    End Sub

End Class
End Namespace

Namespace Framework.SummaryResults
''' <summary>
''' Pairs one network element with its cell values, keyed by column definition.
''' </summary>
Public Class NetworkElementResults
    Public ReadOnly _networkElement As SummaryTables.NetworkElementDefinition
    ''' <summary>
    ''' The keys are ColumnDefinition instances compared by reference, so a lookup needs the same
    ''' instance used when the entry was stored.
    ''' </summary>
    Public ReadOnly _results As Dictionary(Of SummaryTables.ColumnDefinition, SummaryTables.CellValue)

    Public Sub New(networkElementIn As SummaryTables.NetworkElementDefinition, resultsIn As Dictionary(Of SummaryTables.ColumnDefinition, SummaryTables.CellValue))
        _networkElement = networkElementIn
        ' The dictionary is stored as passed, so later changes to it are visible through this
        ' object.
        _results = resultsIn
    End Sub
End Class
End Namespace

Namespace SummaryTables
''' <summary>
''' A plain read-only record of one network element's identifiers and paths, fixed by the
''' constructor.
''' </summary>
Public Class NetworkElementDefinition
    Public ReadOnly _junctionId As String
    Public ReadOnly _displayName As String
    Public ReadOnly _xpath As String
    Public ReadOnly _xpathResults As String

    Public Sub New(junctionIdIn As String, displayNameIn As String, xpathIn As String, xpathResultsIn As String)
        _junctionId = junctionIdIn
        _displayName = displayNameIn
        _xpath = xpathIn
        _xpathResults = xpathResultsIn
    End Sub
End Class
End Namespace

Namespace Framework.SummaryResults
''' <summary>
''' Bundles the chosen analysis and demand sets with per-element results and a flag for runtime
''' warnings.
''' </summary>
Public Class ModelResults
    Public ReadOnly _selectedAnalysis As AnalysisSet
    Public ReadOnly _selectedDemand As DemandSet
    Public ReadOnly _networkElementResults As List(Of NetworkElementResults)
    Public ReadOnly _runtimeWarnings As Boolean

    Public Sub New(analysisSetIn As AnalysisSet, demandSetIn As DemandSet, itemResultsIn As List(Of NetworkElementResults), runtimeWarningsIn As Boolean)
        _selectedAnalysis = analysisSetIn
        _selectedDemand = demandSetIn
        _networkElementResults = itemResultsIn
        _runtimeWarnings = runtimeWarningsIn
    End Sub
End Class


''' <summary>
''' Mutable public fields with no constructor, so _demands is Nothing until it is assigned.
''' </summary>
Public Class AnalysisSet
    Public _name As String
    Public _runCount As Integer
    Public _description As String
    Public _demands As List(Of DemandSet)
End Class
Public Class DemandSet
    Public _name As String
    Public _priority As Integer
    Public _origin As String
    Public _destination As String
    Public _isActive As Boolean
End Class

End Namespace
Namespace SummaryTables
''' <summary>
''' Represents a set of data tables.
''' </summary>
Public Class SummaryTableSettings
    ''' <summary>
    ''' Specification for all task list files
    ''' </summary>
    Public Const TaskListKey As String = "TASKLIST"

    ''' <summary>
    ''' Specification of list for clickable Xpaths in all task list files
    ''' </summary>
    Public Const ClickXPathKey As String = "CLICK_XPATH"

    ''' <summary>
    ''' Specification Lanes Xpath
    ''' </summary>
    Public Const LanesKey As String = "LANES"

    ''' <summary>
    ''' The TRANSYT datafile which collectively contains all the data for which the summary tables are presenting results.
    ''' </summary>
    Public ReadOnly _sourceDataFile As Framework.DataFileNS.DataFile

    ''' <summary>
    ''' Whether the task list is currently being used interactively by users.
    ''' </summary>
    Public ReadOnly _isInteractive As Boolean

    ' Results highlighting enabled
    Public ReadOnly _highlightResults As Boolean

    ''' <summary>
    ''' The colour to be used as the background colour in a table layout.
    ''' </summary>
    Public ReadOnly _tableBackColour As Color

    ''' <summary>
    ''' The results elements to be displayed.
    ''' </summary>
    Public ReadOnly _items As New List(Of String)


    ''' <summary>
    ''' Whether the model is already running
    ''' </summary>
    Private _fileCurrentlyRunning As Boolean
    ''' <summary>
    ''' A plain stored flag; setting it raises nothing.
    ''' </summary>
    Public Property FileCurrentlyRunning As Boolean
        Get
            Return _fileCurrentlyRunning
        End Get
        Set(value As Boolean)
            _fileCurrentlyRunning = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-properties that start as False.
    ''' </summary>
    Public Property ShowAllSets As Boolean

    Public Property ShowCollections As Boolean

    ''' <summary>
    ''' _items is not set here; its field initialiser supplies an empty list. The field is
    ''' read-only, but the list contents can still change.
    ''' </summary>
    Public Sub New(datafileIn As Framework.DataFileNS.DataFile, interactiveIn As Boolean, highlightResultsIn As Boolean, tableBackcolorIn As Color)
        _sourceDataFile = datafileIn
        _isInteractive = interactiveIn
        _highlightResults = highlightResultsIn
        _tableBackColour = tableBackcolorIn
    End Sub

End Class
End Namespace

Namespace DefaultBehaviour
''' <summary>
''' Returns values unchanged in both directions and supplies Nothing as its unit label.
''' </summary>
Public Class PassThroughAdjuster
    Inherits UnitsBase

    Public Sub New()
    End Sub
    Overrides Function ToBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return value
    End Function
    Overrides Function ToDisplayValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return value
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Nothing
    End Function
End Class
End Namespace
