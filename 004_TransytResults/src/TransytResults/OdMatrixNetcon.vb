' Stores an ODMatrix's Netcon position as a single MetaVector node under the parent's "Netcon"
' schema element. The constructor creates the vector and optionally sets its default value, while
' the cloning constructor copies only the schema. Merge pairs that cloning constructor with
' AddChild to copy the position under a new ODMatrix. WriteXml loads the position from a Position
' sub-element, WriteText emits a Netcon element, and the vector's change events are re-raised to
' this object's listeners.
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports Utilities

Namespace TransytResults
    Public Class OdMatrixNetcon
        Implements IDisposable, IModelObject, INetconItem

#Region "Data Members"
        Private mParent As ODMatrix
        Private ReadOnly mSchema As SchemaElement
        ''' <summary>
        ''' WithEvents binds this field to OnChildDataChanged; setting it to Nothing on dispose
        ''' detaches the handler.
        ''' </summary>
        Private WithEvents _Position As MetaVector
        Private mDisposed As Boolean
#End Region

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Object Model"
        Public ReadOnly Property Parent() As ODMatrix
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

        <CollectionItem(True, False)>
        Public ReadOnly Property Position() As MetaVector Implements INetconItem.Position
            Get
                Return _Position
            End Get
        End Property

#End Region

#Region "Construction"
        Public Sub New(ByVal parentIn As ODMatrix)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As ODMatrix, ByVal SetDefaults As Boolean)
            mParent = parentIn
            ' Fails if parentIn is Nothing, since the parent's schema is read at once.
            mSchema = mParent.Schema.Children("Netcon")
            _Position = New MetaVector(Me, "Position")
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
            End If
        End Sub

        ''' <summary>
        ''' Builds an empty vector from the source's schema; the position value is copied only when
        ''' AddChild runs, as Merge does next.
        ''' </summary>
        Public Sub New(ByVal parentIn As ODMatrix, ByVal itemToClone As OdMatrixNetcon)
            mParent = parentIn
            mSchema = itemToClone.Schema
            _Position = New MetaVector(Me, itemToClone._Position.Schema)
        End Sub
#End Region

#Region "Disposal"
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return mDisposed
            End Get
        End Property

        ''' <summary>
        ''' Disposal runs once; the flag is set whether or not disposing is True, but the vector and
        ''' parent are released only when it is.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not mDisposed Then
                If disposing Then
                    _Position.Dispose()
                    _Position = Nothing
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
            Dim newParent As ODMatrix = DirectCast(newParentObject, ODMatrix)
            Dim newItem As OdMatrixNetcon = New OdMatrixNetcon(newParent, Me)
            ' AddChild must follow the cloning constructor, which leaves the position without the
            ' source's value.
            newItem.AddChild(Me)
            Return newItem
        End Function

        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As OdMatrixNetcon = DirectCast(source, OdMatrixNetcon)
            ' The cast throws InvalidCastException for any source that is not an OdMatrixNetcon.
            _Position.CopyFrom(other._Position)
        End Sub

        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            ' Loads the position from XML; if the node has no Position element the current value
            ' is kept.
            Dim positionNode As XmlNode = node.SelectSingleNode("Position")
            If positionNode IsNot Nothing Then
                _Position.LoadFromXml(positionNode)
            End If
        End Sub

        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            ' Nothing is written, including the Netcon tags, when the schema is not permitted.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
                writer.WriteLine("<Netcon>")
                ' An empty result gives "<Position/>"; otherwise the text goes between Position
                ' tags, on the line before "</Netcon>".
                Dim value As String = _Position.SaveToXml()
                If value = "" Then
                    writer.Write("<Position/>")
                Else
                    writer.Write("<Position>" & value & "</Position>")
                End If
                writer.WriteLine("</Netcon>")
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Re-raised with the vector as sender, so listeners see the node that actually changed.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Position.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
