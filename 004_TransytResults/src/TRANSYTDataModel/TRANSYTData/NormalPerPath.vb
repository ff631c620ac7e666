' Represents one per-path record under a Normal parent, made of five child fields: an index
' attribute, a path identifier, stop and delay weightings, and an analysis set data group. The
' constructors build the children either by name under the parent's "PerPath" schema or from the
' schemas of an item being cloned. Merge pairs the cloning constructor with AddChild to produce a
' copy under another parent. WriteXml reads values in from an XML node, and WriteText writes a
' PerPath element to a stream only when PermittedTrafficChecker accepts the schema. Change events
' from every child are passed upward through DataChangedEvent.
#Region "Imports statements"

Imports Core
Imports DataTypes
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports SchemaModel
Imports System.IO
Imports System.Xml
Imports TransytResults
Imports Utilities
#End Region

Namespace TRANSYTDataModel.TRANSYTData
    Public Class NormalPerPath
        Implements IDisposable, IModelObject, IHasIndex, IMembershipItem

#Region "Declarations"

        ''' <summary>
        ''' Raised by OnChildDataChanged whenever any of the five children raises its own change
        ''' event. The child item and its args are passed on unchanged, so listeners further up see
        ''' the node that actually changed.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Links to parent(s)"

        ''' <summary>
        ''' Instance of the datamodel owner class for this item.
        ''' </summary>
        Private _Parent As Normal

#End Region

#Region "Schema declarations"

        ''' <summary>
        ''' Set once in a constructor, either as the "PerPath" child of the parent's schema or taken
        ''' from a cloned item. WriteText checks it before writing anything.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

#End Region

        ''' <summary>
        ''' Stored for IMembershipItem; this class only sets and returns the flag and never acts on
        ''' it itself.
        ''' </summary>
        Private _IsInCollection As Boolean = False

#Region "Private variables used for attribute/element Properties"

        ''' <summary>
        ''' Declared WithEvents, like the other four children, so that OnChildDataChanged receives
        ''' its change events.
        ''' </summary>
        Private WithEvents _AttIndex As ResultIntField

        Private WithEvents _PathID As MetaString

        Private WithEvents _StopWeighting As IntNode

        Private WithEvents _DelayWeighting As IntNode

        ''' <summary>
        ''' Unlike the other children, this one gets no default in the constructor and is mirrored
        ''' with AddChild rather than CopyFrom.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

#End Region

        Private _IsDisposed As Boolean

#End Region

#Region "Properties"

        Public ReadOnly Property Parent As Normal
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface implementation returning the same parent typed as IModelObject, while
        ''' the public Parent stays typed as Normal.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return _IsInCollection
            End Get
            Set(ByVal value As Boolean)
                _IsInCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Private, so the index is reachable only through the IHasIndex interface.
        ''' </summary>
        <CollectionItem(True, False)>
        Private ReadOnly Property Index As ResultIntField Implements IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PathID As MetaString
            Get
                Return _PathID
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property StopWeighting As IntNode
            Get
                Return _StopWeighting
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property DelayWeighting As IntNode
            Get
                Return _DelayWeighting
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

#End Region

#Region "public constructors"

        ''' <summary>
        ''' Only child items should use this method.
        ''' </summary>
        ''' <param name="parentIn">The parent item of this item.</param>
        Public Sub New(ByVal parentIn As Normal)

            ' Delegates to the two-argument constructor with defaults switched on.
            Me.New(parentIn, True)

        End Sub

        ''' <summary>
        ''' Only child items should use this method.
        ''' </summary>
        ''' <param name="parentIn">The parent item</param>
        ''' <param name="SetDefaults">Should the first level children be given their default values?</param>
        Public Sub New(ByVal parentIn As Normal, ByVal SetDefaults As Boolean)

            ' The parent must be assigned first because the schema lookup below goes through the
            ' parent's schema.
            _Parent = parentIn

            ' set up the schema for this new item
            _Schema = _Parent.Schema.Children("PerPath")

            ' create and (potentially) initialise any first level children
            _AttIndex = New ResultIntField(Me, "Index")
            _PathID = New MetaString(Me, "PathID")
            _StopWeighting = New IntNode(Me, "StopWeighting")
            _DelayWeighting = New IntNode(Me, "DelayWeighting")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Only four children receive initial values; AnalysisSetDataGroup keeps whatever its
            ' own constructor gives it. Passing False leaves all fields in their freshly
            ' constructed state.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathID)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_StopWeighting)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_DelayWeighting)
            End If

        End Sub

#End Region

#Region "Create stuff for a copy of an existing item"

        ''' <summary>
        ''' Creates an item with the same schema as the given item under the given parent.
        ''' </summary>
        ''' <param name="parentIn">The parent of this item.</param>
        ''' <param name="itemToClone">The item to clone.</param>
        Public Sub New(ByVal parentIn As Normal, ByVal itemToClone As NormalPerPath)

            ' Copies only the schemas of the item to clone, not its values; Merge fills the values
            ' afterwards through AddChild.
            _Parent = parentIn

            ' set up the schema for this new item
            _Schema = itemToClone.Schema

            ' create any first level children with the schema of the item to clone
            _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
            _PathID = New MetaString(Me, itemToClone._PathID.Schema)
            _StopWeighting = New IntNode(Me, itemToClone._StopWeighting.Schema)
            _DelayWeighting = New IntNode(Me, itemToClone._DelayWeighting.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

        End Sub

#End Region

#Region "Dispose"

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Children are disposed and released only on the first call with disposing True.
        ''' _IsDisposed is set even when disposing is False, and in that case the children and
        ''' parent are left untouched.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _PathID.Dispose()
                    _PathID = Nothing
                    _StopWeighting.Dispose()
                    _StopWeighting = Nothing
                    _DelayWeighting.Dispose()
                    _DelayWeighting = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _Parent = Nothing
                End If
            End If
            _IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Cleanup is already done, so the runtime is told not to finalize this object.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Merge routine"

        ''' <summary>
        ''' Creates a copy of this item under the given parent.
        ''' </summary>
        ''' <param name="parentIn">The parent of the copy.</param>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' CType throws an InvalidCastException if parentIn is not a Normal.
            Dim parentItem As Normal = CType(parentIn, Normal)
            ' The new item receives this item's schemas, and AddChild(Me) then mirrors this item's
            ' values into it.
            Dim newItem As NormalPerPath = New NormalPerPath(parentItem, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

#End Region

#Region "Clone routine"

        ''' <summary>
        ''' Used to mirror the values of the input item
        ''' </summary>
        ''' <param name="itemToCopy">The item to mirror.</param>
        Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

            ' CType throws if the given node is not a NormalPerPath.
            Dim source As NormalPerPath = CType(itemToCopy, NormalPerPath)

            ' all children
            _AttIndex.CopyFrom(source._AttIndex)
            _PathID.CopyFrom(source._PathID)
            _StopWeighting.CopyFrom(source._StopWeighting)
            _DelayWeighting.CopyFrom(source._DelayWeighting)
            _AnalysisSetDataGroup.AddChild(source._AnalysisSetDataGroup)

        End Sub

#End Region

#Region "Load from xml method"

        ''' <summary>
        ''' Initialise this instance from the given xml node.
        ''' </summary>
        ''' <param name="nodeToLoadFrom">The XmlNode to initialise from.</param>
        Public Sub WriteXml(ByVal nodeToLoadFrom As XmlNode) Implements IModelObject.WriteXml

            ' Lookups are XPath queries relative to nodeToLoadFrom. Index is read as an attribute
            ' (@Index) and the others as child elements. Any node that is absent is skipped, so
            ' that field keeps its current value.
            Dim parmNode As XmlNode

            ' attributes and children
            parmNode = nodeToLoadFrom.SelectSingleNode("@Index")
            If Not parmNode Is Nothing Then
                _AttIndex.LoadFromXml(parmNode)
            End If
            ' PathID and AnalysisSetDataGroup load through ReadXml, while the other children use
            ' LoadFromXml.
            parmNode = nodeToLoadFrom.SelectSingleNode("PathID")
            If Not parmNode Is Nothing Then
                _PathID.ReadXml(parmNode)
            End If
            parmNode = nodeToLoadFrom.SelectSingleNode("StopWeighting")
            If Not parmNode Is Nothing Then
                _StopWeighting.LoadFromXml(parmNode)
            End If
            parmNode = nodeToLoadFrom.SelectSingleNode("DelayWeighting")
            If Not parmNode Is Nothing Then
                _DelayWeighting.LoadFromXml(parmNode)
            End If
            parmNode = nodeToLoadFrom.SelectSingleNode("AnalysisSetDataGroup")
            If Not parmNode Is Nothing Then
                _AnalysisSetDataGroup.ReadXml(parmNode)
            End If

        End Sub

#End Region

#Region "Save as xml methods"

        ''' <summary>
        ''' Saves the contents of this instance as XML contents.
        ''' </summary>
        ''' <param name="streamIn">The stream to write to.</param>
        Public Sub WriteText(ByVal streamIn As StreamWriter) Implements IModelObject.WriteText

            ' If the schema is not permitted, nothing is written, not even an empty PerPath
            ' element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then ' check if data necessary

                streamIn.Write("<PerPath")

                ' write item level attributes
                streamIn.Write(" Index=""")
                ' Index goes into the opening tag as an attribute; for example, if ToXmlValue
                ' returns 3, the tag becomes <PerPath Index="3">.
                streamIn.Write(_AttIndex.ToXmlValue())
                streamIn.Write("""")

                streamIn.WriteLine(">")

                Dim tempValue As String

                tempValue = _PathID.GetXmlText()
                ' An empty value still produces a self-closing element, so the element is always
                ' present in the output and WriteXml will find it when the data is read back.
                If tempValue = "" Then
                    streamIn.Write("<PathID/>")
                Else
                    streamIn.Write("<PathID>" & tempValue & "</PathID>")
                End If

                ' The weightings are serialised with SaveToXml, whereas PathID and
                ' AnalysisSetDataGroup use GetXmlText.
                tempValue = _StopWeighting.SaveToXml()
                If tempValue = "" Then
                    streamIn.Write("<StopWeighting/>")
                Else
                    streamIn.Write("<StopWeighting>" & tempValue & "</StopWeighting>")
                End If

                tempValue = _DelayWeighting.SaveToXml()
                If tempValue = "" Then
                    streamIn.Write("<DelayWeighting/>")
                Else
                    streamIn.Write("<DelayWeighting>" & tempValue & "</DelayWeighting>")
                End If

                tempValue = _AnalysisSetDataGroup.GetXmlText()
                If tempValue = "" Then
                    streamIn.Write("<AnalysisSetDataGroup/>")
                Else
                    streamIn.Write("<AnalysisSetDataGroup>" & tempValue & "</AnalysisSetDataGroup>")
                End If

                ' The child elements are written on a single line between the opening tag line and
                ' this closing tag.
                streamIn.WriteLine("</PerPath>")
            End If
        End Sub

#End Region

#Region "Child change notification"

        ''' <summary>
        ''' One handler serves all five children; the item argument identifies which child changed.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal item As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _PathID.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(item, args)
        End Sub

#End Region

    End Class
End Namespace
