Namespace DataEditorFields
    ''' <summary>
    ''' Abstract base class for Column and Conditional Style sections.
    ''' </summary>
    Friend MustInherit Class ReportItem

        ''' <summary>
        ''' The display name is fixed at construction; the property below has no setter.
        ''' </summary>
        Public Sub New(ByVal displayNameIn As String)
            _displayName = displayNameIn
        End Sub

        ''' <summary>
        '''  The DisplayName of this report section e.g. table header or the left most cell.
        ''' </summary>
        ''' <returns>Returns DisplayName of current design-time report section (or node in report section).</returns>
        Public ReadOnly Property DisplayName() As String
            Get
                DisplayName = _displayName
            End Get
        End Property

        Private _displayName As String = ""
    End Class
End Namespace
