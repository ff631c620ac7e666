' Groups the settings kept under an entry link's "Netcon" schema: a list of bend points and five
' boolean flags, namely the left, ahead and right user movements, AutoSetUserMovements and
' ShowPedDoubleHead. Every member is created by the constructors, loaded from XML by WriteXml,
' copied by AddChild and written as a Netcon element by WriteText, each time with the bend list
' first. Merge builds a copy under another entry link by pairing the cloning constructor with
' AddChild, which cascades down to the bend list and each bend. Change events from all six
' children are re-raised as this node's DataChangedEvent.
Option Strict Off
Option Explicit On

Namespace TransytResults
Public Class NetconNode
	Implements System.IDisposable
	Implements Core.IModelObject
    Implements IMovementSettings
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
	
	Private m_Parent As TRANSYTDataModel.TRANSYTData.EntryLink
	Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.EntryLink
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
	''' The bend list is reached both directly and, through IMovementSettings, as an
	''' IBendCollection; both properties return the same object.
	''' </summary>
	Private WithEvents _Bends As EntryLinkNetconBends
    Private ReadOnly Property IMovementSettings_Bends() As IBendCollection Implements IMovementSettings.Bends
        Get
            Return _Bends
        End Get
    End Property
    <Core.CollectionItemAttribute(True, False)>
    Public ReadOnly Property Bends() As EntryLinkNetconBends
        Get
            Return _Bends
        End Get
    End Property
	
	Private WithEvents _LeftUserMovement As DataTypes.BoolDataItem
	<Core.CollectionItemAttribute(True, False)> Public ReadOnly Property LeftUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.LeftUserMovement
		Get
			Return _LeftUserMovement
		End Get
	End Property
	
	Private WithEvents _AheadUserMovement As DataTypes.BoolDataItem
	<Core.CollectionItemAttribute(True, False)> Public ReadOnly Property AheadUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.AheadUserMovement
		Get
			Return _AheadUserMovement
		End Get
	End Property
	
	Private WithEvents _RightUserMovement As DataTypes.BoolDataItem
	<Core.CollectionItemAttribute(True, False)> Public ReadOnly Property RightUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.RightUserMovement
		Get
			Return _RightUserMovement
		End Get
	End Property
	
	Private WithEvents _AutoSetUserMovements As DataTypes.BoolDataItem
	<Core.CollectionItemAttribute(True, False)> Public ReadOnly Property AutoSetUserMovements() As DataTypes.BoolDataItem Implements IMovementSettings.AutoSetUserMovements
		Get
			Return _AutoSetUserMovements
		End Get
	End Property
	
	Private WithEvents _ShowPedDoubleHead As DataTypes.BoolDataItem
	<Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ShowPedDoubleHead() As DataTypes.BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
		Get
			Return _ShowPedDoubleHead
		End Get
	End Property
	
    ''' <summary>
    ''' With defaults on, the node gets initialised flags and a bend list that already holds two
    ''' default bends.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink)
        Me.New(parentIn, True)
    End Sub
    '	Attach to parent and Schema
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink, ByVal SetDefaults As Boolean)
        MyBase.New()
        m_Parent = parentIn
        ' The schema is looked up by the child name "Netcon" on the parent's schema, so parentIn
        ' must not be Nothing. It must be set before the bend list is created, because EntryLinkNetconBends's
        ' constructor reads this node's Schema.
        m_Schema = m_Parent.Schema.Children("Netcon")

        '	Create sub properties
        _Bends = New EntryLinkNetconBends(Me, SetDefaults)
        _LeftUserMovement = New DataTypes.BoolDataItem(Me, "LeftUserMovement")
        _AheadUserMovement = New DataTypes.BoolDataItem(Me, "AheadUserMovement")
        _RightUserMovement = New DataTypes.BoolDataItem(Me, "RightUserMovement")
        _AutoSetUserMovements = New DataTypes.BoolDataItem(Me, "AutoSetUserMovements")
        _ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, "ShowPedDoubleHead")

        '	Set default values
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LeftUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AheadUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RightUserMovement)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoSetUserMovements)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedDoubleHead)
        End If
    End Sub

    '	Attach to parent and Schema
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink, ByVal itemToClone As NetconNode)
		' The cloning constructor only creates members with the source's schemas: the bend list
		' starts empty and no flag value is copied until AddChild runs.
		MyBase.New()
		m_Parent = parentIn
        m_Schema = itemToClone.Schema

        '	Create sub properties
        _Bends = New EntryLinkNetconBends(Me, itemToClone._Bends)
		_LeftUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
		_AheadUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
		_RightUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
		_AutoSetUserMovements = New DataTypes.BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
		_ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
		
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
				' The bend list is disposed first, and it in turn disposes every bend it holds.
				_Bends.Dispose()
				_Bends = Nothing
				_LeftUserMovement.Dispose()
				_LeftUserMovement = Nothing
				_AheadUserMovement.Dispose()
				_AheadUserMovement = Nothing
				_RightUserMovement.Dispose()
				_RightUserMovement = Nothing
				_AutoSetUserMovements.Dispose()
				_AutoSetUserMovements = Nothing
				_ShowPedDoubleHead.Dispose()
				_ShowPedDoubleHead = Nothing
				m_Parent = Nothing
			End If
		End If
		' Set even when disposing is False, so a later Dispose(True) would not release the
		' children.
		Me._IsDisposed = True
	End Sub
	
	Public Sub Dispose() Implements System.IDisposable.Dispose
		Dispose(True)
		System.GC.SuppressFinalize(Me)
	End Sub
	
	Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
		Dim objParent As TRANSYTDataModel.TRANSYTData.EntryLink = CType(newParent, TRANSYTDataModel.TRANSYTData.EntryLink)
		Dim dm As NetconNode = New NetconNode(objParent, Me)
        ' AddChild fills the empty members: the bend list is rebuilt from deep-cloned bends and
        ' each flag value is copied.
        dm.AddChild(Me)
        Return dm
    End Function
	
	Public Sub AddChild(byVal source as Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
		dim netconSourceDM as NetconNode = CType(source, NetconNode)
		
		' source must be a NetconNode or CType throws; the bend list's AddChild clears this node's
		' bends before cloning the source's.
		_Bends.AddChild(netconSourceDM._Bends)
		_LeftUserMovement.CopyFrom(netconSourceDM._LeftUserMovement)
		_AheadUserMovement.CopyFrom(netconSourceDM._AheadUserMovement)
		_RightUserMovement.CopyFrom(netconSourceDM._RightUserMovement)
		_AutoSetUserMovements.CopyFrom(netconSourceDM._AutoSetUserMovements)
		_ShowPedDoubleHead.CopyFrom(netconSourceDM._ShowPedDoubleHead)
		
	End Sub
	
	'	Read all properties from the XML
	Public Sub WriteXml(ByVal node as System.Xml.XmlNode) implements Core.IModelObject.WriteXml
		'	Only read the node if it exists (This is how we know if a parameter has been set)
		
		Dim xmlNode_Bends as System.Xml.XmlNode = node.SelectSingleNode("Bends")
		' Only elements present in the node are loaded, and a missing one keeps what the member
		' already holds; loading into a default node with no Bends element therefore keeps its two
		' default bends.
		If (Not (xmlNode_Bends Is Nothing)) Then
			' A Bends element that is present replaces the whole list, and one with no Bend
			' children leaves the list empty.
			_Bends.WriteXml(xmlNode_Bends)
		End If
		
		Dim xmlNode_LeftUserMovement as System.Xml.XmlNode = node.SelectSingleNode("LeftUserMovement")
		' Flags load through ReadXml on their own element, while the bend list and the bends load
		' through their WriteXml methods.
		If (Not (xmlNode_LeftUserMovement Is Nothing)) Then
			_LeftUserMovement.ReadXml(xmlNode_LeftUserMovement)
		End If
		
		Dim xmlNode_AheadUserMovement as System.Xml.XmlNode = node.SelectSingleNode("AheadUserMovement")
		If (Not (xmlNode_AheadUserMovement Is Nothing)) Then
			_AheadUserMovement.ReadXml(xmlNode_AheadUserMovement)
		End If
		
		Dim xmlNode_RightUserMovement as System.Xml.XmlNode = node.SelectSingleNode("RightUserMovement")
		If (Not (xmlNode_RightUserMovement Is Nothing)) Then
			_RightUserMovement.ReadXml(xmlNode_RightUserMovement)
		End If
		
		Dim xmlNode_AutoSetUserMovements as System.Xml.XmlNode = node.SelectSingleNode("AutoSetUserMovements")
		If (Not (xmlNode_AutoSetUserMovements Is Nothing)) Then
			_AutoSetUserMovements.ReadXml(xmlNode_AutoSetUserMovements)
		End If
		
		Dim xmlNode_ShowPedDoubleHead as System.Xml.XmlNode = node.SelectSingleNode("ShowPedDoubleHead")
		If (Not (xmlNode_ShowPedDoubleHead Is Nothing)) Then
			_ShowPedDoubleHead.ReadXml(xmlNode_ShowPedDoubleHead)
		End If
		
	End Sub
	
	''' <summary>
	''' Elements are written in the order Bends, then the five flags; WriteXml finds each element by
	''' name, so reading back does not rely on this order.
	''' </summary>
	Public Sub WriteText(ByVal writer as System.IO.StreamWriter) implements Core.IModelObject.WriteText
		Dim strValue as String
		
		' Only write the start tag if we must write at least one param within
		If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
			writer.WriteLine("<" & "Netcon" & ">")
		
			' The bend list writes its own lines and runs its own permission check, so Netcon can
			' be written without a Bends element.
			_Bends.WriteText(writer)
			
			
			' The flag elements use Write rather than WriteLine, so all five run together on one
			' line that the closing Netcon tag ends.
			strValue = _LeftUserMovement.WriteXml
			' An empty string from a flag gives a self-closing tag; a non-empty string s gives
			' <LeftUserMovement>s</LeftUserMovement>.
			If (strValue = "") Then
				writer.Write("<LeftUserMovement/>")
			Else
				writer.Write("<LeftUserMovement>" & strValue & "</LeftUserMovement>")
			End If
			
			strValue = _AheadUserMovement.WriteXml
			If (strValue = "") Then
				writer.Write("<AheadUserMovement/>")
			Else
				writer.Write("<AheadUserMovement>" & strValue & "</AheadUserMovement>")
			End If
			
			strValue = _RightUserMovement.WriteXml
			If (strValue = "") Then
				writer.Write("<RightUserMovement/>")
			Else
				writer.Write("<RightUserMovement>" & strValue & "</RightUserMovement>")
			End If
			
			strValue = _AutoSetUserMovements.WriteXml
			If (strValue = "") Then
				writer.Write("<AutoSetUserMovements/>")
			Else
				writer.Write("<AutoSetUserMovements>" & strValue & "</AutoSetUserMovements>")
			End If
			
			strValue = _ShowPedDoubleHead.WriteXml
			If (strValue = "") Then
				writer.Write("<ShowPedDoubleHead/>")
			Else
				writer.Write("<ShowPedDoubleHead>" & strValue & "</ShowPedDoubleHead>")
			End If
			
		    ' With every flag empty, the output ends with the single line
		    ' <LeftUserMovement/><AheadUserMovement/><RightUserMovement/><AutoSetUserMovements/><ShowPedDoubleHead/></Netcon>.
		    writer.WriteLine("</" & "Netcon" & ">")
		End If
	End Sub

    ''' <summary>
    ''' One handler serves all six children, and sender stays the child that raised the event rather
    ''' than this node.
    ''' </summary>
    Private Sub RaiseDataChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
