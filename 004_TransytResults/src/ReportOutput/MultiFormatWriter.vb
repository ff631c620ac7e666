' Sends report text to several text writers, one per report image format, so the same HTML is
' written once for each format. The constructor takes a map from format to writer and selects
' every format. UseFormats narrows that selection, and Write and WriteLine go only to the selected
' writers. CloneEmpty builds a new instance with fresh in-memory writers for the same formats.
Imports FrameworkGui.Reports
Imports System.IO
Imports System.Text
Imports System.Drawing.Imaging


Namespace ReportOutput
Public Class MultiFormatWriter
  ''' <summary>
  ''' Pairs a text writer with the image format that images written for it use.
  ''' </summary>
  Public Class FormatWriter
    Public ReadOnly Writer As TextWriter
    Public ReadOnly OutputFormat As ImageFormat
    Sub New(writerIn As TextWriter, imageFormatIn As ImageFormat)
      Writer = writerIn
      OutputFormat = imageFormatIn
    End Sub
  End Class
  Private _formatWriters As Dictionary(Of ReportGeneration.EnumReportImageFormat, FormatWriter)
  Private _selectedWriters As List(Of FormatWriter)

  Public Sub New(ByVal configs As Dictionary(Of ReportGeneration.EnumReportImageFormat, FormatWriter))
    _formatWriters = configs
    UseFormats()
  End Sub

  Overloads Sub UseFormats(ParamArray formats As FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat())
    _selectedWriters = SelectWriters(formats).Values.ToList
  End Sub

  Overloads Function SelectWriters(ParamArray formats As FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat()) As Dictionary(Of ReportGeneration.EnumReportImageFormat, FormatWriter)
    ' Passing no formats means all configured formats, handled by recursing with every key. If the
    ' map is also empty, the else branch returns an empty dictionary. A format that is not
    ' configured throws KeyNotFoundException, and a format given twice makes Add throw
    ' ArgumentException.
    If formats.Count = 0 AndAlso _formatWriters.Count > 0 Then
      Return SelectWriters(_formatWriters.Keys.ToArray)
    Else
      Dim ret As New Dictionary(Of ReportGeneration.EnumReportImageFormat, FormatWriter)
      For Each enumReportImageFormat In formats
        ret.Add(enumReportImageFormat, _formatWriters(enumReportImageFormat))
      Next
      Return ret
    End If
  End Function

  Function GetWriters() As List(Of FormatWriter)
    Return _selectedWriters
  End Function

  Public Function GetFormats() As List(Of FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat)
    Return _formatWriters.Keys.ToList
  End Function

  Public Function GetTextWriters() As Dictionary(Of ReportGeneration.EnumReportImageFormat, TextWriter)
    Dim ret As New Dictionary(Of ReportGeneration.EnumReportImageFormat, TextWriter)
    For Each enumReportImageFormat In _formatWriters.Keys
      ret.Add(enumReportImageFormat, _formatWriters(enumReportImageFormat).Writer)
    Next
    Return ret
  End Function

  Function GetImageFormats() As IList(Of ImageFormat)
    Dim ret As New List(Of ImageFormat)
    For Each configpair In _selectedWriters
      ' Several writers may share one image format, so duplicates are dropped and first-seen order
      ' is kept.
      If Not ret.Contains(configpair.OutputFormat) Then ret.Add(configpair.OutputFormat)

    Next
    Return ret
  End Function


  Public Sub Write(text As String)
    For Each config In _selectedWriters
      config.Writer.Write(text)
    Next
  End Sub

  Public Sub WriteLine(text As String)
    Write(text & Environment.NewLine)
  End Sub

  Public Function CloneEmpty() As MultiFormatWriter
    Dim configpairs As New Dictionary(Of FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat, FormatWriter)()
    For Each imgtype In _formatWriters.Keys
      ' Each cloned writer starts on a new StringBuilder with a large initial capacity, and the
      ' clone selects all its formats through its constructor.
      configpairs.Add(imgtype, New FormatWriter(New StringWriter(New StringBuilder(9999999)), _formatWriters(imgtype).OutputFormat))
    Next

    Return New MultiFormatWriter(configpairs)
  End Function


End Class
End Namespace
