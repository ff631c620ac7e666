Namespace TransytImport
    ''' <summary>
    ''' Upgrade rules for TRANSYT 13 table files (.t13): the TRANSYT 14 rules under their own name.
    ''' </summary>
    Friend Class Transyt13FileFormat
        Inherits ImportOptions

        Public Overrides Function GetName() As String
            Return "TRANSYT 13"
        End Function

    End Class
End Namespace
