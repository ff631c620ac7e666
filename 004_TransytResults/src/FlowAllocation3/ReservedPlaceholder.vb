Namespace FlowAllocation3
    ''' <summary>
    ''' Has no members. It declares the FlowAllocation3 namespace that AssignedPath imports.
    ''' </summary>
    Friend Class ReservedPlaceholder
    End Class
End Namespace
