' Stand-in for the parts of the open-source NRtfTree library (namespace Net.Sgoliver.NRtfTree) that
' the LinSig report import reads RTF with; no package registry serves that library. SarParser is the
' base of event handlers, and RtfReader walks an RTF file and calls them: document start, group
' start and end, each control word (with its parameter) and each run of text. Groups that hold no
' document text (font, colour and style tables, document info, pictures, "\*" destinations) are
' skipped: their control words go to OnKeywordIgnored, their text is dropped, and OnSkipEnd marks
' their end.
Imports System.IO
Imports System.Text

Namespace Net.Sgoliver.NRtfTree.Core

    Public MustInherit Class SarParser
        Public MustOverride Sub OnDocumentStart()
        Public MustOverride Sub OnSkipEnd()
        Public MustOverride Sub OnGroupStart()
        Public MustOverride Sub OnGroupEnd()
        Public MustOverride Sub OnKeyword(ByVal keyword As String, ByVal hasParameter As Boolean, ByVal parameter As Integer)
        Public MustOverride Sub OnKeywordIgnored(ByVal keyword As String, ByVal hasParameter As Boolean, ByVal parameter As Integer)
        Public MustOverride Sub OnText(ByVal text As String)
    End Class

    Public Class RtfReader

        ''' <summary>
        ''' NRtfTree's own reader reports every group, control word and text run as it comes; this
        ''' stub instead skips these destinations and any "\*" group, sending their control words to
        ''' OnKeywordIgnored and dropping their text.
        ''' </summary>
        Private Shared ReadOnly SkippedDestinations As New HashSet(Of String) From {
            "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "headerl", "headerr",
            "footerl", "footerr", "listtable", "listoverridetable", "rsidtbl", "generator", "themedata",
            "colorschememapping", "latentstyles", "datastore", "xmlnstbl", "object", "fldinst", "filetbl",
            "revtbl", "pgdsctbl", "footnote"}

        Private ReadOnly _parser As SarParser
        Private _rtfText As String = ""

        Public Sub New(ByVal parser As SarParser)
            _parser = parser
        End Sub

        Public Sub LoadRtfFile(ByVal path As String)
            _rtfText = File.ReadAllText(path, Encoding.GetEncoding("iso-8859-1"))
        End Sub

        Public Sub Parse()
            Dim text As New StringBuilder
            Dim depth As Integer = 0
            Dim skipDepth As Integer = -1          ' depth of the group being skipped, -1 for none
            Dim skipGroupStarted As Boolean = False ' the skipped group's start was reported
            Dim charsAfterUnicode As Integer = 1   ' \ucN: fallback characters after each \uN
            Dim fallbackToSkip As Integer = 0
            Dim position As Integer = 0

            _parser.OnDocumentStart()
            While position < _rtfText.Length
                Dim c As Char = _rtfText(position)
                If c = "{"c OrElse c = "}"c OrElse c = "\"c Then
                    If text.Length > 0 AndAlso skipDepth < 0 AndAlso c <> "\"c Then
                        _parser.OnText(text.ToString())
                        text.Clear()
                    End If
                End If

                Select Case c
                    Case "{"c
                        depth += 1
                        position += 1
                        fallbackToSkip = 0
                        If skipDepth < 0 Then
                            If String.CompareOrdinal(_rtfText, position, "\*", 0, 2) = 0 Then
                                skipDepth = depth
                                skipGroupStarted = False
                            Else
                                _parser.OnGroupStart()
                            End If
                        End If

                    Case "}"c
                        If skipDepth = depth Then
                            skipDepth = -1
                            _parser.OnSkipEnd()
                            If skipGroupStarted Then _parser.OnGroupEnd()
                        ElseIf skipDepth < 0 Then
                            _parser.OnGroupEnd()
                        End If
                        depth -= 1
                        position += 1
                        fallbackToSkip = 0

                    Case "\"c
                        position += 1
                        If position >= _rtfText.Length Then Exit While
                        Dim symbol As Char = _rtfText(position)
                        If Char.IsLetter(symbol) Then
                            Dim start As Integer = position
                            While position < _rtfText.Length AndAlso Char.IsLetter(_rtfText(position))
                                position += 1
                            End While
                            Dim keyword As String = _rtfText.Substring(start, position - start)
                            Dim hasParameter As Boolean = False
                            Dim parameter As Integer = 0
                            start = position
                            If position < _rtfText.Length AndAlso _rtfText(position) = "-"c Then position += 1
                            While position < _rtfText.Length AndAlso Char.IsDigit(_rtfText(position))
                                position += 1
                            End While
                            If position > start AndAlso _rtfText.Substring(start, position - start) <> "-" Then
                                hasParameter = Integer.TryParse(_rtfText.Substring(start, position - start), parameter)
                            Else
                                position = start
                            End If
                            If position < _rtfText.Length AndAlso _rtfText(position) = " "c Then position += 1

                            If skipDepth >= 0 Then
                                _parser.OnKeywordIgnored(keyword, hasParameter, parameter)
                            ElseIf keyword = "uc" Then
                                charsAfterUnicode = parameter
                                _parser.OnKeyword(keyword, hasParameter, parameter)
                            ElseIf keyword = "u" Then
                                text.Append(ChrW(If(parameter < 0, parameter + 65536, parameter)))
                                fallbackToSkip = charsAfterUnicode
                            ElseIf SkippedDestinations.Contains(keyword) Then
                                skipDepth = depth
                                skipGroupStarted = True
                                _parser.OnKeywordIgnored(keyword, hasParameter, parameter)
                            Else
                                If text.Length > 0 Then
                                    _parser.OnText(text.ToString())
                                    text.Clear()
                                End If
                                _parser.OnKeyword(keyword, hasParameter, parameter)
                            End If
                        Else
                            position += 1
                            Dim symbolText As String = Nothing
                            Select Case symbol
                                Case "\"c, "{"c, "}"c
                                    symbolText = symbol
                                Case "~"c
                                    symbolText = " "
                                Case "_"c
                                    symbolText = "-"
                                Case "'"c
                                    If position + 2 <= _rtfText.Length Then
                                        Dim code As Integer
                                        If Integer.TryParse(_rtfText.Substring(position, 2), Globalization.NumberStyles.HexNumber, Nothing, code) Then
                                            symbolText = ChrW(code)
                                        End If
                                        position += 2
                                    End If
                                Case "*"c
                                    If skipDepth < 0 Then
                                        skipDepth = depth
                                        skipGroupStarted = True
                                    End If
                            End Select
                            If symbolText IsNot Nothing AndAlso skipDepth < 0 Then
                                If fallbackToSkip > 0 Then
                                    fallbackToSkip -= 1
                                Else
                                    text.Append(symbolText)
                                End If
                            End If
                        End If

                    Case ControlChars.Cr, ControlChars.Lf
                        position += 1

                    Case Else
                        If skipDepth < 0 Then
                            If fallbackToSkip > 0 Then
                                fallbackToSkip -= 1
                            Else
                                text.Append(c)
                            End If
                        End If
                        position += 1
                End Select
            End While

            If text.Length > 0 AndAlso skipDepth < 0 Then
                _parser.OnText(text.ToString())
            End If
        End Sub

    End Class

End Namespace
