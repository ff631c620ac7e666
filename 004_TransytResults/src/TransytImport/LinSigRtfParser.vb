' Reads an RTF file by sending the NRtfTree reader's parse events into RtfTreeBuilder, which
' builds a flat, ordered list of paragraph and table elements. Text fragments collect in a buffer
' until a par keyword turns them into a paragraph or a cell keyword turns them into a cell. Cells
' gather into the current row and rows into the current table. A table is appended when its
' lastrow-marked row ends, or when the next par arrives outside a row definition. DoStart must run
' before Elements or ExtractLines is used, because Elements is Nothing until then.
Option Strict On
Imports SAR = Net.Sgoliver.NRtfTree
Imports SarCore = Net.Sgoliver.NRtfTree.Core

Namespace TransytImport

    'Basic classes to store the RTF document structure
    Class RtfDocument
        Private _elementos As List(Of RtfElement)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads the RTF file and keeps its paragraphs and tables, in document order, as Elements.
        ''' </summary>
        Public Sub DoStart(ByVal filePath As String)
            ' The builder receives the reader's callbacks during Parse, so its Elements are read
            ' only after Parse returns.
            Dim treeBuilder As New RtfTreeBuilder()
            Dim reader As New SarCore.RtfReader(treeBuilder)
            reader.LoadRtfFile(filePath)
            reader.Parse()
            Elements = treeBuilder.Elements
        End Sub

        Property Elements() As List(Of RtfElement)
            Get
                Return _elementos
            End Get
            Set(ByVal value As List(Of RtfElement))
                _elementos = value
            End Set
        End Property

        Public Function ExtractLines() As List(Of String)

            Dim l_out As New List(Of String)

            Dim elemento As RtfElement
            For Each elemento In Elements
                If TypeOf (elemento) Is RtfParagraph Then
                    l_out.Add(String.Format("Par: {0}", elemento.InnerText))
                End If

                If TypeOf (elemento) Is RtfTable Then
                    ' For a table, Elements holds its rows, so this count is the number of rows.
                    l_out.Add(String.Format("Table with {0} rows", elemento.Elements.Count))

                    Dim fila As RtfRow
                    ' Each item is converted to the typed loop variable, so a table may hold only
                    ' RtfRow items and a row only RtfCell items; anything else would throw
                    ' InvalidCastException.
                    For Each fila In elemento.Elements
                        Dim rowstring = ""
                        Dim celda As RtfCell
                        For Each celda In fila.Elements
                            rowstring += celda.InnerText + ","
                        Next
                        rowstring.TrimEnd(","c)
                        l_out.Add(rowstring)
                    Next
                End If
            Next elemento

            Return l_out
        End Function
    End Class

    ''' <summary>
    ''' Shared node type: tables and rows use Elements as children, while paragraphs and cells carry
    ''' their content in InnerText.
    ''' </summary>
    Class RtfElement
        Private _elementos As ElementList(Of RtfElement)
        Private _innerText As String

        Public Sub New()
            _elementos = New ElementList(Of RtfElement)
        End Sub

        Public Property Elements() As ElementList(Of RtfElement)
            Get
                Return _elementos
            End Get
            Set(ByVal value As ElementList(Of RtfElement))
                _elementos = value
            End Set
        End Property

        Public Property InnerText() As String
            Get
                Return _innerText
            End Get
            Set(ByVal value As String)
                _innerText = value
            End Set
        End Property
    End Class

    Class RtfParagraph
        Inherits RtfElement
    End Class

    Class RtfTable
        Inherits RtfElement
    End Class

    Class RtfRow
        Inherits RtfElement
    End Class

    Class RtfCell
        Inherits RtfElement
    End Class

    Class ElementList(Of T)
        Inherits List(Of T)
    End Class

    'Parser of the Sar events
    Class RtfTreeBuilder
        Inherits SarCore.SarParser

        Private _elementos As List(Of RtfElement) = New List(Of RtfElement)

        Public ReadOnly Property Elements() As List(Of RtfElement)
            Get
                Return _elementos
            End Get
        End Property

        'Variable to store the messages obtained by methods
        Private _mensajes As List(Of String) = New List(Of String)

        ''' <summary>
        ''' Holds the table being built, or Nothing between tables.
        ''' </summary>
        Private _celdaActual As RtfTable = Nothing
        ''' <summary>
        ''' Row that incoming cell keywords add to; it is replaced only when a new row starts.
        ''' </summary>
        Private _filaActual As RtfRow = Nothing
        ''' <summary>
        ''' Text gathered since the last par or cell keyword.
        ''' </summary>
        Private _varTexto As String = ""
        ''' <summary>
        ''' True from trowd until row; while it is set, par neither closes a table nor emits a
        ''' paragraph, so paragraph marks inside cells stay in the cell text.
        ''' </summary>
        Private _inRowTag As Boolean = False
        ''' <summary>
        ''' Set by row so that the next cell begins a fresh RtfRow.
        ''' </summary>
        Private _startNewRow As Boolean = False
        ''' <summary>
        ''' Set by lastrow so that the following row keyword closes and appends the table.
        ''' </summary>
        Private _newRow As Boolean = False

        Public Overrides Sub OnDocumentStart()
        End Sub

        Public Overrides Sub OnSkipEnd()
        End Sub

        Public Overrides Sub OnGroupStart()
            _mensajes.Add("Group start")
        End Sub

        Public Overrides Sub OnGroupEnd()
            _mensajes.Add("Group end")
        End Sub

        ''' <summary>
        ''' Each If tests a different exact keyword, so at most one branch acts per call.
        ''' </summary>
        Public Overrides Sub OnKeyword(ByVal keyword As String, ByVal hasParameter As Boolean, ByVal parameter As Integer)
            If keyword = "par" Then
                If _inRowTag = False Then
                    ' A table still open here is appended before the paragraph, which keeps
                    ' document order.
                    If _celdaActual IsNot Nothing Then
                        Me.Elements.Add(_celdaActual)
                        _celdaActual = Nothing
                    End If

                    ' Trimming drops the leading space that OnText adds, so a par with no
                    ' preceding text yields a paragraph with an empty string.
                    Dim par As New RtfParagraph() With {.InnerText = _varTexto.Trim()}
                    _varTexto = ""
                    Me.Elements.Add(par)
                End If
                _mensajes.Add("Keyword: par")
            End If

            If keyword = "trowd" Then
                If _inRowTag = False Then
                    _inRowTag = True
                End If

                ' Only the first trowd of a table creates it; later row definitions add to the
                ' same table.
                If _celdaActual Is Nothing Then
                    _celdaActual = New RtfTable()
                End If
                _mensajes.Add("Keyword: trowd")
            End If

            If keyword = "irow" Then
                _mensajes.Add("Keyword: irow " & CStr(parameter))
            End If

            If keyword = "row" Then
                ' Appends the row filled by the preceding cell keywords.
                _celdaActual.Elements.Add(_filaActual)

                _startNewRow = True

                ' Only a row flagged by lastrow finishes the table here; otherwise it stays open
                ' for more rows or until the next par outside a row.
                If _newRow Then
                    _inRowTag = False
                    _newRow = False
                    Me.Elements.Add(_celdaActual)
                    _celdaActual = Nothing
                End If

                _inRowTag = False
                _mensajes.Add("Keyword: row")
            End If

            If keyword = "cell" Then
                Dim celda As New RtfCell() With {.InnerText = _varTexto.Trim()}
                _varTexto = ""

                ' A new row starts on the first cell after a row keyword, or on the very first
                ' cell.
                If _startNewRow = True Or _filaActual Is Nothing Then
                    _filaActual = New RtfRow()
                    _startNewRow = False
                End If

                _filaActual.Elements.Add(celda)
                _mensajes.Add("Keyword: cell")
            End If

            ' Cell boundaries and merge markers are only logged, so each cell keyword yields one
            ' cell regardless of merging.
            If keyword = "cellx" Then
                _mensajes.Add("Keyword: cellx")
            End If

            If keyword = "clvmgf" Then
                _mensajes.Add("Keyword: clvmgf")
            End If

            If keyword = "clvmrg" Then
                _mensajes.Add("Keyword: clvmrg")
            End If

            If keyword = "lastrow" Then
                _newRow = True
                _mensajes.Add("Keyword: lastrow")
            End If
        End Sub

        Public Overrides Sub OnKeywordIgnored(ByVal keyword As String, ByVal hasParameter As Boolean, ByVal parameter As Integer)
        End Sub

        Public Overrides Sub OnText(ByVal text As String)
            _mensajes.Add(String.Format("Text: {0}", text))

            ' Fragments are joined with one space: "Phase" then "A" gives " Phase A", which
            ' becomes "Phase A" when par or cell trims it.
            _varTexto &= " " + text
        End Sub

    End Class
End Namespace
