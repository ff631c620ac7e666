' Applies the inherited outline item rules and returns their section unchanged, adding no
' presentation rules of its own.
Namespace PresentationOverrides
    Friend Class PresentationOverride
        Inherits OutlineRulesApp.TransytOutlineRules

        Protected Overrides Function ApplyItemRules(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal modelObject As Core.IModelObject, ByVal section As DataEditorFields.ReportSection) As DataEditorFields.ReportSection

            section = MyBase.ApplyItemRules(dataFile, modelObject, section)

            Return section

        End Function

    End Class

End Namespace
