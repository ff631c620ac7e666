Imports System.Xml
Imports Framework.DataModel.Types

Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' Geometry of one link: its bends, the UFS value and four Bezier vectors. It is written and read
''' as a "Netcon" element with no attributes, and each value is a child element.
''' </summary>
Public Class NetconGroup
    Implements IDisposable, IModelObject
    Implements ILinkGeometry

    'Private event for when data of this Collection instance is changed
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private mParent As SourceItem
    Public ReadOnly Property Parent() As SourceItem
        Get
            Return mParent
        End Get
    End Property
    ''' <summary>
    ''' Private, so the interface member can return IModelObject while the public Parent stays typed
    ''' as SourceItem.
    ''' </summary>
    Private ReadOnly Property ParentModel() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return mParent
        End Get
    End Property

    'Private schema object used to control the contents of this node
    Private ReadOnly mySchema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return mySchema
        End Get
    End Property


    '(Const) Power of Child Collection or Object -------------------------------
    Public Sub New(ByVal parentIn As SourceItem)
        MyClass.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As SourceItem, ByVal SetDefaults As Boolean)
        mParent = parentIn
        ' The schema is taken from the parent's child named "Netcon", the same tag WriteText
        ' emits. parentIn must not be Nothing.
        mySchema = mParent.Schema.Children("Netcon")

        ' The bend group receives SetDefaults in its constructor and handles defaults itself. The
        ' other five fields get theirs through InitializeFieldValue below.
        _Bends = New BendGroup(Me, SetDefaults)
        _UFS = New DoubleField(Me, "UFS")
        _BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, "BezierStrPos")
        _BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierStrProjection")
        _BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, "BezierEndPos")
        _BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierEndProjection")

        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UFS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierStrPos)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierStrProjection)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierEndPos)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierEndProjection)
        End If
    End Sub

    '(Const) Clone or Copy1 Collection or Object ------------------------------
    Public Sub New(ByVal parentIn As SourceItem, ByVal itemToClone As NetconGroup)
        mParent = parentIn
        mySchema = itemToClone.Schema

        ' The bends are built by BendGroup's own copy constructor from the source's bends. The
        ' other fields start as fresh instances with the source's schemas and get their values
        ' only through AddChild.
        _Bends = New BendGroup(Me, itemToClone._Bends)
        _UFS = New DoubleField(Me, itemToClone._UFS.Schema)
        _BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrPos.Schema)
        _BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrProjection.Schema)
        _BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndPos.Schema)
        _BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndProjection.Schema)
    End Sub

    'Dispose Members
    ' (Implements IDisposable.Dispose).
    ' Do not make this method Overridable (virtual) because a derived 
    '  class should not be able to override this method.
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return bDisposed
        End Get
    End Property
    Private bDisposed As Boolean = False
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.bDisposed Then
            ' If disposing equals True, dispose all managed
            ' and unmanaged resources.
            If disposing Then
                ' Dispose managed resources.
                _Bends.Dispose()
                ' Assigning Nothing to a WithEvents field also detaches OnChildDataChanged from
                ' the disposed child. After Dispose, the property getters return Nothing.
                _Bends = Nothing

                _UFS.Dispose()
                _UFS = Nothing

                _BezierStrPos.Dispose()
                _BezierStrPos = Nothing

                _BezierStrProjection.Dispose()
                _BezierStrProjection = Nothing

                _BezierEndPos.Dispose()
                _BezierEndPos = Nothing

                _BezierEndProjection.Dispose()
                _BezierEndProjection = Nothing

                mParent = Nothing
                '------------------------------------------------------------
            End If

            ' Release unmanaged resources.
            ' If disposing is false,
            ' only the following code is executed.
            ' Release unmanaged resources here.

        End If
        ' Set even when disposing is False, so any later call skips all clean-up.
        Me.bDisposed = True
    End Sub

    '(Const) Dispose this Collection or Object ---------------------------------
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' (Implements IModelObject.Merge.)
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' parentIn must be a SourceItem, or this implicit conversion fails.
        Dim newParent As SourceItem = parentIn
        ' Build the copy with the new parent first, then copy the values in, so its fields are
        ' owned by the copy and not by the source.
        Dim newModelObject As New NetconGroup(newParent, Me)
        newModelObject.AddChild(Me)
        Return newModelObject
    End Function
    'Overwrite with source object data
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemToClone As NetconGroup = source  ' get source ptr
        ' source must be a NetconGroup. The bends go through BendGroup.AddChild, and the other
        ' fields are overwritten by CopyFrom.
        _Bends.AddChild(itemToClone._Bends)
        _UFS.CopyFrom(itemToClone._UFS)
        _BezierStrPos.CopyFrom(itemToClone._BezierStrPos)
        _BezierStrProjection.CopyFrom(itemToClone._BezierStrProjection)
        _BezierEndPos.CopyFrom(itemToClone._BezierEndPos)
        _BezierEndProjection.CopyFrom(itemToClone._BezierEndProjection)
    End Sub

    '(Const) Create a Reader ---------------------------------------------------
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
        Dim attributeNode, subNode As System.Xml.XmlNode

        ' This method reads values into the fields rather than writing them out. All six are
        ' looked up as child elements by name, so their order in the file is not relied on. The
        ' bends are loaded by BendGroup's own WriteXml, which likewise takes a node. A missing
        ' element leaves the current value as it was.
        attributeNode = xmlNode.SelectSingleNode("Bends")
        If Not attributeNode Is Nothing Then _
            _Bends.WriteXml(attributeNode)
        attributeNode = xmlNode.SelectSingleNode("UFS")
        If Not attributeNode Is Nothing Then _
            _UFS.LoadFromXml(attributeNode)
        subNode = xmlNode.SelectSingleNode("BezierStrPos")
        If Not subNode Is Nothing Then _
            _BezierStrPos.LoadFromXml(subNode)
        subNode = xmlNode.SelectSingleNode("BezierStrProjection")
        If Not subNode Is Nothing Then _
            _BezierStrProjection.LoadFromXml(subNode)
        subNode = xmlNode.SelectSingleNode("BezierEndPos")
        If Not subNode Is Nothing Then _
            _BezierEndPos.LoadFromXml(subNode)
        subNode = xmlNode.SelectSingleNode("BezierEndProjection")
        If Not subNode Is Nothing Then _
            _BezierEndProjection.LoadFromXml(subNode)
    End Sub

    '(Const) Create an XML Node in the xmlDoc using the Writer -----------------
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        Dim localString As String

        ' When the schema is not permitted, nothing is written, not even an empty Netcon element.
        ' Otherwise the bends are written through BendGroup.WriteText before any of the scalar or
        ' vector values.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then Exit Sub

        'Write starter element
        streamWriter.WriteLine("<Netcon>")


        'Write out all "Owns-A" relationships
        _Bends.WriteText(streamWriter)

        'Write out all "Is-A" relationships
        localString = _UFS.ToXmlValue()
        ' An empty UFS value is written as a self-closing element rather than being left out.
        If localString = "" Then
            streamWriter.Write("<UFS/>")
        Else
            streamWriter.Write("<UFS>" & localString & "</UFS>")
        End If
        ' Vectors are turned into text by SaveToXml and read back by LoadFromXml, not through
        ' ToXmlValue. An empty result still produces a self-closing element, so the tag is always
        ' present.
        localString = _BezierStrPos.SaveToXml()
        If localString = "" Then
            streamWriter.Write("<BezierStrPos/>")
        Else
            streamWriter.Write("<BezierStrPos>" & localString & "</BezierStrPos>")
        End If
        localString = _BezierStrProjection.SaveToXml()
        If localString = "" Then
            streamWriter.Write("<BezierStrProjection/>")
        Else
            streamWriter.Write("<BezierStrProjection>" & localString & "</BezierStrProjection>")
        End If
        localString = _BezierEndPos.SaveToXml()
        If localString = "" Then
            streamWriter.Write("<BezierEndPos/>")
        Else
            streamWriter.Write("<BezierEndPos>" & localString & "</BezierEndPos>")
        End If
        localString = _BezierEndProjection.SaveToXml()
        If localString = "" Then
            streamWriter.Write("<BezierEndProjection/>")
        Else
            streamWriter.Write("<BezierEndProjection>" & localString & "</BezierEndProjection>")
        End If


        'Write ending element tag
        streamWriter.WriteLine("</Netcon>")
    End Sub

    '(Generated)  ----------------------------
    Private WithEvents _Bends As BendGroup
    ''' <summary>
    ''' Returns the same object as the public Bends property, seen through IBendCollection so
    ''' ILinkGeometry callers need not know the BendGroup type.
    ''' </summary>
    Private ReadOnly Property BendCollection() As IBendCollection Implements ILinkGeometry.Bends
        Get
            Return Me._Bends
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property Bends() As BendGroup
        Get
            Return Me._Bends
        End Get
    End Property
    '(Generated) Conversion Table for Relating Calculated Flows and Densities to Link Exit Speeds   ----------------------------
    Private WithEvents _UFS As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property UFS() As DoubleField Implements ILinkGeometry.UFS
        Get
            Return Me._UFS
        End Get
    End Property
    '(Generated) Vector data type. Stores elements of data for a position object as a vector. This datatype is a list of simple vector coordinates with an optional tangency value. 
    'The tangency is used to define curves where a N-O-D-E appears in the middle of a link (e.g. curve or S-bend).
    'Where no tangency value is given in the valuelist, a NULL value is entered into the database for the tangency.  ----------------------------
    Private WithEvents _BezierStrPos As Framework.DataModel.Types.MetaVector
    <CollectionItem(True, False)> _
    Public ReadOnly Property BezierStrPos() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrPos
        Get
            Return Me._BezierStrPos
        End Get
    End Property
    '(Generated) Vector data type. Stores elements of data for a position object as a vector. This datatype is a list of simple vector coordinates with an optional tangency value. 
    'The tangency is used to define curves where a N-O-D-E appears in the middle of a link (e.g. curve or S-bend).
    'Where no tangency value is given in the valuelist, a NULL value is entered into the database for the tangency.  ----------------------------
    Private WithEvents _BezierStrProjection As Framework.DataModel.Types.MetaVector
    <CollectionItem(True, False)> _
    Public ReadOnly Property BezierStrProjection() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrProjection
        Get
            Return Me._BezierStrProjection
        End Get
    End Property
    '(Generated) Vector data type. Stores elements of data for a position object as a vector. This datatype is a list of simple vector coordinates with an optional tangency value. 
    'The tangency is used to define curves where a N-O-D-E appears in the middle of a link (e.g. curve or S-bend).
    'Where no tangency value is given in the valuelist, a NULL value is entered into the database for the tangency.  ----------------------------
    Private WithEvents _BezierEndPos As Framework.DataModel.Types.MetaVector
    <CollectionItem(True, False)> _
    Public ReadOnly Property BezierEndPos() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndPos
        Get
            Return Me._BezierEndPos
        End Get
    End Property
    '(Generated) Vector data type. Stores elements of data for a position object as a vector. This datatype is a list of simple vector coordinates with an optional tangency value. 
    'The tangency is used to define curves where a N-O-D-E appears in the middle of a link (e.g. curve or S-bend).
    'Where no tangency value is given in the valuelist, a NULL value is entered into the database for the tangency.  ----------------------------
    Private WithEvents _BezierEndProjection As Framework.DataModel.Types.MetaVector
    <CollectionItem(True, False)> _
    Public ReadOnly Property BezierEndProjection() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndProjection
        Get
            Return Me._BezierEndProjection
        End Get
    End Property

    Private Sub OnChildDataChanged(ByVal node As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Bends.DataChangedEvent, _UFS.DataChangedEvent, _BezierStrPos.DataChangedEvent, _BezierStrProjection.DataChangedEvent, _BezierEndPos.DataChangedEvent, _BezierEndProjection.DataChangedEvent
        ' The changed child node is passed on as it came, so listeners see the field or bend group
        ' that changed rather than this group.
        RaiseEvent DataChangedEvent(node, args)
    End Sub

End Class
End Namespace
