Namespace App.Labels

    Friend Class CodeLabelBase
        Inherits Global.Utilities.DataModelTraversal

    End Class

    Friend Class LabelFormatter
        Inherits Global.Utilities.XPathResolver

        Protected Overrides Function BuildNodeXPath(ByVal modelObject As Core.IModelObject, ByVal fullPath As Boolean) As String
            Dim result As String
            ' True gives the full path of the object, keys included, as the generic resolver
            ' builds it; False gives only its element path.
            If fullPath Then
                result = MyBase.BuildNodeXPath(modelObject, True)
            Else
                result = TransytResults.PathResolver.GetElementPath(modelObject)
            End If
            Return result
        End Function

    End Class

End Namespace
