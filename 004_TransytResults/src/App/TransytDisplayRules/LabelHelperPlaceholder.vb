Namespace App.TransytDisplayRules
    ''' <summary>
    ''' Declares no members, so it carries no state or behaviour.
    ''' </summary>
    Friend Class LabelHelperPlaceholder
    End Class
End Namespace
