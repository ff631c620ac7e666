Namespace TransytResults
'''<summary>
'''A branch object of type ResultItem
'''</summary>
Public Class AimsunOtherResultItem
    Implements System.IDisposable
    Implements Core.IModelObject
    Implements Framework.DataModel.IHasIndex
    Implements Core.IMembershipItem
    Implements Core.INamedItem
    Implements IResultItemBasic

    '''<summary>
    '''Triggered when any child object has ocurred that indicates data of
    '''this object has changed.
    '''</summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler _
    Implements Core.IHierarchyNode.DataChangedEvent

    '''<summary>
    '''A pointer to the parent object.
    '''</summary>
    Private _parent As OtherResults
    Public ReadOnly Property Parent() As OtherResults
        Get
            Return _parent
        End Get
    End Property
    Private ReadOnly Property ParentNode() As Core.IModelObject _
    Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    '''<summary>
    '''The schema element that describes this object.
    '''</summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property
    ''' <summary>
    '''Whether this object is held in a collection.
    '''</summary>
    Public Property IsInCollection() As Boolean _
    Implements Core.IMembershipItem.IsInCollection
        Get
            Return _isInCollection
        End Get
        Set(value As Boolean)
            _isInCollection = value
        End Set
    End Property
    ''' <summary>
    ''' Starts False. The flag is only stored here and is never set by this class itself.
    ''' </summary>
    Private _isInCollection As Boolean = False

    Private WithEvents _AttIndex As DataTypes.ResultIntField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index() As DataTypes.ResultIntField _
    Implements IResultItemBasic.Index
        Get
            Return _AttIndex
        End Get
    End Property

    Private WithEvents _Name As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString _
    Implements IResultItemBasic.Name, Core.INamedItem.Name
        Get
            Return _Name
        End Get
    End Property

    Private WithEvents _Multiplier As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Multiplier() As DataTypes.DoubleField _
    Implements IResultItemBasic.Multiplier
        Get
            Return _Multiplier
        End Get
    End Property

    Private WithEvents _Result As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Result() As Framework.DataModel.Types.MetaCSV _
    Implements IResultItemBasic.Result
        Get
            Return _Result
        End Get
    End Property

    '''<summary>
    '''Create a new instance - add to parentIn's collection of instances
    '''</summary>
    Sub New(ByVal parentIn As OtherResults)
        Me.New(parentIn, True)
    End Sub
    Sub New(ByVal parentIn As OtherResults, ByVal SetDefaults As Boolean)

        _parent = parentIn
        ' Requires a non-null parent whose schema has a "ResultItem" child element.
        _schema = _parent.Schema.Children("ResultItem")
        _AttIndex = New DataTypes.ResultIntField(Me, "Index")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Multiplier = New DataTypes.DoubleField(Me, "Multiplier")
        _Result = New Framework.DataModel.Types.MetaCSV(Me, "Result")
        ' Callers pass False when the values will come from another source, such as
        ' OtherResults.WriteXml loading from XML.
        If SetDefaults Then

            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Multiplier)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Result)

        End If
    End Sub

    '''<summary>
    '''Copy constructor - add to parentIn's collection of instances
    '''</summary>
    Sub New(ByVal parentIn As OtherResults, _
      ByVal itemToClone As AimsunOtherResultItem)
        _parent = parentIn
        _schema = itemToClone.Schema

        ' Each field is created with the source field's schema but holds no value yet. AddChild,
        ' called from Merge, copies the values in.
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Multiplier = New DataTypes.DoubleField(Me, itemToClone._Multiplier.Schema)
        _Result = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Result.Schema)
    End Sub
    ''' <summary>
    ''' Has this object been disposed
    ''' </summary>
    Private _isDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property
    ''' <summary>
    ''' Delete the memory used by this object 
    ''' </summary>
    ''' <param name="disposing">Needed by Microsoft's recommended model for disposing objects</param>
    ''' <remarks>Does not remove any references to this object, or remove the 
    ''' object from any collections that it is a member of.  These actions must 
    ''' be done by the caller of this method</remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed AndAlso disposing Then

            ' After disposal, all four fields are Nothing, so reading or writing this item throws
            ' NullReferenceException.
            _AttIndex.Dispose()
            _AttIndex = Nothing
            _Name.Dispose()
            _Name = Nothing
            _Multiplier.Dispose()
            _Multiplier = Nothing
            _Result.Dispose()
            _Result = Nothing

            _parent = Nothing

        End If
        ' Set even when disposing is False, so a later Dispose(True) will not release the fields.
        _isDisposed = True
    End Sub

    ''' <summary>
    ''' If we're going to dispose, we'd rather get rid of any links to smaller objects first)
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Copy all the information from this object onto the target.
    ''' </summary>
    ''' <param name="cloneTarget">The parent object to copy into.</param>
    Public Function Merge(ByVal cloneTarget As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' cloneTarget must be an OtherResults, or CType throws InvalidCastException.
        Dim clone As New AimsunOtherResultItem(CType(cloneTarget, OtherResults), Me)
        clone.AddChild(Me)
        Return clone
    End Function
    ''' <summary>
    ''' Copy all the information from the source onto this objects - used to make
    ''' AimsunOtherResultItem.Clone "immune" to any inheritence added to the cloneTarget
    ''' </summary>
    ''' <param name="cloneSource">The AimsunOtherResultItem object to copy from.</param>
    Public Sub AddChild(ByVal cloneSource As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' cloneSource must be a AimsunOtherResultItem. Each field copies its value from the matching field
        ' of the source.
        Dim source As AimsunOtherResultItem = CType(cloneSource, AimsunOtherResultItem)

        _AttIndex.CopyFrom(source._AttIndex)
        _Name.CopyFrom(source._Name)
        _Multiplier.CopyFrom(source._Multiplier)
        _Result.CopyFrom(source._Result)
    End Sub

    ''' <summary>
    '''Load the subtree from the provided XmlNode.
    ''' </summary>
    ''' <param name="xmlNode">The XmlNode to load from.</param>
    ''' <remarks>Loads an entire subtree, including adding the root node to the 
    ''' object collection, any children, and their children, etc.</remarks>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        ' Index is read from an attribute, while Name, Multiplier and Result are child elements,
        ' matching the layout WriteText produces. When a node is missing, that field keeps its
        ' current value.
        Dim xmlString As Xml.XmlNode = xmlNode.SelectSingleNode("@Index")
        If xmlString IsNot Nothing Then
            _AttIndex.LoadFromXml(xmlString)
        End If

        Dim xmlNameNode As Xml.XmlNode = _
          xmlNode.SelectSingleNode("Name")
        If xmlNameNode IsNot Nothing Then
            _Name.ReadXml(xmlNameNode)
        End If

        Dim xmlMultiplierNode As Xml.XmlNode = _
          xmlNode.SelectSingleNode("Multiplier")
        If xmlMultiplierNode IsNot Nothing Then
            _Multiplier.LoadFromXml(xmlMultiplierNode)
        End If

        Dim xmlResultNode As Xml.XmlNode = _
          xmlNode.SelectSingleNode("Result")
        If xmlResultNode IsNot Nothing Then
            _Result.ReadXml(xmlResultNode)
        End If
    End Sub

    ''' <summary>
    ''' Save a part of the subtree to the given filestream.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            Return
        End If

        streamWriter.Write("<ResultItem")

        ' Index is always written as an attribute, even when its value is empty. The other three
        ' fields are always written as elements, so a reload finds every node.
        streamWriter.Write(" Index=""" & _AttIndex.ToXmlValue() & """")

        streamWriter.WriteLine(">")

        Dim s As String

        s = _Name.GetXmlText
        ' An empty value is written as a self-closing element rather than being omitted. For
        ' example, a Name of "" gives "<Name/>". The same rule applies to Multiplier and Result
        ' below.
        If s = "" Then
            streamWriter.Write("<Name/>")
        Else
            streamWriter.Write("<Name>")
            streamWriter.Write(s)
            streamWriter.Write("</Name>")
        End If

        s = _Multiplier.ToXmlValue
        If s = "" Then
            streamWriter.Write("<Multiplier/>")
        Else
            streamWriter.Write("<Multiplier>")
            streamWriter.Write(s)
            streamWriter.Write("</Multiplier>")
        End If

        s = _Result.WriteXml
        If s = "" Then
            streamWriter.Write("<Result/>")
        Else
            streamWriter.Write("<Result>")
            streamWriter.Write(s)
            streamWriter.Write("</Result>")
        End If

        streamWriter.WriteLine("</ResultItem>")
    End Sub

    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) _
    Handles _AttIndex.DataChangedEvent, _Name.DataChangedEvent, _Multiplier.DataChangedEvent, _Result.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
