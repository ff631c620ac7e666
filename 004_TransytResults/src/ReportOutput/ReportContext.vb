' Bundles the writer and per-report helpers that report code shares, together with the dataset and
' section currently being written. The writer, time segments, file tracker and comparison flag
' come from the caller. The section table, contents builder and page-break writer are created
' fresh for each context.
Namespace ReportOutput
Public Class ReportContext

#Region "Central writer obj"
    Public ReadOnly _writer As MultiFormatWriter
    Public ReadOnly _timeSegments As TimeSegmentOptions
    Public ReadOnly _sections As StringIndexTable
    Public ReadOnly _contents As ReportContentsBuilder
    Public ReadOnly _pageBreaks As PageDivWriter
    Public ReadOnly _fileHelper As ReportFileTracker
    Public ReadOnly _comparisonMode As Boolean

#End Region

#Region "Constructor; clear existing report"
    Public Sub New(ByVal writerIn As MultiFormatWriter, ByVal timeSegmentsIn As TimeSegmentOptions, ByVal fileHelperIn As ReportFileTracker, ByVal ComparisonModeIn As Boolean)
        _writer = writerIn
        _timeSegments = timeSegmentsIn
        _fileHelper = fileHelperIn
        _comparisonMode = ComparisonModeIn

        _sections = New StringIndexTable
        _contents = New ReportContentsBuilder
        ' The page-break writer is handed this context and reads its _writer on each call, so it
        ' writes to the same output as the rest of the report.
        _pageBreaks = New PageDivWriter(Me)

    End Sub
#End Region

#Region "Reader state"
    ''' <summary>
    ''' The dataset ID the writer is currently working for
    ''' </summary>
    Public ReadOnly Property CurrentDataSetID() As Integer
        Get
            Return _currentDataSetID
        End Get
    End Property
    ''' <summary>
    ''' Stays 0 until SetDataSetId is called, just as the section name stays Nothing until
    ''' SetSectionName is called.
    ''' </summary>
    Private _currentDataSetID As Integer
    Public Sub SetDataSetId(ByVal ID As Integer)
        _currentDataSetID = ID
    End Sub

    Public ReadOnly Property CurrentSectionName() As String
        Get
            Return _currentSectionName
        End Get
    End Property
    Private _currentSectionName As String

    Public Sub SetSectionName(ByVal Change As String)
        _currentSectionName = Change
    End Sub

#End Region

End Class
End Namespace
