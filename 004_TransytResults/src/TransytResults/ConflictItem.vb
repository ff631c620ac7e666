' Holds one conflict record under a PathSegmentGiveWayData parent as a fixed set of field nodes,
' each created with this item as its owner. A new item creates its fields by name and can seed
' them with defaults. A clone creates empty fields on another item's field schemas, and Merge
' pairs that constructor with AddChild to copy the values under a new parent. WriteXml loads field
' values from an XML node, and WriteText emits the record as Conflict element text when
' PermittedTrafficChecker allows it. Every field's DataChangedEvent is re-raised as this item's
' DataChangedEvent, so listeners only need to subscribe here.
Option Explicit On
Option Strict On

Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports System.IO
Imports System.Xml

Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' Each field is exposed as a read-only property backed by a private WithEvents node, so callers
''' change values through the nodes and cannot replace them; only Dispose swaps a node for Nothing.
''' </summary>
Public Class ConflictItem
	Implements IDisposable, IModelObject, IHasIndex, IMembershipItem, IConflict
#Region "Events"
	''' <summary>
	''' Raised by Field_DataChanged with the changing field as sender, not this item, so a listener
	''' can tell which field changed.
	''' </summary>
	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region
#Region "Properties"
	#Region "Schema Info"
	''' <summary>
	''' Set once in a constructor: either found under the name "Conflict" among the parent schema's
	''' children, or taken from the item being cloned.
	''' </summary>
	Private ReadOnly mSchema As SchemaElement
	Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
	    Get
	        Return Me.mSchema
	    End Get
	End Property
	#End Region
	''' <summary>
	''' Cleared by Dispose(True), after which Parent returns Nothing.
	''' </summary>
	Private myParent As PathSegmentGiveWayData
	Public ReadOnly Property Parent() As PathSegmentGiveWayData
	    Get
	        Return Me.myParent
	    End Get
	End Property
	''' <summary>
	''' The same parent is returned through IHierarchyNode as IModelObject, which compiles under
	''' Option Strict only because PathSegmentGiveWayData widens to IModelObject.
	''' </summary>
	Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
	    Get
	        Return Me.myParent
	    End Get
	End Property
	''' <summary>
	''' Plain auto-property with no logic; nothing in this class reads or sets it.
	''' </summary>
	Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
	'### Properties
	Private WithEvents _AttIndex As ResultIntField
	<CollectionItem(True, False)>
	Public ReadOnly Property Index() As ResultIntField Implements IHasIndex.Index
	    Get
	        Return Me._AttIndex
	    End Get
	End Property
	Private WithEvents _Description As MetaString
	<CollectionItem(True, False)>
	Public ReadOnly Property Description() As MetaString Implements IConflict.Description
	    Get
	        Return Me._Description
	    End Get
	End Property
	Private WithEvents _ControllingType As ControllingTypeNode
	''' <summary>
	''' ControllingType is a typed node, unlike the MetaString fields around it, and is loaded with
	''' LoadFromXml and saved with SaveToXml.
	''' </summary>
	<CollectionItem(True, False)>
	Public ReadOnly Property ControllingType() As ControllingTypeNode Implements IConflict.ControllingType
	    Get
	        Return Me._ControllingType
	    End Get
	End Property
	Private WithEvents _ControllingLink As MetaString
	<CollectionItem(True, False)>
	Public ReadOnly Property ControllingLink() As MetaString Implements IConflict.ControllingLink
	    Get
	        Return Me._ControllingLink
	    End Get
	End Property
	Private WithEvents _ControllingTrafficStream As MetaString
	<CollectionItem(True, False)>
	Public ReadOnly Property ControllingTrafficStream() As MetaString Implements IConflict.ControllingTrafficStream
	    Get
	        Return Me._ControllingTrafficStream
	    End Get
	End Property
	Private WithEvents _ControllingFromTrafficStream As MetaString
	<CollectionItem(True, False)>
	Public ReadOnly Property ControllingFromTrafficStream() As MetaString Implements IConflict.ControllingFromTrafficStream
	    Get
	        Return Me._ControllingFromTrafficStream
	    End Get
	End Property
	Private WithEvents _ControllingToTrafficStream As MetaString
	<CollectionItem(True, False)>
	Public ReadOnly Property ControllingToTrafficStream() As MetaString Implements IConflict.ControllingToTrafficStream
	    Get
	        Return Me._ControllingToTrafficStream
	    End Get
	End Property
	Private WithEvents _PercentageOpposing As IntNode
	''' <summary>
	''' The IntNode fields here and below use LoadFromXml and SaveToXml, like ControllingType.
	''' </summary>
	<CollectionItem(True, False)>
	Public ReadOnly Property PercentageOpposing() As IntNode Implements IConflict.PercentageOpposing
	    Get
	        Return Me._PercentageOpposing
	    End Get
	End Property
	Private WithEvents _SlopeCoefficient As DoubleField
	''' <summary>
	''' SlopeCoefficient is serialised with ToXmlValue, the same call that produces the Index
	''' attribute.
	''' </summary>
	<CollectionItem(True, False)>
	Public ReadOnly Property SlopeCoefficient() As DoubleField Implements IConflict.SlopeCoefficient
	    Get
	        Return Me._SlopeCoefficient
	    End Get
	End Property
	Private WithEvents _UpstreamSignalsVisible As BoolDataItem
	''' <summary>
	''' The flag is read with ReadXml, and its WriteXml returns the text to embed rather than
	''' writing to a node.
	''' </summary>
	<CollectionItem(True, False)>
	Public ReadOnly Property UpstreamSignalsVisible() As BoolDataItem Implements IConflict.UpstreamSignalsVisible
	    Get
	        Return Me._UpstreamSignalsVisible
	    End Get
	End Property
	Private WithEvents _ConflictShift As IntNode
	<CollectionItem(True, False)>
	Public ReadOnly Property ConflictShift() As IntNode Implements IConflict.ConflictShift
	    Get
	        Return Me._ConflictShift
	    End Get
	End Property
	Private WithEvents _ConflictDuration As IntNode
	<CollectionItem(True, False)>
	Public ReadOnly Property ConflictDuration() As IntNode Implements IConflict.ConflictDuration
	    Get
	        Return Me._ConflictDuration
	    End Get
	End Property
	Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
	''' <summary>
	''' This field gets no default in the SetDefaults branch, and AddChild merges it with AddChild
	''' instead of CopyFrom.
	''' </summary>
	<CollectionItem(True, False)>
	Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IConflict.AnalysisSetDataGroup
	    Get
	        Return Me._AnalysisSetDataGroup
	    End Get
	End Property
#End Region
#Region "Constructor"
	Public Sub New(ByVal parentIn As PathSegmentGiveWayData)
	    ' Defaults SetDefaults to True, so every field except AnalysisSetDataGroup is initialised.
	    Me.New(parentIn, True)
	End Sub
	Public Sub New(ByVal parentIn As PathSegmentGiveWayData, ByVal SetDefaults As Boolean)
	    ' parentIn must be assigned first because the schema lookup on the next line reads through
	    ' myParent; a null parent or parent schema fails there.
	    Me.myParent = parentIn
	    Me.mSchema = Me.myParent.Schema.Children.Item("Conflict")
	    '### Properties
	    Me._AttIndex = New ResultIntField(Me, "Index")
	    Me._Description = New MetaString(Me, "Description")
	    Me._ControllingType = New ControllingTypeNode(Me, "ControllingType")
	    Me._ControllingLink = New MetaString(Me, "ControllingLink")
	    Me._ControllingTrafficStream = New MetaString(Me, "ControllingTrafficStream")
	    Me._ControllingFromTrafficStream = New MetaString(Me, "ControllingFromTrafficStream")
	    Me._ControllingToTrafficStream = New MetaString(Me, "ControllingToTrafficStream")
	    Me._PercentageOpposing = New IntNode(Me, "PercentageOpposing")
	    Me._SlopeCoefficient = New DoubleField(Me, "SlopeCoefficient")
	    Me._UpstreamSignalsVisible = New BoolDataItem(Me, "UpstreamSignalsVisible")
	    Me._ConflictShift = New IntNode(Me, "ConflictShift")
	    Me._ConflictDuration = New IntNode(Me, "ConflictDuration")
	    Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
	    '## Set defaults
	    If SetDefaults Then
		' The defaults are applied only after every field exists. If InitializeFieldValue raises
		' change events, they already reach Field_DataChanged, because each WithEvents field is
		' hooked as soon as it is assigned.
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttIndex)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Description)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingType)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingLink)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingTrafficStream)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingFromTrafficStream)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingToTrafficStream)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PercentageOpposing)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SlopeCoefficient)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UpstreamSignalsVisible)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ConflictShift)
		DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ConflictDuration)
	    End If
	End Sub
	''' <summary>
	''' Reuses itemToClone's schema objects instead of looking up "Conflict", so parentIn's schema
	''' is never read. No values are copied and no defaults are set; Merge fills the values in
	''' afterwards through AddChild.
	''' </summary>
	Public Sub New(ByVal parentIn As PathSegmentGiveWayData, ByVal itemToClone As ConflictItem)
	    Me.myParent = parentIn
	    Me.mSchema = itemToClone.Schema()
	    '### Properties
	    Me._AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
	    Me._Description = New MetaString(Me, itemToClone._Description.Schema)
	    Me._ControllingType = New ControllingTypeNode(Me, itemToClone._ControllingType.Schema)
	    Me._ControllingLink = New MetaString(Me, itemToClone._ControllingLink.Schema)
	    Me._ControllingTrafficStream = New MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
	    Me._ControllingFromTrafficStream = New MetaString(Me, itemToClone._ControllingFromTrafficStream.Schema)
	    Me._ControllingToTrafficStream = New MetaString(Me, itemToClone._ControllingToTrafficStream.Schema)
	    Me._PercentageOpposing = New IntNode(Me, itemToClone._PercentageOpposing.Schema)
	    Me._SlopeCoefficient = New DoubleField(Me, itemToClone._SlopeCoefficient.Schema)
	    Me._UpstreamSignalsVisible = New BoolDataItem(Me, itemToClone._UpstreamSignalsVisible.Schema)
	    Me._ConflictShift = New IntNode(Me, itemToClone._ConflictShift.Schema)
	    Me._ConflictDuration = New IntNode(Me, itemToClone._ConflictDuration.Schema)
	    Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
	End Sub
	#Region "IDisposable Support"
	''' <summary>
	''' Becomes True after any Dispose call, including one with IsDisposing False.
	''' </summary>
	Private disposedValue As Boolean	'To detect redundant calls
	Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
	    Get
	        Return Me.disposedValue
	    End Get
	End Property
	''' <summary>
	''' called by My Dispose
	''' </summary>
	''' <param name="IsDisposing">if True, called by My Dispose.</param>
	Protected Overridable Sub Dispose(ByVal IsDisposing As Boolean)
	    ' A second call skips the teardown, so each field node is disposed at most once.
	    If Not Me.disposedValue Then
	        ' Fields are released only on the explicit Dispose path; with False, nothing is
	        ' released but the item is still marked disposed.
	        If IsDisposing Then
	            '### Properties
	            Me._AttIndex.Dispose()
	            ' Assigning Nothing to a WithEvents field also detaches Field_DataChanged from the
	            ' node just disposed.
	            Me._AttIndex = Nothing
	            Me._Description.Dispose()
	            Me._Description = Nothing
	            Me._ControllingType.Dispose()
	            Me._ControllingType = Nothing
	            Me._ControllingLink.Dispose()
	            Me._ControllingLink = Nothing
	            Me._ControllingTrafficStream.Dispose()
	            Me._ControllingTrafficStream = Nothing
	            Me._ControllingFromTrafficStream.Dispose()
	            Me._ControllingFromTrafficStream = Nothing
	            Me._ControllingToTrafficStream.Dispose()
	            Me._ControllingToTrafficStream = Nothing
	            Me._PercentageOpposing.Dispose()
	            Me._PercentageOpposing = Nothing
	            Me._SlopeCoefficient.Dispose()
	            Me._SlopeCoefficient = Nothing
	            Me._UpstreamSignalsVisible.Dispose()
	            Me._UpstreamSignalsVisible = Nothing
	            Me._ConflictShift.Dispose()
	            Me._ConflictShift = Nothing
	            Me._ConflictDuration.Dispose()
	            Me._ConflictDuration = Nothing
	            Me._AnalysisSetDataGroup.Dispose()
	            Me._AnalysisSetDataGroup = Nothing
	            ' Once the parent reference is dropped, both parent properties return Nothing.
	            Me.myParent = Nothing
	        End If
	    End If
	    Me.disposedValue = True
	End Sub
	#Region " IDisposable Support "
	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
	    '## Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
	    Me.Dispose(True)
	    ' The object is already cleaned up, so the runtime need not call a finalizer for it.
	    GC.SuppressFinalize(Me)
	End Sub
	#End Region
	#End Region
#End Region
#Region "IModelObject Methods"
	Public Function Merge(ByVal parentin As IModelObject) As IModelObject Implements IModelObject.Merge
	    ' The clone constructor only rebuilds empty field nodes on the same schema. AddChild then
	    ' copies the values across. parentin must be a PathSegmentGiveWayData, or CType throws
	    ' InvalidCastException.
	    Dim newItem As New ConflictItem(CType(parentin, PathSegmentGiveWayData), Me)
	    ' AddChild overwrites the new item's empty fields with this item's values, so the result
	    ' carries this item's data under parentin.
	    newItem.AddChild(Me)
	    Return newItem
	End Function
#End Region
#Region "IHierarchyNode Methods"
	Public Sub AddChild(ByVal itemToCloneAsNode As IHierarchyNode) Implements IHierarchyNode.AddChild
	    ' Copies values into this item rather than adding a child. The argument must be a
	    ' ConflictItem, or CType throws InvalidCastException, and it must not be disposed, because
	    ' its field nodes would then be Nothing.
	    Dim changeItem As ConflictItem = CType(itemToCloneAsNode, ConflictItem)
	    '## Set data
	    Me._AttIndex.CopyFrom(changeItem._AttIndex)
	    Me._Description.CopyFrom(changeItem._Description)
	    Me._ControllingType.CopyFrom(changeItem._ControllingType)
	    Me._ControllingLink.CopyFrom(changeItem._ControllingLink)
	    Me._ControllingTrafficStream.CopyFrom(changeItem._ControllingTrafficStream)
	    Me._ControllingFromTrafficStream.CopyFrom(changeItem._ControllingFromTrafficStream)
	    Me._ControllingToTrafficStream.CopyFrom(changeItem._ControllingToTrafficStream)
	    Me._PercentageOpposing.CopyFrom(changeItem._PercentageOpposing)
	    Me._SlopeCoefficient.CopyFrom(changeItem._SlopeCoefficient)
	    Me._UpstreamSignalsVisible.CopyFrom(changeItem._UpstreamSignalsVisible)
	    Me._ConflictShift.CopyFrom(changeItem._ConflictShift)
	    Me._ConflictDuration.CopyFrom(changeItem._ConflictDuration)
	    ' Every other field uses CopyFrom; the data group is combined through its own AddChild.
	    Me._AnalysisSetDataGroup.AddChild(changeItem._AnalysisSetDataGroup)
	End Sub
	''' <summary>
	''' Loads values from xmlNodeIn into the existing fields. Each field changes only when its
	''' matching attribute or child element is present, so a node holding just a Description element
	''' updates Description and leaves the other twelve fields as they were.
	''' </summary>
	Public Sub WriteXml(ByVal xmlNodeIn As System.Xml.XmlNode) Implements IModelObject.WriteXml
	    Dim xmlSubnode As System.Xml.XmlNode
	    '## Read attributes
	    xmlSubnode = xmlNodeIn.SelectSingleNode("@Index")
	    ' A missing Index attribute leaves the current or default index in place.
	    If Not xmlSubnode Is Nothing Then
	        Me._AttIndex.LoadFromXml(xmlSubnode)
	    End If
	    '## Read field values
	    xmlSubnode = xmlNodeIn.SelectSingleNode("Description")
	    If Not xmlSubnode Is Nothing Then
	        Me._Description.ReadXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("ControllingType")
	    If Not xmlSubnode Is Nothing Then
	        ' Typed nodes use LoadFromXml and string, flag and group nodes use ReadXml, matching
	        ' the methods WriteText calls on each field; keep the two methods paired when adding a
	        ' field.
	        Me._ControllingType.LoadFromXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("ControllingLink")
	    If Not xmlSubnode Is Nothing Then
	        Me._ControllingLink.ReadXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("ControllingTrafficStream")
	    If Not xmlSubnode Is Nothing Then
	        Me._ControllingTrafficStream.ReadXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("ControllingFromTrafficStream")
	    If Not xmlSubnode Is Nothing Then
	        Me._ControllingFromTrafficStream.ReadXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("ControllingToTrafficStream")
	    If Not xmlSubnode Is Nothing Then
	        Me._ControllingToTrafficStream.ReadXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("PercentageOpposing")
	    If Not xmlSubnode Is Nothing Then
	        Me._PercentageOpposing.LoadFromXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("SlopeCoefficient")
	    If Not xmlSubnode Is Nothing Then
	        Me._SlopeCoefficient.LoadFromXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("UpstreamSignalsVisible")
	    If Not xmlSubnode Is Nothing Then
	        Me._UpstreamSignalsVisible.ReadXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("ConflictShift")
	    If Not xmlSubnode Is Nothing Then
	        Me._ConflictShift.LoadFromXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("ConflictDuration")
	    If Not xmlSubnode Is Nothing Then
	        Me._ConflictDuration.LoadFromXml(xmlSubnode)
	    End If
	    xmlSubnode = xmlNodeIn.SelectSingleNode("AnalysisSetDataGroup")
	    If Not xmlSubnode Is Nothing Then
	        ' The data group's child element is handed to its own ReadXml whole, for the group to
	        ' interpret.
	        Me._AnalysisSetDataGroup.ReadXml(xmlSubnode)
	    End If
	End Sub
	Public Sub WriteText(ByVal FileHandle As System.IO.StreamWriter) Implements IModelObject.WriteText
	    ' Writes the record as raw text to FileHandle. Nothing at all is written when
	    ' PermittedTrafficChecker rejects this item and schema, so a caller cannot assume one
	    ' Conflict element per item.
	    If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.mSchema) Then
	        '## <Record>
	        FileHandle.Write("<Conflict")
	        '## Write attributes
	        FileHandle.Write(" Index=""" & Me._AttIndex.ToXmlValue() & """")
	        ' WriteLine ends only the opening tag, so all field elements follow on one line and
	        ' the closing tag finishes it.
	        FileHandle.WriteLine(">")
	        '## Write field values
	        Dim fieldValue As String
	        fieldValue = Me._Description.GetXmlText()
	        ' An empty value gives a self-closing element such as <Description/>, which WriteXml
	        ' still finds and passes to ReadXml.
	        If fieldValue = "" Then
	            FileHandle.Write("<Description/>")
	        Else
	            FileHandle.Write("<Description>" & fieldValue & "</Description>")
	        End If
	        ' Each field's text is inserted exactly as its node returns it, with no further
	        ' processing here.
	        fieldValue = Me._ControllingType.SaveToXml()
	        If fieldValue = "" Then
	            FileHandle.Write("<ControllingType/>")
	        Else
	            FileHandle.Write("<ControllingType>" & fieldValue & "</ControllingType>")
	        End If
	        fieldValue = Me._ControllingLink.GetXmlText()
	        If fieldValue = "" Then
	            FileHandle.Write("<ControllingLink/>")
	        Else
	            FileHandle.Write("<ControllingLink>" & fieldValue & "</ControllingLink>")
	        End If
	        fieldValue = Me._ControllingTrafficStream.GetXmlText()
	        If fieldValue = "" Then
	            FileHandle.Write("<ControllingTrafficStream/>")
	        Else
	            FileHandle.Write("<ControllingTrafficStream>" & fieldValue & "</ControllingTrafficStream>")
	        End If
	        fieldValue = Me._ControllingFromTrafficStream.GetXmlText()
	        If fieldValue = "" Then
	            FileHandle.Write("<ControllingFromTrafficStream/>")
	        Else
	            FileHandle.Write("<ControllingFromTrafficStream>" & fieldValue & "</ControllingFromTrafficStream>")
	        End If
	        fieldValue = Me._ControllingToTrafficStream.GetXmlText()
	        If fieldValue = "" Then
	            FileHandle.Write("<ControllingToTrafficStream/>")
	        Else
	            FileHandle.Write("<ControllingToTrafficStream>" & fieldValue & "</ControllingToTrafficStream>")
	        End If
	        fieldValue = Me._PercentageOpposing.SaveToXml()
	        If fieldValue = "" Then
	            FileHandle.Write("<PercentageOpposing/>")
	        Else
	            FileHandle.Write("<PercentageOpposing>" & fieldValue & "</PercentageOpposing>")
	        End If
	        fieldValue = Me._SlopeCoefficient.ToXmlValue()
	        If fieldValue = "" Then
	            FileHandle.Write("<SlopeCoefficient/>")
	        Else
	            FileHandle.Write("<SlopeCoefficient>" & fieldValue & "</SlopeCoefficient>")
	        End If
	        fieldValue = Me._UpstreamSignalsVisible.WriteXml()
	        If fieldValue = "" Then
	            FileHandle.Write("<UpstreamSignalsVisible/>")
	        Else
	            FileHandle.Write("<UpstreamSignalsVisible>" & fieldValue & "</UpstreamSignalsVisible>")
	        End If
	        fieldValue = Me._ConflictShift.SaveToXml()
	        If fieldValue = "" Then
	            FileHandle.Write("<ConflictShift/>")
	        Else
	            FileHandle.Write("<ConflictShift>" & fieldValue & "</ConflictShift>")
	        End If
	        fieldValue = Me._ConflictDuration.SaveToXml()
	        If fieldValue = "" Then
	            FileHandle.Write("<ConflictDuration/>")
	        Else
	            FileHandle.Write("<ConflictDuration>" & fieldValue & "</ConflictDuration>")
	        End If
	        ' The data group supplies its whole inner text, which may itself contain nested
	        ' elements.
	        fieldValue = Me._AnalysisSetDataGroup.GetXmlText()
	        If fieldValue = "" Then
	            FileHandle.Write("<AnalysisSetDataGroup/>")
	        Else
	            FileHandle.Write("<AnalysisSetDataGroup>" & fieldValue & "</AnalysisSetDataGroup>")
	        End If
	        ' The closing tag ends with a line break, so each following record starts on a new
	        ' line.
	        FileHandle.WriteLine("</Conflict>")
	    End If
	End Sub
#End Region
#Region "Private Methods"
	''' <summary>
	''' One handler serves all thirteen field nodes and passes each field's sender and change
	''' arguments on unchanged.
	''' </summary>
	Private Sub Field_DataChanged(ByVal sender As IHierarchyNode, ByVal changeType As IDataChangeArgs) Handles _
	        _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _
	        _ControllingLink.DataChangedEvent, _ControllingTrafficStream.DataChangedEvent, _
	        _ControllingFromTrafficStream.DataChangedEvent, _ControllingToTrafficStream.DataChangedEvent, _
	        _PercentageOpposing.DataChangedEvent, _SlopeCoefficient.DataChangedEvent, _
	        _UpstreamSignalsVisible.DataChangedEvent, _ConflictShift.DataChangedEvent, _
	        _ConflictDuration.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
	    RaiseEvent DataChangedEvent(sender, changeType)
	End Sub
#End Region
End Class
End Namespace
