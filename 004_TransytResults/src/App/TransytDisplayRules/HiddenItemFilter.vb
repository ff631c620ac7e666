' Hides normal, bus, tram and pedestrian flow sets from reports based on item type alone. Every
' other section is returned unchanged, and none of the other arguments affect the result.
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataFileNS
Imports Core
Imports DataEditorFields
Imports TransytResults


Namespace App.TransytDisplayRules
    Class HiddenItemFilter

        Shared Function HideFilteredItems(ByVal dataFile As DataFile, ByVal assignmentMatrix As AssignmentMatrix, ByVal item As IModelObject, ByVal section As ReportSection) As ReportSection

            If TypeOf item Is NormalFlowSet Then section.VisibleInReport = False

            If TypeOf item Is BusFlows Then section.VisibleInReport = False

            If TypeOf item Is TramFlows Then section.VisibleInReport = False

            If TypeOf item Is PedestrianFlows Then section.VisibleInReport = False

            Return section
        End Function

    End Class
End Namespace
