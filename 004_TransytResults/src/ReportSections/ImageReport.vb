' Builds one image description per image format the report writer offers, then writes matching
' image markup into each format writer. CreateImageOutputs must run first: it picks a unique file
' name for each format and a full size, scaled by widthMultiplier when useDefinedWidth is set,
' while keeping the unscaled graph size as the display size. WriteImages then pairs each format
' writer with the description of the same format and writes either a bitmap IMG tag or a vector
' shape tag, registering the file with the report's file tracker. In comparison mode no markup is
' written and no file is registered.
Imports System.IO
Imports ReportOutput

Namespace ReportSections
  Friend Class ImageReport

    Public Shared DefaultSize As New System.Drawing.Size(400, 250)

    ''' <summary>
    ''' Size may be larger than DisplaySize: the image can be made at a higher resolution but is
    ''' still shown at the graph's own size.
    ''' </summary>
    Public Class ImageOutput
      Public ReadOnly FileName As String
      Public ReadOnly Format As System.Drawing.Imaging.ImageFormat
      Public ReadOnly Size As System.Drawing.Size 'the Full Size
      Public ReadOnly DisplaySize As System.Drawing.Size 'Preferred Display Size
      Public Sub New(ByVal filenameIn As String, ByVal formatIn As System.Drawing.Imaging.ImageFormat, ByVal sizeIn As System.Drawing.Size, ByVal displaySizeIn As System.Drawing.Size)
        FileName = filenameIn
        Format = formatIn
        Size = sizeIn
        DisplaySize = displaySizeIn
      End Sub
    End Class

    Public Shared Function CreateImageOutputs(ByVal SWTR As ReportContext, ByVal graphFileNameRoot As String, ByVal graphSize As Size, ByVal useDefinedWidth As Boolean, Optional ByVal widthMultiplier As Double = 2) As List(Of ImageOutput)
      '-----------------------------------------------------------------------------------------------------------------------
      'Make image files
      '
      'Save all the image files
      'Also needs to calculate the filename on the SWTR so that it can write HTML Files

      'First loop through the images and fill the image files
      Dim lImageDescriptions As New List(Of ImageOutput)
      For Each i As System.Drawing.Imaging.ImageFormat In SWTR._writer.GetImageFormats
        Dim imageSize As Size
        If useDefinedWidth = True Then
          ' With the default multiplier of 2, a 400x250 graph gives an 800x500 image, while
          ' DisplaySize stays 400x250; CInt rounds any fractional product to a whole pixel.
          imageSize = New Size(CInt(widthMultiplier * graphSize.Width), CInt(widthMultiplier * graphSize.Height))
        Else
          imageSize = graphSize
        End If
        lImageDescriptions.Add(New ImageOutput(GetImageFileName(SWTR, graphFileNameRoot, i), i, imageSize, graphSize))
      Next

      Return lImageDescriptions
      '-----------------------------------------------------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' userWidth and userHeight default to Nothing, which for Integer is 0; WriteImageTag reads a
    ''' userWidth of 0 as "use the description's display size".
    ''' </summary>
    Public Shared Sub WriteImages(ByVal SWTR As ReportContext, ByVal imageDescriptions As List(Of ImageOutput), Optional ByVal showAsRasterInsteadOfVector As Boolean = False, Optional ByVal userWidth As Integer = Nothing, Optional ByVal userHeight As Integer = Nothing)
      '-----------------------------------------------------------------------------------------------------------------------
      'Enumerate image format descriptions
      Dim pSWTR As MultiFormatWriter = SWTR._writer
      For Each pSWTR32 As MultiFormatWriter.FormatWriter In pSWTR.GetWriters
        Dim currentFormat As System.Drawing.Imaging.ImageFormat = pSWTR32.OutputFormat
        'Now get image description for this format
        Dim currentDescription As ImageOutput = imageDescriptions.Where(Function(x) x.Format Is currentFormat).FirstOrDefault

        If currentDescription IsNot Nothing Then
          WriteImageTag(pSWTR32.Writer, SWTR._fileHelper, currentDescription.FileName, pSWTR32.OutputFormat, currentDescription.DisplaySize, SWTR._comparisonMode, showAsRasterInsteadOfVector, userWidth, userHeight)
        Else
          Throw New Exception("Missing Image for image format!")
        End If
      Next
    End Sub

    Private Shared Function GetImageFileName(ByVal SWTR As ReportContext, ByVal uniqueGraphNameString As String, ByVal format12 As System.Drawing.Imaging.ImageFormat) As String
      '-----------------------------------------------------------------------------------------------------------------------
      'Read in correct extension name
      Dim fileNameWithoutExtension As String = ""
      Dim extensionTypeSReadOnly As String = ""
      ' The name is root plus graph name plus "_" plus the data set ID, so "rep" + "Graph" in set
      ' 3 gives "repGraph_3" before the extension is added.
      fileNameWithoutExtension = SWTR._fileHelper.FileRootName & uniqueGraphNameString

      fileNameWithoutExtension &= "_" & SWTR.CurrentDataSetID

      ' Only these four formats have an extension; each is matched by reference against the shared
      ' ImageFormat instances, and any other format throws.
      If format12 Is Drawing.Imaging.ImageFormat.Jpeg Then
        extensionTypeSReadOnly = ".jpg"
      ElseIf format12 Is Drawing.Imaging.ImageFormat.Gif Then
        extensionTypeSReadOnly = ".gif"
      ElseIf format12 Is Drawing.Imaging.ImageFormat.Emf Then
        extensionTypeSReadOnly = ".emf"
      ElseIf format12 Is Drawing.Imaging.ImageFormat.Png Then
        extensionTypeSReadOnly = ".png"
      Else
        Throw New Exception("Unsupported image type in report generator")
      End If


      'Make the file name unique
      Return SWTR._fileHelper.UniqueFileName(fileNameWithoutExtension & extensionTypeSReadOnly)
      '-----------------------------------------------------------------------------------------------------------------------
    End Function

    Private Shared Sub WriteImageTag(ByVal writer As TextWriter, ByVal fileTracker As ReportFileTracker, ByVal imageFileName As String, ByVal imageFormat As System.Drawing.Imaging.ImageFormat, ByVal displaySize As Size, ByVal comparisonMode As Boolean, Optional ByVal showAsRaster As Boolean = False, Optional ByVal userWidth As Integer = Nothing, Optional ByVal userHeight As Integer = Nothing)
      'In a study summary we dont need to see images - only in the main report
      If comparisonMode = False Then
        ' Only the bare file name is written into the markup, so the page refers to the image
        ' relative to its own location.
        Dim fileNameToReference As String = My.Computer.FileSystem.GetName(imageFileName)

        'NEED TO REPLACE AN AMPERSAND WITH THE PROPER VALUE
        fileNameToReference = Replace(fileNameToReference, "&", "&amp;")

        'NEED TO REPLACE AN APOSTROPHE WITH THE PROPER VALUE
        fileNameToReference = Replace(fileNameToReference, "'", "&#39;")

        ' Every format other than EMF is treated as a bitmap and written as an IMG tag; EMF is
        ' written as a VML shape instead.
        If imageFormat IsNot Drawing.Imaging.ImageFormat.Emf Then

          '-----------BITMAP "PIXELS" format--------------
          If showAsRaster Then
            writer.Write(String.Format("<IMG width='100%' SRC='{0}'/><br /><br />", fileNameToReference))
          Else
            ' A userWidth of 0 means no user size was given; when a width is given, userHeight is
            ' used as it stands, even if it is 0.
            If (userWidth = 0) Then
              writer.Write(String.Format("<IMG WIDTH='{0}px' HEIGHT='{1}px' SRC='{2}'/>", displaySize.Width, displaySize.Height, fileNameToReference))
            Else
              writer.Write(String.Format("<IMG WIDTH='{0}px' HEIGHT='{1}px' SRC='{2}'/>", userWidth, userHeight, fileNameToReference))
            End If
          End If

        Else
          '-----------Vector format--------------
          'Write link
          If (userWidth = 0) Then
            writer.Write(String.Format("<DIV style='width:100%;border-style:none;border-width:1;height:{0}px;'>", displaySize.Height))
            writer.Write(String.Format("<v:shape style='width:{0}px;height:{1}px'>", displaySize.Width, displaySize.Height))
          Else
            ' The wrapper DIV is 20px larger than the shape in each direction, so a 300x200 user
            ' size gives a 320x220 DIV.
            writer.Write("<DIV style='width:" & (userWidth + 20) & "px;border-style:none;border-width:1;height:" & (userHeight + 20) & "px;'>")
            writer.Write(String.Format("<v:shape style='width:{0}px;height:{1}px'>", userWidth, userHeight))
          End If
          writer.Write(String.Format("<v:imagedata src='{0}'/></v:shape>", fileNameToReference))
          writer.WriteLine("</DIV>")
        End If
        ' The file is registered only when markup for it has been written, so comparison mode
        ' leaves it out of the tracker.
        fileTracker.RegisterFile(imageFileName)
      End If

    End Sub

  End Class

End Namespace
