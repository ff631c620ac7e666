' Manages analysis sets, the named variants of the data in which schema elements marked
' InAnalysisSet can hold independent values. It supplies the analysis-specific parts of the shared
' flipping data-set manager: which items it covers, the matching schema attributes, and the
' current-set pointer. It also offers the user a toggle for one item's independence, which logs
' the change and refreshes the view. It can build a key string that describes all analysis sets
' and which one is current.
Imports App.Common
Imports AuditTrail
Imports Core
Imports DataEditorFields
Imports DataTypes
Imports Framework.DataFileNS.EventLogging
Imports Framework.FrameworkData
Imports Localisation
Imports SchemaModel
Imports Utilities

Namespace Framework.DataFileNS.DataSets
    Public Class AnalysisDataSetManager
        Inherits FlippingDataSetManager(Of IFrameworkAnalysisSet)

        Public Sub New(dataFileIn As DataFile)
            MyBase.New(dataFileIn)
        End Sub

        ''' <summary>
        ''' Always True here; a subclass may override it to make analysis sets read-only.
        ''' </summary>
        Public Overridable Function IsEditable() As Boolean
            Return True
        End Function

        Protected Overrides Sub ShowActiveSetDeletedMessage()
            MsgBox(Translator.Translate("You have deleted the currently active Analysis Set. The first remaining Analysis Set will be activated."), vbInformation + vbOKOnly, AppHost.ElvitroApplication.ApplicationDisplayName)
        End Sub

        Protected Overrides Function GetDataItems() As IEnumerable(Of ISimpleDataSource)

            Dim newFilteredSettingDataItem As New List(Of ISimpleDataSource)

            ' Unlike demand sets, this covers every SimpleDataItem in the data file's tree.
            For Each dataItem As IXmlTextSerializable In DataModelUtilities.UtilDataModelExploring.FindValuesOfType(Me.DataFile.Data, GetType(SimpleDataItem))
                newFilteredSettingDataItem.Add(CType(dataItem, ISimpleDataSource))
            Next
            Return newFilteredSettingDataItem

        End Function

        ''' <summary>
        ''' These three properties read each schema element's InAnalysisSet flag, locked-on flag and
        ''' group for the base logic.
        ''' </summary>
        Default Protected Overrides ReadOnly Property HasSpecialAttribute(element As SchemaElement) As Boolean
            Get
                Return element.InAnalysisSet
            End Get
        End Property

        Protected Overrides ReadOnly Property HasSpecialLockedOnAttribute(element As SchemaElement) As Boolean
            Get
                Return element.InAnalysisSetLockedOn
            End Get
        End Property

        Protected Overrides ReadOnly Property GetSpecialGroupAttribute(element As SchemaElement) As String
            Get
                Return element.InAnalysisSetGroup
            End Get
        End Property

        ''' <summary>
        ''' The data file node that holds the current analysis set.
        ''' </summary>
        Protected Overrides Function GetCurrentDataSetNode() As IntNode
            Return Me.DataFile.Data.CurrentAnalysisSet
        End Function

        ''' <summary>
        ''' Activates or deactivates the SpecialAttribute - InAnalysisSet represents this.
        ''' </summary>
        ''' <param name="iframeworkAnalysisSet"></param>
        ''' <param name="activateIn"></param>
        ''' <param name="omitEventLogging"></param>
        ''' <returns></returns>
        Public Function SelectAnalysisSet(iframeworkAnalysisSet As IFrameworkAnalysisSet, Optional activateIn As Boolean = False, Optional omitEventLogging As Boolean = False) As Boolean
            ' Always returns False, whatever ActivateDeactivate does.
            MyBase.ActivateDeactivate(iframeworkAnalysisSet, activateIn, omitEventLogging)
            Return False
        End Function

        ''' <summary>
        ''' Tests whether the SpecialAttribute - InAnalysisSet - is set in the node passed
        ''' for the current analysis set.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <returns></returns>
        Public Function IsItemInCurrentAnalysisSet(node As IHierarchyNode) As Boolean
            ' Uses the base CurrentDataSet, which is the set the data file currently marks as
            ' active.
            Return IsItemInAnalysisSet(node, CurrentDataSet)
        End Function

        Public Function IsItemInAnalysisSet(node As IHierarchyNode, analysisSet As IFrameworkAnalysisSet) As Boolean
            Return IsActive(node, analysisSet)
        End Function

        Public Overrides Function GetDataSets() As IEnumerable(Of IFrameworkAnalysisSet)
            Return Me.DataFile.Data.AnalysisSets.AnalysisSet
        End Function

        ''' <summary>
        ''' Sets the SpecialAttribute - InAnalysisSet (and uses the styling information for display)
        ''' </summary>
        ''' <param name="dataItem"></param>
        ''' <param name="valueIn"></param>
        Public Overridable Sub ToggleAnalysisSetOverride(dataItem As IXmlTextSerializable, valueIn As Object)
            Dim fieldState As FieldDisplayState = PresentationRulesProvider.FieldPresentationStyleRules.BuildFieldFromItem(Me.DataFile, dataItem)

            ' The user confirms either the revert to global values or the switch to independence.
            ' If the user cancels, nothing changes.
            If Me.DataFile.AnalysisSetManager.IsItemInCurrentAnalysisSet(dataItem) Then
                If MsgBox(Translator.Translate("Click OK if you would like the currently active Analysis Set to use the global value for this data item.  (Any independent value for the current Analysis Set will be lost)."), vbInformation + vbOKCancel, Translator.Translate("Analysis Sets")) = vbOK Then
                    ' Logging first stores the undo point before SetDefault changes the item.
                    EventLogHelper.LogEvent(Me.DataFile, String.Format("Turning off Analysis Set for '{0}'.", fieldState.DisplayName), DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(Me.DataFile, dataItem.Parent, True, False), EnumEventType.None)
                    Me.DataFile.AnalysisSetManager.SetDefault(dataItem)
                    Me.DataFile.RaiseRefresh(True, valueIn)
                End If
            Else
                If MsgBox(Translator.Translate("Click OK to allow the currently active Analysis Set to use values for this data item that are independent of any other Analysis Set."), vbInformation + vbOKCancel, Translator.Translate("Analysis Sets")) = vbOK Then
                    EventLogHelper.LogEvent(Me.DataFile, String.Format("Turning on Analysis Set for '{0}'.", fieldState.DisplayName), DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(Me.DataFile, dataItem.Parent, True, False), EnumEventType.None)
                    Me.DataFile.AnalysisSetManager.ActivateIndependence(dataItem)
                    Me.DataFile.RaiseRefresh(True, valueIn)
                End If
            End If

        End Sub

        Public Function GetAnalysisSetKey() As String

            Dim namesList As List(Of String)

            ' Each set becomes "Index:ID", with "*" added to the current one. For example, sets
            ' (1,"Base") and (2,"Peak") with Peak current give "1:Base" and "2:Peak*".
            namesList = GetDataSets.ToList.ConvertAll(New Converter(Of IFrameworkAnalysisSet, String)(Function(analysisSet) CStr(analysisSet.Index.Value) & ":" & analysisSet.ID.Value & If(analysisSet Is CurrentDataSet, "*", "")))

            ' Joins the entries with commas, giving "1:Base,2:Peak*". With no analysis sets,
            ' Aggregate throws InvalidOperationException.
            Return namesList.Aggregate(Function(i, j) i & "," & j)

        End Function

    End Class
End Namespace
