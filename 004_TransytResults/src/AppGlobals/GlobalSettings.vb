' Holds application-wide settings as Shared fields that any code can read or reassign, with
' defaults applied when the type is first used. The settings property holds no copy of its own:
' each read forwards to AppHost.SettingsFramework, so it always returns whatever object the host
' holds at that moment.
Namespace AppGlobals
Friend Class GlobalSettings

    ''' <summary>
    ''' No initializer, so this holds its type's default value until something assigns it.
    ''' </summary>
    Public Shared ModelRecord As TransytResults.DemandSetSortingSetting
    Public Shared PhaseStageNameMode As TRANSYT.Utilities.App_Options_TRANSYT.EnumPhaseStageNames
    ''' <summary>
    ''' Each of the seven colour fields gets its own Colour instance wrapping white, so changing one
    ''' field does not affect the others.
    ''' </summary>
    Public Shared DefaultColorOne As App.Utilities.Colour = New App.Utilities.Colour(Color.White)
    Public Shared DefaultColorTwo As App.Utilities.Colour = New App.Utilities.Colour(Color.White)
    Public Shared DefaultColorThree As App.Utilities.Colour = New App.Utilities.Colour(Color.White)
    Public Shared DefaultColorFour As App.Utilities.Colour = New App.Utilities.Colour(Color.White)
    Public Shared DefaultColorFive As App.Utilities.Colour = New App.Utilities.Colour(Color.White)
    Public Shared DefaultColorSix As App.Utilities.Colour = New App.Utilities.Colour(Color.White)
    Public Shared DefaultColorSeven As App.Utilities.Colour = New App.Utilities.Colour(Color.White)
    Public Shared ShowLinkArrows As Boolean = True
    Public Shared ShowNodeLabels As Boolean = True
    Public Shared LinkArrowStyle As Framework.Utilities.App_Options.EnumLinkConnectorArrowType = Framework.Utilities.App_Options.EnumLinkConnectorArrowType.Movements
    Public Shared AddSymbol As String = "+"
    Public Shared MultiplySymbol As String = "*"
    ''' <summary>
    ''' The three comparer instances are created once, when the type is initialised, and shared by
    ''' every caller.
    ''' </summary>
    Public Shared ModelDefaultsOne As TransytSorting.LinkSortComparer = New TransytSorting.LinkSortComparer()
    Public Shared ModelDefaultsTwo As TransytSorting.ControllerStreamComparer = New TransytSorting.ControllerStreamComparer()
    Public Shared ModelDefaultsThree As TransytSorting.NodeIndexComparer = New TransytSorting.NodeIndexComparer()
    Public Shared DrivingSideChoice As Animation.YesNoChoice = Animation.YesNoChoice.No

    ''' <summary>
    ''' Reads the host's object on every access, so it follows any replacement made in AppHost.
    ''' </summary>
    Public Shared ReadOnly Property settings As TRANSYT.Utilities.App_Options_TRANSYT
        Get
            Return App.Common.AppHost.SettingsFramework
        End Get
    End Property

    Public Shared Sub Initialize()
    End Sub

End Class
End Namespace
