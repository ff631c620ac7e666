' A model object tied to a time segment held in an integer field.
Namespace Core

    Public Interface ITimeSegmentItem
        Inherits IModelObject

#Region "Attributes"
        ReadOnly Property AttTimesegment() As DataTypes.ReportedIntField

#End Region 'Attributes

    End Interface

End Namespace
