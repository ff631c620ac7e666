Imports Framework.GenericClasses
Imports Framework.GenericClasses.Geometry

Namespace Rendering
Public Class FlowLabelFactory
    ''' <summary>
    ''' The callback gets the formatted text and may return new text. Its units argument is ByRef,
    ''' so it can also turn the units suffix on or off.
    ''' </summary>
    Public Delegate Function DisplayValueCallback(dataLeaf As Core.IXmlTextSerializable, displayValue As String, ByRef units As Boolean) As String
    Public Class DisplayResult
        Public ReadOnly DisplayName As String
        Public ReadOnly DisplayValue As String
        Public ReadOnly Colour As App.Utilities.Colour
        Public ReadOnly NumericalValue As Double

        Public Sub New(displayNameIn As String, displayValueIn As String, colourIn As App.Utilities.Colour, numericalValueIn As Double)
            DisplayName = displayNameIn
            DisplayValue = displayValueIn
            Colour = colourIn
            NumericalValue = numericalValueIn
            ' Results built without a colour, such as the "N/A" ones, are drawn in black.
            If Colour Is Nothing Then
                Colour = New App.Utilities.Colour(System.Drawing.Color.Black)
            End If
        End Sub
    End Class

    Public Shared Function GetDisplayValueForPath(sourceFile As Framework.DataFileNS.DataFile, node As Core.IModelObject, variable As String) As String
        ' An empty variable or a missing node returns "N/A" before any path lookup.
        If variable = "" Or node Is Nothing Then
            Return "N/A"
        Else
            Dim nodePath As String = Utilities.DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(node)
            ' A relative variable is appended to the node's path: node path A/B and variable Q
            ' give A/B/Q.
            If Not variable.StartsWith("*/") Then
                variable = nodePath & "/" & variable
            End If
            Dim dataLeaf As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(sourceFile.Data, variable)
            If dataLeaf Is Nothing Then
                Return "N/A"
            Else
                Return Utilities.DataModelUtilities.UtilDataModelDisplay.GetFieldPresentationStyle(sourceFile, dataLeaf, True)
            End If
        End If
    End Function

    Public Shared Function GetDisplayResult(structureNode As Core.IModelObject, variable As String, includeDisplayNames As Boolean, applicationObjectId As Integer, sourceFile As Framework.DataFileNS.DataFile, displayTransforms As DisplayValueCallback) As DisplayResult
        Dim lookup As String = structureNode.Schema.Lookup
        If Not variable.StartsWith("*/") Then
            variable = lookup & "/" & variable
        End If
        If variable.Contains(lookup) = False Then
            Return New DisplayResult("N/A", "N/A", Nothing, 0)
        Else
            ' Removes every "lookup/" occurrence, leaving a path relative to structureNode: with
            ' lookup L, variable Q becomes L/Q and then Q.
            Dim variablePath As String = variable.Replace(lookup & "/", "")
            ' When ToTimeSegmentPath returns a value that is not Nothing, it replaces the variable path.
            Dim transformOp As String = sourceFile.TimeSegmentManager.ToTimeSegmentPath(variablePath, applicationObjectId)
            If transformOp IsNot Nothing Then
                variablePath = transformOp
            End If
            If variablePath = "" Then
                Return New DisplayResult("N/A", "N/A", Nothing, 0)
            Else
                Dim dataLeaf As Core.IDataItem = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectKey(structureNode, variablePath)
                If dataLeaf Is Nothing Then
                    Return New DisplayResult("N/A", "N/A", Nothing, 0)
                Else
                    ' includeDisplayNames is passed as the units flag, so it decides whether the
                    ' unit text is appended.
                    Return BuildDisplayResult(dataLeaf, includeDisplayNames, sourceFile, displayTransforms)
                End If
            End If
        End If
    End Function

    Public Shared Function BuildDisplayResult(dataLeaf As Core.IDataItem, units As Boolean, sourceFile As Framework.DataFileNS.DataFile, displayTransforms As DisplayValueCallback) As DisplayResult
        Dim leafItem = dataLeaf.Schema(sourceFile)
        Dim leafEditor As ItemEditors.DataItemEditor = ItemEditors.DataItemEditorFactory.Create(sourceFile, dataLeaf)
        Dim leafState As DataEditorFields.FieldDisplayState = leafEditor.State
        Dim displayValue As String = leafState.GetDisplayText(leafEditor.DisplayValue)
        Dim numericValue As Double = 0
        ' The number is parsed from the text before any callback runs; text that cannot be parsed
        ' leaves 0.
        Double.TryParse(displayValue, numericValue)
        If (displayTransforms IsNot Nothing) Then
            displayValue = displayTransforms(dataLeaf, displayValue, units)
        End If
        ' Reads the units flag after the callback, which may have changed it; the unit text comes
        ' from the display state's Value.
        If units Then
            displayValue = String.Format("{0} {1}", displayValue, leafState.Value)
        End If
        Dim foregroundColour As App.Utilities.Colour = sourceFile.Data.Netcon.Settings.ForegroundColour.Value
        If leafState.IsHighlighted Then
            foregroundColour = New App.Utilities.Colour(leafState.DisplayColor)
        End If
        Dim varDisplayName As String = Utilities.DataModelUtilities.UtilDataModelDisplay.GetFieldPresentationStyle(sourceFile, dataLeaf, True)
        ' A hidden field still returns its name, colour and number, but with empty text.
        If leafState.IsVisible = False Then
            Return New DisplayResult(varDisplayName, "", foregroundColour, numericValue)
        Else
            Return New DisplayResult(varDisplayName, displayValue, foregroundColour, numericValue)
        End If
    End Function
End Class
End Namespace
