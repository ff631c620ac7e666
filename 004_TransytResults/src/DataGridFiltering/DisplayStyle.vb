' Four line display styles from Solid (0) to Hidden (3), so an unassigned value is Solid.
Imports Framework.DataModel.Types

Namespace DataGridFiltering

    Public Enum DisplayStyle
        Solid
        Dashed
        Dotted
        Hidden
    End Enum

End Namespace
