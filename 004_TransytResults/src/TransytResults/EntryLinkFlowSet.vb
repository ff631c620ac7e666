' Holds the flow data of one EntryLink: a profile-type setting, an ordered collection of
' EntryLinkTimeSegmentFlow items, detector settings and a demand-set node, each built as a child
' of this node. Any change raised by a child is passed up through ChildDataChanged as this
' object's own DataChangedEvent. Copying takes two steps: Merge builds an empty clone under a new
' parent, then AddChild copies the source's values into it. WriteXml loads state from an XML node,
' WriteText emits it back as XML text, and Dispose releases the children and drops the parent
' link.
Option Strict Off

Imports System.Xml
Imports System.IO
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
Public Class EntryLinkFlowSet
    Implements IDisposable, IModelObject, IFlowOwner

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _parent As EntryLink
    Public ReadOnly Property Parent() As EntryLink
       Get 
         Return _parent
       End Get 
    End Property
    ''' <summary>
    ''' Returns the same parent as Parent, typed as IModelObject, so hierarchy code can walk upward
    ''' without knowing it is an EntryLink.
    ''' </summary>
    Private ReadOnly Property Parent2() As IModelObject Implements IHierarchyNode.Parent
      Get 
        Return _parent
      End Get 
    End Property

    Private ReadOnly _schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
       Get 
          Return _schema
       End Get 
    End Property

    Private WithEvents _ProfileType As ProfileTypeSetting
    <CollectionItem(True, False)> Public ReadOnly Property ProfileType() As ProfileTypeSetting Implements IFlowOwner.ProfileType
      Get 
        Return _ProfileType
      End Get 
    End Property

    ''' <summary>
    ''' Ordered time-segment items, exposed through two properties: Flows (the IFlowOwner view,
    ''' typed as IFlowInput) and Flowss (the typed list). Both return this same instance.
    ''' </summary>
    Private WithEvents _Flowss As TimeSegmentCollection(Of EntryLinkTimeSegmentFlow)

    Private ReadOnly Property Flows() As ISchemaEnumerable(Of IFlowInput) Implements IFlowOwner.Flows
        Get
            Return _Flowss
        End Get
    End Property

    <CollectionItem(True, True)> Public ReadOnly Property Flowss() As ITimeSegmentList(Of EntryLinkTimeSegmentFlow)
        Get
            Return _Flowss
        End Get
    End Property

    Private WithEvents _Advanced As DetectorSettings
    Private ReadOnly Property Advanced2() As IAdvancedSettings Implements IFlowOwner.Advanced
      Get 
        Return _Advanced
      End Get 
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property Advanced() As DetectorSettings
      Get 
        Return _Advanced
      End Get 
    End Property

    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <CollectionItem(True, False)> Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
      Get 
        Return _DemandSetDataGroup
      End Get 
    End Property

    Public Sub New(ByVal parentIn As EntryLink)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must already have its schema, because this node's schema is that schema's "Flows"
    ''' child; a Nothing parent throws here. With SetDefaults False, the collection starts empty and
    ''' ProfileType is not initialised, so values must be loaded or copied in afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLink, ByVal SetDefaults As Boolean)
      _parent = parentIn
      _schema = Me._parent.Schema.Children("Flows")

      _ProfileType = New ProfileTypeSetting(Me, "ProfileType")
      _Flowss = New TimeSegmentCollection(Of EntryLinkTimeSegmentFlow)(Me, "Flows")
      _Advanced = New DetectorSettings(Me, SetDefaults)
      _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
      ' A defaulted set starts with exactly one time segment, itself built with defaults;
      ' DetectorSettings receives the same flag in either case.
      If SetDefaults Then

        _Flowss.Add(New EntryLinkTimeSegmentFlow(Me, SetDefaults))

        DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProfileType)
      End If
    End Sub

    ''' <summary>
    ''' Creates empty children that reuse the source's schema elements but copies no values; Merge
    ''' follows this with AddChild to bring the data across.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLink, ByVal itemToClone As EntryLinkFlowSet)
         _parent = parentIn
         _schema = itemToClone.Schema

         _ProfileType = New ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
         _Flowss = New TimeSegmentCollection(Of EntryLinkTimeSegmentFlow)(Me, itemToClone._Flowss.Schema)
         _Advanced = New DetectorSettings(Me, itemToClone._Advanced)
         _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
      Get 
        Return _IsDisposed
      End Get 
    End Property

    ''' <summary>
    ''' Only the first call does any work, and only when disposing is True. The flag is set either
    ''' way, so calling Dispose() after Dispose(False) releases nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
      If _IsDisposed = False Then
        If disposing = True Then

          _ProfileType.Dispose()
          _ProfileType = Nothing

          ' Each segment is disposed before the collection is cleared and the field dropped.
          For Each childVar As EntryLinkTimeSegmentFlow In _Flowss
            childVar.Dispose()
          Next
          _Flowss.Clear()
          _Flowss = Nothing

          _Advanced.Dispose()
          _Advanced = Nothing

          _DemandSetDataGroup.Dispose()
          _DemandSetDataGroup = Nothing

          _parent = Nothing
        End If 

      End If
      Me._IsDisposed = True
    End Sub

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

     ''' <summary>
     ''' parentIn must be an EntryLink or CType throws; the returned copy is attached to that link
     ''' rather than to this object's parent.
     ''' </summary>
     Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim o As EntryLink = CType(parentIn, EntryLink)
 
      Dim _NewObject As New EntryLinkFlowSet(o, Me)
      _NewObject.AddChild(Me)
 
      Return _NewObject
     End Function

     Public Sub AddChild(ByVal SourceObject As IHierarchyNode) Implements IHierarchyNode.AddChild
      Dim itemBeingCopied As EntryLinkFlowSet = CType(SourceObject, EntryLinkFlowSet)

      _ProfileType.CopyFrom(itemBeingCopied._ProfileType)

      ' Existing segments are removed and replaced by copies of the source's segments. Each copy
      ' is made by Merge with this set as its parent, so both sets hold separate items in the same
      ' order.
      _Flowss.Clear()
      For Each sourceChildVar As EntryLinkTimeSegmentFlow In itemBeingCopied._Flowss
          _Flowss.Add(CType(sourceChildVar.Merge(Me), EntryLinkTimeSegmentFlow))
      Next

      _Advanced.AddChild(itemBeingCopied._Advanced)

      _DemandSetDataGroup.AddChild(itemBeingCopied._DemandSetDataGroup)

     End Sub

     ''' <summary>
     ''' Loads this set from xmlNode rather than writing to it. A missing ProfileType, Advanced or
     ''' DemandSetDataGroup element leaves that child as it was. The segment list is always rebuilt,
     ''' so a node with no Flows children ends with an empty list.
     ''' </summary>
     Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

    Dim _ProfileTypeXmlNode As XmlNode = xmlNode.SelectSingleNode("ProfileType")
    If Not _ProfileTypeXmlNode Is Nothing Then
      _ProfileType.LoadFromXml(_ProfileTypeXmlNode)
    End If

      _Flowss.Clear()

      For Each flowsXmlNode As XmlNode In xmlNode.SelectNodes("Flows")
          ' Segments are built without defaults, so they hold only what their own WriteXml reads
          ' from the element.
          Dim newflows As New EntryLinkTimeSegmentFlow(Me, False)
          newflows.WriteXml(flowsXmlNode)
          _Flowss.Add(newflows)
      Next

    Dim _AdvancedXmlNode As XmlNode = xmlNode.SelectSingleNode("Advanced")
    If Not _AdvancedXmlNode Is Nothing Then
      _Advanced.WriteXml(_AdvancedXmlNode)
    End If

    Dim _DemandSetDataGroupXmlNode As XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
    If Not _DemandSetDataGroupXmlNode Is Nothing Then
      _DemandSetDataGroup.ReadXml(_DemandSetDataGroupXmlNode)
    End If

   End Sub

    ''' <summary>
    ''' Emits the set in a fixed order: ProfileType, each segment's own Flows element, Advanced,
    ''' then DemandSetDataGroup. When PermittedTrafficChecker rejects this schema, nothing at all is
    ''' written, so the whole subtree is left out.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

    If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._schema) = False Then
         Return
    End If
      streamWriter.WriteLine("<Flows>")

      Dim _ProfileTypeContent As String = _ProfileType.SaveToXml()
      ' Empty content becomes a self-closing tag, <ProfileType/>; any other text is wrapped as
      ' <ProfileType>text</ProfileType>.
      If _ProfileTypeContent = "" Then
        streamWriter.Write("<ProfileType/>")
      Else
        streamWriter.Write("<ProfileType>" + _ProfileTypeContent + "</ProfileType>")
      End If

      For Each childVar As EntryLinkTimeSegmentFlow In _Flowss
       childVar.WriteText(streamWriter)
      Next
      _Advanced.WriteText(streamWriter)

      Dim _DemandSetDataGroupContent As String = _DemandSetDataGroup.GetXmlText()
      If _DemandSetDataGroupContent = "" Then
        streamWriter.Write("<DemandSetDataGroup/>")
      Else
        streamWriter.Write("<DemandSetDataGroup>" + _DemandSetDataGroupContent + "</DemandSetDataGroup>")
      End If

      streamWriter.WriteLine("</Flows>")
      
    End Sub

    ''' <summary>
    ''' Re-raises each child change with its original sender and arguments, so listeners on this set
    ''' can tell which child changed.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal SenderItem As IHierarchyNode, ByVal PropertyName As IDataChangeArgs) Handles _ProfileType.DataChangedEvent, _
               _Flowss.DataChangedEvent, _
               _Advanced.DataChangedEvent, _
               _DemandSetDataGroup.DataChangedEvent
    RaiseEvent DataChangedEvent(SenderItem, PropertyName)
    End Sub

    ''' <summary>
    ''' Default indexer that delegates to Flowss, so set(0) is the first time segment.
    ''' </summary>
    Default Public ReadOnly Property getFlowsObj(ByVal index As Integer) As EntryLinkTimeSegmentFlow
       Get
         Return Me.Flowss(index)
       End Get
    End Property


End Class
End Namespace
