' Holds the "Advanced" settings of a Normal parent: a dispersion type, two integer coefficients
' and an analysis-set data group. Each setting is a child node whose schema comes from the
' parent's "Advanced" schema entry. Construction either builds fresh children by name, optionally
' filling initial values, or copies only schemas from another instance. Merge pairs that copy
' constructor with AddChild to produce a clone carrying the source's values. WriteXml loads values
' from matching XML child elements, WriteText emits them as an <Advanced> element, and change
' events from any child are re-raised as this object's own DataChangedEvent.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
    Public Class NormalAdvanced
        Implements IDisposable

        Implements IModelObject

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


        ''' <summary>
        ''' Parent link set by both constructors and cleared on Dispose; exposed as the typed Parent
        ''' and, through the private ParentID, as IHierarchyNode.Parent.
        ''' </summary>
        Private _CollectionParent As Normal
        ReadOnly Property Parent As Normal
            Get
                Return _CollectionParent
            End Get
        End Property
        Private ReadOnly Property ParentID As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _CollectionParent
            End Get
        End Property

        ''' <summary>
        ''' Set once in a constructor, either from the parent's "Advanced" schema child or copied
        ''' from a clone source.
        ''' </summary>
        Private ReadOnly _TableSchema As SchemaElement

        ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Schema = _TableSchema
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so the Handles clause on DataChanged subscribes to it; assigning
        ''' Nothing in Dispose detaches that handler.
        ''' </summary>
        Private WithEvents _NormalDispersalType As DispersionTypeNode
        <CollectionItem(True, False)> ReadOnly Property NormalDispersalType As DispersionTypeNode
            Get
                Return _NormalDispersalType
            End Get
        End Property

        Private WithEvents _NormalDispersalCoefficient As IntNode
        <CollectionItem(True, False)> ReadOnly Property NormalDispersalCoefficient As IntNode
            Get
                Return _NormalDispersalCoefficient
            End Get
        End Property

        Private WithEvents _NormalTravelTimeCoefficient As IntNode
        <CollectionItem(True, False)> ReadOnly Property NormalTravelTimeCoefficient As IntNode
            Get
                Return _NormalTravelTimeCoefficient
            End Get
        End Property

        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        <CollectionItem(True, False)> ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Defaults SetDefaults to True, so plain construction yields initialized field values.
        ''' </summary>
        Sub New(ByVal parentIn As Normal)
            Me.New(parentIn, True)
        End Sub

        Sub New(ByVal parentIn As Normal, ByVal SetDefaults As Boolean)

            _CollectionParent = parentIn
            ' The parent must already be set and must expose a schema, because the table schema is
            ' looked up under "Advanced" before any child node is built.
            _TableSchema = _CollectionParent.Schema.Children("Advanced")
            _NormalDispersalType = New DispersionTypeNode(Me, "NormalDispersalType")
            _NormalDispersalCoefficient = New IntNode(Me, "NormalDispersalCoefficient")
            _NormalTravelTimeCoefficient = New IntNode(Me, "NormalTravelTimeCoefficient")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            ' Only the three value nodes receive initial values; the data group is left as
            ' constructed.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalDispersalType)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalDispersalCoefficient)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalTravelTimeCoefficient)

            End If

        End Sub

        ''' <summary>
        ''' Copies schemas only, not values; the new children start empty until AddChild fills them,
        ''' as Merge does.
        ''' </summary>
        Sub New(ByVal parentIn As Normal, ByVal itemToClone As NormalAdvanced)
            _CollectionParent = parentIn
            _TableSchema = itemToClone.Schema

            _NormalDispersalType = New DispersionTypeNode(Me, itemToClone._NormalDispersalType.Schema)
            _NormalDispersalCoefficient = New IntNode(Me, itemToClone._NormalDispersalCoefficient.Schema)
            _NormalTravelTimeCoefficient = New IntNode(Me, itemToClone._NormalTravelTimeCoefficient.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

        Private _disposed As Boolean
        ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Children are disposed and references dropped only when disposing is True; _disposed is
        ''' set either way, so a second call does nothing more.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Me._disposed = False Then
                If disposing = True Then
                    _NormalDispersalType.Dispose()
                    _NormalDispersalType = Nothing
                    _NormalDispersalCoefficient.Dispose()
                    _NormalDispersalCoefficient = Nothing
                    _NormalTravelTimeCoefficient.Dispose()
                    _NormalTravelTimeCoefficient = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _CollectionParent = Nothing
                End If
            End If
            _disposed = True
        End Sub


        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Casts the parent to Normal, which throws InvalidCastException for any other type, then
        ''' builds a schema-only copy and fills it from Me.
        ''' </summary>
        Function Merge(ByVal CollectionParentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentIn = CType(CollectionParentIn, Normal)
            Dim newClone As New NormalAdvanced(parentIn, Me)
            newClone.AddChild(Me)
            Return newClone
        End Function
        ''' <summary>
        ''' newItem must be a NormalAdvanced or the cast throws; leaf values are copied with
        ''' CopyFrom, while the data group merges through its own AddChild.
        ''' </summary>
        Sub AddChild(ByVal newItem As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim newClone As NormalAdvanced = CType(newItem, NormalAdvanced)
            _NormalDispersalType.CopyFrom(newClone._NormalDispersalType)
            _NormalDispersalCoefficient.CopyFrom(newClone._NormalDispersalCoefficient)
            _NormalTravelTimeCoefficient.CopyFrom(newClone._NormalTravelTimeCoefficient)
            _AnalysisSetDataGroup.AddChild(newClone._AnalysisSetDataGroup)


        End Sub
        ''' <summary>
        ''' Every element is optional: a missing child leaves that value untouched, so a node
        ''' containing only &lt;NormalDispersalCoefficient&gt; updates just that coefficient.
        ''' </summary>
        Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml
            Dim NormalDispersalTypeNode As XmlNode = xmlNode.SelectSingleNode("NormalDispersalType")
            If NormalDispersalTypeNode IsNot Nothing Then
                _NormalDispersalType.LoadFromXml(NormalDispersalTypeNode)
            End If
            Dim NormalDispersalCoefficientNode As XmlNode = xmlNode.SelectSingleNode("NormalDispersalCoefficient")
            If NormalDispersalCoefficientNode IsNot Nothing Then
                _NormalDispersalCoefficient.LoadFromXml(NormalDispersalCoefficientNode)
            End If
            Dim NormalTravelTimeCoefficientNode As XmlNode = xmlNode.SelectSingleNode("NormalTravelTimeCoefficient")
            If NormalTravelTimeCoefficientNode IsNot Nothing Then
                _NormalTravelTimeCoefficient.LoadFromXml(NormalTravelTimeCoefficientNode)
            End If
            Dim AnalysisSetDataGroupNode As XmlNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
            If AnalysisSetDataGroupNode IsNot Nothing Then
                ' The group reads its whole subtree with ReadXml instead of LoadFromXml.
                _AnalysisSetDataGroup.ReadXml(AnalysisSetDataGroupNode)
            End If

        End Sub
        Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted nothing is written at all, not even an empty
            ' <Advanced> element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _TableSchema) Then
                ' The outer tags use WriteLine while the fields use Write, so the four field
                ' elements share a single line.
                streamWriter.WriteLine("<Advanced>")
                ' The dispersion type is serialized through its StringNodeBase view; CType throws
                ' if the node cannot be converted.
                Dim StringOut As String = CType(_NormalDispersalType, DataTypes.StringNodeBase).SaveToXml()
                ' An empty value still produces a self-closing element, so every field element
                ' always appears in the output.
                If StringOut = "" Then
                    streamWriter.Write("<NormalDispersalType/>")
                Else
                    streamWriter.Write("<NormalDispersalType>" & StringOut & "</NormalDispersalType>")
                End If
                StringOut = _NormalDispersalCoefficient.SaveToXml()
                If StringOut = "" Then
                    streamWriter.Write("<NormalDispersalCoefficient/>")
                Else
                    streamWriter.Write("<NormalDispersalCoefficient>" & StringOut & "</NormalDispersalCoefficient>")
                End If
                StringOut = _NormalTravelTimeCoefficient.SaveToXml()
                If StringOut = "" Then
                    streamWriter.Write("<NormalTravelTimeCoefficient/>")
                Else
                    streamWriter.Write("<NormalTravelTimeCoefficient>" & StringOut & "</NormalTravelTimeCoefficient>")
                End If
                ' The group supplies its inner markup through GetXmlText, which is inserted
                ' between the tags as returned.
                StringOut = _AnalysisSetDataGroup.GetXmlText()
                If StringOut = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & StringOut & "</AnalysisSetDataGroup>")
                End If
                streamWriter.WriteLine("</Advanced>")

            End If
        End Sub


        ''' <summary>
        ''' Passes the sender and arguments on unchanged, so listeners see the originating child
        ''' node rather than this object.
        ''' </summary>
        Private Sub DataChanged(ByVal interface4 As IHierarchyNode, ByVal tcdc As IDataChangeArgs) Handles _NormalDispersalType.DataChangedEvent, _NormalDispersalCoefficient.DataChangedEvent, _NormalTravelTimeCoefficient.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(interface4, tcdc)
        End Sub

    End Class

End Namespace
