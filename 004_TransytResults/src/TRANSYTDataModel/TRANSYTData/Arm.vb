' Models one arm of an approach as a node in a schema-driven data hierarchy. The node holds four
' scalar meta fields (ID, Name, Description, TrafficNode) and two children, a
' TrafficStreamCollection and an ArmNetcon. Construction looks up the arm's schema under the
' parent Approach and passes the SetDefaults flag down, so the children initialise the same way.
' Copying takes two steps: Merge builds an empty shell with the clone constructor, then AddChild
' fills it from the source. WriteXml loads from an XML node, WriteText serialises to a stream, and
' each child's change event is re-raised so notifications bubble up the tree.
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

    Public Class Arm
        Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified

#Region " Generated code "
        ''' <summary>
        ''' Raised from ChildDataChanged whenever any owned field or child collection reports a
        ''' change, so listeners on the arm see changes from its whole subtree.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        Public ReadOnly Property Parent() As Approach
            Get
                Return _Parent
            End Get
        End Property
        Private _Parent As Approach
        Private ReadOnly Property Framework_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property
        Private ReadOnly _Schema As SchemaElement
        ''' <summary>
        ''' Plain flag with no side effects of its own; it only records whether the arm currently
        ''' sits in a collection.
        ''' </summary>
        Private _IsInCollection As Boolean = False
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return _IsInCollection
            End Get
            Set(ByVal value As Boolean)
                _IsInCollection = value
            End Set
        End Property
#Region " Declare ""ID"" "
        Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
        ''' <summary>
        ''' Public like the other items' IDs, so the data model's reflection finds it as the arm's key.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property Framework_ID() As Framework.DataModel.Types.MetaUniqueID Implements IUniquelyIdentified.UniqueID
            Get
                Return _ID
            End Get
        End Property
#End Region
#Region " Declare ""Name"" "
        Private WithEvents _Name As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements INamedItem.Name
            Get
                Return _Name
            End Get
        End Property
#End Region
#Region " Declare ""Description"" "
        Private WithEvents _Description As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString
            Get
                Return _Description
            End Get
        End Property
#End Region
#Region " Declare ""TrafficNode"" "
        Private WithEvents _TrafficNode As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property TrafficNode() As Framework.DataModel.Types.MetaString
            Get
                Return _TrafficNode
            End Get
        End Property
#End Region
#Region " Declare ""TrafficStreams"" "
        Private WithEvents _TrafficStreams As TrafficStreamCollection
        <CollectionItem(True, False)> _
        Public ReadOnly Property TrafficStreams() As TrafficStreamCollection
            Get
                Return _TrafficStreams
            End Get
        End Property
#End Region
        ''' <summary>
        ''' This field has no #Region like the fields above, but it is created, cloned, merged,
        ''' serialised and disposed in the same places as they are.
        ''' </summary>
        Private WithEvents _Netcon As ArmNetcon
        <CollectionItem(True, False)> _
        Public ReadOnly Property Netcon() As ArmNetcon
            Get
                Return _Netcon
            End Get
        End Property
        ''' <summary>
        ''' Defaults on: the four scalar fields are initialised, and the stream collection starts
        ''' with one default stream.
        ''' </summary>
        Public Sub New(ByVal parentIn As Approach)
            Me.New(parentIn, True)
        End Sub
        Public Sub New(ByVal parentIn As Approach, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' Requires the parent Approach's schema to have an "Arm" child; the fields below are
            ' then created against this node by name.
            _Schema = Me._Parent.Schema.Children("Arm")
            Me._ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
            Me._Name = New Framework.DataModel.Types.MetaString(Me, "Name")
            Me._Description = New Framework.DataModel.Types.MetaString(Me, "Description")
            Me._TrafficNode = New Framework.DataModel.Types.MetaString(Me, "TrafficNode")
            ' SetDefaults is forwarded, so with True the TrafficStreamCollection adds one default
            ' TrafficStream of its own.
            Me._TrafficStreams = New TrafficStreamCollection(Me, SetDefaults)
            Me._Netcon = New ArmNetcon(Me, SetDefaults)
            ' Only the four scalar fields are initialised here; the two children handle their own
            ' defaults from the flag they were given.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ID)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Name)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Description)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TrafficNode)
            End If
        End Sub
        ''' <summary>
        ''' Clone constructor: it reuses the source's schemas but copies no values, so the fields
        ''' and the stream collection start empty. Merge relies on a following AddChild to fill
        ''' them.
        ''' </summary>
        Public Sub New(ByVal parentIn As Approach, ByVal itemToClone As Arm)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            Me._ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
            Me._Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
            Me._Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
            Me._TrafficNode = New Framework.DataModel.Types.MetaString(Me, itemToClone._TrafficNode.Schema)
            Me._TrafficStreams = New TrafficStreamCollection(Me, itemToClone._TrafficStreams)
            Me._Netcon = New ArmNetcon(Me, itemToClone._Netcon)
        End Sub
        Private _IsDisposed As Boolean = False
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' The flag guard makes a second call a no-op. With disposing False nothing is released,
        ''' yet the object is still marked disposed.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._IsDisposed Then
                If disposing Then
                    Me._ID.Dispose()
                    ' Assigning Nothing to a WithEvents field also unhooks ChildDataChanged from
                    ' it, so a disposed child no longer raises events through this arm.
                    Me._ID = Nothing
                    Me._Name.Dispose()
                    Me._Name = Nothing
                    Me._Description.Dispose()
                    Me._Description = Nothing
                    Me._TrafficNode.Dispose()
                    Me._TrafficNode = Nothing
                    Me._TrafficStreams.Dispose()
                    Me._TrafficStreams = Nothing
                    Me._Netcon.Dispose()
                    Me._Netcon = Nothing
                    Me._Parent = Nothing
                End If
            End If
            Me._IsDisposed = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        ''' <summary>
        ''' Cloner is the new parent and must be an Approach, or DirectCast throws. For example,
        ''' merging arm A under approach B gives a new Arm whose Parent is B. It has A's schema and,
        ''' after AddChild, A's field values and merged streams.
        ''' </summary>
        Public Function Merge(ByVal Cloner As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentIn As Approach = DirectCast(Cloner, Approach)
            Dim NewClonee As New Arm(parentIn, Me)
            NewClonee.AddChild(Me)
            Return NewClonee
        End Function
        ''' <summary>
        ''' Fills this arm from another arm. Scalar fields are filled via CopyFrom, and the children
        ''' via their own AddChild; for the stream collection that clears the list and merges each
        ''' source stream in.
        ''' </summary>
        Public Sub AddChild(ByVal ItemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim NewClonee As Arm = DirectCast(ItemToClone, Arm)
            Me._ID.CopyFrom(NewClonee._ID)
            Me._Name.CopyFrom(NewClonee._Name)
            Me._Description.CopyFrom(NewClonee._Description)
            Me._TrafficNode.CopyFrom(NewClonee._TrafficNode)
            Me._TrafficStreams.AddChild(NewClonee._TrafficStreams)
            Me._Netcon.AddChild(NewClonee._Netcon)
        End Sub
        ''' <summary>
        ''' Reads, rather than writes, this arm from xmlNode. Each field is loaded from the child
        ''' element of the same name, and a missing element leaves that field as it was.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Dim tmpXmlNode As System.Xml.XmlNode
            tmpXmlNode = xmlNode.SelectSingleNode("ID")
            If Not tmpXmlNode Is Nothing Then
                Me._ID.ReadXml(tmpXmlNode)
            End If
            tmpXmlNode = xmlNode.SelectSingleNode("Name")
            If Not tmpXmlNode Is Nothing Then
                Me._Name.ReadXml(tmpXmlNode)
            End If
            tmpXmlNode = xmlNode.SelectSingleNode("Description")
            If Not tmpXmlNode Is Nothing Then
                Me._Description.ReadXml(tmpXmlNode)
            End If
            tmpXmlNode = xmlNode.SelectSingleNode("TrafficNode")
            If Not tmpXmlNode Is Nothing Then
                Me._TrafficNode.ReadXml(tmpXmlNode)
            End If
            tmpXmlNode = xmlNode.SelectSingleNode("TrafficStreams")
            If Not tmpXmlNode Is Nothing Then
                Me._TrafficStreams.WriteXml(tmpXmlNode)
            End If
            tmpXmlNode = xmlNode.SelectSingleNode("Netcon")
            If Not tmpXmlNode Is Nothing Then
                Me._Netcon.WriteXml(tmpXmlNode)
            End If
        End Sub
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' When the checker refuses this arm's schema, nothing at all is written, including the
            ' children.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then
                Dim tmpData As String
                streamWriter.WriteLine("<Arm>")
                ' An empty value becomes a self-closing tag: a Name of A1 gives <Name>A1</Name>,
                ' and an empty one gives <Name/>. The scalar fields use Write, so all four share
                ' one line after <Arm>.
                tmpData = Me._ID.GetXmlText
                If tmpData = "" Then
                    streamWriter.Write("<ID/>")
                Else
                    streamWriter.Write("<ID>" & tmpData & "</ID>")
                End If
                tmpData = Me._Name.GetXmlText
                If tmpData = "" Then
                    streamWriter.Write("<Name/>")
                Else
                    streamWriter.Write("<Name>" & tmpData & "</Name>")
                End If
                tmpData = Me._Description.GetXmlText
                If tmpData = "" Then
                    streamWriter.Write("<Description/>")
                Else
                    streamWriter.Write("<Description>" & tmpData & "</Description>")
                End If
                tmpData = Me._TrafficNode.GetXmlText
                If tmpData = "" Then
                    streamWriter.Write("<TrafficNode/>")
                Else
                    streamWriter.Write("<TrafficNode>" & tmpData & "</TrafficNode>")
                End If
                ' The stream collection applies its own permission check, so it may emit nothing
                ' even when the arm itself is written.
                Me._TrafficStreams.WriteText(streamWriter)
                Me._Netcon.WriteText(streamWriter)
                streamWriter.WriteLine("</Arm>")
            End If
        End Sub
        ''' <summary>
        ''' Handles all six owned members. The sender is passed through unchanged, so listeners see
        ''' the originating node rather than the arm.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _TrafficNode.DataChangedEvent, _TrafficStreams.DataChangedEvent, _Netcon.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region

        Public Function GetTrafficStream(ByVal stream As String) As TrafficStream
            ' Looks the stream up by its string key in the unique-indexed collection; the result
            ' for an unknown key depends on that collection's indexer.
            Return Me.TrafficStreams.TrafficStreams(stream)
        End Function

        ''' <summary>
        ''' Retrieve the traffic node that this arm corresponds to
        ''' </summary>
        Public ReadOnly Property TrafficNodeObj() As TrafficNode
            Get
                ' Resolves through two parent levels, the Approach and then its parent, using the
                ' TrafficNode string value as the lookup key. It fails after Dispose, because
                ' _Parent is then Nothing.
                Return Me.Parent.Parent.GetTrafficNode(Me.TrafficNode.Value)
            End Get
        End Property

    End Class

End Namespace
