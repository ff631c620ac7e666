Imports DefaultBehaviour

Namespace Graphing
Friend Class AxisLimitsReader
    ''' <summary>
    ''' Returns an AxisLimits that contains the minimum, maximum, and units of the specifed
    ''' ActiveItems
    ''' </summary>
    ''' <param name="sourceFile">The DataFile containing this ActiveItem</param>
    ''' <param name="activeItem">The ActiveItem to get the details of</param>
    ''' <param name="units">An out parameter that will contain the units of the item.  Returns vbNullString
    ''' if the units could not be found.</param>
    ''' <returns>An AxisLimits instance or Nothing if none of the input parameters are valid</returns>
    Public Shared Function ReadAxisLimits(ByVal sourceFile As Framework.DataFileNS.DataFile, ByVal activeItem As Core.IXmlTextSerializable, ByRef units As String) As AxisLimits
        Dim min As Double
        Dim max As Double

        ' Same result as the fuller overload; the minimum and maximum are read into locals and
        ' dropped.
        Return AxisLimitsReader.ReadAxisLimits(sourceFile, activeItem, min, max, units)
    End Function


    ''' <summary>
    ''' Returns an AxisLimits that contains the minimum, maximum, and units of the specifed
    ''' ActiveItems
    ''' </summary>
    ''' <param name="sourceFile">The DataFile containing this ActiveItem</param>
    ''' <param name="activeItem">The ActiveItem to get the details of</param>
    ''' <param name="minimum">An out parameter that will contain the minimum of the item's range. Returns 0 if could
    ''' not be found </param>
    ''' <param name="maximum">An out parameter that will contain the maximum of the item's range. Returns 0 if could
    '''  not be found </param>
    ''' <param name="units">An out parameter that will contain the units of the item.  Returns vbNullString
    ''' if the units could not be found.</param>
    ''' <returns>An AxisLimits instance or Nothing if none of the input parameters are valid</returns>
    Public Shared Function ReadAxisLimits(ByVal sourceFile As Framework.DataFileNS.DataFile, ByVal activeItem As Core.IXmlTextSerializable, Optional ByRef minimum As Double = 0, Optional ByRef maximum As Double = 0, Optional ByRef units As String = "") As AxisLimits
        ' A missing schema minimum becomes 0 and a missing maximum 9999. Both defaults are in
        ' schema units and go through conversion below.
        If activeItem.Schema.NumberMinPresent Then minimum = activeItem.Schema.NumberMin Else minimum = 0
        If activeItem.Schema.NumberMaxPresent Then maximum = activeItem.Schema.NumberMax Else maximum = 9999


        ' Bounds are converted to display values with the file's converter. The label comes from the
        ' converter, falling back to the schema's units when the converter gives Nothing.
        Dim converter As UnitsBase = activeItem.Schema(sourceFile)
        minimum = converter.ToDisplayValue(activeItem, sourceFile, minimum)
        maximum = converter.ToDisplayValue(activeItem, sourceFile, maximum)
        units = converter.GetUnitsLabel()
        If units Is Nothing Then units = activeItem.Schema.Units

        ' Boolean items always get a 0 to 1 range. This is set after conversion so the converter
        ' cannot alter it.
        If activeItem.Schema.GetInternalType = SchemaModel.ReportKind.TrueFalse Then
            minimum = 0
            maximum = 1
        End If

        ' The "{cost}" placeholder in the label is swapped for EmptyValueMarker.
        units = Replace(units, "{cost}", App.Common.AppState.EmptyValueMarker)

        Return New AxisLimits(minimum, maximum, units)
    End Function
End Class
End Namespace
