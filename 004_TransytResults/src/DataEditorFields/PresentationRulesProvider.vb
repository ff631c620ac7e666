Namespace DataEditorFields
    Friend Class PresentationRulesProvider

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Singleton instance representing rules for presentation of data. May be accessed from plugins to change rule-set used.
        ''' </summary>
        Public Shared Property FieldPresentationStyleRules As New SchemaFieldBuilder
        Public Shared Property SectionPresentationStyleRules As New OutlineNodeBuilder
        ''' <summary>
        ''' Settable, so a plugin can swap in a subclass that overrides FormatSchemaValue.
        ''' </summary>
        Public Shared Property SchemaPresentationRules As New PresentationRules
    End Class
End Namespace
