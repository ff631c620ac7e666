' Holds the geometry of a link under a link-sources source: a collection of bends, a UFS value and
' four vectors for the start and end positions and projections of a Bezier curve. It exposes these
' parts through ILinkGeometry and through its own typed properties. WriteXml reads values from an
' XML node, AddChild copies them from another element, and WriteText writes them as XML text.
' Merge pairs the clone constructor with AddChild to copy the element under a new parent. Changes
' in any part are re-raised from this element, and Dispose releases all parts and drops the
' parent.
Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults

''' <summary>
''' Netcon
''' </summary>
Public Class NetconElement
    Implements IDisposable
    Implements Core.IModelObject
    Implements ILinkGeometry
''' <summary>
''' Creates a new instance of the Netcon class
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkSourcesSource)
    ' Delegates with SetDefaults True, which is passed on to the bends collection and also
    ' initialises each value field.
    Me.New(parentIn, True)
End Sub

''' <summary>
''' Creates a new instance of the Netcon class
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkSourcesSource, ByVal SetDefaults As Boolean)
    MyBase.New()
    Me.m_parent = parentIn
    ' The schema is the parent's schema child named "Netcon", so parentIn must not be Nothing.
    Me.m_Schema = Me.m_parent.Schema.Children("Netcon")
    ' The Bends collection takes the SetDefaults flag itself. The value fields below get defaults
    ' through InitializeFieldValue instead.
    Me._Bends = New LinkSourcesBendCollection(Me, SetDefaults)
    Me._UFS = New DoubleField(Me, "UFS")
    Me._BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, "BezierStrPos")
    Me._BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierStrProjection")
    Me._BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, "BezierEndPos")
    Me._BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierEndProjection")
    ' With SetDefaults False the UFS value and the four vectors keep their constructed state until
    ' values are loaded or copied in.
    If SetDefaults Then
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UFS)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierStrPos)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierStrProjection)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierEndPos)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BezierEndProjection)
    End If
End Sub

''' <summary>
''' Clone constructor: the bends collection is built from itemToClone's collection, and each value
''' field reuses the matching field's schema. The value fields receive no values here; Merge fills
''' them through AddChild next.
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkSourcesSource, ByVal itemToClone As NetconElement)
    MyBase.New()
    Me.m_parent = parentIn
    Me.m_Schema = itemToClone.Schema
    Me._Bends = New LinkSourcesBendCollection(Me, itemToClone._Bends)
    Me._UFS = New DoubleField(Me, itemToClone._UFS.Schema)
    Me._BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrPos.Schema)
    Me._BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrProjection.Schema)
    Me._BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndPos.Schema)
    Me._BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndProjection.Schema)
End Sub

' Implementation of Core.IHierarchyNode
Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
''' <summary>
''' Held as the concrete source type for the public Parent and returned as Core.IModelObject through
''' ModelParent; Dispose sets it to Nothing.
''' </summary>
Private m_parent As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
    Get
        Return Me.m_parent
    End Get
End Property
''' <summary>
''' Private, so Core.IHierarchyNode.Parent is reached only through the interface, while callers of
''' the class get the typed Parent.
''' </summary>
Private ReadOnly Property ModelParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
        Return Me.m_parent
    End Get
End Property
Private ReadOnly m_Schema As SchemaElement
Public ReadOnly Property Schema() As SchemaElement Implements Core.IHierarchyNode.Schema
    Get
        Return Me.m_Schema
    End Get
End Property


' Fields
Private WithEvents _Bends As LinkSourcesBendCollection

''' <summary>
''' Returns the same instance as the public Bends, typed as IBendCollection for ILinkGeometry, so
''' interface users and class users share one collection.
''' </summary>
Private ReadOnly Property LinkGeometryBends() As IBendCollection Implements ILinkGeometry.Bends
    Get
        Return Me._Bends
    End Get
End Property

<CollectionItem(True, False)> _
Public ReadOnly Property Bends() As LinkSourcesBendCollection
    Get
        Return Me._Bends
    End Get
End Property


''' <summary>
''' A plain double field exposed to ILinkGeometry. WriteText serialises it with ToXmlValue, whereas
''' the four vectors use SaveToXml.
''' </summary>
Private WithEvents _UFS As DoubleField

<CollectionItem(True, False)> _
Public ReadOnly Property UFS() As DoubleField Implements ILinkGeometry.UFS
    Get
        Return Me._UFS
    End Get
End Property


''' <summary>
''' Each of the four MetaVector fields is loaded, copied and saved as a whole through LoadFromXml,
''' CopyFrom and SaveToXml, so MetaVector alone decides their inner XML.
''' </summary>
Private WithEvents _BezierStrPos As Framework.DataModel.Types.MetaVector

<CollectionItem(True, False)> _
Public ReadOnly Property BezierStrPos() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrPos
    Get
        Return Me._BezierStrPos
    End Get
End Property


Private WithEvents _BezierStrProjection As Framework.DataModel.Types.MetaVector

<CollectionItem(True, False)> _
Public ReadOnly Property BezierStrProjection() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrProjection
    Get
        Return Me._BezierStrProjection
    End Get
End Property


Private WithEvents _BezierEndPos As Framework.DataModel.Types.MetaVector

<CollectionItem(True, False)> _
Public ReadOnly Property BezierEndPos() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndPos
    Get
        Return Me._BezierEndPos
    End Get
End Property


Private WithEvents _BezierEndProjection As Framework.DataModel.Types.MetaVector

<CollectionItem(True, False)> _
Public ReadOnly Property BezierEndProjection() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndProjection
    Get
        Return Me._BezierEndProjection
    End Get
End Property


#Region "IDisposable Support"
''' <summary>
''' Implementation of Dispose Pattern
''' </summary>
Private m_IsDisposed As Boolean = False
Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
        Return Me.m_IsDisposed
    End Get
End Property
''' <summary>
''' Cleanup runs once: a later call finds m_IsDisposed True and does nothing. Setting each
''' WithEvents field to Nothing also removes this object's handlers. With disposing False nothing is
''' released, but the object is still marked disposed.
''' </summary>
Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If (Not Me.m_IsDisposed) Then
        If disposing Then
            Me._Bends.Dispose()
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
            ' Remove reference to parent
            Me.m_parent = Nothing
        End If
    End If
    Me.m_IsDisposed = True
End Sub

''' <summary>
''' Public Implementation of Dispose pattern. Do not put cleanup code in here. 
''' Put it in the protected Dispose(disposing as Boolean) procedure
''' </summary>
Public Sub Dispose() Implements IDisposable.Dispose
    Me.Dispose(True)
    System.GC.SuppressFinalize(Me)
End Sub

#End Region

' Implementation of Core.IModelObject
Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    ' CType throws InvalidCastException when parentIn is not a LinkSourcesSource.
    Dim parentInCorrectType As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = CType(parentIn, TRANSYTDataModel.TRANSYTData.LinkSourcesSource)
    ' The clone takes this element's schemas, then AddChild copies this element's contents into it
    ' under parentIn.
    Dim newMe As NetconElement = New NetconElement(parentInCorrectType, Me)
    newMe.AddChild(Me)
    Return newMe
End Function

Public Sub AddChild(ByVal data As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    Dim dataCorrectType As NetconElement = CType(data, NetconElement)
    ' The bends merge through the collection's own AddChild, so LinkSourcesBendCollection decides
    ' how bends combine. The UFS value and the four vectors are overwritten by CopyFrom.
    Me._Bends.AddChild(dataCorrectType._Bends)
    Me._UFS.CopyFrom(dataCorrectType._UFS)
    Me._BezierStrPos.CopyFrom(dataCorrectType._BezierStrPos)
    Me._BezierStrProjection.CopyFrom(dataCorrectType._BezierStrProjection)
    Me._BezierEndPos.CopyFrom(dataCorrectType._BezierEndPos)
    Me._BezierEndProjection.CopyFrom(dataCorrectType._BezierEndProjection)
End Sub

Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
Dim selectedNode As XmlNode

    ' Reads into the parts from an existing node, each from the child element of its own name; a
    ' missing child leaves that part as it was. The bends collection reads its subtree through its
    ' own WriteXml.
    selectedNode = node.SelectSingleNode("Bends")
    If Not (selectedNode Is Nothing) Then
        Me._Bends.WriteXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("UFS")
    If Not (selectedNode Is Nothing) Then
        Me._UFS.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("BezierStrPos")
    If Not (selectedNode Is Nothing) Then
        Me._BezierStrPos.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("BezierStrProjection")
    If Not (selectedNode Is Nothing) Then
        Me._BezierStrProjection.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("BezierEndPos")
    If Not (selectedNode Is Nothing) Then
        Me._BezierEndPos.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("BezierEndProjection")
    If Not (selectedNode Is Nothing) Then
        Me._BezierEndProjection.LoadFromXml(selectedNode)
    End If

End Sub

Public Sub WriteText(ByVal xmlWriter As StreamWriter) Implements Core.IModelObject.WriteText
    ' When the schema is not permitted for this element nothing is written, not even an empty
    ' Netcon tag.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
        Dim valueAsXmlString As String
        ' Netcon has no attributes, so its opening tag is written complete on a line of its own.
        xmlWriter.WriteLine("<Netcon>")
        ' The bends collection writes its own markup straight to the same writer, so it comes
        ' first inside Netcon, ahead of UFS and the vectors.
        Me._Bends.WriteText(xmlWriter)
        ' An empty value gives <UFS/>; otherwise the value is wrapped, so a UFS value of 0.5
        ' becomes <UFS>0.5</UFS>.
        valueAsXmlString = Me._UFS.ToXmlValue()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<UFS/>")
        Else
            xmlWriter.Write("<UFS>" _
             & valueAsXmlString _
             & "</UFS>")
        End If

        ' SaveToXml gives the vector's inner XML, and an empty result gives <BezierStrPos/>. The
        ' same rule holds for the three vectors after it.
        valueAsXmlString = Me._BezierStrPos.SaveToXml()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<BezierStrPos/>")
        Else
            xmlWriter.Write("<BezierStrPos>" _
             & valueAsXmlString _
             & "</BezierStrPos>")
        End If

        valueAsXmlString = Me._BezierStrProjection.SaveToXml()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<BezierStrProjection/>")
        Else
            xmlWriter.Write("<BezierStrProjection>" _
             & valueAsXmlString _
             & "</BezierStrProjection>")
        End If

        valueAsXmlString = Me._BezierEndPos.SaveToXml()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<BezierEndPos/>")
        Else
            xmlWriter.Write("<BezierEndPos>" _
             & valueAsXmlString _
             & "</BezierEndPos>")
        End If

        valueAsXmlString = Me._BezierEndProjection.SaveToXml()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<BezierEndProjection/>")
        Else
            xmlWriter.Write("<BezierEndProjection>" _
             & valueAsXmlString _
             & "</BezierEndProjection>")
        End If

        ' The parts before this are written with Write, so they share one line ahead of the
        ' closing tag.
        xmlWriter.WriteLine("</Netcon>")
    End If
End Sub

''' <summary>
''' One handler serves the bends and all five value fields. It passes the original sender on, so
''' listeners learn which part changed.
''' </summary>
Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent, _UFS.DataChangedEvent, _BezierStrPos.DataChangedEvent, _BezierStrProjection.DataChangedEvent, _BezierEndPos.DataChangedEvent, _BezierEndProjection.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
End Sub
End Class
End Namespace
