' Holds the data for a MajorRoadC section under a CrossRoad: four DistanceNode fields (crj_W,
' crj_WCR, crj_WCB, crj_VCB) and one AnalysisSetDataGroup item. The constructors create these
' children from the parent's schema or from a cloned item's schemas. Merge joins the cloning
' constructor to AddChild so the values move to a new parent. WriteXml loads the five values from
' an XmlNode, and WriteText emits them as tagged text. Change events from every child are
' re-raised through DataChangedEvent.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TransytResults
Imports TRANSYTDataModel.DataModel
Imports TRANSYTDataModel.TRANSYTEnums

#End Region

Namespace TRANSYTDataModel.TRANSYTData
Public Class MajorRoadC
    Implements IDisposable, IModelObject, IMembershipItem

    ''' <summary>
    ''' Raised by OnChildDataChanged with the originating child as sender, not this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Parent() As CrossRoad"
    Private parentRoad As CrossRoad
    Public ReadOnly Property Parent() As CrossRoad
        Get
            Return parentRoad
        End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return parentRoad
        End Get
    End Property


#End Region

#Region "Schema() As SchemaElement"
    ''' <summary>
    ''' Fixed at construction: either the "MajorRoadC" entry under the parent's schema or the schema
    ''' of the item being cloned.
    ''' </summary>
    Private ReadOnly schemaValue As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return schemaValue
        End Get
    End Property
#End Region

#Region "IsInCollection() As Boolean"

    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return isInCollectionValue
        End Get
        Set(value As Boolean)
            isInCollectionValue = value
        End Set
    End Property
    Private isInCollectionValue As Boolean = False
#End Region

#Region "Data exposed from this Class"

    ''' <summary>
    ''' Being WithEvents, this field carries OnChildDataChanged's subscription; assigning Nothing in
    ''' Dispose removes it.
    ''' </summary>
    Private WithEvents _crjW As DistanceNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property crjW As DistanceNode
        Get
            Return _crjW
        End Get
    End Property

    Private WithEvents _crjWCR As DistanceNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property crjWCR As DistanceNode
        Get
            Return _crjWCR
        End Get
    End Property

    Private WithEvents _crjWCB As DistanceNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property crjWCB As DistanceNode
        Get
            Return _crjWCB
        End Get
    End Property

    Private WithEvents _crjVCB As DistanceNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property crjVCB As DistanceNode
        Get
            Return _crjVCB
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(parentIn As CrossRoad)
        ' // -------------------------------------------------------------------------------------------------------
        ' // Create a new instance of myClass, setting default values where appropriate.
        ' //
        Me.New(parentIn, True)
    End Sub

    Public Sub New(parentIn As CrossRoad, SetDefaults As Boolean)
        ' // -------------------------------------------------------------------------------------------------------
        ' // Create a new instance of myClass, optionally setting default values.  
        ' //
        parentRoad = parentIn

        ' parentIn must not be Nothing, since its schema is read before any child is built.
        schemaValue = parentRoad.Schema.Children.Item("MajorRoadC")

        ' These element names match the ones WriteXml selects and WriteText writes.
        _crjW = New DistanceNode(Me, "crj_W")
        _crjWCR = New DistanceNode(Me, "crj_WCR")
        _crjWCB = New DistanceNode(Me, "crj_WCB")
        _crjVCB = New DistanceNode(Me, "crj_VCB")
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

        ' Defaults apply to the four distance fields only; AnalysisSetDataGroup keeps its
        ' constructed state. False skips all four.
        If SetDefaults Then
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._crjW)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._crjWCR)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._crjWCB)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._crjVCB)
        End If

    End Sub

    ''' <summary>
    ''' Builds matching structure without values: each schema comes from itemToClone, and parentIn's
    ''' schema is not looked up. Merge then calls AddChild to copy the values.
    ''' </summary>
    Public Sub New(parentIn As CrossRoad, itemToClone As MajorRoadC)
        ' // -------------------------------------------------------------------------------------------------------
        ' // Create a new instance of myClass, and setting values based on itemToClone
        ' //
        parentRoad = parentIn

        schemaValue = itemToClone.Schema

        _crjW = New DistanceNode(Me, itemToClone._crjW.Schema)
        _crjWCR = New DistanceNode(Me, itemToClone._crjWCR.Schema)
        _crjWCB = New DistanceNode(Me, itemToClone._crjWCB.Schema)
        _crjVCB = New DistanceNode(Me, itemToClone._crjVCB.Schema)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

    End Sub

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property
    Private disposedValue As Boolean
    ''' <summary>
    ''' Disposing of True releases the five children and clears them and the parent link.
    ''' disposedValue is set in both cases, so a second call, even with True after False, does
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me._crjW.Dispose()
                Me._crjW = Nothing
                Me._crjWCR.Dispose()
                Me._crjWCR = Nothing
                Me._crjWCB.Dispose()
                Me._crjWCB = Nothing
                Me._crjVCB.Dispose()
                Me._crjVCB = Nothing
                Me._AnalysisSetDataGroup.Dispose()
                Me._AnalysisSetDataGroup = Nothing

                Me.parentRoad = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Throws InvalidCastException unless newParentItem is a CrossRoad. Structure comes from the
    ''' cloning constructor, and values come from AddChild.
    ''' </summary>
    Public Function Merge(newParentItem As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParent As CrossRoad = DirectCast(newParentItem, CrossRoad)
        Dim copy As MajorRoadC = New MajorRoadC(newParent, Me)
        copy.AddChild(Me)
        Return copy
    End Function

    ''' <summary>
    ''' Copies rather than attaches: distance fields take source's values via CopyFrom, and the
    ''' group uses AddChild. source must be a MajorRoadC or DirectCast throws.
    ''' </summary>
    Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim other As MajorRoadC = DirectCast(source, MajorRoadC)
        _crjW.CopyFrom(other._crjW)
        _crjWCR.CopyFrom(other._crjWCR)
        _crjWCB.CopyFrom(other._crjWCB)
        _crjVCB.CopyFrom(other._crjVCB)
        _AnalysisSetDataGroup.AddChild(other._AnalysisSetDataGroup)
    End Sub

    ''' <summary>
    ''' Fills fields from node's child elements named as in WriteText. Any element that is absent
    ''' leaves its field as it was, so a node holding only crj_WCB changes only crj_WCB.
    ''' </summary>
    Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
        Dim crjWNode As XmlNode = node.SelectSingleNode("crj_W")
        If crjWNode IsNot Nothing Then
            _crjW.LoadFromXml(crjWNode)
        End If
        Dim crjWCRNode As XmlNode = node.SelectSingleNode("crj_WCR")
        If crjWCRNode IsNot Nothing Then
            _crjWCR.LoadFromXml(crjWCRNode)
        End If
        Dim crjWCBNode As XmlNode = node.SelectSingleNode("crj_WCB")
        If crjWCBNode IsNot Nothing Then
            _crjWCB.LoadFromXml(crjWCBNode)
        End If
        Dim crjVCBNode As XmlNode = node.SelectSingleNode("crj_VCB")
        If crjVCBNode IsNot Nothing Then
            _crjVCB.LoadFromXml(crjVCBNode)
        End If
        Dim groupNode As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
        If groupNode IsNot Nothing Then
            _AnalysisSetDataGroup.ReadXml(groupNode)
        End If
    End Sub

    ''' <summary>
    ''' Emits nothing when IsSchemaPermitted rejects this object and its schema. Otherwise the
    ''' MajorRoadC open and close tags take their own lines, with the five elements written together
    ''' on one line between them.
    ''' </summary>
    Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaValue) Then
            writer.WriteLine("<MajorRoadC>")
            Dim text As String = _crjW.ToXmlValue()
            ' Empty text gives a self-closing element, so each element is present in every written
            ' block. A value text of 40, for example, gives <crj_W>40</crj_W>. The text is written
            ' unchanged between the tags.
            If text = "" Then
                writer.Write("<crj_W/>")
            Else
                writer.Write("<crj_W>" & text & "</crj_W>")
            End If
            text = _crjWCR.ToXmlValue()
            If text = "" Then
                writer.Write("<crj_WCR/>")
            Else
                writer.Write("<crj_WCR>" & text & "</crj_WCR>")
            End If
            text = _crjWCB.ToXmlValue()
            If text = "" Then
                writer.Write("<crj_WCB/>")
            Else
                writer.Write("<crj_WCB>" & text & "</crj_WCB>")
            End If
            text = _crjVCB.ToXmlValue()
            If text = "" Then
                writer.Write("<crj_VCB/>")
            Else
                writer.Write("<crj_VCB>" & text & "</crj_VCB>")
            End If
            ' Uses GetXmlText for the group but applies the same self-closing rule for empty text.
            text = _AnalysisSetDataGroup.GetXmlText()
            If text = "" Then
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" & text & "</AnalysisSetDataGroup>")
            End If
            writer.WriteLine("</MajorRoadC>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all five children through the Handles clause.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _crjW.DataChangedEvent, _crjWCR.DataChangedEvent, _crjWCB.DataChangedEvent, _crjVCB.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
