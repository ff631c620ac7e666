' Holds application-wide shared state: the link arrow style, comparer instances, a typed view of
' the framework settings and the report layout manager. The report layout manager stays Nothing
' until InitializeLayoutAndNetcon builds it together with the netcon text layouts.
Namespace App.Startup
Friend Class AppState

    Private Shared _reportConfiguratorLayoutManager As TRANSYT_GUI.Forms.ReportLayouts

    Public Shared LinkArrowStyle As Framework.Utilities.App_Options.EnumLinkConnectorArrowType = Framework.Utilities.App_Options.EnumLinkConnectorArrowType.Movements
    Public Shared ArrowHelper As New TransytSorting.LinkSortComparer
    Public Shared ConnectorHelper As New TransytSorting.ControllerStreamComparer
    Public Shared LayoutHelper As New TransytSorting.NodeIndexComparer

    Public Shared ReadOnly Property settings As TRANSYT_GUI.Utilities.App_Options_TRANSYT_GUI
        Get
            ' DirectCast throws if SettingsFramework holds another type, so this works only after
            ' startup assigns the TRANSYT settings object.
            Return DirectCast(App.Common.AppHost.SettingsFramework, TRANSYT_GUI.Utilities.App_Options_TRANSYT_GUI)
        End Get
    End Property

    Public Shared ReadOnly Property ReportConfiguratorLayoutManager As TRANSYT_GUI.Forms.ReportLayouts
        Get
            Return _reportConfiguratorLayoutManager
        End Get
    End Property

    Public Shared Sub InitializeLayoutAndNetcon()

        _reportConfiguratorLayoutManager = New TRANSYT_GUI.Forms.ReportLayouts(settings)
        FlowOverlay.NetconTextsRegistry.NetconTextsManager = New FlowOverlay.NetconTextLayouts(settings)

    End Sub

End Class
End Namespace
