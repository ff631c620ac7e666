Namespace SchemaModel

    ''' <summary>
    ''' Values run implicitly from 0, and inserting a member shifts every later value.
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
        Text
        IntegerNumber
        DecimalNumber
        TrueFalse
        DateValue
        Time
        TimeRelative
        NullableInteger
        Hyperlink
        Csv
        Colour
    End Enum

End Namespace
