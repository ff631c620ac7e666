' Holds sixteen named child data items under a TRANSYTDATA parent: thirteen MetaString values, a
' driving-side setting, a timestamp and a boolean flag. The constructors create every child with
' this object as its owner, either from element names with optional default values or from another
' instance's child schemas. Merge clones an instance in two steps: the copy constructor builds the
' structure, then AddChild copies the values. XML is read by WriteXml and written by WriteText,
' using the same element names in the same order. Each child's DataChangedEvent is re-raised as
' this object's own event, and Dispose releases the children and the parent link.
Option Explicit On
Option Strict On

Imports Core
Imports Utilities
Imports BendContracts
Imports DataTypes
Imports SchemaModel
Imports System.IO
Imports Framework.DataModel.Types
Imports System.Xml

Namespace TransytResults
  ''' <summary>
  ''' Acts as a hierarchy node with a fixed set of leaf children and no child collections, so every
  ''' operation below handles the sixteen fields one by one, in the same order.
  ''' </summary>
  Public Class FileDescription
    Implements IModelObject, IFileDescription
    Implements IDisposable

    ''' <summary>
    ''' The data has changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' The parent of this DataClass.
    ''' </summary>
    ''' <value>A <see cref="TRANSYTDataModel.TRANSYTData.TRANSYTDATA">TRANSYTDATA</see></value>
    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
      Get
        Return _Parent
      End Get
    End Property
    ''' <summary>
    ''' Assigned only in the constructors and cleared by Dispose(True), so after disposal both
    ''' Parent and Parent1 return Nothing.
    ''' </summary>
    Private _Parent As TRANSYTDataModel.TRANSYTData.TRANSYTDATA

    ''' <summary>
    ''' Private explicit implementation of IHierarchyNode.Parent that returns the same object as
    ''' Parent, typed as IModelObject for callers that work through the interface.
    ''' </summary>
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
      Get
        Return _Parent
      End Get
    End Property

    ''' <summary>
    ''' The schema class that defines the schema for this DataModel.
    ''' </summary>
    ''' <value>A SchemaElement.</value>
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return PropertySchema
      End Get
    End Property

    ''' <summary>
    ''' ReadOnly, so it can only be set in a constructor. The normal constructor looks it up under
    ''' the parent's schema, while the copy constructor reuses the source's schema. WriteText also
    ''' passes it to the permission check.
    ''' </summary>
    Private ReadOnly PropertySchema As SchemaElement
    ''' <summary>
    ''' Each child field is WithEvents, so the Handles clause on ChildDataChanged attaches to
    ''' whatever object the field currently holds. Assigning Nothing in Dispose detaches the
    ''' handler.
    ''' </summary>
    Private WithEvents _Title As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Title() As MetaString Implements IFileDescription.Title
      Get
        Return _Title
      End Get
    End Property

    Private WithEvents _Location As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Location() As MetaString
      Get
        Return _Location
      End Get
    End Property

    Private WithEvents _SiteNumber As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property SiteNumber() As MetaString
      Get
        Return _SiteNumber
      End Get
    End Property

    Private WithEvents _UTCRegion As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property UTCRegion() As MetaString
      Get
        Return _UTCRegion
      End Get
    End Property

    Private WithEvents _DrivingSide As DrivingSideSetting

    <CollectionItem(True, False)>
    Public ReadOnly Property DrivingSide() As DrivingSideSetting
      Get
        Return _DrivingSide
      End Get
    End Property

    Private WithEvents _Date As TimestampDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property [Date]() As TimestampDataItem
      Get
        Return _Date
      End Get
    End Property

    Private WithEvents _Version As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Version() As MetaString
      Get
        Return _Version
      End Get
    End Property

    Private WithEvents _Status As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Status() As MetaString
      Get
        Return _Status
      End Get
    End Property

    Private WithEvents _Identifier As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Identifier() As MetaString
      Get
        Return _Identifier
      End Get
    End Property

    Private WithEvents _Client As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Client() As MetaString
      Get
        Return _Client
      End Get
    End Property

    Private WithEvents _Jobnumber As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Jobnumber() As MetaString
      Get
        Return _Jobnumber
      End Get
    End Property

    Private WithEvents _Enumerator As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Enumerator() As MetaString
      Get
        Return _Enumerator
      End Get
    End Property

    Private WithEvents _Description As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property Description() As MetaString
      Get
        Return _Description
      End Get
    End Property

    Private WithEvents _ResultsUptoDate As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property ResultsUptoDate() As BoolDataItem
      Get
        Return _ResultsUptoDate
      End Get
    End Property

    Private WithEvents _TemplateImage As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property TemplateImage() As MetaString Implements IFileDescription.TemplateImage
      Get
        Return _TemplateImage
      End Get
    End Property

    Private WithEvents _ExcelFile As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property ExcelFile() As MetaString
      Get
        Return _ExcelFile
      End Get
    End Property

    ''' <summary>
    ''' Delegates with SetDefaults set to True, so every field is passed through
    ''' InitializeFieldValue.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The constructor for this model class
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, SetDefaults As Boolean)
      ' The parent must be stored first because the next line reads its schema; a Nothing parentIn
      ' fails there with a NullReferenceException.
      Me._Parent = parentIn
      Me.PropertySchema = Me._Parent.Schema.Children("FileDescription")

      ' Each string passed here is also the XML element name that WriteXml looks up and WriteText
      ' emits for that field, so renaming one without the others breaks round-tripping.
      Me._Title = New MetaString(Me, "Title")
      Me._Location = New MetaString(Me, "Location")
      Me._SiteNumber = New MetaString(Me, "SiteNumber")
      Me._UTCRegion = New MetaString(Me, "UTCRegion")
      Me._DrivingSide = New DrivingSideSetting(Me, "DrivingSide")
      Me._Date = New TimestampDataItem(Me, "Date")
      Me._Version = New MetaString(Me, "Version")
      Me._Status = New MetaString(Me, "Status")
      Me._Identifier = New MetaString(Me, "Identifier")
      Me._Client = New MetaString(Me, "Client")
      Me._Jobnumber = New MetaString(Me, "Jobnumber")
      Me._Enumerator = New MetaString(Me, "Enumerator")
      Me._Description = New MetaString(Me, "Description")
      Me._ResultsUptoDate = New BoolDataItem(Me, "ResultsUptoDate")
      Me._TemplateImage = New MetaString(Me, "TemplateImage")
      Me._ExcelFile = New MetaString(Me, "ExcelFile")

      ' When False, InitializeFieldValue is skipped for all sixteen fields, which keep only the
      ' state their own constructors gave them.
      If SetDefaults Then
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Title)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Location)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SiteNumber)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UTCRegion)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DrivingSide)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Date)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Version)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Status)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Identifier)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Client)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Jobnumber)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Enumerator)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Description)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ResultsUptoDate)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TemplateImage)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ExcelFile)
      End If

    End Sub

    ''' <summary>
    ''' A copy constructor for this model class
    ''' </summary>
    ''' <param name="ParentIn">The parent class - may not be the same as <see cref="Itemtoclone.Parent"/>.</param>
    ''' <param name="itemtoClone">The item to clone</param>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal itemToClone As FileDescription)
      ' The parent can differ from itemToClone.Parent, and its schema is never consulted, because
      ' the schema comes from the source; a Nothing itemToClone fails on the next line.
      Me._Parent = parentIn
      Me.PropertySchema = itemToClone.Schema

      ' Children are built from the source children's schemas rather than by name, and their
      ' values are not copied here; Merge follows this constructor with AddChild to copy the
      ' values.
      Me._Title = New MetaString(Me, itemToClone._Title.Schema)
      Me._Location = New MetaString(Me, itemToClone._Location.Schema)
      Me._SiteNumber = New MetaString(Me, itemToClone._SiteNumber.Schema)
      Me._UTCRegion = New MetaString(Me, itemToClone._UTCRegion.Schema)
      Me._DrivingSide = New DrivingSideSetting(Me, itemToClone._DrivingSide.Schema)
      Me._Date = New TimestampDataItem(Me, itemToClone._Date.Schema)
      Me._Version = New MetaString(Me, itemToClone._Version.Schema)
      Me._Status = New MetaString(Me, itemToClone._Status.Schema)
      Me._Identifier = New MetaString(Me, itemToClone._Identifier.Schema)
      Me._Client = New MetaString(Me, itemToClone._Client.Schema)
      Me._Jobnumber = New MetaString(Me, itemToClone._Jobnumber.Schema)
      Me._Enumerator = New MetaString(Me, itemToClone._Enumerator.Schema)
      Me._Description = New MetaString(Me, itemToClone._Description.Schema)
      Me._ResultsUptoDate = New BoolDataItem(Me, itemToClone._ResultsUptoDate.Schema)
      Me._TemplateImage = New MetaString(Me, itemToClone._TemplateImage.Schema)
      Me._ExcelFile = New MetaString(Me, itemToClone._ExcelFile.Schema)

    End Sub


    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
      Get
        Return _isDisposed
      End Get
    End Property
    ''' <summary>
    ''' Set by Dispose(Boolean) and exposed through IsDisposed.
    ''' </summary>
    Private _isDisposed As Boolean

    ''' <summary>
    ''' This is the virtual method that is called by the Dispose method to actually perform the object disposal.
    ''' </summary>
    ''' <param name="disposing">True if the object is to be fully disposed.</param>
    ''' <remarks > If the object is not being disposed then is is expected that you release all unmanaged resources here and make one last attempt to do something sensible about any managed resources. 
    ''' If the object is being disposed you should release any unmanaged resources and dispose of any managed resources that the object owns.</remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' The guard makes repeated Dispose calls harmless: the second call skips the children, which
      ' are already Nothing and would otherwise throw.
      If Not Me._isDisposed Then
        ' When disposing is False, the children are left alone and only the flag below is set.
        If disposing Then
          ' Each child is disposed and then its field is set to Nothing. Clearing the field also
          ' unhooks ChildDataChanged, and the matching public property returns Nothing from then
          ' on.
          Me._Title.Dispose()
          Me._Title = Nothing
          Me._Location.Dispose()
          Me._Location = Nothing
          Me._SiteNumber.Dispose()
          Me._SiteNumber = Nothing
          Me._UTCRegion.Dispose()
          Me._UTCRegion = Nothing
          Me._DrivingSide.Dispose()
          Me._DrivingSide = Nothing
          Me._Date.Dispose()
          Me._Date = Nothing
          Me._Version.Dispose()
          Me._Version = Nothing
          Me._Status.Dispose()
          Me._Status = Nothing
          Me._Identifier.Dispose()
          Me._Identifier = Nothing
          Me._Client.Dispose()
          Me._Client = Nothing
          Me._Jobnumber.Dispose()
          Me._Jobnumber = Nothing
          Me._Enumerator.Dispose()
          Me._Enumerator = Nothing
          Me._Description.Dispose()
          Me._Description = Nothing
          Me._ResultsUptoDate.Dispose()
          Me._ResultsUptoDate = Nothing
          Me._TemplateImage.Dispose()
          Me._TemplateImage = Nothing
          Me._ExcelFile.Dispose()
          Me._ExcelFile = Nothing

          Me._Parent = Nothing
        End If
      End If
      ' Set outside both checks, so the object counts as disposed after either kind of call.
      Me._isDisposed = True
    End Sub

    ''' <summary>
    ''' Disposes this class along with all its children. Uses the dispose pattern.
    ''' </summary>
    ''' <remarks>For other information see:
    ''' <see>Framework.DataModel.Dispose</see>
    ''' </remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      ' Full cleanup has already run, so any finalizer is no longer needed.
      GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(Parent As IModelObject) As IModelObject Implements IModelObject.Merge

      ' DirectCast throws InvalidCastException when the supplied parent is not a TRANSYTDATA.
      Dim p As TRANSYTDataModel.TRANSYTData.TRANSYTDATA = DirectCast(Parent, TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
      ' The copy shares this instance's schemas but is owned by the new parent; AddChild then
      ' fills in this instance's values.
      Dim newCopy As New FileDescription(p, Me)
      newCopy.AddChild(Me)

      Return newCopy
    End Function

    Public Sub AddChild(itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

      ' Despite its name, this adds nothing: it overwrites this object's sixteen fields from
      ' another FileDescription, and DirectCast throws InvalidCastException for any other node
      ' type.
      Dim typedItemToCopy As FileDescription = DirectCast(itemToCopy, FileDescription)


      ' Each field copies only from the field of the same name in the source, so both objects must
      ' carry the same set of fields.
      Me._Title.CopyFrom(typedItemToCopy._Title)
      Me._Location.CopyFrom(typedItemToCopy._Location)
      Me._SiteNumber.CopyFrom(typedItemToCopy._SiteNumber)
      Me._UTCRegion.CopyFrom(typedItemToCopy._UTCRegion)
      Me._DrivingSide.CopyFrom(typedItemToCopy._DrivingSide)
      Me._Date.CopyFrom(typedItemToCopy._Date)
      Me._Version.CopyFrom(typedItemToCopy._Version)
      Me._Status.CopyFrom(typedItemToCopy._Status)
      Me._Identifier.CopyFrom(typedItemToCopy._Identifier)
      Me._Client.CopyFrom(typedItemToCopy._Client)
      Me._Jobnumber.CopyFrom(typedItemToCopy._Jobnumber)
      Me._Enumerator.CopyFrom(typedItemToCopy._Enumerator)
      Me._Description.CopyFrom(typedItemToCopy._Description)
      Me._ResultsUptoDate.CopyFrom(typedItemToCopy._ResultsUptoDate)
      Me._TemplateImage.CopyFrom(typedItemToCopy._TemplateImage)
      Me._ExcelFile.CopyFrom(typedItemToCopy._ExcelFile)

    End Sub

    ''' <summary>
    ''' Read all the values from the XML node.
    ''' </summary>
    ''' <param name="xmlNode">The node whose child nodes hold the values.</param>
    ''' <exclude/>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml


      ' Despite its name, this reads. Each SelectSingleNode uses a relative XPath that matches
      ' only a direct child element with that name. A missing element leaves its field untouched:
      ' a node holding only Title and Date updates those two and keeps the other fourteen as they
      ' were.
      Dim _TitleNode As XmlNode
      _TitleNode = xmlNode.SelectSingleNode("Title")
      If _TitleNode IsNot Nothing Then Me._Title.ReadXml(_TitleNode)
      Dim _LocationNode As XmlNode
      _LocationNode = xmlNode.SelectSingleNode("Location")
      If _LocationNode IsNot Nothing Then Me._Location.ReadXml(_LocationNode)
      Dim _SiteNumberNode As XmlNode
      _SiteNumberNode = xmlNode.SelectSingleNode("SiteNumber")
      If _SiteNumberNode IsNot Nothing Then Me._SiteNumber.ReadXml(_SiteNumberNode)
      Dim _UTCRegionNode As XmlNode
      _UTCRegionNode = xmlNode.SelectSingleNode("UTCRegion")
      If _UTCRegionNode IsNot Nothing Then Me._UTCRegion.ReadXml(_UTCRegionNode)
      Dim _DrivingSideNode As XmlNode
      _DrivingSideNode = xmlNode.SelectSingleNode("DrivingSide")
      ' DrivingSide reads through LoadFromXml, the counterpart of the SaveToXml call that
      ' WriteText uses for this field.
      If _DrivingSideNode IsNot Nothing Then Me._DrivingSide.LoadFromXml(_DrivingSideNode)
      Dim _DateNode As XmlNode
      _DateNode = xmlNode.SelectSingleNode("Date")
      ' Date and ResultsUptoDate read through ReadXml, paired with the WriteXml calls that
      ' WriteText makes on them.
      If _DateNode IsNot Nothing Then Me._Date.ReadXml(_DateNode)
      Dim _VersionNode As XmlNode
      _VersionNode = xmlNode.SelectSingleNode("Version")
      If _VersionNode IsNot Nothing Then Me._Version.ReadXml(_VersionNode)
      Dim _StatusNode As XmlNode
      _StatusNode = xmlNode.SelectSingleNode("Status")
      If _StatusNode IsNot Nothing Then Me._Status.ReadXml(_StatusNode)
      Dim _IdentifierNode As XmlNode
      _IdentifierNode = xmlNode.SelectSingleNode("Identifier")
      If _IdentifierNode IsNot Nothing Then Me._Identifier.ReadXml(_IdentifierNode)
      Dim _ClientNode As XmlNode
      _ClientNode = xmlNode.SelectSingleNode("Client")
      If _ClientNode IsNot Nothing Then Me._Client.ReadXml(_ClientNode)
      Dim _JobnumberNode As XmlNode
      _JobnumberNode = xmlNode.SelectSingleNode("Jobnumber")
      If _JobnumberNode IsNot Nothing Then Me._Jobnumber.ReadXml(_JobnumberNode)
      Dim _EnumeratorNode As XmlNode
      _EnumeratorNode = xmlNode.SelectSingleNode("Enumerator")
      If _EnumeratorNode IsNot Nothing Then Me._Enumerator.ReadXml(_EnumeratorNode)
      Dim _DescriptionNode As XmlNode
      _DescriptionNode = xmlNode.SelectSingleNode("Description")
      If _DescriptionNode IsNot Nothing Then Me._Description.ReadXml(_DescriptionNode)
      Dim _ResultsUptoDateNode As XmlNode
      _ResultsUptoDateNode = xmlNode.SelectSingleNode("ResultsUptoDate")
      If _ResultsUptoDateNode IsNot Nothing Then Me._ResultsUptoDate.ReadXml(_ResultsUptoDateNode)
      Dim _TemplateImageNode As XmlNode
      _TemplateImageNode = xmlNode.SelectSingleNode("TemplateImage")
      If _TemplateImageNode IsNot Nothing Then Me._TemplateImage.ReadXml(_TemplateImageNode)
      Dim _ExcelFileNode As XmlNode
      _ExcelFileNode = xmlNode.SelectSingleNode("ExcelFile")
      ' The last lookup; a node with none of the sixteen element names changes nothing.
      If _ExcelFileNode IsNot Nothing Then Me._ExcelFile.ReadXml(_ExcelFileNode)
    End Sub

    ''' <summary>
    ''' Write this object out as XML text.
    ''' </summary>
    ''' <param name="StreamWriter"></param>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

      ' Holds each field's text in turn before it is wrapped in that field's element.
      Dim attributeString As String
      ' If the schema is not permitted, nothing is written at all, not even an empty
      ' FileDescription element, so a reader of the output finds no node to pass to WriteXml.
      If PermittedTrafficChecker.IsSchemaPermitted(Me, PropertySchema) Then
        ' The opening and closing tags use WriteLine, while all child elements use Write and so
        ' share one line between them.
        streamWriter.WriteLine("<FileDescription>")
        attributeString = Me._Title.GetXmlText()
        ' An empty value becomes a self-closing element. For example, a blank title gives
        ' <Title/>, while a title of A gives <Title>A</Title>. Both forms yield a Title node for
        ' WriteXml to find.
        If attributeString = "" Then
          streamWriter.Write("<Title/>")
        Else
          streamWriter.Write("<Title>" & attributeString & "</Title>")
        End If
        attributeString = Me._Location.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<Location/>")
        Else
          streamWriter.Write("<Location>" & attributeString & "</Location>")
        End If
        attributeString = Me._SiteNumber.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<SiteNumber/>")
        Else
          streamWriter.Write("<SiteNumber>" & attributeString & "</SiteNumber>")
        End If
        attributeString = Me._UTCRegion.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<UTCRegion/>")
        Else
          streamWriter.Write("<UTCRegion>" & attributeString & "</UTCRegion>")
        End If
        ' Fields serialise differently by type: DrivingSide uses SaveToXml, Date and
        ' ResultsUptoDate use WriteXml, and the MetaStrings use GetXmlText. The empty and
        ' non-empty wrapping is the same for all of them.
        attributeString = Me._DrivingSide.SaveToXml()
        If attributeString = "" Then
          streamWriter.Write("<DrivingSide/>")
        Else
          streamWriter.Write("<DrivingSide>" & attributeString & "</DrivingSide>")
        End If
        attributeString = Me._Date.WriteXml()
        If attributeString = "" Then
          streamWriter.Write("<Date/>")
        Else
          streamWriter.Write("<Date>" & attributeString & "</Date>")
        End If
        attributeString = Me._Version.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<Version/>")
        Else
          streamWriter.Write("<Version>" & attributeString & "</Version>")
        End If
        attributeString = Me._Status.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<Status/>")
        Else
          streamWriter.Write("<Status>" & attributeString & "</Status>")
        End If
        attributeString = Me._Identifier.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<Identifier/>")
        Else
          streamWriter.Write("<Identifier>" & attributeString & "</Identifier>")
        End If
        attributeString = Me._Client.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<Client/>")
        Else
          streamWriter.Write("<Client>" & attributeString & "</Client>")
        End If
        attributeString = Me._Jobnumber.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<Jobnumber/>")
        Else
          streamWriter.Write("<Jobnumber>" & attributeString & "</Jobnumber>")
        End If
        attributeString = Me._Enumerator.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<Enumerator/>")
        Else
          streamWriter.Write("<Enumerator>" & attributeString & "</Enumerator>")
        End If
        attributeString = Me._Description.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<Description/>")
        Else
          streamWriter.Write("<Description>" & attributeString & "</Description>")
        End If
        attributeString = Me._ResultsUptoDate.WriteXml()
        If attributeString = "" Then
          streamWriter.Write("<ResultsUptoDate/>")
        Else
          streamWriter.Write("<ResultsUptoDate>" & attributeString & "</ResultsUptoDate>")
        End If
        attributeString = Me._TemplateImage.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<TemplateImage/>")
        Else
          streamWriter.Write("<TemplateImage>" & attributeString & "</TemplateImage>")
        End If
        ' The element order here matches the read order in WriteXml, but WriteXml finds each
        ' element by name, so the order does not affect reading.
        attributeString = Me._ExcelFile.GetXmlText()
        If attributeString = "" Then
          streamWriter.Write("<ExcelFile/>")
        Else
          streamWriter.Write("<ExcelFile>" & attributeString & "</ExcelFile>")
        End If


        ' Closes the element only inside the permission check, so an opening tag is never left
        ' unmatched.
        streamWriter.WriteLine("</FileDescription>")
      End If
    End Sub

    ''' <summary>
    ''' One handler serves all sixteen children and passes the original sender on unchanged, so
    ''' listeners on this object can tell which field changed.
    ''' </summary>
    Private Sub ChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _Title.DataChangedEvent, _Location.DataChangedEvent, _SiteNumber.DataChangedEvent, _UTCRegion.DataChangedEvent, _DrivingSide.DataChangedEvent, _Date.DataChangedEvent, _Version.DataChangedEvent, _Status.DataChangedEvent, _Identifier.DataChangedEvent, _Client.DataChangedEvent, _Jobnumber.DataChangedEvent, _Enumerator.DataChangedEvent, _Description.DataChangedEvent, _ResultsUptoDate.DataChangedEvent, _TemplateImage.DataChangedEvent, _ExcelFile.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub

  End Class
End Namespace
