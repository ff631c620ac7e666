' Describes one immutable grid filter as three values: a mode taken from DisplayStyle, an
' app-specific mode number and a query-builder XPath. The constructors reject combinations that
' the mode does not allow. Two shared instances cover the unfiltered and manual-selection cases.
' Equality over all three fields lets a holder skip re-filtering when an equal definition is
' assigned.
Namespace DataGridFiltering
Public Class FilterDefinition

    Public Shared NoFilter As FilterDefinition = New FilterDefinition(DisplayStyle.Solid, 0, "")
    Public Shared ManualSelection As FilterDefinition = New FilterDefinition(DisplayStyle.Dashed, 0, "")
    Public ReadOnly FilterMode As DisplayStyle
    Public ReadOnly AppSpecificMode As Integer
    Public ReadOnly QueryBuilderXpath As String

    Public Sub New(ByVal FilterModeIn As DisplayStyle, ByVal AppSpecificFilterModeIn As Integer, ByVal QueryBuilderXpathIn As String)
        Me.FilterMode = FilterModeIn
        Me.AppSpecificMode = AppSpecificFilterModeIn
        Me.QueryBuilderXpath = QueryBuilderXpathIn
        ' Only Hidden mode may carry a nonzero app-specific number, and only Dotted mode may carry
        ' a non-empty XPath; for example (Solid, 3, "") throws here. Dotted with an empty XPath is
        ' accepted.
        If Me.FilterMode <> DisplayStyle.Hidden And Me.AppSpecificMode <> 0 Then Throw New Exception("App Specific filters can only be specified if the main filter type is App Specific")
        If Me.FilterMode <> DisplayStyle.Dotted And Me.QueryBuilderXpath <> "" Then Throw New Exception("A query builder XPath can only be specified if the query mode is set to Query Builder")
    End Sub

    Public Sub New(ByVal FilterModeIn As DisplayStyle, ByVal AppSpecificFilterModeIn As Integer)
        Me.FilterMode = FilterModeIn
        Me.AppSpecificMode = AppSpecificFilterModeIn
        Me.QueryBuilderXpath = ""
        If Me.FilterMode <> DisplayStyle.Hidden And Me.AppSpecificMode <> 0 Then Throw New Exception("App Specific filters can only be specified if the main filter type is App Specific")
        ' This overload always leaves the XPath empty, so Dotted mode is refused outright.
        If Me.FilterMode = DisplayStyle.Dotted Then Throw New Exception("A query builder filter requires an xpath")
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Two definitions are equal only when mode, app-specific number and XPath all match, so
        ' separate instances built from the same values compare equal.
        Dim other As FilterDefinition = DirectCast(obj, FilterDefinition)
        If other.FilterMode <> Me.FilterMode Then Return False

        If other.AppSpecificMode <> Me.AppSpecificMode Then Return False

        If other.QueryBuilderXpath <> Me.QueryBuilderXpath Then Return False
        Return True
    End Function

End Class

End Namespace
