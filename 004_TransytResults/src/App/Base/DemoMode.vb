' Supports the demo edition with three things: a key-state query, a tab-order helper that wraps
' around among sibling controls, and a translated message shown when a feature is blocked.
Imports Localisation

Namespace App.Base
Friend Class DemoMode

    Declare Ansi Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short

    Shared Function IsKeyDown(ByVal intKeyCode As Integer) As Boolean

        Dim response As Short = GetAsyncKeyState(intKeyCode)

        ' GetAsyncKeyState sets the high bit, giving a negative value, while the key is down. A
        ' result of 1 only means the key was pressed since the last query, so that case and 0 both
        ' count as not down.
        Return response <> 0 And response <> 1

    End Function

    ''' <summary>
    ''' Among enabled siblings, picks the one with the lowest TabIndex above the current control's.
    ''' If none exists, it wraps to the enabled non-Label sibling with the lowest TabIndex, or
    ''' returns the current control. Example: with indexes 0 to 3 and the current control at 3,
    ''' index 0 comes back. Parent must not be Nothing.
    ''' </summary>
    Shared Function FindNextControl(ByVal currentControl As Windows.Forms.Control) As Windows.Forms.Control
        Dim nextControl As Windows.Forms.Control = Nothing

        Dim temp As Windows.Forms.Control = currentControl

        For Each ctl As Windows.Forms.Control In currentControl.Parent.Controls
            If ctl.TabIndex > currentControl.TabIndex And ctl.Enabled = True Then
                If nextControl Is Nothing Then
                    nextControl = ctl
                End If
                If ctl.TabIndex < nextControl.TabIndex And ctl.Enabled = True Then
                    nextControl = ctl
                End If
            End If
            If ctl.TabIndex < temp.TabIndex And ctl.Enabled = True Then
                If TypeOf (ctl) Is Label = False Then
                    temp = ctl
                End If
            End If
        Next

        If nextControl Is Nothing Then
            Return temp
        End If

        Return nextControl

    End Function

#Region " Strings "

    Shared Sub ShowDemoMessage()

        MsgBox(String.Format(GetDemoMessage()), MsgBoxStyle.Exclamation, My.Application.Info.Title)

    End Sub

    Shared Function GetDemoMessage() As String

        Return String.Format(Translator.Translate("The feature you have selected is not available in the demo version of {0}.{1}{1}For pricing and ordering details, please visit www.bribebex.co.uk."), My.Application.Info.Title, vbNewLine)

    End Function

#End Region

End Class
End Namespace
