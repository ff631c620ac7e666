Namespace DataEditorFields
    ''' <summary>
    ''' Custom Conditional Style section.
    ''' </summary>
    Friend Class XpathReportItem
        Inherits ReportItem

        ''' <summary>
        ''' Keeps its own xpath, separate from DataReportItem's; the two classes share only
        ''' ReportItem.
        ''' </summary>
        Public Sub New(ByVal displayNameIn As String, ByVal xpathIn As String)
            MyBase.New(displayNameIn)
            _xpath = xpathIn
        End Sub

        ''' <summary>
        '''  The XPATH of this report section e.g. table header or the left most cell.
        ''' </summary>
        ''' <returns>Returns XPATH of current design-time report section (or node in report section).</returns>
        Public ReadOnly Property Xpath() As String
            Get
                Xpath = _xpath
            End Get
        End Property

        Private _xpath As String
    End Class
End Namespace
