' Holds signal settings as children of one NetworkOptionsSection: start and end displacement
' values, and a nested AdvancedSettings block. The constructors build the children against schema
' elements, and Merge creates the structure with the cloning constructor and then copies values
' through AddChild. WriteXml loads values from XML child elements, and WriteText writes them back
' out as text. Each of these calls is handed on to the nested AdvancedSettings, so its
' construction, copying, loading, writing and disposal happen inside this object's. Change events
' from all three children are re-raised by DataChanged.
Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Signal options held under a NetworkOptionsSection: two displacement values plus a nested
''' AdvancedSettings. Changes in any of the three are raised again from this object by DataChanged.
''' </summary>
Public Class SignalsOptions
    Implements IDisposable
    Implements IModelObject

    ''' <summary>
    ''' Raised by DataChanged whenever either displacement node or Advanced reports a change, with
    ''' that child as sender.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    'parent
    Private mvarParent As NetworkOptionsSection

    Public ReadOnly Property Parent() As NetworkOptionsSection
        Get
            Return mvarParent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me.mvarParent
        End Get
    End Property

    Private ReadOnly mvarSchema As SchemaElement

    ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Me.mvarSchema
        End Get
    End Property
    '_StartDisplacement
    Private WithEvents _StartDisplacement As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property StartDisplacement() As IntNode
        Get
            Return Me._StartDisplacement
        End Get
    End Property
    '_EndDisplacement
    Private WithEvents _EndDisplacement As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property EndDisplacement() As IntNode
        Get
            Return Me._EndDisplacement
        End Get
    End Property
    '_Advanced
    Private WithEvents _Advanced As AdvancedSettings
    <CollectionItem(True, False)> Public ReadOnly Property Advanced() As AdvancedSettings
        Get
            Return Me._Advanced
        End Get
    End Property

    Public Sub New(ByVal parentIn As NetworkOptionsSection)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal SetDefaults As Boolean)

        mvarParent = parentIn
        ' Parent reads mvarParent, so the line above must run first; the parent's schema needs a
        ' SignalsOptions child element.
        mvarSchema = Parent.Schema.Children("SignalsOptions")


        Me._StartDisplacement = New IntNode(Me, "StartDisplacement")
        Me._EndDisplacement = New IntNode(Me, "EndDisplacement")
        ' SetDefaults is passed down, so the nested settings are built under the same defaulting
        ' choice as the two displacements below.
        Me._Advanced = New AdvancedSettings(Me, SetDefaults)


        ' Only the displacement nodes are initialised here; Advanced already received the flag in
        ' its constructor.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StartDisplacement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._EndDisplacement)
        End If


    End Sub

    ''' <summary>
    ''' Cloning constructor: the displacement nodes reuse itemToClone's schemas without values, and
    ''' Advanced is built from itemToClone's AdvancedSettings by that class's own constructor; Merge
    ''' then copies values with AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal itemToClone As SignalsOptions)

        mvarParent = parentIn
        mvarSchema = itemToClone.Schema


        Me._StartDisplacement = New IntNode(Me, itemToClone._StartDisplacement.Schema)
        Me._EndDisplacement = New IntNode(Me, itemToClone._EndDisplacement.Schema)
        Me._Advanced = New AdvancedSettings(Me, itemToClone._Advanced)


    End Sub

    ' IsDisposed - True if already disposed
    Private mvarIsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return mvarIsDisposed
        End Get
    End Property

    ' Dispose - dispose but do not get rid of unmanaged objects.
    ' MUST ALWAYS BE SAFE TO CALL THIS TWICE.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second call skips all of this, so children already set to Nothing are not disposed
        ' again.
        If Not Me.mvarIsDisposed Then
            If disposing Then
                'revoke events internal
                'dispose internal
                Me._StartDisplacement.Dispose()
                ' Setting the WithEvents fields to Nothing also removes the DataChanged handler
                ' from each child.
                Me._StartDisplacement = Nothing
                Me._EndDisplacement.Dispose()
                Me._EndDisplacement = Nothing
                Me._Advanced.Dispose()
                Me._Advanced = Nothing

                'revoke events external
                mvarParent = Nothing
            End If

            ' Note that this is not thread safe.
        End If
        ' Set even when disposing is False, which means a later Dispose(True) will not release the
        ' children.
        Me.mvarIsDisposed = True

    End Sub

#Region " IDisposable Support "
    ' DO NOT CHANGE THIS CODE.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Returns a separate copy under parentIn and leaves Me unchanged. parentIn must be a
    ''' NetworkOptionsSection, or the CType throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        Dim parentLocal As NetworkOptionsSection = CType(parentIn, NetworkOptionsSection)

        ' The cloning constructor creates the structure, and AddChild(Me) then fills in this
        ' object's values, so the result holds its own nodes.
        Dim result As New SignalsOptions(parentLocal, Me)


        result.AddChild(Me)


        Return result

    End Function

    ''' <summary>
    ''' itemToCopy must be a SignalsOptions or the CType throws InvalidCastException; the
    ''' displacements are copied with CopyFrom and the nested block through
    ''' AdvancedSettings.AddChild.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim castItemToCopy As SignalsOptions = CType(itemToCopy, SignalsOptions)

        Me._StartDisplacement.CopyFrom(castItemToCopy._StartDisplacement)
        Me._EndDisplacement.CopyFrom(castItemToCopy._EndDisplacement)
        Me._Advanced.AddChild(castItemToCopy._Advanced)

    End Sub

    ''' <summary>
    ''' Loads values from xmlNode's StartDisplacement, EndDisplacement and Advanced child elements;
    ''' a missing element leaves that part unchanged, and Advanced receives its own element rather
    ''' than xmlNode.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

        Dim startDisplacementNode As XmlNode = xmlNode.SelectSingleNode("StartDisplacement")
        If startDisplacementNode IsNot Nothing Then
            Me._StartDisplacement.LoadFromXml(startDisplacementNode)
        End If

        Dim endDisplacementNode As XmlNode = xmlNode.SelectSingleNode("EndDisplacement")
        If endDisplacementNode IsNot Nothing Then
            Me._EndDisplacement.LoadFromXml(endDisplacementNode)
        End If

        Dim AdvancedNode As XmlNode = xmlNode.SelectSingleNode("Advanced")
        If AdvancedNode IsNot Nothing Then
            Me._Advanced.WriteXml(AdvancedNode)
        End If

    End Sub

    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

        ' If the schema is not permitted nothing is written, including the nested Advanced block.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, mvarSchema) Then Return

        streamWriter.WriteLine("<SignalsOptions>")

        Dim attributeText As String = Me._StartDisplacement.SaveToXml()


        ' Empty text gives a self-closing tag; for example "" gives <StartDisplacement/>, and "5"
        ' gives <StartDisplacement>5</StartDisplacement>.
        If attributeText = "" Then

            streamWriter.Write("<StartDisplacement/>")

        Else

            streamWriter.Write("<StartDisplacement>" & attributeText & "</StartDisplacement>")

        End If

        attributeText = Me._EndDisplacement.SaveToXml()


        If attributeText = "" Then

            streamWriter.Write("<EndDisplacement/>")

        Else

            streamWriter.Write("<EndDisplacement>" & attributeText & "</EndDisplacement>")

        End If
        ' Advanced writes its own text here, after both displacements and before the closing tag.
        Me._Advanced.WriteText(streamWriter)
        streamWriter.WriteLine("</SignalsOptions>")

    End Sub

    ''' <summary>
    ''' Single handler for all three children; sender and data pass through unchanged, so listeners
    ''' can tell which child changed.
    ''' </summary>
    Private Sub DataChanged(ByVal sender As IHierarchyNode, ByVal data As IDataChangeArgs) Handles _StartDisplacement.DataChangedEvent, _EndDisplacement.DataChangedEvent, _Advanced.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, data)
    End Sub

End Class
End Namespace
