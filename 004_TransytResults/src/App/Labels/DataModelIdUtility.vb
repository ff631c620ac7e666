Namespace App.Labels

    ''' <summary>
    ''' TRANSYT IDs: signal phases are lettered (A, B, C ...), every other item is numbered.
    ''' </summary>
    Friend Class DataModelIdUtility
        Inherits Global.Utilities.IdGenerator

        Public Overrides Function GetIdScheme(ByVal node As Core.IModelObject) As IdScheme
            If TypeOf node Is TRANSYTDataModel.TRANSYTData.SignalPhase Then
                Return IdScheme.Alphabetic
            End If
            Return IdScheme.Numeric
        End Function

    End Class

End Namespace
