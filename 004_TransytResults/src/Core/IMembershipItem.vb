' A model object that records whether it currently belongs to a collection.
Namespace Core

    Friend Interface IMembershipItem
        Inherits IModelObject

#Region "Properties"
        Property IsInCollection() As Boolean

#End Region

    End Interface

End Namespace
