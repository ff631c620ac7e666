' Holds one CFP graph entry of a results collection as four child fields: an integer index, a
' graph type setting, a CSV list of links and traffic streams, and a layout type setting. A graph
' is created either fresh from its parent collection's schema, optionally with default values, or
' as a structural copy of another graph. After a copy, Merge fills in the values through AddChild.
' WriteXml loads field values from an XML node, while WriteText streams the graph out as XML text
' when its schema is permitted. Change events from the four fields are re-raised as this graph's
' own event, and Dispose releases the fields and the parent reference.
Namespace TRANSYTDataModel.TRANSYTData
    Public Class CFPGraph
        Implements IDisposable
        Implements Core.IModelObject
        Implements Framework.DataModel.IHasIndex
        Implements Core.IMembershipItem

        ''' <summary>
        ''' Raised with the original sender and arguments whenever any of the four child fields
        ''' reports a change, so listeners on the graph see field-level changes.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Cleared to Nothing by Dispose, so Parent returns Nothing after disposal.
        ''' </summary>
        Private _Parent As TransytResults.CfpGraphCollection
        ''' <summary>
        ''' Fixed at construction: either looked up from the parent's schema or shared with the
        ''' graph being cloned.
        ''' </summary>
        Private ReadOnly _Schema As SchemaModel.SchemaElement
        Private _IsInCollection As Boolean = False

        Public ReadOnly Property Parent As TransytResults.CfpGraphCollection
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same collection through the hierarchy interface only, typed as a model
        ''' object.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return _IsInCollection
            End Get
            Set(value As Boolean)
                _IsInCollection = value
            End Set
        End Property

#Region "Constructors"
        ''' <summary>
        ''' Creates a graph whose fields start from their default values.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.CfpGraphCollection)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, since its schema is read at once. When SetDefaults is
        ''' False the fields are created but not initialised, leaving their values to a later load
        ''' or copy.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.CfpGraphCollection, SetDefaults As Boolean)
            _Parent = parentIn
            ' The graph's schema is the child named CFPGraph under the collection's schema, and
            ' each field below finds its own schema by its name.
            _Schema = _Parent.Schema.Children("CFPGraph")

            _AttIndex = New DataTypes.ResultIntField(Me, "Index")
            _GraphType = New TransytResults.GraphTypeSetting(Me, "GraphType")
            _LinksAndTrafficStreams = New Framework.DataModel.Types.MetaCSV(Me, "LinksAndTrafficStreams")
            _LayoutType = New TransytResults.LayoutTypeSetting(Me, "LayoutType")

            If SetDefaults Then
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_GraphType)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinksAndTrafficStreams)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LayoutType)
            End If
        End Sub

        ''' <summary>
        ''' Builds fields with the same schemas as itemToClone but copies none of its values, which
        ''' is why Merge calls AddChild afterwards. The parent is the new collection, not the clone
        ''' source's parent.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.CfpGraphCollection, itemToClone As CFPGraph)
            _Parent = parentIn
            _Schema = itemToClone.Schema

            _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
            _GraphType = New TransytResults.GraphTypeSetting(Me, itemToClone._GraphType.Schema)
            _LinksAndTrafficStreams = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._LinksAndTrafficStreams.Schema)
            _LayoutType = New TransytResults.LayoutTypeSetting(Me, itemToClone._LayoutType.Schema)

        End Sub
#End Region 'Constructors


#Region " IDisposable "
        '''<summary>Has Dispose Already Been Called</summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        '''<summary>Protected Implementation of Dispose.</summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second call does nothing, so the fields are disposed at most once.
            If Not Me._IsDisposed Then
                ' Setting each WithEvents field to Nothing also detaches OnChildDataChanged from
                ' it.
                If disposing Then
                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _GraphType.Dispose()
                    _GraphType = Nothing
                    _LinksAndTrafficStreams.Dispose()
                    _LinksAndTrafficStreams = Nothing
                    _LayoutType.Dispose()
                    _LayoutType = Nothing


                    _Parent = Nothing

                End If
            End If
            ' Set even when disposing is False, so IsDisposed reports True after either path.
            Me._IsDisposed = True
        End Sub

        ''' <summary>
        ''' Clears down any mappings/references that could lead to memory leaks
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Cleanup has already run through Dispose(True), so finalization is skipped.
            GC.SuppressFinalize(Me)
        End Sub

#End Region '' IDisposable 


#Region " Overrides "
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' Throws InvalidCastException if parentIn is not a CfpGraphCollection. For example,
            ' merging a graph into collection B returns a new graph owned by B with the same
            ' schemas and copies of all four field values. The original graph is left unchanged.
            Dim newParent As TransytResults.CfpGraphCollection = DirectCast(parentIn, TransytResults.CfpGraphCollection)
            Dim newCFPGraph As New CFPGraph(newParent, Me)
            newCFPGraph.AddChild(Me)
            Return newCFPGraph
        End Function

        ''' <summary>
        ''' Copies values field by field from another CFPGraph. Both graphs must still hold their
        ''' fields, which means neither may be disposed, and the cast fails for any other node type.
        ''' </summary>
        Public Sub AddChild(ByVal originalNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim original As CFPGraph = DirectCast(originalNode, CFPGraph)
            _AttIndex.CopyFrom(original._AttIndex)
            _GraphType.CopyFrom(original._GraphType)
            _LinksAndTrafficStreams.CopyFrom(original._LinksAndTrafficStreams)
            _LayoutType.CopyFrom(original._LayoutType)

        End Sub

        ''' <summary>
        ''' Loads values from the given node. Index comes from an attribute and the other three
        ''' fields come from child elements. Any attribute or element that is absent leaves that
        ''' field's current value as it was.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim xmlAttrib As System.Xml.XmlNode
            Dim xmlSubNode As System.Xml.XmlNode

            xmlAttrib = xmlNode.SelectSingleNode("@Index")
            If xmlAttrib IsNot Nothing Then _AttIndex.LoadFromXml(xmlAttrib)
            xmlSubNode = xmlNode.SelectSingleNode("GraphType")
            If xmlSubNode IsNot Nothing Then _GraphType.LoadFromXml(xmlSubNode)
            xmlSubNode = xmlNode.SelectSingleNode("LinksAndTrafficStreams")
            ' The CSV field is read with ReadXml, whereas the setting fields use LoadFromXml.
            If xmlSubNode IsNot Nothing Then _LinksAndTrafficStreams.ReadXml(xmlSubNode)
            xmlSubNode = xmlNode.SelectSingleNode("LayoutType")
            If xmlSubNode IsNot Nothing Then _LayoutType.LoadFromXml(xmlSubNode)
        End Sub

        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            ' When the schema is not permitted nothing is written at all, not even an empty
            ' CFPGraph element.
            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.Write("<CFPGraph")
                streamWriter.Write(" Index=""")
                streamWriter.Write(_AttIndex.ToXmlValue())
                streamWriter.Write("""")
                streamWriter.WriteLine(">")

                Dim VarString As String
                VarString = CType(_GraphType, DataTypes.StringNodeBase).SaveToXml()
                ' An empty value is written as a self-closing element, so this element appears in
                ' the output either way. For example, an empty GraphType gives <GraphType/>.
                If VarString = "" Then
                    streamWriter.Write("<GraphType/>")
                Else
                    streamWriter.Write("<GraphType>" & VarString & "</GraphType>")
                End If

                VarString = _LinksAndTrafficStreams.WriteXml()
                If VarString = "" Then
                    streamWriter.Write("<LinksAndTrafficStreams/>")
                Else
                    streamWriter.Write("<LinksAndTrafficStreams>" & VarString & "</LinksAndTrafficStreams>")
                End If

                VarString = CType(_LayoutType, DataTypes.StringNodeBase).SaveToXml()
                If VarString = "" Then
                    streamWriter.Write("<LayoutType/>")
                Else
                    streamWriter.Write("<LayoutType>" & VarString & "</LayoutType>")
                End If

                ' The three child elements share one line. Only the opening and closing tags end
                ' with a newline.
                streamWriter.WriteLine("</CFPGraph>")
            End If
        End Sub

        ''' <summary>
        ''' Handles all four WithEvents fields and passes the changed field, not this graph, as the
        ''' sender.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _GraphType.DataChangedEvent, _LinksAndTrafficStreams.DataChangedEvent, _LayoutType.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub


#End Region


#Region " Public Properties "

        ''' <summary>
        ''' Backing field for the index. Because the Index property is private, code outside this
        ''' class reaches it only through the IHasIndex interface.
        ''' </summary>
        Private WithEvents _AttIndex As DataTypes.ResultIntField

        <Core.CollectionItem(True, False)>
        Private ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        Private WithEvents _GraphType As TransytResults.GraphTypeSetting

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property GraphType() As TransytResults.GraphTypeSetting
            Get
                Return _GraphType
            End Get
        End Property

        Private WithEvents _LinksAndTrafficStreams As Framework.DataModel.Types.MetaCSV
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property LinksAndTrafficStreams() As Framework.DataModel.Types.MetaCSV
            Get
                Return _LinksAndTrafficStreams
            End Get
        End Property

        Private WithEvents _LayoutType As TransytResults.LayoutTypeSetting
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property LayoutType() As TransytResults.LayoutTypeSetting
            Get
                Return _LayoutType
            End Get
        End Property

#End Region '' Public Properties

    End Class

End Namespace
