' Models one bend point of a netcon bend list as an integer index plus a position vector, with its
' schema taken from the parent list's "Bend" child. Its fields are created in the constructors and
' optionally initialised, loaded from an XML node by WriteXml, copied from another bend by
' AddChild, and written back as a Bend element by WriteText. Merge combines the cloning
' constructor with AddChild to make a copy under another list. Change events from both fields are
' re-raised as this item's own DataChangedEvent.
Option Strict Off
Option Explicit On

Imports Framework.DataModel

Namespace TransytResults
''' <summary>
''' One bend point in a EntryLinkNetconBends, with an Index and a Position. Its schema is the parent's "Bend"
''' child.
''' </summary>
Public Class BendItem
	Implements System.IDisposable
	Implements Core.IModelObject
    Implements Framework.DataModel.IHasIndex
    Implements Core.IMembershipItem
	Implements BendContracts.IIndexedBend
    Implements TRANSYTDataModel.TRANSYTData.IBend

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
	
	
	Private m_Parent As EntryLinkNetconBends
	Public ReadOnly Property Parent() As EntryLinkNetconBends
		Get
			Return m_Parent
		End Get
	End Property
	
	Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
		Get
			Return m_Parent
		End Get
	End Property
	
	Private ReadOnly m_Schema As SchemaModel.SchemaElement
	Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
		Get
			Return m_Schema
		End Get
	End Property
    ''' <summary>
    ''' Set through IMembershipItem by whatever holds the item; nothing in this class acts on the
    ''' flag.
    ''' </summary>
    Private m_IsInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
        Set(ByVal value As Boolean)
            Me.m_IsInCollection = value
        End Set
        Get
            Return Me.m_IsInCollection
        End Get
    End Property
	
	Private WithEvents _AttIndex As DataTypes.ResultIntField
	<Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
		Get
			Return _AttIndex
		End Get
    End Property
	
	Private WithEvents _Position As Framework.DataModel.Types.MetaVector
	<Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
		Get
			Return _Position
		End Get
	End Property
	
	'	Constructors
    Public Sub New(ByVal parentIn As EntryLinkNetconBends)
		Me.New(parentIn, True)
	End Sub
	'	Attach to parent and Schema
    Public Sub New(ByVal parentIn As EntryLinkNetconBends, ByVal SetDefaults As Boolean)
		MyBase.New()
		m_Parent = parentIn
        ' parentIn must be non-null with its Schema already set; EntryLinkNetconBends sets its
        ' schema before it creates any bend.
        m_Schema = m_Parent.Schema.Children("Bend")

        '	Create sub properties
        _AttIndex = New DataTypes.ResultIntField(Me, "Index")
		_Position = New Framework.DataModel.Types.MetaVector(Me, "Position")
		
		'	Set default values
		If SetDefaults Then
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
			Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
		End If
	End Sub
	
    '	Attach to parent and Schema
    Public Sub New(ByVal parentIn As EntryLinkNetconBends, ByVal itemToClone As BendItem)
        ' Reuses the source's schemas and builds fresh fields without copying values or calling
        ' InitializeFieldValue, so Merge must follow with AddChild to fill them.
        MyBase.New()
        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        '	Create sub properties
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
    End Sub
	
	Dim _IsDisposed As Boolean
	Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
		Get
			Return _IsDisposed
		End Get
	End Property
	
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me._IsDisposed Then
			If disposing Then
				_AttIndex.Dispose()
				_AttIndex = Nothing
				_Position.Dispose()
				_Position = Nothing
				m_Parent = Nothing
			End If
		End If
		' The flag is set even when disposing is False, so a later Dispose(True) would skip
		' releasing the fields.
		Me._IsDisposed = True
	End Sub
	
	Public Sub Dispose() Implements System.IDisposable.Dispose
		Dispose(True)
		System.GC.SuppressFinalize(Me)
	End Sub
	
	''' <summary>
	''' newParent must be a EntryLinkNetconBends, or CType throws. The result is an independent copy attached
	''' to newParent.
	''' </summary>
	Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		Dim objParent As EntryLinkNetconBends = CType(newParent, EntryLinkNetconBends)
		Dim dm As BendItem = New BendItem(objParent, Me)
        ' AddChild copies Me's index and position into the fields that the cloning constructor
        ' created empty, so the copy shares no field objects with Me.
        dm.AddChild(Me)
        Return dm
    End Function
	
	Public Sub AddChild(byVal source as Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
		' source must be a BendItem or CType throws; values are copied into this item's existing
		' fields, which keep their own schemas.
		dim bendSourceDM as BendItem = CType(source, BendItem)
		
		_AttIndex.CopyFrom(bendSourceDM._AttIndex)
		_Position.CopyFrom(bendSourceDM._Position)
		
	End Sub
	
	'	Read all properties from the XML
	Public Sub WriteXml(ByVal node as System.Xml.XmlNode) implements Core.IModelObject.WriteXml
		'	Only read the node if it exists (This is how we know if a parameter has been set)
		
        Dim xmlNode_AttIndex As System.Xml.XmlNode = node.SelectSingleNode("@Index")
        ' Index is read from an attribute and Position from a child element; a missing one leaves
        ' that field untouched, so an item built with SetDefaults False keeps its uninitialised
        ' value there.
        If (Not (xmlNode_AttIndex Is Nothing)) Then
            _AttIndex.LoadFromXml(xmlNode_AttIndex)
        End If

		Dim xmlNode_Position as System.Xml.XmlNode = node.SelectSingleNode("Position")
		If (Not (xmlNode_Position Is Nothing)) Then
			_Position.LoadFromXml(xmlNode_Position)
		End If
	End Sub
	
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        Dim strValue As String
        ' Only write the start tag if we must write at least one param within
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            writer.Write("<" & "Bend")

            ' The Index attribute is written whatever its value, while Position below has a
            ' separate empty case.
            writer.Write(" Index=""" & _AttIndex.ToXmlValue & """")

            writer.WriteLine(">")

            strValue = _Position.SaveToXml
            ' An empty position gives a self-closing tag: if ToXmlValue gives "3" and SaveToXml
            ' gives "", the output is the line <Bend Index="3"> followed by <Position/></Bend>.
            If (strValue = "") Then
                writer.Write("<Position/>")
            Else
                writer.Write("<Position>" & strValue & "</Position>")
            End If

            writer.WriteLine("</" & "Bend" & ">")

        End If
    End Sub

    ''' <summary>
    ''' sender is passed on unchanged, so handlers see the inner field, not this item, as the
    ''' source.
    ''' </summary>
    Private Sub RaiseDataChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
