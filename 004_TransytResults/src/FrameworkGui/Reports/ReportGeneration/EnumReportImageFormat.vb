' Image format choices for report generation: metafiles, bitmaps, or an undecided value. The
' values are 0, 1 and 2 in declaration order.
Namespace FrameworkGui.Reports.ReportGeneration
  Public Enum EnumReportImageFormat
    UseMetafiles
    UseBitmaps

    DontKnow
  End Enum
End Namespace
