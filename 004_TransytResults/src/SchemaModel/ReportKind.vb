Namespace SchemaModel

    ''' <summary>
    ''' Values run implicitly from 0 to 12, and inserting a member shifts every later value.
    ''' </summary>
    Public Enum ReportKind
        Declaration
        Model
        Controller
        General
        FileCreation
        Validation
        Warning
        DataSimpleParamIniValidation
        Results
        Combo
        Subject
        testing
        unknown
    End Enum

End Namespace
