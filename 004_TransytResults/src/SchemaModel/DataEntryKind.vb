' Values run from 0 in order, so dataSimple is the default and inserting a member shifts every
' later value.
Namespace SchemaModel

    Public Enum DataEntryKind
        dataSimple
        paramIni
        all
        None
        dataSimpleCheckedAgainstMatchingTemplate
        parameterIniCheckedAgainstMatchingTemplate
        Unknown
        Text
        Combo
        CheckBox
        Hyperlink
        Colour
        RadioButton
        Node
    End Enum

End Namespace
