' Models one normal flow entry of an OD matrix flow result as a Type integer node and a NormalFlow
' PCU flow item, owned by an OdMatrixFlowResult parent. Construction looks up this entry's schema
' from the parent's schema and creates both child nodes, with optional defaults. Merge builds a
' copy under a new parent by cloning the child schemas and then copying values through AddChild.
' WriteXml loads the two children from XML sub-elements, and WriteText emits them as a NormalFlows
' element. Change events from either child are re-raised unchanged to this object's listeners.
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' Holds one normal flow entry, a Type and a NormalFlow value, under a OdMatrixFlowResult parent.
    ''' Changes in either child are re-raised to listeners of this object.
    ''' </summary>
    Public Class ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows
        Implements IDisposable, IModelObject, IMembershipItem, INormalFlowType

#Region "Data Members"
        Private mParent As OdMatrixFlowResult
        Private ReadOnly mSchema As SchemaElement
        Private mIsInCollection As Boolean = False
        ''' <summary>
        ''' Declared WithEvents so OnChildDataChanged is bound to whatever object the field holds;
        ''' assigning Nothing in Dispose also detaches that handler.
        ''' </summary>
        Private WithEvents _Type As IntNode
        Private WithEvents _NormalFlow As PcuFlowItem
        Private mDisposed As Boolean
#End Region

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Object Model"
        Public ReadOnly Property Parent() As OdMatrixFlowResult
            Get
                Return mParent
            End Get
        End Property

        Private ReadOnly Property ParentObject() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return mParent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return mSchema
            End Get
        End Property

        ''' <summary>
        ''' Only stored here; nothing in this class reads the flag.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return mIsInCollection
            End Get
            Set(ByVal value As Boolean)
                mIsInCollection = value
            End Set
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property [Type]() As IntNode Implements INormalFlowType.Type
            Get
                Return _Type
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property NormalFlow() As PcuFlowItem Implements INormalFlowType.NormalFlow
            Get
                Return _NormalFlow
            End Get
        End Property

#End Region

#Region "Construction"
        Public Sub New(ByVal parentIn As OdMatrixFlowResult)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As OdMatrixFlowResult, ByVal SetDefaults As Boolean)
            mParent = parentIn
            ' Dereferences parentIn at once, so a Nothing parent throws NullReferenceException,
            ' and the parent's schema must contain a "NormalFlows" child.
            mSchema = mParent.Schema.Children("NormalFlows")
            _Type = New IntNode(Me, "Type")
            _NormalFlow = New PcuFlowItem(Me, "NormalFlow")
            ' With False both nodes stay as their constructors left them, for callers that fill
            ' the values in afterwards.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Type)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlow)
            End If
        End Sub

        ''' <summary>
        ''' Takes schemas from itemToClone, not from the parent, and copies no values; Merge relies
        ''' on calling AddChild straight after to bring the values across.
        ''' </summary>
        Public Sub New(ByVal parentIn As OdMatrixFlowResult, ByVal itemToClone As ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)
            mParent = parentIn
            mSchema = itemToClone.Schema
            _Type = New IntNode(Me, itemToClone._Type.Schema)
            _NormalFlow = New PcuFlowItem(Me, itemToClone._NormalFlow.Schema)
        End Sub
#End Region

#Region "Disposal"
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return mDisposed
            End Get
        End Property

        ''' <summary>
        ''' mDisposed is set even when disposing is False, so a second call does nothing; children
        ''' and parent are released only on the disposing path.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not mDisposed Then
                If disposing Then
                    _Type.Dispose()
                    _Type = Nothing
                    _NormalFlow.Dispose()
                    _NormalFlow = Nothing
                    mParent = Nothing
                End If
            End If
            mDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Persistence"
        Public Function Merge(ByVal newParentObject As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As OdMatrixFlowResult = DirectCast(newParentObject, OdMatrixFlowResult)
            ' The new item is built under newParent first, so its children are already attached to
            ' it when AddChild copies the values into them.
            Dim newItem As ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows = New ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows(newParent, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows = DirectCast(source, ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)
            ' Each child copies from the matching child of the source; the cast throws
            ' InvalidCastException if source is another type.
            _Type.CopyFrom(other._Type)
            _NormalFlow.CopyFrom(other._NormalFlow)
        End Sub

        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            ' Reads rather than writes: each value is loaded from the matching sub-element, and a
            ' missing sub-element leaves that field unchanged.
            Dim typeNode As XmlNode = node.SelectSingleNode("Type")
            If typeNode IsNot Nothing Then
                _Type.LoadFromXml(typeNode)
            End If
            Dim normalFlowNode As XmlNode = node.SelectSingleNode("NormalFlow")
            If normalFlowNode IsNot Nothing Then
                _NormalFlow.LoadFromXml(normalFlowNode)
            End If
        End Sub

        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted, nothing is written at all, not even the enclosing
            ' tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
                writer.WriteLine("<NormalFlows>")
                ' An empty string gives a self-closing tag; a value text of "5" gives
                ' "<Type>5</Type>". Child tags use Write, so both sit on one line between the
                ' WriteLine-written outer tags.
                Dim value As String = _Type.SaveToXml()
                If value = "" Then
                    writer.Write("<Type/>")
                Else
                    writer.Write("<Type>" & value & "</Type>")
                End If
                value = _NormalFlow.ToXmlValue()
                If value = "" Then
                    writer.Write("<NormalFlow/>")
                Else
                    writer.Write("<NormalFlow>" & value & "</NormalFlow>")
                End If
                writer.WriteLine("</NormalFlows>")
            End If
        End Sub
#End Region

        ''' <summary>
        ''' The sender passed on is the child node that changed, not this object, so listeners can
        ''' tell which field raised it.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Type.DataChangedEvent, _NormalFlow.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
    End Class
End Namespace
