Namespace App.PedestrianValidation
''' <summary>
''' Adds no checks.
''' </summary>
Friend Class NullValidator

    ''' <summary>
    ''' Called with the other validators by the data file validation run; as the class says, it
    ''' adds no issues.
    ''' </summary>
    Public Shared Sub Validate(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt)
    End Sub
End Class
End Namespace
