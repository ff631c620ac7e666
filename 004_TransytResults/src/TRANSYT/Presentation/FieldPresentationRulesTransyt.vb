Imports TRANSYT.DataFileNS

Namespace TRANSYT.Presentation
''' <summary>
''' Presentation helpers shared by the field rules of the TRANSYT data screens.
''' </summary>
Public Class FieldPresentationRulesTransyt

    ''' <summary>
    ''' Puts the file's own bus and tram names, set in its traffic options, in place of the words
    ''' "Bus" and "Tram" in a field's tooltip, so the tooltip matches the field's label.
    ''' </summary>
    Public Shared Function FormatTooltip(ByVal dataFile As DataFileTransyt, ByVal tooltip As String) As String
        If String.IsNullOrEmpty(tooltip) Then Return tooltip
        Dim advanced = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced
        Dim busName As String = advanced.BusParameters.Name.Value
        Dim tramName As String = advanced.TramParameters.Name.Value
        Dim result As String = tooltip
        If Not String.IsNullOrEmpty(busName) Then result = System.Text.RegularExpressions.Regex.Replace(result, "\bBus\b", busName)
        If Not String.IsNullOrEmpty(tramName) Then result = System.Text.RegularExpressions.Regex.Replace(result, "\bTram\b", tramName)
        Return result
    End Function

End Class
End Namespace
