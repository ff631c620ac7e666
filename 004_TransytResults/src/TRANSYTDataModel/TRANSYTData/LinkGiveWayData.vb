' Holds the give-way settings of one link as typed data items, plus a collection of conflict
' records and an analysis-set group, all created with this object passed in as owner. The main
' constructor looks up its schema under the parent link and can fill defaults along with one
' default conflict. The clone constructor builds empty items against the source's schemas, and
' Merge then fills them through AddChild. WriteXml reads values in from an XML node, WriteText
' streams a GiveWayData element, and change events from every item are re-raised from this object.
' Dispose releases the items and conflicts and drops the parent.
Imports System.Xml

Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

''' <exclude/>
Public Class LinkGiveWayData
    Implements IDisposable
    Implements IModelObject
    Implements IConflictHolder

#Region " Events "

    ''' <summary>
    ''' Raised only by DataChangedEventProcedure, which forwards the change event of any attribute,
    ''' the conflict collection or the analysis-set group, so listeners need to subscribe here
    ''' rather than to each item.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region " Parenting "

    ''' <summary>
    ''' Set by every constructor and cleared by Dispose, so Parent returns Nothing once the object
    ''' has been disposed.
    ''' </summary>
    Private _Parent As Link
    Public ReadOnly Property Parent() As Link
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Returns the same parent through the hierarchy interface, typed as IModelObject; it is
    ''' private, so code holding this class directly uses the Link-typed Parent instead.
    ''' </summary>
    Private ReadOnly Property IParent_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' The main constructor takes this as the "GiveWayData" child of the parent's schema, while the
    ''' clone constructor copies it from the source; WriteText passes it to the permission check.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return Me._Schema
        End Get
    End Property


#End Region

#Region " Attributes "

    ''' <summary>
    ''' Each attribute field is declared WithEvents because the Handles clause on
    ''' DataChangedEventProcedure names it; assigning a new item rewires the handler, and assigning
    ''' Nothing in Dispose detaches it.
    ''' </summary>
    Private WithEvents _SameAsMajorLink As BoolDataItem

    ''' <summary>
    ''' The property hands back the live item, since WithEvents fields must be class or interface
    ''' types, so callers change the stored value in place rather than a copy.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property SameAsMajorLink() As BoolDataItem Implements IConflictHolder.SameAsMajorLink
        Get
            Return Me._SameAsMajorLink
        End Get
    End Property

    ''' <summary>
    ''' Read and written with LoadFromXml and SaveToXml, unlike the BoolDataItem fields, which use
    ''' ReadXml and WriteXml.
    ''' </summary>
    Private WithEvents _PercentageOpposed As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property PercentageOpposed() As IntNode Implements IConflictHolder.PercentageOpposed
        Get
            Return Me._PercentageOpposed
        End Get
    End Property

    Private WithEvents _OpposedByConflict1Only As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property OpposedByConflict1Only() As IntNode Implements IConflictHolder.OpposedByConflict1Only
        Get
            Return Me._OpposedByConflict1Only
        End Get
    End Property

    ''' <summary>
    ''' This and the other FlowPcuNode fields, along with RadiusOfTurn, are serialised through
    ''' ToXmlValue when WriteText runs.
    ''' </summary>
    Private WithEvents _MaxFlowAtGiveWay As FlowPcuNode

    <CollectionItem(True, False)>
    Public ReadOnly Property MaxFlowAtGiveWay() As FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWay
        Get
            Return Me._MaxFlowAtGiveWay
        End Get
    End Property


    Private WithEvents _MaxFlowAtGiveWayUnopposed As FlowPcuNode

    <CollectionItem(True, False)>
    Public ReadOnly Property MaxFlowAtGiveWayUnopposed() As FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWayUnopposed
        Get
            Return Me._MaxFlowAtGiveWayUnopposed
        End Get
    End Property


    Private WithEvents _MaxCongestedCapacity As FlowPcuNode

    <CollectionItem(True, False)>
    Public ReadOnly Property MaxCongestedCapacity() As FlowPcuNode Implements IConflictHolder.MaxCongestedCapacity
        Get
            Return Me._MaxCongestedCapacity
        End Get
    End Property


    Private WithEvents _UseRR67 As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property UseRR67() As BoolDataItem Implements IConflictHolder.UseRR67
        Get
            Return Me._UseRR67
        End Get
    End Property


    Private WithEvents _NumberOfStorageSpaces As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property NumberOfStorageSpaces() As IntNode Implements IConflictHolder.NumberOfStorageSpaces
        Get
            Return Me._NumberOfStorageSpaces
        End Get
    End Property


    Private WithEvents _RadiusOfTurn As DistanceNode

    <CollectionItem(True, False)>
    Public ReadOnly Property RadiusOfTurn() As DistanceNode Implements IConflictHolder.RadiusOfTurn
        Get
            Return Me._RadiusOfTurn
        End Get
    End Property


    Private WithEvents _VisibilityRestricted As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property VisibilityRestricted() As BoolDataItem Implements IConflictHolder.VisibilityRestricted
        Get
            Return Me._VisibilityRestricted
        End Get
    End Property


    ''' <summary>
    ''' Read with LoadFromXml and written with SaveToXml, the same pair the IntNode fields use.
    ''' </summary>
    Private WithEvents _VisibilityRestrictedBy As VisibilityRestrictedByType

    <CollectionItem(True, False)>
    Public ReadOnly Property VisibilityRestrictedBy() As VisibilityRestrictedByType Implements IConflictHolder.VisibilityRestrictedBy
        Get
            Return Me._VisibilityRestrictedBy
        End Get
    End Property


    ''' <summary>
    ''' The two MetaString fields are read with ReadXml and written through GetXmlText.
    ''' </summary>
    Private WithEvents _VisibilityRestrictedByLink As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property VisibilityRestrictedByLink() As Framework.DataModel.Types.MetaString Implements IConflictHolder.VisibilityRestrictedByLink
        Get
            Return Me._VisibilityRestrictedByLink
        End Get
    End Property


    Private WithEvents _VisibilityRestrictedByTrafficStream As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property VisibilityRestrictedByTrafficStream() As Framework.DataModel.Types.MetaString Implements IConflictHolder.VisibilityRestrictedByTrafficStream
        Get
            Return Me._VisibilityRestrictedByTrafficStream
        End Get
    End Property

#End Region

#Region " Children "

    ''' <summary>
    ''' The single conflict collection is exposed twice: privately as ISchemaEnumerable(Of
    ''' IConflict) for IConflictHolder, and publicly as ISortableList for typed access. Both return
    ''' the same instance, so a change through either one shows in the other.
    ''' </summary>
    Private WithEvents _Conflicts As DataCollection(Of LinkGiveWayDataConflict)

    ''' <summary>
    ''' Satisfies IConflictHolder.Conflict, so code working through the interface sees the conflicts
    ''' as IConflict without knowing the concrete class.
    ''' </summary>
    Private ReadOnly Property IConflictHolder_Conflict() As ISchemaEnumerable(Of IConflict) Implements IConflictHolder.Conflict
        Get
            Return Me._Conflicts
        End Get
    End Property

    <CollectionItem(True, True)>
    Public ReadOnly Property Conflicts() As ISortableList(Of LinkGiveWayDataConflict)
        Get
            Return Me._Conflicts
        End Get
    End Property

    ''' <summary>
    ''' Not part of IConflictHolder, and it is never passed to InitializeFieldValue. Merging copies
    ''' it with AddChild rather than CopyFrom.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
        Get
            Return Me._AnalysisSetDataGroup
        End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Same as passing SetDefaults True, so the new instance starts with one default conflict and
    ''' every attribute initialised.
    ''' </summary>
    Public Sub New(parentIn As Link)

        Me.New(parentIn, True)

    End Sub

    ''' <summary>
    ''' The parent must be assigned before the schema lookup, because the schema is found under the
    ''' parent's schema. All items are created before any defaults are applied. With SetDefaults
    ''' False the collection stays empty and the attributes are created but never passed to
    ''' InitializeFieldValue.
    ''' </summary>
    Public Sub New(parentIn As Link, SetDefaults As Boolean)

        'Objects
        Me._Parent = parentIn
        ' A Nothing parentIn makes this line throw a NullReferenceException, because the parent's
        ' Schema is read here.
        Me._Schema = Me._Parent.Schema.Children("GiveWayData")

        'Create any objects that must always be created
        Me._SameAsMajorLink = New BoolDataItem(Me, "SameAsMajorLink")
        Me._PercentageOpposed = New IntNode(Me, "PercentageOpposed")
        Me._OpposedByConflict1Only = New IntNode(Me, "OpposedByConflict1Only")
        Me._MaxFlowAtGiveWay = New FlowPcuNode(Me, "MaxFlowAtGiveWay")
        Me._MaxFlowAtGiveWayUnopposed = New FlowPcuNode(Me, "MaxFlowAtGiveWayUnopposed")
        Me._MaxCongestedCapacity = New FlowPcuNode(Me, "MaxCongestedCapacity")
        Me._UseRR67 = New BoolDataItem(Me, "UseRR67")
        Me._NumberOfStorageSpaces = New IntNode(Me, "NumberOfStorageSpaces")
        Me._RadiusOfTurn = New DistanceNode(Me, "RadiusOfTurn")
        Me._VisibilityRestricted = New BoolDataItem(Me, "VisibilityRestricted")
        Me._VisibilityRestrictedBy = New VisibilityRestrictedByType(Me, "VisibilityRestrictedBy")
        Me._VisibilityRestrictedByLink = New Framework.DataModel.Types.MetaString(Me, "VisibilityRestrictedByLink")
        Me._VisibilityRestrictedByTrafficStream = New Framework.DataModel.Types.MetaString(Me, "VisibilityRestrictedByTrafficStream")
        ' The collection is named "Conflict", the same element name WriteXml selects when it
        ' reloads conflicts.
        Me._Conflicts = New DataCollection(Of LinkGiveWayDataConflict)(Me, "Conflict")
        Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

        'Set defaults if required
        If SetDefaults Then

            ' The default conflict receives the same SetDefaults flag, which is always True inside
            ' this branch, so it is built with its own defaults too.
            Me._Conflicts.Add(New LinkGiveWayDataConflict(Me, SetDefaults))

            ' Only the thirteen attributes are initialised here; the conflict collection and
            ' AnalysisSetDataGroup get nothing beyond what the line above adds.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SameAsMajorLink)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PercentageOpposed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._OpposedByConflict1Only)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxFlowAtGiveWay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxFlowAtGiveWayUnopposed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxCongestedCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UseRR67)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NumberOfStorageSpaces)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RadiusOfTurn)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VisibilityRestricted)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VisibilityRestrictedBy)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VisibilityRestrictedByLink)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VisibilityRestrictedByTrafficStream)
        End If

    End Sub

#End Region

#Region " Clone "
    ''' <summary>
    ''' Clone constructor
    ''' </summary>
    ''' <param name="parentIn"></param>
    ''' <param name="itemToClone"></param>
    ''' <remarks></remarks>
    Public Sub New(parentIn As Link, itemToClone As LinkGiveWayData)

        'Objects
        Me._Parent = parentIn
        ' The schema is copied from the source rather than looked up under parentIn, so the clone
        ' keeps the source's schema whatever link it is attached to.
        Me._Schema = itemToClone.Schema

        'Create any objects that must always be created
        Me._SameAsMajorLink = New BoolDataItem(Me, itemToClone._SameAsMajorLink.Schema)
        ' Each item is built from the matching source item's schema but carries none of its
        ' values, and the conflict collection starts empty; Merge fills these in afterwards.
        Me._PercentageOpposed = New IntNode(Me, itemToClone._PercentageOpposed.Schema)
        Me._OpposedByConflict1Only = New IntNode(Me, itemToClone._OpposedByConflict1Only.Schema)
        Me._MaxFlowAtGiveWay = New FlowPcuNode(Me, itemToClone._MaxFlowAtGiveWay.Schema)
        Me._MaxFlowAtGiveWayUnopposed = New FlowPcuNode(Me, itemToClone._MaxFlowAtGiveWayUnopposed.Schema)
        Me._MaxCongestedCapacity = New FlowPcuNode(Me, itemToClone._MaxCongestedCapacity.Schema)
        Me._UseRR67 = New BoolDataItem(Me, itemToClone._UseRR67.Schema)
        Me._NumberOfStorageSpaces = New IntNode(Me, itemToClone._NumberOfStorageSpaces.Schema)
        Me._RadiusOfTurn = New DistanceNode(Me, itemToClone._RadiusOfTurn.Schema)
        Me._VisibilityRestricted = New BoolDataItem(Me, itemToClone._VisibilityRestricted.Schema)
        Me._VisibilityRestrictedBy = New VisibilityRestrictedByType(Me, itemToClone._VisibilityRestrictedBy.Schema)
        Me._VisibilityRestrictedByLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._VisibilityRestrictedByLink.Schema)
        Me._VisibilityRestrictedByTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._VisibilityRestrictedByTrafficStream.Schema)
        Me._Conflicts = New DataCollection(Of LinkGiveWayDataConflict)(Me, itemToClone._Conflicts.Schema)
        Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

    End Sub

    ''' <summary>
    ''' Clone function
    ''' </summary>
    ''' <param name="parentIn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Creates an empty shell with the same schemas, attached to the new parent. parentIn must
        ' be a Link, otherwise DirectCast throws InvalidCastException.
        Dim LinkNew = New LinkGiveWayData(DirectCast(parentIn, Link), Me)
        ' Copies every value and a merged copy of each conflict into the shell, so the returned
        ' object shares no items with this one.
        LinkNew.AddChild(Me)
        Return LinkNew
    End Function

    ''' <summary>
    ''' Set properties equal to those of 'itemSource'
    ''' </summary>
    ''' <param name="itemSource"></param>
    ''' <remarks></remarks>
    Public Sub AddChild(itemSource As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Replaces this object's values with those of the source instead of adding a child.
        ' itemSource must be a LinkGiveWayData, otherwise DirectCast throws InvalidCastException.
        Dim itemToCopy = DirectCast(itemSource, LinkGiveWayData)

        Me._SameAsMajorLink.CopyFrom(itemToCopy._SameAsMajorLink)
        Me._PercentageOpposed.CopyFrom(itemToCopy._PercentageOpposed)
        Me._OpposedByConflict1Only.CopyFrom(itemToCopy._OpposedByConflict1Only)
        Me._MaxFlowAtGiveWay.CopyFrom(itemToCopy._MaxFlowAtGiveWay)
        Me._MaxFlowAtGiveWayUnopposed.CopyFrom(itemToCopy._MaxFlowAtGiveWayUnopposed)
        Me._MaxCongestedCapacity.CopyFrom(itemToCopy._MaxCongestedCapacity)
        Me._UseRR67.CopyFrom(itemToCopy._UseRR67)
        Me._NumberOfStorageSpaces.CopyFrom(itemToCopy._NumberOfStorageSpaces)
        Me._RadiusOfTurn.CopyFrom(itemToCopy._RadiusOfTurn)
        Me._VisibilityRestricted.CopyFrom(itemToCopy._VisibilityRestricted)
        Me._VisibilityRestrictedBy.CopyFrom(itemToCopy._VisibilityRestrictedBy)
        Me._VisibilityRestrictedByLink.CopyFrom(itemToCopy._VisibilityRestrictedByLink)
        Me._VisibilityRestrictedByTrafficStream.CopyFrom(itemToCopy._VisibilityRestrictedByTrafficStream)

        ' Clearing first makes the target end up with exactly the source's conflicts; without it,
        ' merged copies would pile up after the conflicts already present.
        Me._Conflicts.Clear()
        For Each Conflict In itemToCopy._Conflicts
            ' Each conflict is merged with this object as parent, so a source holding three
            ' conflicts yields three new conflict objects owned here, and the source's list is
            ' left as it was.
            Me._Conflicts.Add(DirectCast(Conflict.Merge(Me), LinkGiveWayDataConflict))
        Next
        ' The analysis-set group is copied after the conflicts, using its own AddChild.
        Me._AnalysisSetDataGroup.AddChild(itemToCopy._AnalysisSetDataGroup)

    End Sub

#End Region

#Region " Dispose "

    ''' <summary>
    ''' The IsDisposed guard makes repeat calls no-ops. With Disposing False, nothing is released
    ''' and the object is only marked as disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal Disposing As Boolean)

        If Me.IsDisposed Then Exit Sub

        ' Each item is disposed and then set to Nothing. Because the fields are WithEvents, that
        ' assignment also detaches DataChangedEventProcedure, so disposed items stop forwarding
        ' changes.
        If Disposing Then

            'Dispose of attributes
            Me._SameAsMajorLink.Dispose()
            Me._SameAsMajorLink = Nothing
            Me._PercentageOpposed.Dispose()
            Me._PercentageOpposed = Nothing
            Me._OpposedByConflict1Only.Dispose()
            Me._OpposedByConflict1Only = Nothing
            Me._MaxFlowAtGiveWay.Dispose()
            Me._MaxFlowAtGiveWay = Nothing
            Me._MaxFlowAtGiveWayUnopposed.Dispose()
            Me._MaxFlowAtGiveWayUnopposed = Nothing
            Me._MaxCongestedCapacity.Dispose()
            Me._MaxCongestedCapacity = Nothing
            Me._UseRR67.Dispose()
            Me._UseRR67 = Nothing
            Me._NumberOfStorageSpaces.Dispose()
            Me._NumberOfStorageSpaces = Nothing
            Me._RadiusOfTurn.Dispose()
            Me._RadiusOfTurn = Nothing
            Me._VisibilityRestricted.Dispose()
            Me._VisibilityRestricted = Nothing
            Me._VisibilityRestrictedBy.Dispose()
            Me._VisibilityRestrictedBy = Nothing
            Me._VisibilityRestrictedByLink.Dispose()
            Me._VisibilityRestrictedByLink = Nothing
            Me._VisibilityRestrictedByTrafficStream.Dispose()
            Me._VisibilityRestrictedByTrafficStream = Nothing


            'Dispose of children
            For Each Conflict In Me._Conflicts
                ' Every conflict is disposed first, and only then is the collection emptied and
                ' dropped, so no conflict is lost before it is released.
                Conflict.Dispose()
            Next
            Me._Conflicts.Clear()
            Me._Conflicts = Nothing
            Me._AnalysisSetDataGroup.Dispose()
            Me._AnalysisSetDataGroup = Nothing


            'Parenting objects
            Me._Parent = Nothing

        End If

        ' Set on both paths, so any later call to Dispose exits at the guard.
        Me._IsDisposed = True

    End Sub

    ''' <summary>
    ''' Only Dispose(Boolean) reads this flag; the other members use the fields whether or not the
    ''' object has been disposed.
    ''' </summary>
    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me._IsDisposed
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose

        ' Follows the usual dispose pattern: Dispose(True) releases the children, and
        ' SuppressFinalize skips finalisation for this instance.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region

#Region " Read Xml "

    ''' <summary>
    ''' Despite its name, this method loads data. It takes values from the named child elements of
    ''' xmlNode into the existing items. An element that is absent leaves the item's current value
    ''' untouched, whether that is a default from the constructor or a value set earlier.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

        Dim NodeCurrent As System.Xml.XmlNode

        'Read all the data
        NodeCurrent = xmlNode.SelectSingleNode("SameAsMajorLink") : If NodeCurrent IsNot Nothing Then Me._SameAsMajorLink.ReadXml(NodeCurrent)
        ' The IntNode, FlowPcuNode, DistanceNode and VisibilityRestrictedByType fields load
        ' through LoadFromXml, while the BoolDataItem and MetaString fields use ReadXml.
        NodeCurrent = xmlNode.SelectSingleNode("PercentageOpposed") : If NodeCurrent IsNot Nothing Then Me._PercentageOpposed.LoadFromXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("OpposedByConflict1Only") : If NodeCurrent IsNot Nothing Then Me._OpposedByConflict1Only.LoadFromXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("MaxFlowAtGiveWay") : If NodeCurrent IsNot Nothing Then Me._MaxFlowAtGiveWay.LoadFromXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("MaxFlowAtGiveWayUnopposed") : If NodeCurrent IsNot Nothing Then Me._MaxFlowAtGiveWayUnopposed.LoadFromXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("MaxCongestedCapacity") : If NodeCurrent IsNot Nothing Then Me._MaxCongestedCapacity.LoadFromXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("UseRR67") : If NodeCurrent IsNot Nothing Then Me._UseRR67.ReadXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("NumberOfStorageSpaces") : If NodeCurrent IsNot Nothing Then Me._NumberOfStorageSpaces.LoadFromXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("RadiusOfTurn") : If NodeCurrent IsNot Nothing Then Me._RadiusOfTurn.LoadFromXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("VisibilityRestricted") : If NodeCurrent IsNot Nothing Then Me._VisibilityRestricted.ReadXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("VisibilityRestrictedBy") : If NodeCurrent IsNot Nothing Then Me._VisibilityRestrictedBy.LoadFromXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("VisibilityRestrictedByLink") : If NodeCurrent IsNot Nothing Then Me._VisibilityRestrictedByLink.ReadXml(NodeCurrent)
        NodeCurrent = xmlNode.SelectSingleNode("VisibilityRestrictedByTrafficStream") : If NodeCurrent IsNot Nothing Then Me._VisibilityRestrictedByTrafficStream.ReadXml(NodeCurrent)


        ' The conflicts are replaced wholesale. A node with two Conflict children leaves exactly
        ' two conflicts, even if the constructor had added a default one, and a node with none
        ' leaves the collection empty.
        Me._Conflicts.Clear()
        For Each xmlNodeConflicts As System.Xml.XmlNode In xmlNode.SelectNodes("Conflict")
            ' The conflict is created with SetDefaults False, so its values come only from the XML
            ' and not from defaults that would have to be overwritten.
            Dim LGDConflict As New LinkGiveWayDataConflict(Me, False)
            LGDConflict.WriteXml(xmlNodeConflicts)
            Me._Conflicts.Add(LGDConflict)
        Next

        ' An absent AnalysisSetDataGroup element keeps the group's existing content.
        NodeCurrent = xmlNode.SelectSingleNode("AnalysisSetDataGroup") : If NodeCurrent IsNot Nothing Then Me._AnalysisSetDataGroup.ReadXml(NodeCurrent)

    End Sub

#End Region

#Region " Write Xml "

    ''' <summary>
    ''' Serialises this object as a GiveWayData element. If the schema is not permitted for this
    ''' object, nothing is written at all, conflicts included.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText

        'Only output this data record if it is permitted
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) = False Then Exit Sub

        Dim strValue As String
        ' The output order is the attributes, then the conflicts, then the group, which matches
        ' the order WriteXml reads them back. Only the wrapper tags end with a line break; the
        ' items are written inline.
        streamWriter.WriteLine("<GiveWayData>")

        'Output all the data
        strValue = Me._SameAsMajorLink.WriteXml : If strValue = "" Then streamWriter.Write("<SameAsMajorLink/>") Else streamWriter.Write("<SameAsMajorLink>" & strValue & "</SameAsMajorLink>")
        strValue = Me._PercentageOpposed.SaveToXml : If strValue = "" Then streamWriter.Write("<PercentageOpposed/>") Else streamWriter.Write("<PercentageOpposed>" & strValue & "</PercentageOpposed>")
        strValue = Me._OpposedByConflict1Only.SaveToXml : If strValue = "" Then streamWriter.Write("<OpposedByConflict1Only/>") Else streamWriter.Write("<OpposedByConflict1Only>" & strValue & "</OpposedByConflict1Only>")
        ' The flow and distance fields are written through ToXmlValue, whereas the BoolDataItem
        ' fields use WriteXml and the MetaString fields use GetXmlText.
        strValue = Me._MaxFlowAtGiveWay.ToXmlValue : If strValue = "" Then streamWriter.Write("<MaxFlowAtGiveWay/>") Else streamWriter.Write("<MaxFlowAtGiveWay>" & strValue & "</MaxFlowAtGiveWay>")
        strValue = Me._MaxFlowAtGiveWayUnopposed.ToXmlValue : If strValue = "" Then streamWriter.Write("<MaxFlowAtGiveWayUnopposed/>") Else streamWriter.Write("<MaxFlowAtGiveWayUnopposed>" & strValue & "</MaxFlowAtGiveWayUnopposed>")
        strValue = Me._MaxCongestedCapacity.ToXmlValue : If strValue = "" Then streamWriter.Write("<MaxCongestedCapacity/>") Else streamWriter.Write("<MaxCongestedCapacity>" & strValue & "</MaxCongestedCapacity>")
        strValue = Me._UseRR67.WriteXml : If strValue = "" Then streamWriter.Write("<UseRR67/>") Else streamWriter.Write("<UseRR67>" & strValue & "</UseRR67>")
        strValue = Me._NumberOfStorageSpaces.SaveToXml : If strValue = "" Then streamWriter.Write("<NumberOfStorageSpaces/>") Else streamWriter.Write("<NumberOfStorageSpaces>" & strValue & "</NumberOfStorageSpaces>")
        strValue = Me._RadiusOfTurn.ToXmlValue : If strValue = "" Then streamWriter.Write("<RadiusOfTurn/>") Else streamWriter.Write("<RadiusOfTurn>" & strValue & "</RadiusOfTurn>")
        strValue = Me._VisibilityRestricted.WriteXml : If strValue = "" Then streamWriter.Write("<VisibilityRestricted/>") Else streamWriter.Write("<VisibilityRestricted>" & strValue & "</VisibilityRestricted>")
        strValue = Me._VisibilityRestrictedBy.SaveToXml : If strValue = "" Then streamWriter.Write("<VisibilityRestrictedBy/>") Else streamWriter.Write("<VisibilityRestrictedBy>" & strValue & "</VisibilityRestrictedBy>")
        strValue = Me._VisibilityRestrictedByLink.GetXmlText : If strValue = "" Then streamWriter.Write("<VisibilityRestrictedByLink/>") Else streamWriter.Write("<VisibilityRestrictedByLink>" & strValue & "</VisibilityRestrictedByLink>")
        strValue = Me._VisibilityRestrictedByTrafficStream.GetXmlText : If strValue = "" Then streamWriter.Write("<VisibilityRestrictedByTrafficStream/>") Else streamWriter.Write("<VisibilityRestrictedByTrafficStream>" & strValue & "</VisibilityRestrictedByTrafficStream>")


        ' Each conflict writes its own markup straight to the stream, between the attributes and
        ' the analysis-set group.
        For Each Conflict In Me._Conflicts
            Conflict.WriteText(streamWriter)
        Next

        ' The group follows the same rule as the attributes, so an empty group is written as
        ' <AnalysisSetDataGroup/>.
        strValue = Me._AnalysisSetDataGroup.GetXmlText : If strValue = "" Then streamWriter.Write("<AnalysisSetDataGroup/>") Else streamWriter.Write("<AnalysisSetDataGroup>" & strValue & "</AnalysisSetDataGroup>")


        streamWriter.WriteLine("</GiveWayData>")

    End Sub

#End Region

#Region " Data changed event procedures "

    ''' <summary>
    ''' One handler serves every child item and passes the original sender through unchanged, so
    ''' listeners on this object learn which item actually changed.
    ''' </summary>
    Private Sub DataChangedEventProcedure(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) _
    Handles _MaxFlowAtGiveWay.DataChangedEvent, _UseRR67.DataChangedEvent, _MaxFlowAtGiveWayUnopposed.DataChangedEvent, _MaxCongestedCapacity.DataChangedEvent, _VisibilityRestricted.DataChangedEvent, _VisibilityRestrictedBy.DataChangedEvent, _VisibilityRestrictedByTrafficStream.DataChangedEvent, _VisibilityRestrictedByLink.DataChangedEvent, _SameAsMajorLink.DataChangedEvent, _RadiusOfTurn.DataChangedEvent, _PercentageOpposed.DataChangedEvent, _OpposedByConflict1Only.DataChangedEvent, _NumberOfStorageSpaces.DataChangedEvent, _Conflicts.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

#Region " Other implemented Members "

    ''' <summary>
    ''' Looks up the position in Conflicts and casts nothing. After New(parent) at least one
    ''' conflict exists, but after WriteXml reads a node with no Conflict elements the list is
    ''' empty, so any index fails according to the list's own rules.
    ''' </summary>
    Public Function GetConflict(ByVal intIndex As Integer) As LinkGiveWayDataConflict
        Return Me.Conflicts(intIndex)
    End Function


#End Region



End Class

End Namespace
