' Flags that decide how IntergreenCalculator writes computed intergreens into a controller's
' intergreen matrix.
Namespace IntergreenCalculation

    Friend Class IntergreenOptions

        Public Property ClearAllExisting As Boolean
        Public Property FindNewConflictsAndValues As Boolean
        Public Property IncreaseIntergreensOnly As Boolean
        Public Property UpdateExistingValues As Boolean
        Public Property UpdateOnlyRelevant As Boolean

    End Class

End Namespace
