' Translates the visible text of a Windows Forms UI in place. TranslateFormAndComponents first
' walks a designer components container, translating any controls in it and collecting its
' ToolTips. It then recurses through the form's control tree, context menus, tool strips and list
' view columns. Every string goes through TranslateText, which trims it with the optional
' app-specific transform and then either hands it to the language manager for a non-English
' language or normalises and encodes it for English. One handledItems list is threaded through the
' whole recursion, so each control or menu item has its own text replaced at most once, while its
' children are still visited.
Imports System.ComponentModel

Namespace Localisation
Public Class Translator

    ''' <summary>
    ''' Shared by all callers for the whole process; while it is Nothing, TranslateText skips
    ''' trimming, normalising and encoding.
    ''' </summary>
    Private Shared _appSpecificTranslations As Localisation.IStringTransform

    Public Shared Property AppSpecificTranslations As Localisation.IStringTransform
        Get
            Return _appSpecificTranslations
        End Get
        Set(ByVal value As Localisation.IStringTransform)
            _appSpecificTranslations = value
        End Set
    End Property

    ''' <summary>
    ''' Public single-string entry point with the same rules as TranslateText: Nothing stays Nothing
    ''' and an empty string is returned unchanged.
    ''' </summary>
    Public Shared Function Translate(ByVal text As String) As String

        Return TranslateText(text)

    End Function

    Public Shared Sub TranslateFormAndComponents(ByVal form As System.Windows.Forms.Form, ByVal container As IContainer)


        ' Shared by the container pass and the form pass, so a control reached by both is only
        ' translated by whichever pass meets it first.
        Dim handledItems As List(Of System.Object) = New List(Of System.Object)
        Dim toolTips As List(Of System.Windows.Forms.ToolTip) = New List(Of System.Windows.Forms.ToolTip)

        ' translate the container's components and collect its tooltips
        If (Not (container Is Nothing)) Then

            ' Controls found in the container are passed Nothing for the tooltip list, so this
            ' pass translates their Text but not their tooltip text.
            TranslateComponents(container, handledItems)

            ' Only the title is translated here; the per-control tip texts are translated later in
            ' TranslateControl, which looks each control up in this list.
            For Each toolTip As System.Windows.Forms.ToolTip In container.Components.Cast(Of Object)().Where(Function(c) TypeOf c Is System.Windows.Forms.ToolTip)

                toolTip.ToolTipTitle = Translate(toolTip.ToolTipTitle)
                toolTips.Add(toolTip)

            Next

        End If


        ' With no form, only the container's components and tooltip titles are translated.
        If Not form Is Nothing Then

            'iterate through form
            TranslateControl(form, toolTips, handledItems)

        End If

    End Sub


    ''' <summary>
    ''' WebBrowser controls are skipped together with all of their children. The handledItems check
    ''' only guards this control's own text and tooltips; its context menu, child controls and strip
    ''' items are still walked, and those rely on their own handledItems checks.
    ''' </summary>
    Private Shared Sub TranslateControl(ByVal control As System.Windows.Forms.Control, ByVal toolTips As List(Of System.Windows.Forms.ToolTip), ByRef handledItems As List(Of Object))

        If (Not (TypeOf (control) Is System.Windows.Forms.WebBrowser)) Then

            If Not handledItems.Contains(control) Then

                'translate ordinary items
                control.Text = TranslateText(control.Text)


                Dim controlToolTipText As String

                If toolTips IsNot Nothing Then

                    For Each tooltip As System.Windows.Forms.ToolTip In toolTips

                        controlToolTipText = tooltip.GetToolTip(control)

                        ' An empty result means this ToolTip holds no tip for the control, so
                        ' nothing is set and no empty entry is created.
                        If controlToolTipText <> "" Then tooltip.SetToolTip(control, Translate(controlToolTipText))

                    Next

                End If

                handledItems.Add(control)

            End If


            ' iterate through any context menus
            If (Not (control.ContextMenuStrip) Is Nothing) Then

                For Each item As System.Windows.Forms.ToolStripItem In control.ContextMenuStrip.Items

                    TranslateToolStripItem(item, handledItems)

                Next

            End If

            ' Depth-first: each child's whole subtree is translated before the next sibling is
            ' visited.
            Dim cc As System.Collections.IEnumerator = control.Controls.GetEnumerator()

            While cc.MoveNext()

                ' recurse through the child controls

                Dim theChildControl As System.Windows.Forms.Control = CType(cc.Current, System.Windows.Forms.Control)

                TranslateControl(theChildControl, toolTips, handledItems)

            End While


            ' iterate over the top level menu control

            If (Not (control.ContextMenu) Is Nothing) Then

                ' Legacy ContextMenu trees hold MenuItem objects rather than ToolStripItems, so
                ' they need the separate TranslateMenuItem walk.
                For Each item As System.Windows.Forms.MenuItem In control.ContextMenu.MenuItems

                    TranslateMenuItem(item, handledItems)

                Next

            End If


            ' if it's a toolstrip, then iterate over its child items

            If (TypeOf (control) Is System.Windows.Forms.ToolStrip) Then

                ' Tool strip items are not in Controls, so the child-control recursion above never
                ' reaches them.
                For Each theItem As System.Windows.Forms.ToolStripItem In CType(control, System.Windows.Forms.ToolStrip).Items

                    TranslateToolStripItem(theItem, handledItems)

                Next

            ElseIf (TypeOf (control) Is System.Windows.Forms.MenuStrip) Then

                For Each theItem As System.Windows.Forms.ToolStripItem In CType(control, System.Windows.Forms.MenuStrip).Items

                    TranslateToolStripItem(theItem, handledItems)

                Next

            ElseIf (TypeOf (control) Is System.Windows.Forms.ListView) Then

                ' Column headers are neither controls nor recorded in handledItems, so they are
                ' translated each time this ListView is visited.
                For Each item As System.Windows.Forms.ColumnHeader In CType(control, System.Windows.Forms.ListView).Columns

                    item.Text = TranslateText(item.Text)

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Only components that are Controls are translated here; ToolTips and other non-visual
    ''' components are left to the caller.
    ''' </summary>
    Private Shared Sub TranslateComponents(ByVal container As IContainer, ByRef handledItems As List(Of System.Object))

        Dim enumerator As System.Collections.IEnumerator = container.Components.GetEnumerator()

        While enumerator.MoveNext()

            ' translate any controls held by the container

            Dim obj As System.ComponentModel.IComponent = CType(enumerator.Current, System.ComponentModel.IComponent)


            If (TypeOf (obj) Is System.Windows.Forms.Control) Then

                TranslateControl(CType(obj, System.Windows.Forms.Control), Nothing, handledItems)

            End If

        End While

    End Sub


    Private Shared Sub TranslateToolStripItem(ByVal toolStripItem As System.Windows.Forms.ToolStripItem, ByRef handledItems As List(Of System.Object))


        ' Text and ToolTipText are translated together and the item is recorded, so an item
        ' reachable from several strips is changed once.
        If Not handledItems.Contains(toolStripItem) Then

            Dim text As String = toolStripItem.Text

            Dim toolTipText As String = toolStripItem.ToolTipText


            toolStripItem.Text = TranslateText(text)

            toolStripItem.ToolTipText = TranslateText(toolTipText)

            handledItems.Add(toolStripItem)

        End If


        ' dig down into submenu items
        If (TypeOf (toolStripItem) Is System.Windows.Forms.ToolStripDropDownButton) Then

            ' Drop-down subtrees are walked even when the owning item was already handled, because
            ' each child carries its own handledItems check.
            For Each item As System.Windows.Forms.ToolStripItem In CType(toolStripItem, System.Windows.Forms.ToolStripDropDownButton).DropDownItems

                TranslateToolStripItem(item, handledItems)

            Next

        ElseIf (TypeOf (toolStripItem) Is System.Windows.Forms.ToolStripMenuItem) Then

            For Each item As System.Windows.Forms.ToolStripItem In CType(toolStripItem, System.Windows.Forms.ToolStripMenuItem).DropDownItems

                TranslateToolStripItem(item, handledItems)

            Next

        ElseIf (TypeOf (toolStripItem) Is System.Windows.Forms.ToolStripSplitButton) Then

            For Each item As System.Windows.Forms.ToolStripItem In CType(toolStripItem, System.Windows.Forms.ToolStripSplitButton).DropDownItems

                TranslateToolStripItem(item, handledItems)

            Next

        End If

    End Sub


    ''' <summary>
    ''' Recurses through nested MenuItems; an item's text changes only the first time it is seen,
    ''' but its submenu is always walked.
    ''' </summary>
    Private Shared Sub TranslateMenuItem(ByVal menuItem As System.Windows.Forms.MenuItem, ByRef handledItems As List(Of System.Object))

        If Not handledItems.Contains(menuItem) Then

            menuItem.Text = TranslateText(menuItem.Text)

            handledItems.Add(menuItem)

        End If

        ' dig down into submenu items

        For Each subItem As System.Windows.Forms.MenuItem In menuItem.MenuItems

            TranslateMenuItem(subItem, handledItems)

        Next

    End Sub

    ''' <summary>
    ''' Nothing returns Nothing and an empty string returns unchanged. Otherwise the text is trimmed
    ''' by the app transform if one is set. If a language manager exists and its language is not
    ''' English, the manager's translation of the trimmed text is returned. If not, the text is
    ''' normalised by the app transform and, only when a manager exists and reports English, also
    ''' encoded. Example: with a transform but no manager, the text comes back trimmed and
    ''' normalised but not encoded.
    ''' </summary>
    Private Shared Function TranslateText(ByVal text As String) As String

        Dim result As String

        If text Is Nothing Then
            result = Nothing
        ElseIf text.Length = 0 Then
            result = text
        Else
            If AppSpecificTranslations IsNot Nothing Then
                text = AppSpecificTranslations.Trim(text)
            End If

            ' AndAlso stops the check before CurrentLanguage is read when no manager has been set.
            If LanguageManagement.TranslationManager.LanguageManager IsNot Nothing AndAlso LanguageManagement.TranslationManager.LanguageManager.CurrentLanguage <> LanguageManagement.Stage.English Then
                result = LanguageManagement.TranslationManager.LanguageManager.Translate(text)
            Else
                If AppSpecificTranslations IsNot Nothing Then
                    text = AppSpecificTranslations.Normalize(text)
                    ' This check is repeated because the Else branch is also reached when the
                    ' manager is Nothing, and then encoding must be skipped.
                    If LanguageManagement.TranslationManager.LanguageManager IsNot Nothing AndAlso LanguageManagement.TranslationManager.LanguageManager.CurrentLanguage = LanguageManagement.Stage.English Then
                        text = AppSpecificTranslations.Encode(text)
                    End If
                End If
                result = text
            End If
        End If

        Return result

    End Function

End Class
End Namespace
