' Stores the drawn shape of one link and moves it between the model tree, XML input and XML text
' output. The bend collection is a nested object with its own construction, loading, writing,
' copying and disposal calls. The UFS value and the four vectors are single fields. Every
' operation here handles the collection first and then those five fields in the same fixed order.
' Copying takes two steps: the clone constructor builds the children, then AddChild fills in their
' values, which is how Merge produces a copy. WriteText emits the Netcon element using the names
' WriteXml looks for, and Dispose releases all six children and the parent link.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types
Namespace TransytResults
    ''' <summary>
    ''' Shape record for a link under a ExitLinkSourcesSource parent. It holds a bend collection, the UFS
    ''' value and four Bezier vectors: start and end positions with their projections. Child changes
    ''' are passed up through DataChangedEvent.
    ''' </summary>
    Public Class NetconSettings
        Implements IDisposable
        Implements IModelObject
        Implements ILinkGeometry
#Region " Member Variables"
        ''' <summary>
        ''' Raised only from Child_DataChanged with the originating child as sender, so listeners
        ''' can tell which part of the shape changed.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Cleared by Dispose; both Parent and the IHierarchyNode view return this reference.
        ''' </summary>
        Private m_Parent As ExitLinkSourcesSource
        ''' <summary>
        ''' Set once: either the parent's "Netcon" schema child or, when cloning, the source's
        ''' schema.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement
#End Region
#Region " Constructors/Destructors"
        ''' <summary>
        ''' Same as passing SetDefaults True, so the collection and all five fields start from
        ''' defaults.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkSourcesSource)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' The parent must not be Nothing, and its schema must have a "Netcon" child. The bend
        ''' collection receives SetDefaults directly instead of going through InitializeFieldValue like the
        ''' other fields.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkSourcesSource, ByVal SetDefaults As Boolean)
            Me.m_Parent = parentIn
            Me.m_Schema = Me.m_Parent.Schema.Children("Netcon")
            ' Created before the other fields with Me as owner; because _Bends is WithEvents, this
            ' assignment also subscribes Child_DataChanged to the collection's changes.
            Me._Bends = New ExitLinkSourceNetconBends(Me, SetDefaults)
            Me._UFS = New DoubleField(Me, "UFS")
            Me._BezierStrPos = New MetaVector(Me, "BezierStrPos")
            Me._BezierStrProjection = New MetaVector(Me, "BezierStrProjection")
            Me._BezierEndPos = New MetaVector(Me, "BezierEndPos")
            Me._BezierEndProjection = New MetaVector(Me, "BezierEndProjection")
            ' Only UFS and the four vectors are initialised here; none of them depends on another,
            ' so their order does not matter.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UFS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierStrPos)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierStrProjection)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierEndPos)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierEndProjection)
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds each field from the source field's schema and the collection from the source
        ''' collection; no defaults are applied and the parent's schema is never read.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkSourcesSource, ByVal itemToClone As NetconSettings)
            Me.m_Parent = parentIn
            Me.m_Schema = itemToClone.Schema
            Me._Bends = New ExitLinkSourceNetconBends(Me, itemToClone._Bends)
            Me._UFS = New DoubleField(Me, itemToClone._UFS.Schema)
            Me._BezierStrPos = New MetaVector(Me, itemToClone._BezierStrPos.Schema)
            Me._BezierStrProjection = New MetaVector(Me, itemToClone._BezierStrProjection.Schema)
            Me._BezierEndPos = New MetaVector(Me, itemToClone._BezierEndPos.Schema)
            Me._BezierEndProjection = New MetaVector(Me, itemToClone._BezierEndProjection.Schema)
        End Sub
#End Region
#Region " Properties not used in serialisation"
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me.m_IsDisposed
            End Get
        End Property
        Public ReadOnly Property Parent() As ExitLinkSourcesSource
            Get
                Return Me.m_Parent
            End Get
        End Property
        ''' <summary>
        ''' Explicit interface member: IHierarchyNode callers get the same parent typed as
        ''' IModelObject, while Parent keeps the concrete type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return Me.m_Parent
            End Get
        End Property
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return Me.m_Schema
            End Get
        End Property
#End Region
#Region " Properties used in serialisation"
#Region "member variable ExitLinkSourceNetconBends Bends"
        ''' <summary>
        ''' As a WithEvents field, reassigning it, including to Nothing in Dispose, changes or
        ''' removes the subscription held by Child_DataChanged.
        ''' </summary>
        Private WithEvents _Bends As ExitLinkSourceNetconBends
        ''' <summary>
        ''' ILinkGeometry sees the bends as IBendCollection. The public Bends property returns the
        ''' same object as ExitLinkSourceNetconBends.
        ''' </summary>
        Private ReadOnly Property ILinkGeometry_Bends() As IBendCollection Implements ILinkGeometry.Bends
            Get
                Return Me._Bends
            End Get
        End Property
        <CollectionItem(True, False)> _
        Public ReadOnly Property Bends() As ExitLinkSourceNetconBends
            Get
                Return Me._Bends
            End Get
        End Property
#End Region
#Region "member variable DoubleField UFS"
        Private WithEvents _UFS As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property UFS() As DoubleField Implements ILinkGeometry.UFS
            Get
                Return Me._UFS
            End Get
        End Property
#End Region
#Region "member variable MetaVector BezierStrPos"
        Private WithEvents _BezierStrPos As MetaVector
        <CollectionItem(True, False)> _
        Public ReadOnly Property BezierStrPos() As MetaVector Implements ILinkGeometry.BezierStrPos
            Get
                Return Me._BezierStrPos
            End Get
        End Property
#End Region
#Region "member variable MetaVector BezierStrProjection"
        Private WithEvents _BezierStrProjection As MetaVector
        <CollectionItem(True, False)> _
        Public ReadOnly Property BezierStrProjection() As MetaVector Implements ILinkGeometry.BezierStrProjection
            Get
                Return Me._BezierStrProjection
            End Get
        End Property
#End Region
#Region "member variable MetaVector BezierEndPos"
        Private WithEvents _BezierEndPos As MetaVector
        <CollectionItem(True, False)> _
        Public ReadOnly Property BezierEndPos() As MetaVector Implements ILinkGeometry.BezierEndPos
            Get
                Return Me._BezierEndPos
            End Get
        End Property
#End Region
#Region "member variable MetaVector BezierEndProjection"
        Private WithEvents _BezierEndProjection As MetaVector
        <CollectionItem(True, False)> _
        Public ReadOnly Property BezierEndProjection() As MetaVector Implements ILinkGeometry.BezierEndProjection
            Get
                Return Me._BezierEndProjection
            End Get
        End Property
#End Region
#End Region
#Region " IDisposable"
        Private m_IsDisposed As Boolean
        ''' <summary>
        ''' The m_IsDisposed guard makes repeated calls harmless; children are released only when
        ''' disposing is True, but the flag is set either way.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_IsDisposed Then
                If disposing Then
                    Me._Bends.Dispose()
                    ' Setting a WithEvents field to Nothing unhooks Child_DataChanged, so the
                    ' disposed collection no longer reports through this object.
                    Me._Bends = Nothing
                    Me._UFS.Dispose()
                    Me._UFS = Nothing
                    Me._BezierStrPos.Dispose()
                    Me._BezierStrPos = Nothing
                    Me._BezierStrProjection.Dispose()
                    Me._BezierStrProjection = Nothing
                    Me._BezierEndPos.Dispose()
                    Me._BezierEndPos = Nothing
                    Me._BezierEndProjection.Dispose()
                    Me._BezierEndProjection = Nothing
                    ' After disposal, Parent and the IHierarchyNode view return Nothing, and every
                    ' child property returns Nothing too.
                    Me.m_Parent = Nothing
                End If
            End If
            Me.m_IsDisposed = True
        End Sub
        Public Sub Dispose() Implements System.IDisposable.Dispose
            Me.Dispose(True)
            ' Cleanup has already run, so the runtime is told not to finalize this object.
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#Region " Create copy"
        ''' <summary>
        ''' parentIn is converted implicitly to ExitLinkSourcesSource, so any other parent type throws
        ''' InvalidCastException. The clone constructor creates the structure first, then AddChild
        ''' copies the values.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentCast As ExitLinkSourcesSource = parentIn
            Dim newClone As New NetconSettings(parentCast, Me)
            newClone.AddChild(Me)
            ' Nothing here adds the clone to parentCast; the caller decides where it is stored.
            Return newClone
        End Function
        Public Sub AddChild(ByVal itemToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Implicit conversion: an IHierarchyNode that is not a NetconSettings throws
            ' InvalidCastException before anything is copied.
            Dim itemCast As NetconSettings = itemToCopyFrom
            ' The collection is merged through its own AddChild, while UFS and the four vectors
            ' are overwritten with CopyFrom; this fails on a disposed object, whose fields are
            ' Nothing.
            Me._Bends.AddChild(itemCast._Bends)
            Me._UFS.CopyFrom(itemCast._UFS)
            Me._BezierStrPos.CopyFrom(itemCast._BezierStrPos)
            Me._BezierStrProjection.CopyFrom(itemCast._BezierStrProjection)
            Me._BezierEndPos.CopyFrom(itemCast._BezierEndPos)
            Me._BezierEndProjection.CopyFrom(itemCast._BezierEndProjection)
        End Sub
#End Region 'Methods used to create Copy
#Region " Serialisation"
        ''' <summary>loads the contents of NetconSettings from XML</summary>
        ''' <param name="xmlNode">The XmlNode to read the data from</param>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
            ' Reads rather than writes. Each child element is looked up relative to xmlNode, and a
            ' missing element leaves that field's current value, such as a constructor default,
            ' untouched.
            Dim node As XmlNode
            node = xmlNode.SelectSingleNode("Bends")
            If node IsNot Nothing Then
                ' The collection's WriteXml is the call that loads it from the selected Bends
                ' node, in the same way this method loads NetconSettings.
                Me._Bends.WriteXml(node)
            End If
            node = xmlNode.SelectSingleNode("UFS")
            If node IsNot Nothing Then
                Me._UFS.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("BezierStrPos")
            If node IsNot Nothing Then
                Me._BezierStrPos.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("BezierStrProjection")
            If node IsNot Nothing Then
                Me._BezierStrProjection.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("BezierEndPos")
            If node IsNot Nothing Then
                Me._BezierEndPos.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("BezierEndProjection")
            If node IsNot Nothing Then
                Me._BezierEndProjection.LoadFromXml(node)
            End If
        End Sub
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            ' If the schema check fails, nothing is written, not even an empty Netcon element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
                ' The start tag goes on its own line, then the collection writes its own markup
                ' into the same stream before the five single fields follow.
                streamWriter.WriteLine("<Netcon>")
                Me._Bends.WriteText(streamWriter)
                Dim valueAsText As String
                ' UFS is turned into text with ToXmlValue, like a scalar field; an empty result
                ' gives <UFS/>.
                valueAsText = Me._UFS.ToXmlValue()
                If valueAsText = "" Then
                    streamWriter.Write("<UFS/>")
                Else
                    streamWriter.Write("<UFS>" & valueAsText & "</UFS>")
                End If
                ' The vectors use SaveToXml instead; for example, an empty start position gives
                ' <BezierStrPos/>, so every element is always present in the output.
                valueAsText = Me._BezierStrPos.SaveToXml()
                If valueAsText = "" Then
                    streamWriter.Write("<BezierStrPos/>")
                Else
                    streamWriter.Write("<BezierStrPos>" & valueAsText & "</BezierStrPos>")
                End If
                valueAsText = Me._BezierStrProjection.SaveToXml()
                If valueAsText = "" Then
                    streamWriter.Write("<BezierStrProjection/>")
                Else
                    streamWriter.Write("<BezierStrProjection>" & valueAsText & "</BezierStrProjection>")
                End If
                valueAsText = Me._BezierEndPos.SaveToXml()
                If valueAsText = "" Then
                    streamWriter.Write("<BezierEndPos/>")
                Else
                    streamWriter.Write("<BezierEndPos>" & valueAsText & "</BezierEndPos>")
                End If
                valueAsText = Me._BezierEndProjection.SaveToXml()
                If valueAsText = "" Then
                    streamWriter.Write("<BezierEndProjection/>")
                Else
                    streamWriter.Write("<BezierEndProjection>" & valueAsText & "</BezierEndProjection>")
                End If
                ' The field elements share one line without breaks, and this closing tag ends that
                ' line.
                streamWriter.WriteLine("</Netcon>")
            End If
        End Sub
#End Region
#Region " Delegates"
        ''' <summary>
        ''' One handler serves all six children, including the collection; sender and change are
        ''' passed through unchanged rather than replaced with this object.
        ''' </summary>
        Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal change As IDataChangeArgs) Handles _Bends.DataChangedEvent, _UFS.DataChangedEvent, _BezierStrPos.DataChangedEvent, _BezierStrProjection.DataChangedEvent, _BezierEndPos.DataChangedEvent, _BezierEndProjection.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, change)
        End Sub
#End Region
    End Class
End Namespace
