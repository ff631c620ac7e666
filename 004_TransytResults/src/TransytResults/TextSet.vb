' Groups the arm-text and link-text settings of a DiagramSettings object under the schema's
' "Texts" element and hands each operation down to those two children. Construction, cloning,
' merging, XML loading, text output and disposal all delegate to ArmTextSettings and
' LinkTextSettings, with the arm text always handled before the link text. Change events from
' either child are raised again from this set, with the child's sender kept.
Imports System.Xml
Imports Core

Namespace TransytResults
Public Class TextSet

    Implements IDisposable, IModelObject

    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    Private m_Parent As DiagramSettings

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As DiagramSettings
        Get
            Return m_Parent
        End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property ArmText() As ArmTextSettings
        Get
            Return _ArmText
        End Get
    End Property
    Private WithEvents _ArmText As ArmTextSettings

    <CollectionItem(True, False)> Public ReadOnly Property LinkText() As LinkTextSettings
        Get
            Return _LinkText
        End Get
    End Property
    Private WithEvents _LinkText As LinkTextSettings

    Sub New(ByVal parentIn As DiagramSettings)
        Me.New(parentIn, True)
    End Sub

    Sub New(ByVal parentIn As DiagramSettings, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' The parent must be non-null and its schema must contain a "Texts" child, the name
        ' WriteText also uses for the wrapper element.
        m_Schema = m_Parent.Schema.Children("Texts")

        ' SetDefaults is passed on, so each child decides for itself whether to apply defaults.
        _ArmText = New ArmTextSettings(Me, SetDefaults)
        _LinkText = New LinkTextSettings(Me, SetDefaults)
    End Sub

    Sub New(ByVal parentIn As DiagramSettings, ByVal itemToClone As TextSet)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        ' Each child is built by its own clone constructor from the matching child of the source
        ' set.
        _ArmText = New ArmTextSettings(Me, itemToClone._ArmText)
        _LinkText = New LinkTextSettings(Me, itemToClone._LinkText)
    End Sub

#Region "IDisposable"

    Private _IsDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Disposes both children and drops the parent; afterwards, the members that use the children
    ''' fail on Nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.IsDisposed Then
            If disposing Then
                ' dispose of all the attributes objects
                _ArmText.Dispose()
                _ArmText = Nothing
                _LinkText.Dispose()
                _LinkText = Nothing

                m_Parent = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) will not release the
        ' children.
        _IsDisposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Take yourself off the Finalization queue 
        ' to prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Other public functions"

    Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Builds a copy under the given parent and then copies this set's content into it through
        ' AddChild.
        Dim item As TextSet = New TextSet(parent, Me)

        item.AddChild(Me)
        Return item
    End Function

    Public Sub AddChild(ByVal itemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' The argument must be a TextSet; any other IHierarchyNode type throws at this conversion.
        Dim item As TextSet = itemToClone

        ' The copy is done by each child's own AddChild rather than by replacing the child
        ' objects, so the WithEvents wiring stays in place.
        _ArmText.AddChild(item._ArmText)
        _LinkText.AddChild(item._LinkText)
    End Sub

    Public Sub WriteXml(ByVal inputXML As XmlNode) Implements IModelObject.WriteXml
        Dim subfield As XmlNode

        ' Each child receives its own element and reads its fields relative to that; a missing
        ' element leaves that child unchanged.
        subfield = inputXML.SelectSingleNode("ArmText")
        If Not subfield Is Nothing Then _ArmText.WriteXml(subfield)

        subfield = inputXML.SelectSingleNode("LinkText")
        If Not subfield Is Nothing Then _LinkText.WriteXml(subfield)
    End Sub

    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, the whole Texts block is left out.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then Return

        '
        ' Don't write the main node if none of its data members need saving
        '
        writer.WriteLine("<Texts>")

        ' Each child writes its own element, and may apply its own permission check, inside the
        ' wrapper.
        _ArmText.WriteText(writer)
        _LinkText.WriteText(writer)

        writer.WriteLine("</Texts>")
    End Sub

#End Region

#Region "Private functions"

    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal changetype As IDataChangeArgs) Handles _ArmText.DataChangedEvent, _LinkText.DataChangedEvent
        ' Raises the child's event again with the original sender and change arguments.
        RaiseEvent DataChangedEvent(sender, changetype)
    End Sub

#End Region

End Class
End Namespace
