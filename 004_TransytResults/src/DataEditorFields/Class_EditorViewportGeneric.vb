' Builds a FieldDisplayState that tells the data editor how to show one schema field: its label,
' tooltip, value text, override text, and its visibility and editability flags. BuildField applies
' only the schema-level rules. BuildFieldFromItem applies those same rules first and then
' row-level rules, which come from demand set and analysis set locks and from checks on non-finite
' numbers. Each stage ends in an overridable hook (PostProcessField, PostProcessFieldValue) that a
' subclass can use to adjust the result; the base versions return the state unchanged.
' FieldDisplayState holds the flags, and its helper methods set several of them together.
Imports Core
Imports DataTypes
Imports DefaultBehaviour
Imports Framework
Imports Framework.FrameworkData
Imports SchemaModel

Namespace DataEditorFields
    Public Class SchemaFieldBuilder

        Protected Friend Sub New()
        End Sub

        Public Sub Dispose()
        End Sub

        ''' <summary>
        ''' Schema-only path: with no row data, set locks and the NaN/infinity display overrides are
        ''' never applied.
        ''' </summary>
        Public Function BuildField(ByVal dataFile As DataFileNS.DataFile, ByVal schema As SchemaElement) As FieldDisplayState
            Dim fieldInfo As FieldDisplayState = New FieldDisplayState
            fieldInfo = FieldInfoInternal3(dataFile, schema, fieldInfo)
            Return fieldInfo
        End Function

        ''' <summary>
        ''' rowData must not be Nothing here, because its Schema is read before FieldInfoInternal4
        ''' reaches its own Nothing check.
        ''' </summary>
        Public Function BuildFieldFromItem(ByVal dataFile As DataFileNS.DataFile, ByVal rowData As IXmlTextSerializable) As FieldDisplayState
            Dim fieldInfo As FieldDisplayState = New FieldDisplayState
            Dim schema As SchemaElement = rowData.Schema
            fieldInfo = FieldInfoInternal3(dataFile, schema, fieldInfo)
            fieldInfo = FieldInfoInternal4(dataFile, schema, rowData, fieldInfo)
            Return fieldInfo
        End Function

        ''' <summary>
        ''' Later steps can undo earlier ones: an Advanced field first gets IsEditable True from the
        ''' readonly test, then HideAndWarn sets it False again.
        ''' </summary>
        Private Function FieldInfoInternal3(ByVal dataFile As DataFileNS.DataFile, ByVal schema As SchemaElement, ByVal fieldInfo As FieldDisplayState) As FieldDisplayState
            fieldInfo.DisplayName = schema.DisplayName()
            ' IsVisible is only ever cleared here, so a visible schema keeps the default True from
            ' FieldDisplayState.
            If schema.VisibleInDataEditor() = False Then
                fieldInfo.IsVisible = False
            End If
            'readonly supercedes all other permissions
            If schema.Readonly Or schema.IntermediateResult Then
                fieldInfo.IsEditable = False
            Else 'if not readonly - default is to allow edit
                fieldInfo.IsEditable = True
            End If
            fieldInfo.IsResult = schema.Result()
            fieldInfo.IsIntermediate = schema.IntermediateResult()
            fieldInfo.ResultsUpToDate = dataFile.ResultsUptoDate()

            ' In non-advanced mode an Advanced field is both hidden and locked, whatever the
            ' readonly result above.
            If schema.Advanced AndAlso Not dataFile.Data.Mode.AdvancedMode.Value Then
                fieldInfo.HideAndWarn()
            End If

            ' The value text comes from the units converter that the schema yields for this data
            ' file; a Nothing result becomes an empty string, so Value is always a string after
            ' this method.
            Dim converter As UnitsBase = schema(dataFile)
            fieldInfo.Value = converter.GetUnitsText(schema)
            If fieldInfo.Value Is Nothing Then
                fieldInfo.Value = ""
            End If

            fieldInfo.Tooltip = schema.Tooltip()

            Return PostProcessField(dataFile, schema, fieldInfo)
        End Function

        ''' <summary>
        ''' Row-level rules only ever take editability away through MakeReadOnly; they never restore
        ''' it, so a field that the schema rules made read only stays read only.
        ''' </summary>
        Private Function FieldInfoInternal4(ByVal dataFile As DataFileNS.DataFile, ByVal schema As SchemaElement, ByVal rowData As IXmlTextSerializable, ByVal fieldInfo As FieldDisplayState) As FieldDisplayState
            If rowData Is Nothing Then
                Return fieldInfo
            End If

            Dim demandSetComposite As Boolean = False
            Dim demandSetLocked As Boolean = False
            Dim analysisSetLocked As Boolean = False
            ' Composite and locked stay False when the current sets are detached from the root, so
            ' only the ancestor checks below can lock the row.
            Dim currentDS As IFrameworkDemandSet = dataFile.DemandSetManager.CurrentDataSet
            ' Composite and locked stay False unless IsDetachedFromRoot returns False for the current set.
            If Not Utilities.DataModelUtilities.UtilDataModel.IsDetachedFromRoot(dataFile, currentDS) Then
                demandSetComposite = currentDS.Composite.Value
                demandSetLocked = currentDS.Locked.Value
            End If
            Dim currentAS As IFrameworkAnalysisSet = dataFile.AnalysisSetManager.CurrentDataSet
            If Not Utilities.DataModelUtilities.UtilDataModel.IsDetachedFromRoot(dataFile, currentAS) Then
                analysisSetLocked = currentAS.Locked.Value
            End If

            If demandSetComposite AndAlso rowData.Schema.InDemandSet Then
                fieldInfo.MakeReadOnly()
            End If

            ' A demand set that contains the row decides by its own lock, except for its "Locked"
            ' field, which stays editable so the lock can be released. Only when the row has no
            ' demand set ancestor does the current set's lock apply to demand-set fields. The
            ' analysis set check below follows the same pattern.
            Dim ds As IFrameworkDemandSet = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of IFrameworkDemandSet)(rowData.Parent)
            If Not ds Is Nothing Then
                If ds.Locked.Value AndAlso rowData.Schema.Name() <> "Locked" Then
                    fieldInfo.MakeReadOnly()
                End If
            ElseIf demandSetLocked AndAlso rowData.Schema.InDemandSet Then
                fieldInfo.MakeReadOnly()
            End If

            Dim aset As IFrameworkAnalysisSet = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of IFrameworkAnalysisSet)(rowData.Parent)
            If Not aset Is Nothing Then
                If aset.Locked.Value AndAlso rowData.Schema.Name() <> "Locked" Then
                    fieldInfo.MakeReadOnly()
                End If
            ElseIf analysisSetLocked AndAlso rowData.Schema.InAnalysisSet Then
                fieldInfo.MakeReadOnly()
            End If

            ' For a DecimalNumber the row is cast to DoubleField. NaN is shown as "0" and either
            ' infinity as "9999999999"; with a debugger attached, the raw value and this note are
            ' shown instead. GetDisplayText uses OverrideText only when the field is not editable
            ' input.
            If schema.GetInternalType = ReportKind.DecimalNumber Then
                Dim demConsRow As DoubleField = CType(rowData, DoubleField)
                If Double.IsNaN(demConsRow.Value) Then
                    If Debugger.IsAttached Then
                        fieldInfo.OverrideText = String.Format("{0} (user will see 0)", demConsRow.Value.ToString)
                    Else
                        fieldInfo.OverrideText = "0"
                    End If
                End If
                If Double.IsInfinity(demConsRow.Value) Then
                    If Debugger.IsAttached Then
                        fieldInfo.OverrideText = String.Format("{0} (user will see 9999999999)", demConsRow.Value.ToString)
                    Else
                        fieldInfo.OverrideText = "9999999999"
                    End If
                End If
            End If

            Return PostProcessFieldValue(dataFile, rowData, fieldInfo)
        End Function

        Protected Overridable Function PostProcessField(ByVal dataFile As DataFileNS.DataFile, ByVal schema As SchemaElement, ByVal fieldInfo As FieldDisplayState) As FieldDisplayState
            Return fieldInfo
        End Function

        Protected Overridable Function PostProcessFieldValue(ByVal dataFile As DataFileNS.DataFile, ByVal rowData As IXmlTextSerializable, ByVal fieldInfo As FieldDisplayState) As FieldDisplayState
            Return fieldInfo
        End Function

        Public Overridable Function GetEnumerationList(ByVal dataFile As DataFileNS.DataFile, ByVal rowData As IXmlTextSerializable) As Enumeration
            Return rowData.Schema.EnumerationList
        End Function

        Public Enum VisibilityMode
            None = 0
        End Enum

    End Class

    ''' <summary>
    ''' Mutable display description for one field, filled in by SchemaFieldBuilder and read by the
    ''' editor; every field except ResultsUpToDate and DisplayColor starts from an explicit default.
    ''' </summary>
    Public Class FieldDisplayState
        Public DisplayName As String = ""
        Public Tooltip As String = ""
        Public Value As String
        Public OverrideText As String = "" 'The value to be displayed instead
        Public HasOverride As Boolean = False
        Public WarningText As String = ""
        Public IsVisible As Boolean = True
        Public IsEditable As Boolean = True
        Public ShowValue As Boolean = True
        Public IsForcedReadOnly As Boolean = False
        Public IsResult As Boolean = False
        ''' <summary>
        ''' Has no initializer, so it stays False until FieldInfoInternal3 copies the data file's
        ''' flag.
        ''' </summary>
        Public ResultsUpToDate As Boolean 'TRUE if results are up to date
        Public IsIntermediate As Boolean = False 'TRUE if is an uncalculated intermediate result
        Public IsHighlighted As Boolean = False
        Public DisplayColor As Color

        Public Sub New()
        End Sub

        Public Sub MakeReadOnly()
            IsEditable = False
        End Sub

        ''' <summary>
        ''' Clears IsResult as well, so an intermediate value is never treated as a final result in
        ''' GetDisplayText.
        ''' </summary>
        Public Sub MarkIntermediate()
            IsIntermediate = True
            IsResult = False
            IsEditable = False
        End Sub

        ''' <summary>
        ''' OverrideText is set to a single space rather than left empty, so GetDisplayText shows a
        ''' blank instead of falling back to the real text.
        ''' </summary>
        Public Sub MarkNotAvailable()
            IsEditable = False
            OverrideText = " "
            WarningText = Localisation.Translator.Translate("")
            HasOverride = True
        End Sub

        ''' <summary>
        ''' Same as MarkNotAvailable, but also hides the field and suppresses its value.
        ''' </summary>
        Public Sub HideAndWarn()
            IsEditable = False
            IsVisible = False
            OverrideText = " "
            WarningText = Localisation.Translator.Translate("")
            HasOverride = True
            ShowValue = False
        End Sub

        ''' <summary>
        ''' Input text passes through when the field is editable and is not a result. Otherwise
        ''' OverrideText is used unless it is empty. Example: with IsEditable False and OverrideText
        ''' "0", the input "NaN" gives "0"; with IsEditable True and IsResult False, it gives "NaN".
        ''' </summary>
        Public Function GetDisplayText(ByVal text As String) As String
            If IsEditable And Not IsResult Then
                Return text
            ElseIf OverrideText = "" Then
                Return text
            End If
            Return OverrideText
        End Function

        ''' <summary>
        ''' Unlike MakeReadOnly, this also records that read-only was forced, through
        ''' IsForcedReadOnly.
        ''' </summary>
        Public Sub MakeForcedReadOnly()
            IsEditable = False
            IsForcedReadOnly = True
        End Sub
    End Class

End Namespace
