' Builds the editing control for one data item. It picks a control class from the kind of data
' entry the item's schema declares. It then names the control after the schema item and attaches
' the item's editor as its validator. Callers that are rebuilding a set of fields can pass the
' controls they already hold. Each helper takes the first control of the wanted class out of that
' list and reuses it, and makes a new one only when none is left, so the list shrinks as controls
' are handed back.
Imports Framework.DataFileNS
Imports ItemEditors
Imports SchemaModel

Namespace FrameworkGui.Controls.XmlFields
Friend Class ControlFactory
    ''' <summary>
    ''' Creates XMLControls based on the DataItemSchema
    ''' </summary>
    Public Shared Function CreateControl(ByVal dataFile As DataFile, ByVal v As DataItemEditor) As XMLControl

        ' Passes an empty pool, so every call through this overload builds a new control.
        Return CreateControl(dataFile, v, New List(Of XMLControl))

    End Function

    ''' <summary>
    ''' Returns Nothing for the None and Colour kinds and throws for any kind not listed, so callers
    ''' must handle both outcomes.
    ''' </summary>
    Public Shared Function CreateControl(ByVal dataFile As DataFile, ByVal v As DataItemEditor, ByVal existingControls As List(Of XMLControl)) As XMLControl

        Select Case v.DataItem.Schema.GetDataEntryKind()

            Case DataEntryKind.Text
                CreateControl = getTextBox(existingControls)

            Case DataEntryKind.Combo
                CreateControl = getDropDown(existingControls)

            Case DataEntryKind.Checkbox
                CreateControl = getCheckbox(existingControls)

            Case DataEntryKind.Hyperlink
                CreateControl = getHyperlink(existingControls)

            Case DataEntryKind.RadioButton
                CreateControl = getRadioButton(existingControls)

            Case DataEntryKind.None, DataEntryKind.Colour
                ' The data editor has no colour field, so a colour item gets no control.
                Return Nothing

            Case Else
                Throw New Exception("Unknown Control Type")

        End Select

        ' Reached only from the five control cases; a reused control is rebound here to the new
        ' item's name and editor.
        CreateControl.Name = v.DataItem.Schema.Name
        CreateControl.Validator = v

    End Function

    Private Shared Function getTextBox(ByVal existingControls As List(Of XMLControl)) As XMLControl

        For Each xc As XMLControl In existingControls
            If TypeOf xc Is XMLTextbox Then
                ' Removing and then returning at once ends the loop before the changed list is
                ' enumerated again, and keeps the same control from being handed out twice.
                existingControls.Remove(xc)
                Return xc
            End If
        Next

        Return New XMLTextbox

    End Function

    Private Shared Function getDropDown(ByVal existingControls As List(Of XMLControl)) As XMLControl

        For Each xc As XMLControl In existingControls
            If TypeOf xc Is XMLDropdown Then
                existingControls.Remove(xc)
                Return xc
            End If
        Next

        Return New XMLDropdown

    End Function

    Private Shared Function getCheckbox(ByVal existingControls As List(Of XMLControl)) As XMLControl
        For Each xc As XMLControl In existingControls
            If TypeOf xc Is XmlCheckboxField Then
                existingControls.Remove(xc)
                Return xc
            End If
        Next
        Return New XmlCheckboxField

    End Function

    Private Shared Function getHyperlink(ByVal existingControls As List(Of XMLControl)) As XMLControl

        For Each xc As XMLControl In existingControls
            If TypeOf xc Is XMLHyperlink Then
                existingControls.Remove(xc)
                Return xc
            End If
        Next

        Return New XMLHyperlink

    End Function

    Private Shared Function getRadioButton(ByVal existingControls As List(Of XMLControl)) As XMLControl

        For Each xc As XMLControl In existingControls
            ' The radio-button kind is served by XMLCheckbox, not XmlCheckboxField; both the pool
            ' lookup and the new control use that class.
            If TypeOf xc Is XMLCheckbox Then
                existingControls.Remove(xc)
                Return xc
            End If
        Next

        Return New XMLCheckbox

    End Function

End Class
End Namespace
