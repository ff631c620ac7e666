Namespace DataEditorFields
    ''' <summary>
    ''' Rules for formatting schema values for presentation.
    ''' </summary>
    Friend Class PresentationRules

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The default returns the value unchanged; override this to format by schema element.
        ''' </summary>
        Public Overridable Function FormatSchemaValue(ByVal schemaElement As SchemaModel.SchemaElement, ByVal value As String) As String
            Return value
        End Function
    End Class
End Namespace
