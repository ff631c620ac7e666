' Two-valued choice in which No is 0 and Yes is 1, so an unassigned YesNoChoice is No.
Imports Framework.DataModel.Types

Namespace Animation

    Public Enum YesNoChoice
        No
        Yes
    End Enum

End Namespace
