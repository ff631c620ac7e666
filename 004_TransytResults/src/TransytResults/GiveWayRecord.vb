' Holds the give-way data of one ExitLink as a fixed set of typed child data items plus a
' collection of ExitLinkGiveWayConflict records, all bound to schema elements taken from the
' parent's "GiveWayData" schema child. A record is built either with defaults, or empty and then
' filled from XML by WriteXml, or as a schema-sharing shell that Merge fills through AddChild.
' WriteText turns the same fields back into XML text in a fixed element order. Every child's
' DataChangedEvent is re-raised from this record so listeners above see changes from any field or
' conflict. Dispose tears the children down and drops the parent link, after which the record must
' not be used.
Option Strict Off
Option Explicit On

Imports System.Xml


Namespace TransytResults
''' <summary>
''' Each field follows the same pattern: a WithEvents backing field created in every constructor, a
''' read-only accessor, a line in Dispose, AddChild, WriteXml and WriteText, and an entry in the
''' Handles list of Child_DataChanged; adding a field means touching all of these.
''' </summary>
Public Class GiveWayRecord
    Implements Core.IModelObject, IConflictHolder, IDisposable

#Region "Class Factory Code"
    ''' <summary>
    ''' Typed access to the owning exit link, set once by a constructor and cleared to Nothing by
    ''' Dispose.
    ''' </summary>
    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.ExitLink
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same parent object as m_Parent, typed as Core.IModelObject, for generic
    ''' hierarchy navigation through IHierarchyNode.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Schema element for this record; read-only, so it is fixed at construction, either looked up
    ''' from the parent's schema or taken from the record being cloned.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    ''' <summary>
    ''' Owning link; it is Nothing after Dispose, so Parent and IHierarchyNode_Parent return Nothing
    ''' from then on.
    ''' </summary>
    Private m_Parent As TRANSYTDataModel.TRANSYTData.ExitLink

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Convenience constructor that always applies defaults, so the result has one conflict and
    ''' initialized field values.
    ''' </summary>
    Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds a complete record for a parent link; pass False for SetDefaults when the values will
    ''' be loaded afterwards, as WriteXml does for nested conflicts.
    ''' </summary>
    Sub New(ByVal ParentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal SetDefaults As Boolean)
        m_Parent = ParentIn
        ' The parent's schema must contain a "GiveWayData" child; each field below is then created
        ' by name, which ties it to the matching child of that schema element.
        m_Schema = m_Parent.Schema.Children("GiveWayData")
        _SameAsMajorLink = New DataTypes.BoolDataItem(Me, "SameAsMajorLink")
        _PercentageOpposed = New DataTypes.IntNode(Me, "PercentageOpposed")
        _OpposedByConflict1Only = New DataTypes.IntNode(Me, "OpposedByConflict1Only")
        _MaxFlowAtGiveWay = New DataTypes.FlowPcuNode(Me, "MaxFlowAtGiveWay")
        _MaxFlowAtGiveWayUnopposed = New DataTypes.FlowPcuNode(Me, "MaxFlowAtGiveWayUnopposed")
        _MaxCongestedCapacity = New DataTypes.FlowPcuNode(Me, "MaxCongestedCapacity")
        _UseRR67 = New DataTypes.BoolDataItem(Me, "UseRR67")
        _NumberOfStorageSpaces = New DataTypes.IntNode(Me, "NumberOfStorageSpaces")
        _RadiusOfTurn = New DataTypes.DistanceNode(Me, "RadiusOfTurn")
        _VisibilityRestricted = New DataTypes.BoolDataItem(Me, "VisibilityRestricted")
        _VisibilityRestrictedBy = New VisibilityRestrictedByType(Me, "VisibilityRestrictedBy")
        _VisibilityRestrictedByLink = New Framework.DataModel.Types.MetaString(Me, "VisibilityRestrictedByLink")
        _VisibilityRestrictedByTrafficStream = New Framework.DataModel.Types.MetaString(Me, "VisibilityRestrictedByTrafficStream")
        ' The conflict collection starts empty in every constructor; only the defaults path adds
        ' an entry here.
        _Conflicts = New Core.DataCollection(Of ExitLinkGiveWayConflict)(Me, "Conflict")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        ' With SetDefaults True the record ends with exactly one conflict and thirteen initialized
        ' fields; AnalysisSetDataGroup is created but is not passed to InitializeFieldValue.
        If SetDefaults Then
            ' The default conflict is created with the same SetDefaults flag, which is True on
            ' this path.
            _Conflicts.Add(New ExitLinkGiveWayConflict(Me, SetDefaults))
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SameAsMajorLink)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOpposed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_OpposedByConflict1Only)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxFlowAtGiveWay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxFlowAtGiveWayUnopposed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxCongestedCapacity)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseRR67)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfStorageSpaces)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RadiusOfTurn)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestricted)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedBy)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedByLink)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedByTrafficStream)
        End If
    End Sub

    ''' <summary>
    ''' Clone constructor used by Merge: it attaches the new record to ParentIn but reuses the
    ''' schema objects of ItemToClone. It copies no values, applies no defaults and adds no
    ''' conflicts, so the result is an empty shell until AddChild copies the data in.
    ''' </summary>
    Sub New(ByVal ParentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal ItemToClone As GiveWayRecord)
        m_Parent = ParentIn
        ' The schema is shared with the source rather than looked up again from ParentIn, so a
        ' clone keeps its schema even if the new parent's schema differs.
        m_Schema = ItemToClone.Schema
        _SameAsMajorLink = New DataTypes.BoolDataItem(Me, ItemToClone._SameAsMajorLink.Schema)
        _PercentageOpposed = New DataTypes.IntNode(Me, ItemToClone._PercentageOpposed.Schema)
        _OpposedByConflict1Only = New DataTypes.IntNode(Me, ItemToClone._OpposedByConflict1Only.Schema)
        _MaxFlowAtGiveWay = New DataTypes.FlowPcuNode(Me, ItemToClone._MaxFlowAtGiveWay.Schema)
        _MaxFlowAtGiveWayUnopposed = New DataTypes.FlowPcuNode(Me, ItemToClone._MaxFlowAtGiveWayUnopposed.Schema)
        _MaxCongestedCapacity = New DataTypes.FlowPcuNode(Me, ItemToClone._MaxCongestedCapacity.Schema)
        _UseRR67 = New DataTypes.BoolDataItem(Me, ItemToClone._UseRR67.Schema)
        _NumberOfStorageSpaces = New DataTypes.IntNode(Me, ItemToClone._NumberOfStorageSpaces.Schema)
        _RadiusOfTurn = New DataTypes.DistanceNode(Me, ItemToClone._RadiusOfTurn.Schema)
        _VisibilityRestricted = New DataTypes.BoolDataItem(Me, ItemToClone._VisibilityRestricted.Schema)
        _VisibilityRestrictedBy = New VisibilityRestrictedByType(Me, ItemToClone._VisibilityRestrictedBy.Schema)
        _VisibilityRestrictedByLink = New Framework.DataModel.Types.MetaString(Me, ItemToClone._VisibilityRestrictedByLink.Schema)
        _VisibilityRestrictedByTrafficStream = New Framework.DataModel.Types.MetaString(Me, ItemToClone._VisibilityRestrictedByTrafficStream.Schema)
        ' The collection is created with the source collection's schema but holds no items;
        ' AddChild fills it with merged copies.
        _Conflicts = New Core.DataCollection(Of ExitLinkGiveWayConflict)(Me, ItemToClone._Conflicts.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, ItemToClone._AnalysisSetDataGroup.Schema)
    End Sub

#End Region

    'Disposal code to avoid memory leaks embedded within data model objects
#Region "IDisposable Support"
    ''' <summary>
    ''' Set by Dispose and exposed through IModelObject.IsDisposed so other code can detect a record
    ''' that has already been torn down.
    ''' </summary>
    Private m_IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes a second Dispose call a no-op, so no child is disposed twice and the
        ' Nothing fields below are never dereferenced again.
        If Not Me.m_IsDisposed Then
            If disposing Then

                'Calls the dispose method of each member variable to clean up all event handlers
                ' and avoid memory leaks.
                _SameAsMajorLink.Dispose()
                ' Setting a WithEvents field to Nothing detaches Child_DataChanged from the old
                ' object, so the disposed child no longer raises events through this record; after
                ' this the public accessors return Nothing.
                _SameAsMajorLink = Nothing
                _PercentageOpposed.Dispose()
                _PercentageOpposed = Nothing
                _OpposedByConflict1Only.Dispose()
                _OpposedByConflict1Only = Nothing
                _MaxFlowAtGiveWay.Dispose()
                _MaxFlowAtGiveWay = Nothing
                _MaxFlowAtGiveWayUnopposed.Dispose()
                _MaxFlowAtGiveWayUnopposed = Nothing
                _MaxCongestedCapacity.Dispose()
                _MaxCongestedCapacity = Nothing
                _UseRR67.Dispose()
                _UseRR67 = Nothing
                _NumberOfStorageSpaces.Dispose()
                _NumberOfStorageSpaces = Nothing
                _RadiusOfTurn.Dispose()
                _RadiusOfTurn = Nothing
                _VisibilityRestricted.Dispose()
                _VisibilityRestricted = Nothing
                _VisibilityRestrictedBy.Dispose()
                _VisibilityRestrictedBy = Nothing
                _VisibilityRestrictedByLink.Dispose()
                _VisibilityRestrictedByLink = Nothing
                _VisibilityRestrictedByTrafficStream.Dispose()
                _VisibilityRestrictedByTrafficStream = Nothing
                ' Each conflict is disposed before the collection is cleared, so every
                ' ExitLinkGiveWayConflict this record owns is released, not just the list that
                ' holds them.
                For Each child As ExitLinkGiveWayConflict In _Conflicts
                    child.Dispose()
                Next
                _Conflicts.Clear()
                _Conflicts = Nothing
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing

                ' Dropping the parent reference breaks the link from this record back up to the
                ' exit link.
                m_Parent = Nothing

            End If
        End If
        ' Set outside both checks, so IsDisposed becomes True even when Dispose(False) is called
        ' and nothing is released.
        m_IsDisposed = True
    End Sub

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object, since cleanup has already been
        ' done through Dispose(True).
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Copy and Referencing"

    ''' <summary>
    ''' Produces a copy of this record attached to newParent: the clone constructor creates the
    ''' schema-matched shell, and AddChild then copies every value and merges every conflict into
    ''' it.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject _
        Implements Core.IModelObject.Merge

        ' newParent must be an ExitLink; any other type makes CType throw an InvalidCastException
        ' before anything is created.
        Dim newParentCast As TRANSYTDataModel.TRANSYTData.ExitLink = CType(newParent, TRANSYTDataModel.TRANSYTData.ExitLink)
        Dim Copy_Renamed As New GiveWayRecord(newParentCast, Me)
        ' Here the new copy is the target and Me is the source, so data flows from this record
        ' into Copy_Renamed.
        Copy_Renamed.AddChild(Me)
        Return Copy_Renamed

    End Function

    'The references work for the expanding objects too.
    Public Sub AddChild(ByVal itemToRef As Core.IHierarchyNode) _
        Implements Core.IHierarchyNode.AddChild

        ' itemToRef must be a GiveWayRecord, or CType throws before any field is touched; the
        ' fields of this record must already exist, so calling this after Dispose fails.
        Dim RefItemCast As GiveWayRecord = CType(itemToRef, GiveWayRecord)
        ' CopyFrom copies values from the source field into this record's own field object, so the
        ' two records do not share data item instances.
        _SameAsMajorLink.CopyFrom(RefItemCast._SameAsMajorLink)
        _PercentageOpposed.CopyFrom(RefItemCast._PercentageOpposed)
        _OpposedByConflict1Only.CopyFrom(RefItemCast._OpposedByConflict1Only)
        _MaxFlowAtGiveWay.CopyFrom(RefItemCast._MaxFlowAtGiveWay)
        _MaxFlowAtGiveWayUnopposed.CopyFrom(RefItemCast._MaxFlowAtGiveWayUnopposed)
        _MaxCongestedCapacity.CopyFrom(RefItemCast._MaxCongestedCapacity)
        _UseRR67.CopyFrom(RefItemCast._UseRR67)
        _NumberOfStorageSpaces.CopyFrom(RefItemCast._NumberOfStorageSpaces)
        _RadiusOfTurn.CopyFrom(RefItemCast._RadiusOfTurn)
        _VisibilityRestricted.CopyFrom(RefItemCast._VisibilityRestricted)
        _VisibilityRestrictedBy.CopyFrom(RefItemCast._VisibilityRestrictedBy)
        _VisibilityRestrictedByLink.CopyFrom(RefItemCast._VisibilityRestrictedByLink)
        _VisibilityRestrictedByTrafficStream.CopyFrom(RefItemCast._VisibilityRestrictedByTrafficStream)
        ' Clearing first means a repeated call replaces the conflicts instead of adding to them.
        ' Each conflict is merged with Me as its new parent, so this record holds its own
        ' ExitLinkGiveWayConflict instances and shares none with the source.
        _Conflicts.Clear()
        For Each child As ExitLinkGiveWayConflict In RefItemCast._Conflicts
            _Conflicts.Add(CType(child.Merge(Me), ExitLinkGiveWayConflict))
        Next
        ' The analysis-set group is handed to its own AddChild rather than CopyFrom, unlike the
        ' thirteen fields above.
        _AnalysisSetDataGroup.AddChild(RefItemCast._AnalysisSetDataGroup)
    End Sub

#End Region

#Region "XML Methods"

    ''' <summary>
    ''' Despite its name, this reads: it loads each field from the child element of the same name
    ''' under xmlNodeIn and rebuilds the conflicts from the Conflict elements.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNodeIn As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        'This should construct the objects underneath by passing the relevant
        'sub-nodes to their own XML reading routines
        Dim XmlNodeTemp As System.Xml.XmlNode
        ' SelectSingleNode returns the first matching child element or Nothing; when an element is
        ' missing the field keeps its current value, so an absent element does not reset anything.
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("SameAsMajorLink")
        ' Each data type uses its own read method: BoolDataItem and MetaString use ReadXml, while
        ' IntNode, FlowPcuNode, DistanceNode and VisibilityRestrictedByType use LoadFromXml.
        If Not XmlNodeTemp Is Nothing Then _SameAsMajorLink.ReadXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("PercentageOpposed")
        If Not XmlNodeTemp Is Nothing Then _PercentageOpposed.LoadFromXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("OpposedByConflict1Only")
        If Not XmlNodeTemp Is Nothing Then _OpposedByConflict1Only.LoadFromXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("MaxFlowAtGiveWay")
        If Not XmlNodeTemp Is Nothing Then _MaxFlowAtGiveWay.LoadFromXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("MaxFlowAtGiveWayUnopposed")
        If Not XmlNodeTemp Is Nothing Then _MaxFlowAtGiveWayUnopposed.LoadFromXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("MaxCongestedCapacity")
        If Not XmlNodeTemp Is Nothing Then _MaxCongestedCapacity.LoadFromXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("UseRR67")
        If Not XmlNodeTemp Is Nothing Then _UseRR67.ReadXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("NumberOfStorageSpaces")
        If Not XmlNodeTemp Is Nothing Then _NumberOfStorageSpaces.LoadFromXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("RadiusOfTurn")
        If Not XmlNodeTemp Is Nothing Then _RadiusOfTurn.LoadFromXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("VisibilityRestricted")
        If Not XmlNodeTemp Is Nothing Then _VisibilityRestricted.ReadXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("VisibilityRestrictedBy")
        If Not XmlNodeTemp Is Nothing Then _VisibilityRestrictedBy.LoadFromXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("VisibilityRestrictedByLink")
        If Not XmlNodeTemp Is Nothing Then _VisibilityRestrictedByLink.ReadXml(XmlNodeTemp)
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("VisibilityRestrictedByTrafficStream")
        If Not XmlNodeTemp Is Nothing Then _VisibilityRestrictedByTrafficStream.ReadXml(XmlNodeTemp)
        Dim XmlNodeList As System.Xml.XmlNodeList
        ' Clearing first means loaded conflicts replace the existing ones, including the default
        ' conflict added by the defaults constructor; with no Conflict elements the record ends
        ' with an empty collection.
        _Conflicts.Clear()
        XmlNodeList = xmlNodeIn.SelectNodes("Conflict")
        For Each XmlNodeTemp In XmlNodeList
            ' Each conflict is created with this record as parent and False as its defaults flag,
            ' filled from its own Conflict element, and only then added, so collection order
            ' follows document order.
            Dim newConflict As New ExitLinkGiveWayConflict(Me, False)
            newConflict.WriteXml(XmlNodeTemp)
            _Conflicts.Add(newConflict)
        Next
        ' AnalysisSetDataGroup is read last; like the other fields it keeps its current value when
        ' the element is absent.
        XmlNodeTemp = xmlNodeIn.SelectSingleNode("AnalysisSetDataGroup")
        If Not XmlNodeTemp Is Nothing Then _AnalysisSetDataGroup.ReadXml(XmlNodeTemp)
    End Sub

    'Standard routine to convert the object content to XML
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        Dim stringTemp As String

        ' When the schema check fails nothing is written at all, not even the GiveWayData wrapper,
        ' so the whole record is left out of the output.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            ' The wrapper tags use WriteLine but the children use Write, so all child elements of
            ' one record come out on a single line between them.
            writer.WriteLine("<GiveWayData>")

            ' Each field's text is inserted between its tags exactly as returned; an empty string
            ' gives a self-closing tag, so a value of "50" writes
            ' <PercentageOpposed>50</PercentageOpposed> and an empty value writes
            ' <PercentageOpposed/>.
            stringTemp = _SameAsMajorLink.WriteXml()
            If stringTemp = "" Then ' nothing here
                writer.Write("<SameAsMajorLink/>")
            Else
                writer.Write("<SameAsMajorLink>" + stringTemp + "</SameAsMajorLink>")
            End If
            stringTemp = _PercentageOpposed.SaveToXml()
            If stringTemp = "" Then ' nothing here
                writer.Write("<PercentageOpposed/>")
            Else
                writer.Write("<PercentageOpposed>" + stringTemp + "</PercentageOpposed>")
            End If
            stringTemp = _OpposedByConflict1Only.SaveToXml()
            If stringTemp = "" Then ' nothing here
                writer.Write("<OpposedByConflict1Only/>")
            Else
                writer.Write("<OpposedByConflict1Only>" + stringTemp + "</OpposedByConflict1Only>")
            End If
            ' FlowPcuNode and DistanceNode produce their text with ToXmlValue, IntNode and
            ' VisibilityRestrictedByType with SaveToXml, and BoolDataItem with WriteXml, mirroring
            ' the read methods used in WriteXml.
            stringTemp = _MaxFlowAtGiveWay.ToXmlValue()
            If stringTemp = "" Then ' nothing here
                writer.Write("<MaxFlowAtGiveWay/>")
            Else
                writer.Write("<MaxFlowAtGiveWay>" + stringTemp + "</MaxFlowAtGiveWay>")
            End If
            stringTemp = _MaxFlowAtGiveWayUnopposed.ToXmlValue()
            If stringTemp = "" Then ' nothing here
                writer.Write("<MaxFlowAtGiveWayUnopposed/>")
            Else
                writer.Write("<MaxFlowAtGiveWayUnopposed>" + stringTemp + "</MaxFlowAtGiveWayUnopposed>")
            End If
            stringTemp = _MaxCongestedCapacity.ToXmlValue()
            If stringTemp = "" Then ' nothing here
                writer.Write("<MaxCongestedCapacity/>")
            Else
                writer.Write("<MaxCongestedCapacity>" + stringTemp + "</MaxCongestedCapacity>")
            End If
            stringTemp = _UseRR67.WriteXml()
            If stringTemp = "" Then ' nothing here
                writer.Write("<UseRR67/>")
            Else
                writer.Write("<UseRR67>" + stringTemp + "</UseRR67>")
            End If
            stringTemp = _NumberOfStorageSpaces.SaveToXml()
            If stringTemp = "" Then ' nothing here
                writer.Write("<NumberOfStorageSpaces/>")
            Else
                writer.Write("<NumberOfStorageSpaces>" + stringTemp + "</NumberOfStorageSpaces>")
            End If
            stringTemp = _RadiusOfTurn.ToXmlValue()
            If stringTemp = "" Then ' nothing here
                writer.Write("<RadiusOfTurn/>")
            Else
                writer.Write("<RadiusOfTurn>" + stringTemp + "</RadiusOfTurn>")
            End If
            stringTemp = _VisibilityRestricted.WriteXml()
            If stringTemp = "" Then ' nothing here
                writer.Write("<VisibilityRestricted/>")
            Else
                writer.Write("<VisibilityRestricted>" + stringTemp + "</VisibilityRestricted>")
            End If
            stringTemp = _VisibilityRestrictedBy.SaveToXml()
            If stringTemp = "" Then ' nothing here
                writer.Write("<VisibilityRestrictedBy/>")
            Else
                writer.Write("<VisibilityRestrictedBy>" + stringTemp + "</VisibilityRestrictedBy>")
            End If
            ' MetaString text comes from GetXmlText; the read side uses ReadXml on the same
            ' element name.
            stringTemp = _VisibilityRestrictedByLink.GetXmlText()
            If stringTemp = "" Then ' nothing here
                writer.Write("<VisibilityRestrictedByLink/>")
            Else
                writer.Write("<VisibilityRestrictedByLink>" + stringTemp + "</VisibilityRestrictedByLink>")
            End If
            stringTemp = _VisibilityRestrictedByTrafficStream.GetXmlText()
            If stringTemp = "" Then ' nothing here
                writer.Write("<VisibilityRestrictedByTrafficStream/>")
            Else
                writer.Write("<VisibilityRestrictedByTrafficStream>" + stringTemp + "</VisibilityRestrictedByTrafficStream>")
            End If
            ' Conflicts go between VisibilityRestrictedByTrafficStream and AnalysisSetDataGroup,
            ' each writing its own markup in collection order; reading matches elements by name,
            ' so this order matters for the output layout, not for loading.
            For Each TheConflict As ExitLinkGiveWayConflict In _Conflicts
                TheConflict.WriteText(writer)
            Next
            ' With no text the group is still written as an empty element, so the element is
            ' present in the output even when it has no value.
            stringTemp = _AnalysisSetDataGroup.GetXmlText()
            If stringTemp = "" Then ' nothing here
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" + stringTemp + "</AnalysisSetDataGroup>")
            End If
            ' The closing wrapper is written only on the permitted path, matching the opening tag
            ' above.
            writer.WriteLine("</GiveWayData>")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Raised by Child_DataChanged whenever any child field or the conflict collection reports a
    ''' change.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler _
                            Implements Core.IHierarchyNode.DataChangedEvent

#Region "Properties"

    ''' <summary>
    ''' WithEvents lets this field appear in the Handles clause of Child_DataChanged; the handler is
    ''' attached whenever a constructor assigns the field and detached when Dispose sets it to
    ''' Nothing.
    ''' </summary>
    Private WithEvents _SameAsMajorLink As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property SameAsMajorLink() As DataTypes.BoolDataItem Implements IConflictHolder.SameAsMajorLink
        Get
            Return _SameAsMajorLink
        End Get
    End Property

    Private WithEvents _PercentageOpposed As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property PercentageOpposed() As DataTypes.IntNode Implements IConflictHolder.PercentageOpposed
        Get
            Return _PercentageOpposed
        End Get
    End Property

    Private WithEvents _OpposedByConflict1Only As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property OpposedByConflict1Only() As DataTypes.IntNode Implements IConflictHolder.OpposedByConflict1Only
        Get
            Return _OpposedByConflict1Only
        End Get
    End Property

    Private WithEvents _MaxFlowAtGiveWay As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MaxFlowAtGiveWay() As DataTypes.FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWay
        Get
            Return _MaxFlowAtGiveWay
        End Get
    End Property

    Private WithEvents _MaxFlowAtGiveWayUnopposed As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MaxFlowAtGiveWayUnopposed() As DataTypes.FlowPcuNode Implements IConflictHolder.MaxFlowAtGiveWayUnopposed
        Get
            Return _MaxFlowAtGiveWayUnopposed
        End Get
    End Property

    Private WithEvents _MaxCongestedCapacity As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MaxCongestedCapacity() As DataTypes.FlowPcuNode Implements IConflictHolder.MaxCongestedCapacity
        Get
            Return _MaxCongestedCapacity
        End Get
    End Property

    Private WithEvents _UseRR67 As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UseRR67() As DataTypes.BoolDataItem Implements IConflictHolder.UseRR67
        Get
            Return _UseRR67
        End Get
    End Property

    Private WithEvents _NumberOfStorageSpaces As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property NumberOfStorageSpaces() As DataTypes.IntNode Implements IConflictHolder.NumberOfStorageSpaces
        Get
            Return _NumberOfStorageSpaces
        End Get
    End Property

    Private WithEvents _RadiusOfTurn As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property RadiusOfTurn() As DataTypes.DistanceNode Implements IConflictHolder.RadiusOfTurn
        Get
            Return _RadiusOfTurn
        End Get
    End Property

    Private WithEvents _VisibilityRestricted As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property VisibilityRestricted() As DataTypes.BoolDataItem Implements IConflictHolder.VisibilityRestricted
        Get
            Return _VisibilityRestricted
        End Get
    End Property

    Private WithEvents _VisibilityRestrictedBy As VisibilityRestrictedByType
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property VisibilityRestrictedBy() As VisibilityRestrictedByType Implements IConflictHolder.VisibilityRestrictedBy
        Get
            Return _VisibilityRestrictedBy
        End Get
    End Property

    Private WithEvents _VisibilityRestrictedByLink As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property VisibilityRestrictedByLink() As Framework.DataModel.Types.MetaString Implements IConflictHolder.VisibilityRestrictedByLink
        Get
            Return _VisibilityRestrictedByLink
        End Get
    End Property

    Private WithEvents _VisibilityRestrictedByTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property VisibilityRestrictedByTrafficStream() As Framework.DataModel.Types.MetaString Implements IConflictHolder.VisibilityRestrictedByTrafficStream
        Get
            Return _VisibilityRestrictedByTrafficStream
        End Get
    End Property

    ''' <summary>
    ''' The same collection is exposed in two ways: as ISchemaEnumerable(Of IConflict) for
    ''' IConflictHolder, and as a typed sortable list through Conflicts.
    ''' </summary>
    Private WithEvents _Conflicts As Core.DataCollection(Of ExitLinkGiveWayConflict)
    Private ReadOnly Property IConflictHolder_Conflict() As Core.ISchemaEnumerable(Of IConflict) _
        Implements IConflictHolder.Conflict
        Get
            Return _Conflicts
        End Get
    End Property

    ''' <summary>
    ''' Unlike the single-value properties, this one is marked CollectionItem(True, True).
    ''' </summary>
    <Core.CollectionItem(True, True)> _
    Public ReadOnly Property Conflicts() As Core.ISortableList(Of ExitLinkGiveWayConflict)
        Get
            Return _Conflicts
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property



    ''' <summary>
    ''' Forwards the original sender and change arguments unchanged, so a listener on this record
    ''' sees which child changed rather than this record as the source.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal theData As Core.IDataChangeArgs) Handles _SameAsMajorLink.DataChangedEvent, _PercentageOpposed.DataChangedEvent, _OpposedByConflict1Only.DataChangedEvent, _MaxFlowAtGiveWay.DataChangedEvent, _MaxFlowAtGiveWayUnopposed.DataChangedEvent, _MaxCongestedCapacity.DataChangedEvent, _UseRR67.DataChangedEvent, _NumberOfStorageSpaces.DataChangedEvent, _RadiusOfTurn.DataChangedEvent, _VisibilityRestricted.DataChangedEvent, _VisibilityRestrictedBy.DataChangedEvent, _VisibilityRestrictedByLink.DataChangedEvent, _VisibilityRestrictedByTrafficStream.DataChangedEvent, _Conflicts.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, theData)
    End Sub
#End Region

End Class
End Namespace
