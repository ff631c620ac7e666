' Holds two shell helpers. One opens Windows Explorer at a data file's location; the other maps an
' editor info-icon state to the bitmap drawn for it. Errors in the folder command either throw or
' show a message box, depending on the quiet flag.
Imports App.Common
Imports Framework.DataFileNS
Imports ItemEditors
Imports Localisation
Imports FrameworkGui

Namespace App.Base
Friend Class ShellHelper

    ''' <summary>
    ''' With bQuiet set, a missing file or missing file name raises an exception carrying the
    ''' translated text. Otherwise the user sees the text in a modal message box and nothing opens.
    ''' </summary>
    Shared Sub OpenContainingFolder(ByVal dataFile As DataFile, ByVal bQuiet As Boolean)

        Dim filename As String

        If dataFile Is Nothing Then

            Dim errorText As String = Translator.Translate("No current file")

            If bQuiet = True Then
                Throw New Exception(errorText)
            End If

            MsgBox(errorText, MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation)
            Exit Sub

        ElseIf dataFile.FileName.Present = False Then

            Dim errorText As String = Translator.Translate("No File name on current file")

            If bQuiet = True Then
                Throw New Exception(errorText)
            End If

            MsgBox(errorText, MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation)
            Exit Sub

        ElseIf System.IO.File.Exists(dataFile.FileName.FileName) Then 'If the file exists, open the folder and highlight the file.
            filename = dataFile.FileName.FileName
            ' Explorer's /select switch opens the containing folder with the file highlighted.
            Call System.Diagnostics.Process.Start("explorer.exe", "/select," & filename)
        Else ' If the file doesn't exist, just open the folder.
            ' When the file is not on disk, only its recorded folder is opened.
            filename = dataFile.FileName.Path
            Call System.Diagnostics.Process.Start("explorer.exe", filename)
        End If

    End Sub

    ''' <summary>
    ''' Each state maps to a large or small bitmap chosen by bIsSmall. Callers must accept Nothing
    ''' for NoIcon and, outside debug mode, for locked independent demand. Any state not listed
    ''' raises an exception.
    ''' </summary>
    Shared Function GetIconForKind(ByVal analysisSetStatus As DataItemEditor.InfoIconState, ByVal bIsSmall As Boolean) As System.Drawing.Bitmap

        Select Case analysisSetStatus

            Case DataItemEditor.InfoIconState.AnalysisInherited

                If bIsSmall Then
                    Return FrameworkGui.Resources.analysis_set_grey_small
                Else
                    Return FrameworkGui.Resources.analysis_set_grey
                End If

            Case DataItemEditor.InfoIconState.AnalysisUniform

                If bIsSmall Then
                    Return FrameworkGui.Resources.analysis_set_very_grey_small
                Else
                    Return FrameworkGui.Resources.analysis_set_very_grey
                End If

            Case DataItemEditor.InfoIconState.AnalysisIndependent

                If bIsSmall Then
                    Return FrameworkGui.Resources.pic_Analysis_Sets_small
                Else
                    Return FrameworkGui.Resources.pic_Analysis_Sets
                End If

            ' Locked independent analysis sets share the independent icons, so the two states look
            ' the same.
            Case DataItemEditor.InfoIconState.AnalysisLockedIndependent

                If bIsSmall Then
                    Return FrameworkGui.Resources.pic_Analysis_Sets_small
                Else
                    Return FrameworkGui.Resources.pic_Analysis_Sets
                End If

            Case DataItemEditor.InfoIconState.DemandInherited

                If bIsSmall Then
                    Return FrameworkGui.Resources.demand_set_small_grey
                Else
                    Return FrameworkGui.Resources.demand_set_grey
                End If

            Case DataItemEditor.InfoIconState.DemandUniform

                If bIsSmall Then
                    Return FrameworkGui.Resources.demand_set_small_very_grey
                Else
                    Return FrameworkGui.Resources.demand_set_very_grey
                End If

            Case DataItemEditor.InfoIconState.DemandIndependent

                If bIsSmall Then
                    Return FrameworkGui.Resources.demand_set_small_green
                Else
                    Return FrameworkGui.Resources.pic_Demand_Sets
                End If

            Case DataItemEditor.InfoIconState.DemandLockedIndependent

                ' Ignores bIsSmall: the same locked bitmap is returned for both sizes, and only in
                ' debug mode.
                If AppState.DebugMode Then
                    Return FrameworkGui.Resources.demand_set_locked
                Else
                    Return Nothing
                End If

            Case DataItemEditor.InfoIconState.TimeSegmentAvailable

                ' One clock bitmap serves both sizes.
                Return FrameworkGui.Resources.pic_clock

            Case DataItemEditor.InfoIconState.NoIcon
                Return Nothing

            Case Else
                Throw New Exception("Unknown Type")

        End Select

    End Function

End Class
End Namespace
