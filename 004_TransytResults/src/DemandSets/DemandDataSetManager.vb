' Manages demand sets, the named variants of the data that can each hold independent values for
' schema elements marked InDemandSet. It plugs demand-specific pieces into the shared flipping
' data-set manager: the matching schema attributes, the demand set nodes and the current-set
' pointer. Switching to a composite demand set triggers a recompute. For that recompute,
' MatchChildNodes walks an XML source tree and finds the corresponding nodes in target trees, and
' a subclass applies the values at each leaf. Turning independence on or off for one item asks the
' user first, then logs the change with an undo point before altering the data.
Imports System.Xml
Imports App.Common
Imports AuditTrail
Imports Core
Imports DataEditorFields
Imports DataFileRules
Imports DataTypes
Imports Framework.DataFileNS
Imports Framework.DataFileNS.DataSets
Imports Framework.DataFileNS.EventLogging
Imports Framework.FrameworkData
Imports Localisation
Imports SchemaModel
Imports Utilities

Namespace DemandSets
    Public Class DemandDataSetManager
        Inherits FlippingDataSetManager(Of IFrameworkDemandSet)

        Public Sub New(dataFileIn As DataFile)
            MyBase.New(dataFileIn)
        End Sub

        ''' <summary>
        ''' Shown after the active demand set is deleted; the base manager then activates the first
        ''' remaining one.
        ''' </summary>
        Protected Overrides Sub ShowActiveSetDeletedMessage()
            MsgBox(Translator.Translate("You have deleted the currently active Demand Set. The first remaining Demand Set will be activated."), vbInformation + vbOKOnly, AppHost.ElvitroApplication.ApplicationDisplayName)
        End Sub

        Protected Overrides Function GetDataItems() As IEnumerable(Of ISimpleDataSource)

            Dim newFilteredSettingDataItem As New List(Of ISimpleDataSource)

            ' Collects every DemandSetNode value in the data file's tree; the base manager uses
            ' these as the data items it handles.
            For Each dataItem As IXmlTextSerializable In DataModelUtilities.UtilDataModelExploring.FindValuesOfType(DataFile.Data, GetType(DataTypes.DemandSetNode))
                newFilteredSettingDataItem.Add(CType(dataItem, ISimpleDataSource))
            Next
            Return newFilteredSettingDataItem

        End Function

        ''' <summary>
        ''' Activates or deactivates the SpecialAttribute - InDemandSet represents this.
        ''' </summary>
        ''' <param name="iframeworkDemandSet"></param>
        ''' <param name="activateIn"></param>
        ''' <param name="omitEventLogging"></param>
        ''' <returns></returns>
        Public Function SelectDemandSet(iframeworkDemandSet As IFrameworkDemandSet, Optional activateIn As Boolean = False, Optional omitEventLogging As Boolean = False) As Boolean
            ' Whatever ActivateDeactivate does, this method always returns False.
            MyBase.ActivateDeactivate(iframeworkDemandSet, activateIn, omitEventLogging)
            Return False
        End Function

        ''' <summary>
        ''' Each schema element declares its own InDemandSet flag, locked-on flag and group. These
        ''' three properties connect the base logic to those flags.
        ''' </summary>
        Default Protected Overrides ReadOnly Property HasSpecialAttribute(element As SchemaElement) As Boolean
            Get
                Return element.InDemandSet
            End Get
        End Property

        Protected Overrides ReadOnly Property HasSpecialLockedOnAttribute(element As SchemaElement) As Boolean
            Get
                Return element.InDemandSetLockedOn
            End Get
        End Property

        Protected Overrides ReadOnly Property GetSpecialGroupAttribute(element As SchemaElement) As String
            Get
                Return element.InDemandSetGroup
            End Get
        End Property

        Protected Overrides Function GetCurrentDataSetNode() As IntNode
            Return DataFile.Data.CurrentDemandSet
        End Function

        ''' <summary>
        ''' The base change runs first. Then, for a composite set only, time segments are notified
        ''' and rule pre-update runs before the composite values are rebuilt.
        ''' </summary>
        Protected Overrides Sub ApplyDemandSetChange(demandSet As IFrameworkDemandSet)
            MyBase.ApplyDemandSetChange(demandSet)
            If demandSet.Composite.Value Then
                DataFile.TimeSegmentManager.OnStateChanged(True)
                RuleRegistry.DataFileUpdater.PreUpdate(DataFile, True)
                UpdateCompositeDemandSet(demandSet)
            End If
        End Sub

        ''' <summary>
        ''' This class has no implementation, so switching to a composite demand set throws unless a
        ''' subclass overrides this.
        ''' </summary>
        Protected Overridable Sub UpdateCompositeDemandSet(demandSet As IFrameworkDemandSet)
            Throw New NotImplementedException("This method should never be called on the base class.")
        End Sub

        Protected Overridable Function GetNodeSelector(node As XmlNode) As String
            Dim selector As String
            Dim idNode As XmlNode = node.SelectSingleNode("ID")
            If idNode IsNot Nothing Then
                selector = String.Format("{0}[ID='{1}']", node.LocalName, idNode.InnerText)
            Else
                If node.Attributes IsNot Nothing Then
                    Dim indexAttribute As XmlAttribute = node.Attributes("Index")
                    If indexAttribute IsNot Nothing Then
                        selector = String.Format("{0}[@Index='{1}']", node.LocalName, indexAttribute.InnerText)
                        Return selector
                    End If
                End If
                selector = node.LocalName
            End If
            Return selector
        End Function

        ''' <summary>
        ''' Walks the source tree and the target trees in step. A node counts as a leaf when it has
        ''' no children, or only one text child, and leaves go to ApplyToMatchedNodes.
        ''' </summary>
        Protected Sub MatchChildNodes(node As XmlNode, targetNodes As IList(Of XmlNode))
            If node.ChildNodes.Count = 0 Or (node.ChildNodes.Count = 1 AndAlso node.ChildNodes(0).LocalName = "#text") Then
                ApplyToMatchedNodes(node, targetNodes)
                Return
            End If

            Dim childNode As XmlNode
            Dim matchedNodes As List(Of XmlNode)
            Dim selector As String
            ' For each non-text child, each target contributes its first node matching the child's
            ' selector. Targets with no match drop out of the recursion, so an empty list can
            ' reach the leaves.
            For Each childNode In node.ChildNodes
                If childNode.LocalName <> "#text" Then
                    matchedNodes = New List(Of XmlNode)
                    selector = GetNodeSelector(childNode)
                    For Each targetNode As XmlNode In targetNodes
                        Dim matchedNode As XmlNode = targetNode.SelectSingleNode(selector)
                        If matchedNode IsNot Nothing Then
                            matchedNodes.Add(matchedNode)
                        End If
                    Next
                    MatchChildNodes(childNode, matchedNodes)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The leaf action for MatchChildNodes. A subclass has to provide it.
        ''' </summary>
        Protected Overridable Sub ApplyToMatchedNodes(node As XmlNode, targetNodes As IList(Of XmlNode))
            Throw New NotImplementedException("This has to be overriden in application layer.")
        End Sub

        ''' <summary>
        ''' Tests whether the SpecialAttribute - InDemandSet - is set in the node passed
        ''' for the current demand set.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <returns></returns>
        Public Function IsItemInCurrentDemandSet(node As IHierarchyNode) As Boolean
            Return IsItemInDemandSet(node, CurrentDataSet)
        End Function

        ''' <summary>
        ''' Delegates to the base IsActive test for this item in the given set.
        ''' </summary>
        Public Function IsItemInDemandSet(node As IHierarchyNode, demandSet As IFrameworkDemandSet) As Boolean
            Return IsActive(node, demandSet)
        End Function

        Public Overrides Function GetDataSets() As IEnumerable(Of IFrameworkDemandSet)
            Return DataFile.Data.DemandSets.DemandSet
        End Function

        ''' <summary>
        ''' Sets the SpecialAttribute - InDemandSet (and uses the styling information for display)
        ''' </summary>
        ''' <param name="dataItem"></param>
        ''' <param name="valueIn"></param>
        Public Overridable Sub ToggleDemandSetOverride(dataItem As IXmlTextSerializable, valueIn As Object)
            ' The field state is only used to get the display name shown in the log entry.
            Dim fieldState As FieldDisplayState = PresentationRulesProvider.FieldPresentationStyleRules.BuildFieldFromItem(DataFile, dataItem)

            ' An item that is already independent in the current set is offered a revert to the
            ' global value. Any other item is offered independence. If the user cancels, nothing
            ' is logged or changed.
            If DataFile.DemandSetManager.IsItemInCurrentDemandSet(dataItem) Then
                If MsgBox(Translator.Translate("Click OK if you would like the currently active Demand Set to use the global value for this data item.  (Any independent value for the current Demand Set will be lost)."), vbInformation + vbOKCancel, Translator.Translate("Analysis Sets")) = vbOK Then
                    ' LogEvent runs before SetDefault, so its undo point captures the item's state
                    ' before the change.
                    EventLogHelper.LogEvent(DataFile, String.Format("Turning off Demand Set for '{0}'.", fieldState.DisplayName), DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(DataFile, dataItem.Parent, True, False), EnumEventType.None)
                    DataFile.DemandSetManager.SetDefault(dataItem)
                    DataFile.RaiseRefresh(True, valueIn)
                End If
            Else
                If MsgBox(Translator.Translate("Click OK to allow the currently active Demand Set to use values for this data item that are independent of any other Demand Set."), vbInformation + vbOKCancel, Translator.Translate("Analysis Sets")) = vbOK Then
                    EventLogHelper.LogEvent(DataFile, String.Format("Turning on Demand Set for '{0}'.", fieldState.DisplayName), DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(DataFile, dataItem.Parent, True, False), EnumEventType.None)
                    DataFile.DemandSetManager.ActivateIndependence(dataItem)
                    DataFile.RaiseRefresh(True, valueIn)
                End If
            End If

        End Sub

        Public Function FindDemandSet(searchTerm As String, searchFromStartOfString As Boolean) As IFrameworkDemandSet
            ' Both branches test exact equality, one against "D" plus the ID and one against the
            ' bare ID. For example, ID "2" is found by "D2" in the first mode and by "2" in the
            ' second. Returns Nothing when no set matches.
            Return If(searchFromStartOfString, GetDataSets.Where(Function(x) String.Format("D{0}", x.ID.Value) = searchTerm).FirstOrDefault, GetDataSets.Where(Function(x) x.ID.Value = searchTerm).FirstOrDefault)
        End Function

    End Class
End Namespace
