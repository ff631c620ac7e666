' Manages the named camera views stored as nodes under a view list in a data file. It adds,
' renames and deletes them, loads them into a camera, and sets their default, report and landscape
' flags. Every lookup goes through GetView by exact name, and operations on a name that does not
' exist throw. Each change raises ViewsChangedEvent only after the data has been updated. Names
' entered by the user are passed through SanitiseId and must then be 1 to 50 characters long.
#If (TRANSYT16 Or TRANSYT17) Then
Imports Framework.DataFileNS
Imports Utilities.DataModelUtilities
#End If
Imports Framework.FrameworkData
Imports Framework.GenericClasses.Geometry
Imports BendContracts
Imports Flythrough
Imports App.Common
Imports Localisation.Translator

Namespace Framework.Netcon
    Public Class ViewsManager

        ''' <summary>
        ''' The event carries no arguments, so listeners must read AllViews or query the views again
        ''' to see what changed.
        ''' </summary>
        Public Delegate Sub ViewsChangedHandler()

        Public Event ViewsChangedEvent As ViewsChangedHandler

        ''' <summary>
        ''' This is the data file that nodes are created in and removed from; viewParentDataItem
        ''' holds the list of view nodes itself.
        ''' </summary>
        Protected _sourceDataFile As DataFile
        Protected viewParentDataItem As IViewList

        Public Sub New(dataFileIn As DataFile, viewParentDataItemIn As IViewList)
            _sourceDataFile = dataFileIn
            viewParentDataItem = viewParentDataItemIn

            'Remove erroneous lookat positions
            ' for requirement of lookat and position to be different 
            For Each view In viewParentDataItemIn.View
                ' For example, a view with a zero LookAt and Position (1,2,3) becomes LookAt
                ' (0,0,-1) and Position (10000,20000,30000).
                If view.LookAt.Value.Length() = 0 Then
                    view.LookAt.Value = New Vector3D(0, 0, -1)
                    view.Position.Value = view.Position.Value * 10000
                End If
            Next


        End Sub

        Private Function GetView(ByVal name As String) As IFrameworkView
            ' Returns the first view whose name matches exactly, or Nothing when none does; every
            ' public method that takes a name relies on this lookup.
            Return viewParentDataItem.View.Where(Function(x As IFrameworkView) x.Name.Value = name).FirstOrDefault
        End Function

        Private Function GetDefaultView() As IFrameworkView
            ' Returns the first view flagged Default, or Nothing; SetDefaultView keeps at most one
            ' flag set when it sets one.
            Return viewParentDataItem.View.Where(Function(x As IFrameworkView) x.Default.Value).FirstOrDefault
        End Function

        Public ReadOnly Property AllViews As ICollection(Of String)
            Get
                ' Returns names in list order, or an empty array when no view list was supplied.
                If viewParentDataItem IsNot Nothing Then
                    Dim res = New List(Of String)
                    For Each view In viewParentDataItem.View
                        res.Add(view.Name.Value)
                    Next
                    Return res
                Else
                    Return New String() {}
                End If
            End Get
        End Property

        Public Function IsDefaultView(ByVal name As String) As Boolean
            Dim view As IFrameworkView = GetView(name)
            If view Is Nothing Then
                ' Throws a translated error when the name does not exist, the same way as the
                ' other name-based methods.
                Throw New System.Exception(Translate("Missing NetCon View"))
            End If
            Return view.Default.Value
        End Function

        Public Function IsLandscape(ByVal name As String) As Boolean
            Dim view As IFrameworkView = GetView(name)
            If view Is Nothing Then
                Throw New System.Exception(Translate("Missing NetCon View"))
            End If
            Return view.Landscape.Value
        End Function

        Public Function GetUseInReports(ByVal name As String) As Boolean
            Dim view As IFrameworkView = GetView(name)
            If view Is Nothing Then
                Throw New System.Exception(Translate("Missing NetCon View"))
            End If
            Dim showPath As Boolean

            ' A view may have no UseInReports item at all; that case is read as False instead of
            ' throwing.
            If view.UseInReports Is Nothing Then
                showPath = False
            Else
                showPath = view.UseInReports.Value
            End If

            Return showPath
        End Function

        ''' <summary>
        ''' The duplicate check uses the name as given and the name after special characters are
        ''' removed. The length limit of 1 to 50 is checked only
        ''' after special characters are removed.
        ''' </summary>
        Public Sub AddView(ByVal viewName As String, ByVal view As ICameraHost)
            'Check name not in use
            If GetView(viewName) IsNot Nothing OrElse GetView(UtilDataModelId.SanitiseId(viewName, False)) IsNot Nothing Then
                Throw New System.Exception(Translate("Duplicate View Name"))
            End If
            ' The name is sanitised only after the duplicate check, so the length limit and the
            ' stored name both use the sanitised form.
            viewName = UtilDataModelId.SanitiseId(viewName, False)
            If viewName.Length <= 0 Or viewName.Length > 50 Then
                Throw New System.Exception(
                    String.Format(
                        Translate(
                            "Invalid View name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."),
                        viewName,
                        50))
            End If

            'Create view
            CreateView(viewName, view)
            ' The event is raised only after the node exists and its camera fields are filled in.
            RaiseEvent ViewsChangedEvent()
        End Sub

        Private Function CreateView(ByVal viewName As String, ByVal view As ICameraHost) As IFrameworkView
            'Create view
            Dim frameworkView As IFrameworkView = GetView(viewName)
            If frameworkView Is Nothing Then
                ' A new node is built from the list's own schema and added to the data file.
                Dim schema = viewParentDataItem.View.Schema
                frameworkView = CType(UtilDataModelGenericModification.CreateAndAddNode(_sourceDataFile, viewParentDataItem, schema, True, False), IFrameworkView)
            End If
            ' When a view with this name already exists, its camera fields are overwritten, not
            ' duplicated; Landscape, Default and UseInReports are left untouched.
            frameworkView.Name.Value = viewName
            frameworkView.Position.Value = view.Position
            frameworkView.LookAt.Value = view.LookAt
            frameworkView.Camera3D.Value = view.Is3D
            Return frameworkView
        End Function

        ''' <summary>
        ''' Stores the camera's view as the "Zoom Out" view, replacing the one stored before, so the
        ''' view of the whole network can be loaded again from the views list.
        ''' </summary>
        Public Sub SetZoomoutViewpoint(ByVal view As ICameraHost)
            ' The name is passed through Translate and sent straight to CreateView, so it skips
            ' sanitising and the length check, and each call overwrites the same view.
            CreateView(Translate("Zoom Out"), view)
            RaiseEvent ViewsChangedEvent()
        End Sub

        Public Sub LoadView(ByVal view As ICameraHost, ByVal viewName As String)
            'Check view exists
            Dim frameworkView As IFrameworkView = GetView(viewName)
            If frameworkView Is Nothing Then
                Throw New System.Exception("Missing NetCon View")
            End If
            'Set view
            CopyViewToCamera(frameworkView, view)
        End Sub

        ''' <summary>
        ''' Shared, so it can be called without an instance. As well as setting the camera, it sets
        ''' the shared print page orientation from the view's Landscape flag.
        ''' </summary>
        Public Shared Sub CopyViewToCamera(ByVal frameworkView As IFrameworkView, ByVal view As ICameraHost)
            view.Position = frameworkView.Position.Value
            view.LookAt = frameworkView.LookAt.Value
            view.Is3D = frameworkView.Camera3D.Value
            AppState.PrintDocument.DefaultPageSettings.Landscape = frameworkView.Landscape.Value
            'needed to set rotation for print preview
            AppState.ReadPrinterSettings()
        End Sub

        Public Sub LoadDefaultView(ByVal view As ICameraHost)
            Dim frameworkView As IFrameworkView = GetDefaultView()
            ' With no default view, the camera is left unchanged and nothing is thrown.
            If frameworkView IsNot Nothing Then
                CopyViewToCamera(frameworkView, view)
            End If
        End Sub

        Public Sub DeleteView(ByVal viewName As String)
            'Check view exists
            Dim frameworkView As IFrameworkView = GetView(viewName)
            If frameworkView Is Nothing Then
                Throw New System.Exception(Translate("Missing NetCon View"))
            End If
            'Delete
            UtilDataModelGenericModification.RemoveNode(_sourceDataFile, frameworkView, True)
            RaiseEvent ViewsChangedEvent()
        End Sub

        Public Sub RenameView(ByVal oldName As String, ByVal newName As String)
            'Check view exists
            Dim frameworkView As IFrameworkView = GetView(oldName)
            ' The new name is checked in both its raw and sanitised forms; renaming a view to its
            ' own current name finds that view and throws as a duplicate.
            Dim frameworkView2 As IFrameworkView = If(GetView(newName), GetView(UtilDataModelId.SanitiseId(newName, False)))
            If frameworkView Is Nothing Then
                Throw New System.Exception(Translate("Missing NetCon View"))
            End If
            'Check name not in use
            If frameworkView2 IsNot Nothing Then
                Throw New System.Exception(Translate(Translate("Duplicate View Name")))
            End If
            newName = UtilDataModelId.SanitiseId(newName, False)
            ' The same 1 to 50 character rule as AddView is applied to the sanitised name.
            If newName.Length <= 0 Or newName.Length > 50 Then
                Throw New System.Exception(
                    String.Format(
                        Translate(
                            "Invalid View name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."),
                        newName,
                        50))
            End If
            'Update the name
            frameworkView.Name.Value = newName
            RaiseEvent ViewsChangedEvent()
        End Sub

        Public Sub SetDefaultView(ByVal viewName As String)
            Dim frameworkView As IFrameworkView = GetView(viewName)
            If frameworkView Is Nothing Then
                Throw New System.Exception(Translate("Missing NetCon View"))
            End If
            'If currently default then toggle to no default 
            'otherwise set all other views to non default and then this one to default
            If frameworkView.Default.Value Then
                frameworkView.Default.Value = False
            Else
                ' All views are cleared before this one is set, so at most one view is left as
                ' default.
                For Each view In viewParentDataItem.View
                    view.Default.Value = False
                Next
                frameworkView.Default.Value = True
            End If
            RaiseEvent ViewsChangedEvent()
        End Sub

        Public Sub ToggleUseInReports(ByVal viewName As String)
            Dim frameworkView As IFrameworkView = GetView(viewName)
            If frameworkView Is Nothing Then
                Throw New System.Exception(Translate("Missing NetCon View"))
            End If

            ' This flips the stored flag; GetUseInReports reads the new value.
            frameworkView.UseInReports.Value = Not (frameworkView.UseInReports.Value)

            RaiseEvent ViewsChangedEvent()
        End Sub

        Public Sub ToggleLandscape(ByVal viewName As String)
            Dim frameworkView As IFrameworkView = GetView(viewName)
            If frameworkView Is Nothing Then
                Throw New System.Exception(Translate("Missing NetCon View"))
            End If

            ' Only the stored flag changes here; the printer orientation follows it the next time
            ' CopyViewToCamera loads this view.
            frameworkView.Landscape.Value = Not (frameworkView.Landscape.Value)

            RaiseEvent ViewsChangedEvent()
        End Sub


    End Class
End Namespace
